' Validates, costs, saves and posts the product outputs of a multi-output manufacturing document,
' inside a SQL transaction the caller supplies. SaveOutputs takes the posting lock and reads the
' header. It checks the submitted output IDs against the stored ones, costs the outputs through
' PreviewCosts, and then writes each output, the work-order loading and each contribution's actual
' cost. SetDemandState and SetDiscountPolicy update the linked demand rows and the batch discount.
' GetExpenseDestinations and AppendManufacturingJournal turn costed outputs into per-store,
' per-cost-centre destinations and journal lines. Each public method that writes calls
' RequireTransaction first.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaManufacturingBatchService

    Public Shared Function SaveOutputs(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal invoice As Long, ByVal sheet As Long, ByVal outputs As IEnumerable(Of SilaManufacturingBatchOutput), ByVal totalExpenses As Decimal, ByVal mode As SilaInvoiceExpenseAllocationMode, ByVal requireComplete As Boolean, Optional ByVal workOrderLoading As Decimal? = Nothing) As VelratoManufacturingBatchCostResult
        RequireTransaction(con, tx)
        ' The posting lock is taken before any read, so the header, stored outputs, contributions
        ' and raw rows below are all read under it.
        SilaInventoryAtomicOperations.AcquireInvoicePostingLock(con, tx)
        ' With writable True, a deleted header is rejected, and so is a header whose journal is
        ' posted, deleted or linked to another document.
        Dim header As DataRow = ReadHeader(con, tx, invoice, sheet, True, True)
        If Not SchemaAvailable(con, tx) Then Throw New InvalidOperationException("لم يكتمل تحديث بيانات التصنيع المتعدد.")
        Dim current As VelratoManufacturingBatchDocument = Load(con, tx, invoice, sheet, True)
        ' The copies are materialised into a list once, so the ID check and the costing both use
        ' the same items.
        Dim copied As List(Of SilaManufacturingBatchOutput) = outputs.Select(Function(output) output.Copy()).ToList()

        ' نتحقق داخل المعاملة من أن قائمة المنتجات لم تتغير منذ قراءتها.
        If Not copied.Select(Function(output) output.OutputLineID).OrderBy(Function(id) id).SequenceEqual(
            current.Outputs.Select(Function(output) output.OutputLineID).OrderBy(Function(id) id)) Then
            ' Only sorted IDs are compared. Submitted {3,1} against stored {1,3} passes, while
            ' {1,2} against {1,3} throws. Duplicates count too, so {1,1,3} fails against {1,3}.
            Throw New DBConcurrencyException("تغيرت قائمة المنتجات؛ احفظ تعديلات المسودة وأعد القراءة قبل الاعتماد.")
        End If

        Using writer As IDisposable = EnterBatchWriter(con, tx)
            EnsureMetadata(con, tx, invoice, sheet, mode, current.AnchorMovementID)
            ' This runs before the contribution query, so any rows it adds are part of the
            ' costing.
            EnsureLegacyContributions(con, tx, invoice, sheet, copied)
            Dim contributions As List(Of VelratoManufacturingBatchContribution) =
                Query(con, tx,
                    "SELECT * FROM dbo.TblManufacturingBatchContribution WHERE FatoraID=@invoice AND DocumentType=@sheet ORDER BY ContributionID",
                    "@invoice", invoice, "@sheet", sheet) _
                    .Rows.Cast(Of DataRow)().Select(Function(row) ReadContribution(row)).ToList()
            Dim rawItems As DataTable = ReadRaw(con, tx, invoice, sheet)
            ' Everything after this uses result.Outputs rather than copied, so the values that are
            ' persisted are the costed ones.
            Dim result As VelratoManufacturingBatchCostResult = PreviewCosts(copied, rawItems, contributions, totalExpenses, mode, requireComplete)
            Dim currency As Long = CType(N(header, "CurrID", 0D), Long)
            Dim rate As Decimal = N(header, "CurrSarf", 0D)
            ' Both values come from the header and must be positive. They are checked before the
            ' loop so that no output is written with a bad currency.
            If currency <= 0L OrElse rate <= 0D Then Throw New InvalidOperationException("عملة المذكرة أو سعر صرفها غير صالح.")
            For Each output As SilaManufacturingBatchOutput In result.Outputs
                ValidateOutput(con, tx, output)
                ValidateDemandCapacity(con, tx, invoice, sheet, output)
                ' First throws when no stored output has this OutputLineID, which stops the save
                ' before anything is written for that product.
                Dim original As SilaManufacturingBatchOutput = current.Outputs.First(Function(row) row.OutputLineID = output.OutputLineID)

                GuardOutputStorePermission(con, tx, sheet, header, output, original)

                ' When DocumentWait is 1, any product field may change. Otherwise, for example,
                ' changing Quantity from 10 to 12 throws. Nullable.Equals treats Nothing and
                ' Nothing as unchanged, and Nothing against a date as a change.
                If current.DocumentWait <> 1 Then
                    ' في المسودة تبقى بيانات المنتج قابلة للتحرير؛ أما بعد الاعتماد
                    ' فيلزم إلغاء الاعتماد قبل تغييرها.
                    If original.ItemID <> output.ItemID OrElse original.UnitID <> output.UnitID OrElse
                        original.UnitFactor <> output.UnitFactor OrElse original.Quantity <> output.Quantity OrElse
                        original.StoreID <> output.StoreID OrElse Not Nullable.Equals(Of Date)(original.SlahiaDate, output.SlahiaDate) Then
                        Throw New InvalidOperationException("ألغِ اعتماد المذكرة قبل تغيير بيانات المنتج.")
                    End If
                End If

                ' Each output is written only after its own checks pass. If a later output fails,
                ' the earlier writes stay in the transaction until it is rolled back.
                PersistOutput(con, tx, invoice, sheet, output, currency, rate)
            Next

            ' An explicit argument overrides the stored loading, and Nothing keeps the stored one.
            ' Zero is allowed.
            Dim loading As Decimal = If(workOrderLoading.HasValue, workOrderLoading.Value, current.WorkOrderLoading)
            If loading < 0D Then Throw New InvalidOperationException("تحميل أمر العمل لا يمكن أن يكون سالباً.")
            ' Min throws on an empty sequence, so a document with no outputs stops here even
            ' though the ID comparison passed.
            Dim firstVisible As Long = result.Outputs.Min(Function(output) output.OutputLineID)
            ' The whole loading goes on the row whose IDNumber equals the lowest OutputLineID, and
            ' every other product row is zeroed. For example, with outputs 7 and 9 and a loading
            ' of 150, row 7 gets 150 and row 9 gets 0.
            Execute(con, tx,
                "UPDATE dbo.TblFatoraHaraka SET AltahmelQema=CASE WHEN IDNumber=@first THEN @loading ELSE 0 END " &
                "WHERE FatoraID=@invoice AND DocumentType=@sheet AND IsEntajRow=1",
                "@first", firstVisible, "@loading", Money(loading), "@invoice", invoice, "@sheet", sheet)

            For Each contribution As VelratoManufacturingBatchContribution In result.Contributions
                ' Each update must hit exactly one row. A contribution deleted or moved after it
                ' was read raises error 51071 and aborts the batch.
                Execute(con, tx,
                    "UPDATE dbo.TblManufacturingBatchContribution SET ActualCost=@cost WHERE ContributionID=@id AND FatoraID=@invoice AND DocumentType=@sheet; " &
                    "IF @@ROWCOUNT<>1 THROW 51071,N'تغير تخصيص الخامات أثناء الحفظ.',1;",
                    "@cost", contribution.ActualCost, "@id", contribution.ContributionID,
                    "@invoice", invoice, "@sheet", sheet)
            Next
            ' Returning inside Using disposes the batch writer before the caller regains control.
            Return result
        End Using
    End Function

    ' يحدّث حالة ارتباطات الطلب بمذكرة التصنيع عند الاعتماد أو الحذف.
    Public Shared Sub SetDemandState(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal invoice As Long, ByVal sheet As Long, ByVal isCommitted As Boolean, ByVal deleted As Boolean)
        RequireTransaction(con, tx)
        ' Unlike SaveOutputs, a missing schema returns silently here, and no lock is taken.
        If Not SchemaAvailable(con, tx) Then Return
        SilaInventoryAtomicOperations.AcquireInvoicePostingLock(con, tx)
        If Not deleted Then
            ' Counts links that are marked deleted but whose output is still live. The update
            ' below revives these links.
            Dim hasAuthority As Boolean =
                Convert.ToInt32(Scalar(con, tx,
                    "SELECT COUNT(*) FROM dbo.TblManufacturingDemandLink l " &
                    "JOIN dbo.TblManufacturingBatchOutput o ON o.OutputLineID=l.OutputLineID AND o.FatoraID=l.FatoraID AND o.DocumentType=l.DocumentType " &
                    "WHERE l.FatoraID=@invoice AND l.DocumentType=@sheet AND l.Del=1 AND o.Del=0",
                    "@invoice", invoice, "@sheet", sheet)) > 0
            ' Reserved sources are checked when committing or when such revivable links exist, and
            ' never when deleting.
            If isCommitted OrElse hasAuthority Then
                VelratoManufacturingDemandService.ValidateReservedSources(con, tx, invoice, sheet, hasAuthority)
            End If
        End If
        ' On delete, every link gets Del=1 and IsCommitted=0. Otherwise each link follows its
        ' output. With a deleted output the link gets Del=1 and IsCommitted=0; with a live output
        ' it gets Del=0 and IsCommitted=@committed. Links with no matching output row are not
        ' touched, because of the inner join.
        Execute(con, tx,
            "UPDATE l SET IsCommitted=CASE WHEN @deleted=0 AND o.Del=0 THEN @committed ELSE 0 END," &
            "Del=CASE WHEN @deleted=1 OR o.Del=1 THEN 1 ELSE 0 END " &
            "FROM dbo.TblManufacturingDemandLink l " &
            "JOIN dbo.TblManufacturingBatchOutput o ON o.OutputLineID=l.OutputLineID AND o.FatoraID=l.FatoraID AND o.DocumentType=l.DocumentType " &
            "WHERE l.FatoraID=@invoice AND l.DocumentType=@sheet",
            "@invoice", invoice, "@sheet", sheet, "@committed", isCommitted AndAlso Not deleted, "@deleted", deleted)
    End Sub

    ' يحفظ نسبة خصم الخامات للمذكرة؛ Nothing يمسح النسبة.
    Public Shared Sub SetDiscountPolicy(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal invoice As Long, ByVal sheet As Long, ByVal discountPercent As Decimal?)
        RequireTransaction(con, tx)
        ' The value must lie between 0 and 100 inclusive and must be unchanged by UnitCost. For
        ' example, -1 and 100.01 are rejected, while 12.5 passes the range test.
        If discountPercent.HasValue AndAlso (discountPercent.Value < 0D OrElse discountPercent.Value > 100D OrElse discountPercent.Value <> UnitCost(discountPercent.Value)) Then
            Throw New InvalidOperationException("نسبة خصم الخامات يجب أن تكون بين صفر و100 وبست خانات على الأكثر.")
        End If
        ' Nothing is written as DBNull. The @@ROWCOUNT guard makes the call fail with 51071 unless
        ' exactly one batch row exists for the document.
        Execute(con, tx,
            "UPDATE dbo.TblManufacturingBatch SET DiscountPercent=@percent WHERE FatoraID=@invoice AND DocumentType=@sheet; " &
            "IF @@ROWCOUNT<>1 THROW 51071,N'احفظ قائمة منتجات التصنيع قبل تحديد سياسة الخصم.',1;",
            "@percent", If(discountPercent.HasValue, CType(discountPercent.Value, Object), DBNull.Value),
            "@invoice", invoice, "@sheet", sheet)
    End Sub

    ' يعيد لكل منتج حساب مخزنه ومركز تكلفته وتكلفة خاماته وحصته من المصاريف.
    Public Shared Function GetExpenseDestinations(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal outputs As IEnumerable(Of SilaManufacturingBatchOutput)) As List(Of VelratoManufacturingBatchExpenseDestination)
        ' No transaction check is made here. StoreAccount is queried once per output, even when
        ' outputs share a store, and rows come back in input order.
        Dim rows As New List(Of VelratoManufacturingBatchExpenseDestination)()
        For Each output In outputs
            rows.Add(New VelratoManufacturingBatchExpenseDestination() With {
                .OutputLineID = output.OutputLineID,
                .StoreID = output.StoreID,
                .TreeID = StoreAccount(con, tx, output.StoreID),
                .CostCenterID = output.CostCenterID,
                .MaterialCost = output.DirectMaterialCost,
                .ExpenseAllocated = output.ExpenseAllocated
            })
        Next
        Return rows
    End Function

    ' يضيف سطور قيد التصنيع مجمعة حسب المخزن ومركز التكلفة، للمنتجات ثم للخامات.
    Public Shared Sub AppendManufacturingJournal(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal invoice As Long, ByVal sheet As Long, ByVal qaid As Long, ByVal outputs As IEnumerable(Of SilaManufacturingBatchOutput), ByVal baseCurrency As Long, Optional ByVal note As String = "")
        RequireTransaction(con, tx)
        ' Both IDs must be positive before anything is read or written.
        If qaid <= 0L OrElse baseCurrency <= 0L Then Throw New ArgumentException("بيانات قيد التصنيع غير صالحة.")
        Dim outputList As List(Of SilaManufacturingBatchOutput) = outputs.ToList()
        Dim raw As DataTable = ReadRaw(con, tx, invoice, sheet)
        ' Each raw row's amount goes through Money before summing. The raw-side journal loop below
        ' uses the same per-row expression, so its grand total equals this one.
        Dim materialTotal As Decimal = raw.Rows.Cast(Of DataRow)().Sum(Function(row) Money(N(row, "InventoryCostTotal", N(row, "ItemCost", 0D) * N(row, "Kmia", 0D))))
        ' The match must be exact. For example, raw rows of 40.00 and 60.00 match outputs of 55.00
        ' and 45.00, but a total of 99.99 on either side throws. This keeps the product-side and
        ' material-side journal totals equal.
        If materialTotal <> outputList.Sum(Function(output) output.DirectMaterialCost) Then Throw New InvalidOperationException("تحميل تكلفة الخامات لا يطابق المنتجات.")

        ' Key fields make equal store and centre pairs fall into one group. The ordering fixes the
        ' line order. Product groups are written with the flag True.
        For Each group In outputList.GroupBy(Function(output) New With {Key .Store = output.StoreID, Key .Center = output.CostCenterID}).OrderBy(Function(values) values.Key.Store).ThenBy(Function(values) values.Key.Center)
            InsertJournal(con, tx, invoice, sheet, qaid, StoreAccount(con, tx, group.Key.Store), group.Key.Center, baseCurrency, group.Sum(Function(output) output.DirectMaterialCost), True, note)
        Next
        ' Raw rows are grouped the same way, by StoreID and TreeCostID, and written with the flag
        ' False.
        For Each group In raw.Rows.Cast(Of DataRow)().GroupBy(Function(row) New With {Key .Store = CType(N(row, "StoreID", 0D), Long), Key .Center = CType(N(row, "TreeCostID", 0D), Long)}).OrderBy(Function(values) values.Key.Store).ThenBy(Function(values) values.Key.Center)
            InsertJournal(con, tx, invoice, sheet, qaid, StoreAccount(con, tx, group.Key.Store), group.Key.Center, baseCurrency, group.Sum(Function(row) Money(N(row, "InventoryCostTotal", N(row, "ItemCost", 0D) * N(row, "Kmia", 0D)))), False, note)
        Next
    End Sub

    ''' <summary>
    ''' Every column is Decimal, including IDNumber and ItemType, so identities and type codes are
    ''' stored as decimals.
    ''' </summary>
    Private Shared Function CreateAllocationTable() As DataTable
        Dim table As New DataTable()
        For Each name In {"IDNumber", "Kmia", "UnitKmia", "CurrSarf", "ItemType", "AllocationBaseCost", "AllocationBaseTotal", "AllocationWeight", "CostAllocationPercent", "ManualExpenseAllocation"}
            table.Columns.Add(name, GetType(Decimal))
        Next
        Return table
    End Function
    ''' <summary>
    ''' Empty weights are accepted only when the total is zero. The identities list must hold at
    ''' least as many entries as the weights list.
    ''' </summary>
    Private Shared Function Allocate(ByVal weights As List(Of Decimal), ByVal total As Decimal, ByVal identities As List(Of Long)) As List(Of Decimal)
        If weights.Count = 0 Then
            If total <> 0D Then Throw New InvalidOperationException("لا يوجد تخصيص لمبلغ الخامة.")
            Return New List(Of Decimal)()
        End If
        Dim table As DataTable = CreateAllocationTable()
        ' Each weight fills both Kmia and AllocationWeight, with unit factor and rate set to 1.
        ' ManualExpenseAllocation is left DBNull.
        For index As Integer = 0 To weights.Count - 1
            Dim row As DataRow = table.NewRow()
            row("IDNumber") = identities(index)
            row("Kmia") = weights(index)
            row("UnitKmia") = 1D
            row("CurrSarf") = 1D
            row("ItemType") = 0D
            row("AllocationBaseCost") = 0D
            row("AllocationBaseTotal") = 0D
            row("AllocationWeight") = weights(index)
            row("CostAllocationPercent") = 0D
            table.Rows.Add(row)
        Next
        ' By-value allocation is used, and the ExpenseAllocated values are returned in the row
        ' order of the returned table.
        Return VelratoInvoiceExpenseService.PreviewAllocation(table, Money(total), SilaInvoiceExpenseAllocationMode.ByValue, True).Rows.Cast(Of DataRow)().Select(Function(row) N(row, "ExpenseAllocated", 0D)).ToList()
    End Function

    Private Shared Function ReadHeader(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal invoice As Long, ByVal sheet As Long, ByVal writable As Boolean, Optional ByVal lockRows As Boolean = True) As DataRow
        ' Zero and negative IDs are rejected before any query runs.
        If invoice <= 0 OrElse sheet <= 0 Then Throw New ArgumentException("هوية مذكرة التصنيع غير صالحة.")
        ' The join requires the sheet's own DocumentType to be 14. The lock hint depends on
        ' lockRows.
        Dim table As DataTable = Query(con, tx,
            "SELECT f.* FROM dbo.TblFatora f" & SilaInvoiceDocumentPostingService.SnapshotLockHint(lockRows) & " JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.FatoraID=@invoice AND f.DocumentType=@sheet AND s.DocumentType=14",
            "@invoice", invoice, "@sheet", sheet)
        ' Exactly one row is required, so a missing document and a non-matching sheet give the
        ' same error.
        If table.Rows.Count <> 1 Then Throw New InvalidOperationException("المذكرة غير موجودة أو لا تخص دفتر تصنيع.")
        Dim row As DataRow = table.Rows(0)
        If writable Then
            If N(row, "Del", 0D) <> 0D Then Throw New InvalidOperationException("المذكرة محذوفة أو نهائية؛ لا يمكن تعديلها.")
            ' إن كان للمذكرة قيد فيجب أن يكون قائماً غير مرحل ومرتبطاً بهذه المذكرة نفسها.
            Dim qaid As Long = CType(N(row, "QaidID", 0D), Long)
            ' A QaidID of 0 means there is no journal, and the check is skipped. Otherwise exactly
            ' one live, unposted journal linked back to this document must exist, and it stays
            ' update-locked.
            If qaid > 0L AndAlso Convert.ToInt32(Scalar(con, tx,
                "SELECT COUNT(*) FROM dbo.TblQaidNo WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@qaid AND ISNULL(QaidDon,0)=0 AND ISNULL(Del,0)=0 AND DocumentID=@invoice AND DocumentType=@sheet",
                "@qaid", qaid, "@invoice", invoice, "@sheet", sheet)) <> 1 Then Throw New InvalidOperationException("قيد المذكرة مقفل أو تغير ارتباطه؛ لا يمكن تعديلها.")
        End If
        Return row
    End Function

    Private Shared Function ReadRaw(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal invoice As Long, ByVal sheet As Long) As DataTable
        ' Rows with IsEntajRow=1 are the product rows the loading update writes. ISNULL makes NULL
        ' count as raw. The locks hold these rows until the transaction ends.
        Return Query(con, tx,
            "SELECT * FROM dbo.TblFatoraHaraka WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@invoice AND DocumentType=@sheet AND ISNULL(IsEntajRow,0)<>1 ORDER BY IDNumber",
            "@invoice", invoice, "@sheet", sheet)
    End Function

    Private Shared Sub ValidateOutputNumbers(ByVal output As SilaManufacturingBatchOutput)
        ' The Nothing check comes first, so short-circuiting avoids reading members of a null
        ' output. Quantity must equal its Money form.
        If output Is Nothing OrElse output.ItemID <= 0L OrElse output.UnitID <= 0L OrElse output.StoreID <= 0L OrElse
            output.UnitFactor <= 0D OrElse output.Quantity <= 0D OrElse output.Quantity <> Money(output.Quantity) OrElse
            output.BaseQuantity <= 0D Then
            Throw New InvalidOperationException("المنتج أو وحدته أو مخزنه أو كمية إنتاجه غير صالح.")
        End If
        ' The percent may be anywhere from 0 to 100 inclusive. A manual amount may be Nothing or
        ' zero, but not negative.
        If output.OverheadPercent < 0D OrElse output.OverheadPercent > 100D OrElse
            (output.ManualOverheadAmount.HasValue AndAlso output.ManualOverheadAmount.Value < 0D) Then
            Throw New InvalidOperationException("نسبة أو مبلغ المصاريف المحملة غير صالح.")
        End If
    End Sub

    Private Shared Sub ValidateOutput(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal output As SilaManufacturingBatchOutput)
        ValidateOutputNumbers(output)
        ' The unit must belong to the item, and the item must be neither deleted nor stopped.
        Dim unit As DataTable = Query(con, tx,
            "SELECT u.UnitKmia,i.ItemType FROM dbo.TblUnity u JOIN dbo.TblItem i ON i.ItemID=u.ItemID WHERE u.UnitID=@unit AND u.ItemID=@item AND ISNULL(i.Del,0)<>1 AND ISNULL(i.ItemStopHaraka,0)<>1",
            "@unit", output.UnitID, "@item", output.ItemID)
        ' The stored UnitKmia must equal UnitFactor exactly, and an ItemType of 1 is rejected.
        If unit.Rows.Count <> 1 OrElse N(unit.Rows(0), "UnitKmia", 0D) <> output.UnitFactor OrElse N(unit.Rows(0), "ItemType", 0D) = 1D Then
            Throw New InvalidOperationException("صنف الإنتاج أو معامل وحدته تغير أو الصنف خدمي؛ أعد الاختيار.")
        End If
        ' The result is not used here. The call runs the store lookup during validation, before
        ' PersistOutput.
        StoreAccount(con, tx, output.StoreID)
    End Sub

End Class
