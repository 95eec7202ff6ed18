' Binds a loaded manufacturing batch document into the form, decides whether its products may be
' edited (and explains why not), and edits single outputs' unit, store and overhead.
' ApplyManufacturingBatchDocument accepts a document only if it matches the invoice, sheet and
' connection the form currently shows. It then stores the document in form fields that the edit
' checks and the change comparison read later, and pushes its outputs to the products UI. Unit and
' store names live in two form-level caches. These are filled from ReadManufacturingOutputNames
' results passed in as arguments, or by the two pickers.
Imports System.Globalization
Imports System.Data.SqlClient

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Callers may supply name dictionaries. They are merged into the caches before the outputs are
    ''' bound, so the grid can show names for the ids it receives.
    ''' </summary>
    Friend Sub ApplyManufacturingBatchDocument(ByVal document As VelratoManufacturingBatchDocument, ByVal connection As String, ByVal invoice As Long, ByVal sheet As Long, Optional ByVal unitNames As IDictionary(Of Long, String) = Nothing, Optional ByVal storeNames As IDictionary(Of Long, String) = Nothing)
        ' Discards a result that arrives for an invoice, sheet or connection the form no longer
        ' shows. In that case no field or control is touched.
        If Not IsManufacturingBatchUiActive OrElse document Is Nothing OrElse invoice <> CLng(OBJ.ToDec(FatoraID.Text, Nothing)) OrElse sheet <> CLng(DocumentType_Sheet) OrElse
           Not String.Equals(connection, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) Then
            Exit Sub
        End If
        ' Header controls are written only on the first application for a given invoice, sheet and
        ' connection. Later applications for the same context leave the loading and discount
        ' values as the user left them.
        If Not _manufacturingFinancialContextBound OrElse
           invoice <> _manufacturingBatchInvoice OrElse sheet <> _manufacturingBatchSheet OrElse
           Not String.Equals(connection, _manufacturingBatchConnection, StringComparison.Ordinal) Then
            ' While a header is being created or another UI mutation is running, the header writes
            ' are skipped, yet the context is still marked as bound.
            If Not _manufacturingBatchHeaderCreating AndAlso Not _manufacturingBatchUiMutating Then
                Using BeginProgrammaticUpdate(False)
                    AltahmelQema.Text = document.WorkOrderLoading.ToString("0.000")
                    If document.DiscountPercent.HasValue Then
                        ' Tag keeps the raw decimal that ManufacturingApprovedEditHasChanges
                        ' reads, while Text is display only; for example, 12.5 shows as "12.5 %".
                        ' A document without a discount leaves both controls unchanged.
                        CurrAlkhasmNisba.Tag = document.DiscountPercent.Value
                        CurrAlkhasmNisba.Text = document.DiscountPercent.Value.ToString("0.######") & " %"
                    End If
                End Using
            End If
            _manufacturingFinancialContextBound = True
        End If
        _manufacturingBatchDocument = document
        _manufacturingBatchConnection = connection
        _manufacturingBatchInvoice = invoice
        _manufacturingBatchSheet = sheet
        ' Clears the read flags that ManufacturingBatchCanEdit and
        ' ManufacturingBatchEditBlockedReason test before anything else.
        _manufacturingBatchReadPending = False
        _manufacturingBatchReadFailed = False
        _manufacturingBatchReadFailure = Nothing
        ' A blank snapshot is not forwarded, so the stored invoice snapshot stays as it was.
        If Not String.IsNullOrWhiteSpace(document.Snapshot) Then
            UpdateInvoiceDocumentSnapshot(document.Snapshot, connection, invoice, sheet)
        End If
        If Not InvoiceExpenseUiApplies() Then
            Using BeginProgrammaticUpdate(False)
                ' Shown expense equals the allocated expense of all outputs minus the work-order
                ' loading, floored at zero. For example, 150 + 40 allocated with a loading of 200
                ' gives -10, shown as 0.000.
                FatoraTotalMasrof.Text = Math.Max(Decimal.Zero, document.Outputs.Sum(Function(line) line.ExpenseAllocated) - document.WorkOrderLoading).ToString("0.000")
            End Using
        End If
        If unitNames IsNot Nothing Then
            ' Incoming names overwrite cached entries with the same id; cached ids absent from the
            ' argument are kept.
            For Each item In unitNames
                _manufacturingUnitNames(item.Key) = item.Value
            Next
        End If
        If storeNames IsNot Nothing Then
            For Each item In storeNames
                _manufacturingStoreNames(item.Key) = item.Value
            Next
        End If
        ' Relative-value allocation is switched on when the document uses it, or when there are no
        ' outputs yet and a joint cost is available.
        _manufacturingProductsUi.SetAllocation(document.AllocationMode, document.UseRelativeValueAllocation OrElse (document.Outputs.Count = 0 AndAlso document.JointCostAvailable))
        _manufacturingProductsUi.BindOutputs(document.Outputs, _manufacturingUnitNames, _manufacturingStoreNames)
        _manufacturingProductsUi.SetStatus(If(document.IsLegacy, "مذكرة سابقة — خامات المستند المحفوظ", "مسودة التصنيع — خامات قابلة للتعديل"), False, False)
        ' The preview and the UI state are refreshed only after the outputs are bound, so both see
        ' the new document.
        RefreshManufacturingBatchCostPreview()
        ApplyManufacturingBatchUiState(False)
    End Sub

    ''' <summary>
    ''' Returns True only if every positive UnitID and StoreID already has a cached name; ids of
    ''' zero or below need none. Nothing gives False, and an empty sequence gives True.
    ''' </summary>
    Private Function ManufacturingOutputNamesKnown(ByVal outputs As IEnumerable(Of SilaManufacturingBatchOutput)) As Boolean
        If outputs Is Nothing Then Return False
        For Each output In outputs
            If (output.UnitID > 0 AndAlso Not _manufacturingUnitNames.ContainsKey(output.UnitID)) OrElse
               (output.StoreID > 0 AndAlso Not _manufacturingStoreNames.ContainsKey(output.StoreID)) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' A Shared method that touches no form state and returns the unit names and store names as a
    ''' tuple, in that order.
    ''' </summary>
    Private Shared Function ReadManufacturingOutputNames(ByVal connection As String, ByVal outputs As IEnumerable(Of SilaManufacturingBatchOutput)) As Tuple(Of Dictionary(Of Long, String), Dictionary(Of Long, String))
        Dim unitNames As New Dictionary(Of Long, String)()
        Dim storeNames As New Dictionary(Of Long, String)()
        Dim lines = outputs.ToArray()
        ' With no outputs, it returns two empty dictionaries without opening a connection.
        If lines.Length = 0 Then Return Tuple.Create(unitNames, storeNames)
        Using cn As New SqlConnection(connection)
            cn.Open()
            ' Each spec holds a table, a column prefix, the distinct ids and the target
            ' dictionary; both lookups share one open connection.
            For Each spec In New Tuple(Of String, String, Long(), Dictionary(Of Long, String))() _
                {Tuple.Create("TblUnity", "Unit", lines.Select(Function(line) line.UnitID).Distinct().ToArray(), unitNames),
                 Tuple.Create("TblStore", "Store", lines.Select(Function(line) line.StoreID).Distinct().ToArray(), storeNames)}
                ' Drops non-positive ids and formats the rest with the invariant culture, so no
                ' group separators appear; for example, ids 3, 0, 7 give "3,7".
                Dim ids = String.Join(",", spec.Item3.Where(Function(value) value > 0).Select(Function(value) value.ToString(CultureInfo.InvariantCulture)))
                ' A table is not queried when it has no positive id to look up.
                If ids = "" Then Continue For
                ' For units this builds, for example, SELECT UnitID,UnitName FROM dbo.TblUnity
                ' WHERE UnitID IN(3,7).
                Using cm As New SqlCommand("SELECT " & spec.Item2 & "ID," & spec.Item2 & "Name FROM dbo." & spec.Item1 & " WHERE " & spec.Item2 & "ID IN(" & ids & ")", cn)
                    Using dr = cm.ExecuteReader()
                        Do While dr.Read()
                            ' If one id returns several rows, the last row read sets the name.
                            spec.Item4(Convert.ToInt64(dr(0))) = Convert.ToString(dr(1))
                        Loop
                    End Using
                End Using
            Next
        End Using
        Return Tuple.Create(unitNames, storeNames)
    End Function

    ''' <summary>
    ''' Cheap state checks run before the permission lookup; the first failing check returns False.
    ''' </summary>
    Private Function ManufacturingBatchCanEdit() As Boolean
        If Not IsManufacturingBatchUiActive OrElse _manufacturingBatchUiMutating OrElse _manufacturingBatchHeaderCreating OrElse _manufacturingBatchReadPending OrElse _manufacturingBatchReadFailed Then Return False
        If OBJ.ToDec(Del.Text, Nothing) = 1 OrElse DonDocumentLable.Visible OrElse HasPendingItemEntry() OrElse _expenseQaidLocked Then Return False
        ' Saved documents (positive FatoraID) need the Edit right, and unsaved ones need the
        ' Create right.
        If Not ManufacturingEditPermissionCached(If(OBJ.ToDec(FatoraID.Text, Nothing) > 0, "Edit", "Create")) Then Return False
        ' An unsaved document is editable once the checks above pass.
        If OBJ.ToDec(FatoraID.Text, Nothing) <= 0 Then Return True
        ' With DocumentWait 1, editing requires a ready snapshot of a document that has no
        ' effective history and no newer revision.
        If OBJ.ToDec(DocumentWait.Text, Nothing) = 1 Then
            Return ManufacturingBatchSnapshotReady AndAlso Not _manufacturingBatchDocument.HasEffectiveHistory AndAlso Not _manufacturingBatchDocument.HasNewerRevision
        End If
        ' With DocumentWait 0, editing requires eligibility and the Cancel right on document 14;
        ' any other DocumentWait value gives False.
        Return OBJ.ToDec(DocumentWait.Text, Nothing) = 0 AndAlso ManufacturingApprovedEditEligible() AndAlso
               SilaPermissionEvaluator.CanExecuteDocument(14, "Cancel", False)
    End Function

    ''' <summary>
    ''' Repeats the saved, DocumentWait 0 conditions without the busy flags or permissions, so it
    ''' can be tested on its own.
    ''' </summary>
    Private Function ManufacturingApprovedEditEligible() As Boolean
        Return IsManufacturingBatchUiActive AndAlso OBJ.ToDec(FatoraID.Text, Nothing) > 0 AndAlso OBJ.ToDec(Del.Text, Nothing) = 0 AndAlso
               OBJ.ToDec(DocumentWait.Text, Nothing) = 0 AndAlso Not DonDocumentLable.Visible AndAlso
               ManufacturingBatchSnapshotReady AndAlso Not _manufacturingBatchDocument.HasEffectiveHistory AndAlso
               Not _manufacturingBatchDocument.HasNewerRevision
    End Function

    ''' <summary>
    ''' Adds the action-busy flag on top of ManufacturingBatchCanEdit, blocking clicks while an
    ''' action runs.
    ''' </summary>
    Private Function ManufacturingBatchCanInteract() As Boolean
        Return Not _manufacturingBatchActionBusy AndAlso ManufacturingBatchCanEdit()
    End Function

    Private Function ManufacturingApprovedByCorrection() As Boolean
        Return ManufacturingBatchSnapshotReady AndAlso _manufacturingBatchDocument IsNot Nothing AndAlso _manufacturingBatchDocument.HasEffectiveNetEffect
    End Function

    ''' <summary>
    ''' With no user row, costs are visible; otherwise both user fields must be non-zero.
    ''' </summary>
    Private Function ManufacturingBatchCanSeeCosts() As Boolean
        Return UserDr Is Nothing OrElse
               (OBJ.ToDec(UserDr("BarMojmalDakhl"), Nothing) <> 0 AndAlso OBJ.ToDec(UserDr("ShowSarPay"), Nothing) <> 0)
    End Function

    ''' <summary>
    ''' Mirrors the checks in ManufacturingBatchCanEdit and returns the message for the first one
    ''' that fails. When none applies, the last line returns a generic wait message. The permission
    ''' is evaluated directly here rather than through the cache.
    ''' </summary>
    Private Function ManufacturingBatchEditBlockedReason() As String
        If OBJ.ToDec(Del.Text, Nothing) = 1 Then Return "المذكرة محذوفة؛ استرجعها أولًا."
        If _manufacturingBatchReadFailed Then Return "لم تكتمل قراءة المنتجات: " & _manufacturingBatchReadFailure
        If _manufacturingBatchReadPending Then Return "انتظر اكتمال قراءة منتجات التصنيع."
        If _manufacturingBatchUiMutating OrElse HasPendingItemEntry() Then Return "انتظر اكتمال العملية الحالية."
        If DonDocumentLable.Visible OrElse _expenseQaidLocked Then Return "المذكرة أو قيدها مقفل."
        If Not SilaPermissionEvaluator.CanExecuteDocument(14, If(OBJ.ToDec(FatoraID.Text, Nothing) > 0, "Edit", "Create"), True) Then
            Return "ليست لديك صلاحية إدخال أو تعديل مذكرة التصنيع."
        End If
        If ManufacturingBatchSnapshotReady AndAlso (_manufacturingBatchDocument.HasEffectiveHistory OrElse _manufacturingBatchDocument.HasNewerRevision) Then
            Return "المصدر محفوظ ضمن دورة التصحيح؛ استخدم مراجعة جديدة مع بقاء الأصل دون تعديل."
        End If
        ' A saved document with DocumentWait 0 whose snapshot is not ready gets the same wait
        ' message as a pending read.
        If OBJ.ToDec(FatoraID.Text, Nothing) > 0 AndAlso OBJ.ToDec(DocumentWait.Text, Nothing) = 0 AndAlso Not ManufacturingBatchSnapshotReady Then
            Return "انتظر اكتمال قراءة منتجات التصنيع."
        End If
        If OBJ.ToDec(FatoraID.Text, Nothing) > 0 AndAlso OBJ.ToDec(DocumentWait.Text, Nothing) = 0 AndAlso Not SilaPermissionEvaluator.CanExecuteDocument(14, "Cancel", False) Then
            Return "تعديل المذكرة المعتمدة يعيد اعتمادها بعد الحفظ؛ اطلب حق تعليق مستندات التصنيع أولًا."
        End If
        Return "انتظر اكتمال قراءة المذكرة قبل تعديل المنتجات."
    End Function

    ''' <summary>
    ''' All acknowledgement fields are cleared together, so no partial request with a stale line or
    ''' context remains.
    ''' </summary>
    Private Sub ResetQuantityAcknowledgement()
        _quantityAcknowledgeLineID = 0L
        _quantityAcknowledgeAdvance = False
        _quantityAcknowledgeUnchanged = False
        _quantityAcknowledgeRestoreOnly = False
        _quantityAcknowledgeInvoice = 0L
        _quantityAcknowledgeSheet = 0L
        _quantityAcknowledgeConnection = Nothing
    End Sub

    ''' <summary>
    ''' Records the line, its flags and the invoice, sheet and connection the request belongs to, so
    ''' it can later be matched against the form's context.
    ''' </summary>
    Private Sub RequestQuantityAcknowledgement(ByVal lineID As Long, ByVal advance As Boolean,
                                               ByVal unchanged As Boolean, ByVal restoreOnly As Boolean,
                                               ByVal invoice As Long, ByVal sheet As Long,
                                               ByVal connection As String)
        _quantityAcknowledgeLineID = lineID
        _quantityAcknowledgeAdvance = advance
        _quantityAcknowledgeUnchanged = unchanged
        _quantityAcknowledgeRestoreOnly = restoreOnly
        _quantityAcknowledgeInvoice = invoice
        _quantityAcknowledgeSheet = sheet
        _quantityAcknowledgeConnection = connection
    End Sub

    ''' <summary>
    ''' Returns True on the first difference between the grid and the persisted snapshot. Pending
    ''' expense edits count as a change, and without a snapshot the result is False.
    ''' </summary>
    Private Function ManufacturingApprovedEditHasChanges(ByVal currentOutputs As List(Of SilaManufacturingBatchOutput)) As Boolean
        If HasPendingInvoiceExpenseEdits Then Return True
        If Not ManufacturingBatchSnapshotReady Then Return False
        Dim persisted = _manufacturingBatchDocument.Outputs
        If currentOutputs.Count <> persisted.Count Then Return True
        If _manufacturingProductsUi.RelativeValue <> _manufacturingBatchDocument.UseRelativeValueAllocation Then Return True
        ' The allocation mode is compared only when relative-value allocation is off.
        If Not _manufacturingProductsUi.RelativeValue AndAlso ManufacturingBatchAllocationMode <> _manufacturingBatchDocument.AllocationMode Then Return True
        ' Both discounts are rounded to six places, and a missing persisted discount counts as
        ' zero; for example, 12.5000001 and 12.5 compare equal.
        Dim currentDiscount = Decimal.Round(CDec(OBJ.ToDec(CurrAlkhasmNisba.Tag, Nothing)), 6)
        Dim persistedDiscount = Decimal.Round(If(_manufacturingBatchDocument.DiscountPercent, Decimal.Zero), 6)
        If currentDiscount <> persistedDiscount Then Return True
        If OBJ.ToDec(AltahmelQema.Text, Nothing) <> _manufacturingBatchDocument.WorkOrderLoading Then Return True
        For Each output In currentOutputs
            ' Lines are matched by OutputLineID; a current line with no persisted match is a
            ' change.
            Dim previous = persisted.FirstOrDefault(Function(line) line.OutputLineID = output.OutputLineID)
            If previous Is Nothing Then Return True
            ' OverheadPercent is compared only in ByPercentage mode; in other modes it does not
            ' count as a change.
            If previous.ItemID <> output.ItemID OrElse previous.Quantity <> output.Quantity OrElse
               previous.UnitID <> output.UnitID OrElse previous.UnitFactor <> output.UnitFactor OrElse
               previous.StoreID <> output.StoreID OrElse previous.CostCenterID <> output.CostCenterID OrElse
               Not Nullable.Equals(previous.SlahiaDate, output.SlahiaDate) OrElse
               Not Nullable.Equals(previous.ManualOverheadAmount, output.ManualOverheadAmount) OrElse
               Not Nullable.Equals(previous.EstimatedUnitPrice, output.EstimatedUnitPrice) OrElse
               previous.UseRelativeValueAllocation <> output.UseRelativeValueAllocation OrElse
               (_manufacturingBatchDocument.AllocationMode = SilaInvoiceExpenseAllocationMode.ByPercentage AndAlso
                previous.OverheadPercent <> output.OverheadPercent) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Lists only the units of the output's item. A cancel or a non-positive result returns False
    ''' and leaves the output unchanged.
    ''' </summary>
    Private Function PickManufacturingUnit(ByVal output As SilaManufacturingBatchOutput) As Boolean
        Using frmSrch As New FrmSearch()
            frmSrch.Text = "وحدة المنتج"
            frmSrch.Query = "SELECT UnitID AS i,UnitID AS no,UnitName AS name,UnitKmia AS Col5 FROM dbo.TblUnity WHERE ItemID=" & output.ItemID.ToString(CultureInfo.InvariantCulture)
            frmSrch.colName.Caption = "الوحدة"
            frmSrch.colCol5.Visible = True
            frmSrch.colCol5.Caption = "معامل الوحدة"
            frmSrch.ShowDialog(Me)
            If OBJ.ToDec(frmSrch.ReturnedNo, Nothing) <= 0 Then Return False
            output.UnitID = CLng(OBJ.ToDec(frmSrch.ReturnedNo, Nothing))
            ' Col5 carries the unit factor, stored alongside the id so quantities convert with the
            ' chosen unit.
            output.UnitFactor = CDec(OBJ.ToDec(frmSrch.ReturnedCol5, Nothing))
            ' Caching the picked name lets ManufacturingOutputNamesKnown succeed without a
            ' database read.
            _manufacturingUnitNames(output.UnitID) = frmSrch.ReturnedName
            Return True
        End Using
    End Function

    ''' <summary>
    ''' Lists every store. A cancel or a non-positive result returns False and leaves the output
    ''' unchanged.
    ''' </summary>
    Private Function PickManufacturingStore(ByVal output As SilaManufacturingBatchOutput) As Boolean
        Using frmSrch As New FrmSearch()
            frmSrch.Text = "مخزن الناتج"
            frmSrch.Query = "SELECT StoreID AS i,StoreID AS no,StoreName AS name FROM dbo.TblStore"
            frmSrch.colName.Caption = "مخزن الناتج"
            frmSrch.ShowDialog(Me)
            If OBJ.ToDec(frmSrch.ReturnedNo, Nothing) <= 0 Then Return False
            output.StoreID = CLng(OBJ.ToDec(frmSrch.ReturnedNo, Nothing))
            _manufacturingStoreNames(output.StoreID) = frmSrch.ReturnedName
            Return True
        End Using
    End Function

    ''' <summary>
    ''' When amount is True, edits the manual overhead amount and derives the percent; when False,
    ''' edits the percent and clears the manual amount.
    ''' </summary>
    Private Function EditManufacturingOverhead(ByVal output As SilaManufacturingBatchOutput, ByVal amount As Boolean) As Boolean
        Dim expenseTotal = ManufacturingBatchExpenseTotal()
        Dim caption = If(amount, "المصاريف المحملة بالعملة الأساسية", "نسبة المصاريف المشتركة %")
        Dim response As Object
        Using input As New DevExpress.XtraEditors.TextEdit()
            SilaManufacturingInputSelection.Attach(input)
            response = DevExpress.XtraEditors.XtraInputBox.Show(New DevExpress.XtraEditors.XtraInputBoxArgs With {
                .Owner = Me,
                .Caption = caption,
                .Prompt = caption & " للمنتج [" & output.ItemName & "]؛ تقبل المعادلات.",
                .Editor = input,
                .DefaultResponse = If(amount, (If(output.ManualOverheadAmount, output.ExpenseAllocated)).ToString("0.000"), output.OverheadPercent.ToString("0.######"))})
        End Using
        ' A cancelled or blank entry returns False without changing the output.
        If response Is Nothing OrElse String.IsNullOrWhiteSpace(Convert.ToString(response)) Then Return False
        Dim value As Decimal
        Dim formula As String = Nothing
        ' A trailing percent sign is stripped and formulas are accepted. Invalid or negative input
        ' throws, so callers must catch the exception to show its message.
        If Not SilaDecimalExpression.TryCalculate(
               Convert.ToString(response).Trim().TrimEnd("%"c), value, formula) OrElse value < Decimal.Zero Then
            Throw New InvalidOperationException("أدخل رقمًا أو معادلة صحيحة غير سالبة.")
        End If
        If amount Then
            ' The amount is rounded to three places and must not exceed the expense total. The
            ' percent is then derived from it; for example, 25 of 200 gives 12.5.
            value = Decimal.Round(value, 3, MidpointRounding.AwayFromZero)
            If expenseTotal <= Decimal.Zero AndAlso value > Decimal.Zero Then _
               Throw New InvalidOperationException("أدخل مصاريف الفاتورة أولًا؛ لا يمكن تحميل مبلغ دون مصدر مصروف.")
            If value > expenseTotal Then Throw New InvalidOperationException("المبلغ أكبر من مجموع المصاريف المتاحة.")
            output.ManualOverheadAmount = value
            output.OverheadPercent = If(expenseTotal > Decimal.Zero, Decimal.Round(value * 100D / expenseTotal, 6, MidpointRounding.AwayFromZero), Decimal.Zero)
        Else
            ' The percent is rounded to six places and capped at 100. Clearing the manual amount
            ' makes the percent govern the allocation.
            value = Decimal.Round(value, 6, MidpointRounding.AwayFromZero)
            If value > 100D Then Throw New InvalidOperationException("النسبة لا تتجاوز 100%.")
            output.OverheadPercent = value
            output.ManualOverheadAmount = Nothing
        End If
        Return True
    End Function

End Class
