' Adds three pieces to the invoice form: a popup menu of item shortcuts for a manufacturing row,
' manual reordering of invoice lines, and read access to an embedded expense entry. Line ordering
' starts in AcceptInvoiceLineOrderRows, which records an opening stamp and the source identity:
' connection, invoice, sheet and form type. InvoiceLineOrderSourceCurrent compares that identity
' with the form. MoveInvoiceFocusedLine swaps GridIndex values and marks the order dirty, and
' SavePendingInvoiceLineOrder sends the IDs in GridIndex order with the stamp, then stores the
' returned stamp. The discard, print and mutation guards block other actions while the order is
' dirty or needs a reload.
Imports System.ComponentModel
Imports DevExpress.Data
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Base
Imports CalbeRo
Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Index i of commands, captions and permissions describes one entry. The loop runs to
    ''' captions.Length, so all three arrays must stay the same length. The menu text comes from the
    ''' bar item's caption, while the captions value is the key passed to
    ''' OpenManufacturingItemShortcut.
    ''' </summary>
    Private Sub ConfigureManufacturingItemMenu(menu As DXPopupMenu, row As VelratoManufacturingProductUiRow)
        If row?.Output Is Nothing Then Return

        Dim commands As BarButtonItem() = {BarItem, BarMakhzonHaraka, BarItemHaraka, BarShowItemPrice, BarShowItemUnity, BarShowMelsavel, BarShowItemFolder, BarShowItemArsheef, BarBarcodeCreator}
        Dim captions As String() = {"Card", "StockMovement", "Movement", "Prices", "Units", "Balances", "Folder", "Archive", "Barcode"}
        ' The empty string for the Units entry means no permission check.
        Dim permissions As String() = {"BarItem", "BarMakhzonHaraka", "BarItemHaraka", "ShowSarPay", "", "BarItemHaraka", "BarItem", "BarItem", "BarBarcodeCreator"}
        For index As Integer = 0 To captions.Length - 1
            Dim sourceItem = commands(index)
            Dim caption = captions(index)
            Dim permission = permissions(index)
            ' An entry is skipped only when the user row exists, has the named column, and that
            ' column is zero; a missing user row or column leaves the entry visible.
            If permission <> "" AndAlso UserDr IsNot Nothing AndAlso UserDr.Table.Columns.Contains(permission) AndAlso OBJ.ToDec(UserDr(permission)) = 0 Then Continue For
            ' caption is declared inside the loop, so each lambda captures its own value rather
            ' than the last one.
            Dim item As New DXMenuItem(sourceItem.Caption, Sub(sender As Object, args As EventArgs) OpenManufacturingItemShortcut(caption, row.Output.ItemID, row.Output.ItemName))
            item.ImageOptions.SvgImage = sourceItem.ImageOptions.SvgImage
            menu.Items.Add(item)
        Next
    End Sub

    Private Function ResumeFatoraUi() As FatoraUiAwaiter
        Return New FatoraUiAwaiter(Me)
    End Function

    ''' <summary>
    ''' Returns true only when the order captured at the last read still belongs to the invoice
    ''' number, sheet, form type and exact connection string now on the form. Moving to another
    ''' invoice makes the captured stamp and order stale.
    ''' </summary>
    Private Function InvoiceLineOrderSourceCurrent() As Boolean
        Return OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing _
            AndAlso _invoiceOrderInvoice = CLng(OBJ.ToDec(FatoraID.Text)) _
            AndAlso _invoiceOrderSheet = CLng(DocumentType_Sheet) _
            AndAlso _invoiceOrderFormType = CInt(FormType_Number) _
            AndAlso String.Equals(_invoiceOrderConnection, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Runs after grid rows are read. A missing stamp property becomes an empty string through
    ''' Convert.ToString, and a missing ready key gives False.
    ''' </summary>
    Private Sub AcceptInvoiceLineOrderRows(table As System.Data.DataTable, read As FatoraGridReadState)
        _invoiceOrderStamp = Convert.ToString(table.ExtendedProperties("InvoiceLineOrderStamp"), Globalization.CultureInfo.InvariantCulture)
        _invoiceOrderReady = table.ExtendedProperties.ContainsKey("InvoiceLineOrderReady") AndAlso CBool(table.ExtendedProperties("InvoiceLineOrderReady"))
        _invoiceOrderConnection = read.ConnectionString
        _invoiceOrderInvoice = read.FatoraID
        _invoiceOrderSheet = read.DocumentType
        _invoiceOrderFormType = CInt(FormType_Number)
        ' Dirty, discard-approval and reload flags are cleared so each fresh read starts from the
        ' saved order.
        _invoiceOrderDirty = False
        _invoiceOrderDiscardApproved = False
        _invoiceOrderNeedsReload = False
        ' GridIndex must be writable because MoveInvoiceFocusedLine assigns to it.
        If table.Columns.Contains("GridIndex") Then table.Columns("GridIndex").ReadOnly = False
        If _invoiceOrderReady Then colGridIndex.SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
        RememberInvoiceSaveStatusIdentity()
        SaveStatus.RefreshStatus()
        UpdateInvoiceLineOrderCommands()
    End Sub

    ''' <summary>
    ''' Once the stamp is emptied, moving and saving both refuse until the next
    ''' AcceptInvoiceLineOrderRows supplies a stamp.
    ''' </summary>
    Private Sub InvalidateInvoiceLineOrderOpening()
        _invoiceOrderStamp = ""
    End Sub

    ''' <summary>
    ''' Editing is refused when any of these holds: the order is not ready or is stale, a reload is
    ''' needed, there is no saved invoice, Del is 1, loading or binding is in progress, item entry
    ''' is pending, or unsaved expense edits exist.
    ''' </summary>
    Private Function InvoiceLineOrderCanEdit() As Boolean
        If Not _invoiceOrderReady OrElse Not InvoiceLineOrderSourceCurrent() OrElse _invoiceOrderNeedsReload _
            OrElse _invoiceOrderInvoice <= 0 OrElse CDec(OBJ.ToDec(Del.Text)) = 1 _
            OrElse IsLoadingInvoice OrElse IsBindingGrid OrElse HasPendingItemEntry() _
            OrElse FastGridEditWorking OrElse _expenseDirty Then Return False
        ' DocumentWait 1 checks the EditDraft permission; any other value checks EditApproved.
        Return SilaPermissionEvaluator.CanExecuteDocument(CInt(FormType_Number), If(CDec(OBJ.ToDec(DocumentWait.Text)) = 1, "EditDraft", "EditApproved"), False)
    End Function

    ''' <summary>
    ''' Returns an empty list when the grid has no table or lacks GridIndex or IDNumber. Deleted
    ''' rows are excluded, and this order is what gets saved.
    ''' </summary>
    Private Function InvoiceOrderedRows() As List(Of System.Data.DataRow)
        Dim table = TryCast(GridControl1.DataSource, System.Data.DataTable)
        If table Is Nothing OrElse Not table.Columns.Contains("GridIndex") OrElse Not table.Columns.Contains("IDNumber") Then Return New List(Of System.Data.DataRow)()
        Return table.Rows.Cast(Of System.Data.DataRow)().
            Where(Function(row) row.RowState <> System.Data.DataRowState.Deleted).
            OrderBy(Function(row) Convert.ToInt64(row("GridIndex"), Globalization.CultureInfo.InvariantCulture)).ToList()
    End Function

    ''' <summary>
    ''' AndAlso binds tighter than OrElse, so the first clause rejects any direction other than -1
    ''' or 1. The method also refuses while an editor is open or another display sort is active,
    ''' because then the visual neighbour may not be the GridIndex neighbour.
    ''' </summary>
    Friend Function MoveInvoiceFocusedLine(direction As Integer) As Boolean
        If direction <> -1 AndAlso direction <> 1 OrElse Not InvoiceLineOrderCanEdit() OrElse String.IsNullOrWhiteSpace(_invoiceOrderStamp) _
            OrElse GridView1.ActiveEditor IsNot Nothing OrElse InvoiceLineOrderHasDisplaySort() Then Return False
        Dim row = GridView1.GetFocusedDataRow()
        If row Is Nothing Then Return False
        Dim targetHandle = GridView1.FocusedRowHandle + direction
        ' Moving up from handle 0 targets -1, and moving down from the last row targets RowCount.
        ' IsDataRow rejects both of these, as well as group rows.
        If Not GridView1.IsDataRow(targetHandle) Then Return False
        Dim other = GridView1.GetDataRow(targetHandle)
        If other Is Nothing Then Return False
        ' The ID is kept so focus can be restored by value once the row's handle changes.
        Dim keyValue = Convert.ToInt64(row("IDNumber"), Globalization.CultureInfo.InvariantCulture)
        Dim currentOrder = row("GridIndex")
        ' While IsBindingGrid is set, InvoiceLineOrderCanEdit returns false. The Finally block
        ' resets the flag even if an assignment throws.
        IsBindingGrid = True
        GridView1.BeginDataUpdate()
        Try
            ' Swap example: if the row has GridIndex 3 and its neighbour has 4, they become 4 and
            ' 3.
            row("GridIndex") = other("GridIndex")
            other("GridIndex") = currentOrder
            ' Sorting is cleared and GridIndex ascending is reapplied, so the view shows the
            ' swapped order.
            GridView1.ClearSorting()
            colGridIndex.SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
            _invoiceOrderDirty = True
            _invoiceOrderDiscardApproved = False
        Finally
            GridView1.EndDataUpdate()
            IsBindingGrid = False
        End Try
        GridView1.FocusedRowHandle = GridView1.LocateByValue("IDNumber", keyValue)
        GridView1.MakeRowVisible(GridView1.FocusedRowHandle)
        UpdateInvoiceLineOrderCommands()
        SaveStatus.RefreshStatus()
        Return True
    End Function

    ''' <summary>
    ''' Example: no sort, or a sort on GridIndex alone, returns false. A sort on any other column,
    ''' alone or alongside GridIndex, returns true. The sort direction is not checked.
    ''' </summary>
    Private Function InvoiceLineOrderHasDisplaySort() As Boolean
        Return GridView1.SortInfo.Count > 0 _
            AndAlso (GridView1.SortInfo.Count <> 1 OrElse GridView1.SortInfo(0).Column IsNot colGridIndex)
    End Function

    Private Sub UpdateInvoiceLineOrderCommands()
        ' The buttons are shown whenever the order is ready and current; whether they are enabled
        ' is decided separately below.
        Dim visible = _invoiceOrderReady AndAlso InvoiceLineOrderSourceCurrent()
        Dim visibility = If(visible, BarItemVisibility.Always, BarItemVisibility.Never)
        For Each item In New DevExpress.XtraBars.BarItem() {BarInvoiceOrderUp, BarInvoiceOrderDown, BarInvoiceOrderSave}
            item.Visibility = visibility
        Next
        Dim editable = visible AndAlso InvoiceLineOrderCanEdit() AndAlso Not _invoiceOrderReading
        Dim movable = editable AndAlso Not InvoiceLineOrderHasDisplaySort()
        BarInvoiceOrderUp.Enabled = movable AndAlso GridView1.FocusedRowHandle > 0
        ' Example: with RowCount 5 and focus on handle 4, Down is disabled; with focus on handle
        ' 0, Up is disabled.
        BarInvoiceOrderDown.Enabled = movable AndAlso GridView1.FocusedRowHandle >= 0 AndAlso GridView1.FocusedRowHandle < GridView1.RowCount - 1
        ' Save also needs editable, so a read in progress (_invoiceOrderReading) disables it.
        BarInvoiceOrderSave.Enabled = editable AndAlso _invoiceOrderDirty
    End Sub

    Private Function SavePendingInvoiceLineOrder() As Boolean
        ' Returns True without doing anything when nothing is dirty, so callers can call it
        ' unconditionally before other actions.
        If Not _invoiceOrderDirty Then Return True
        If Not InvoiceLineOrderCanEdit() OrElse String.IsNullOrWhiteSpace(_invoiceOrderStamp) Then
            XtraMessageBox.Show(Me, "تعذر حفظ ترتيب الأسطر. أكمل الإدخال الجاري أو أعد فتح الفاتورة ثم حاول مرة أخرى.", "ترتيب الأسطر", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        ' The operation token ties the later ReportSaveUnknown or ReportSaved call to this save.
        Dim operation = SaveStatus.BeginOperation()
        Dim ordered = InvoiceOrderedRows()
        Dim ids = ordered.Select(Function(row) CLng(row("IDNumber"))).ToList()
        ' The pricing snapshot is taken before saving. Form type 14 goes through
        ' SaveWithNativeWitness, which also receives this snapshot.
        Dim pricingSnapshot = GetInvoiceDocumentSnapshot(_invoiceOrderConnection, _invoiceOrderInvoice, _invoiceOrderSheet)
        Dim result = If(_invoiceOrderFormType = 14,
            SilaInvoiceLineOrderService.SaveWithNativeWitness(_invoiceOrderConnection, _invoiceOrderInvoice, _invoiceOrderSheet, _invoiceOrderFormType, _invoiceOrderStamp, ids, pricingSnapshot),
            SilaInvoiceLineOrderService.Save(_invoiceOrderConnection, _invoiceOrderInvoice, _invoiceOrderSheet, _invoiceOrderFormType, _invoiceOrderStamp, ids))
        If Not result.Saved Then
            ' When a reload is required, the print and mutation guards keep blocking until the
            ' invoice is read again.
            _invoiceOrderNeedsReload = result.RequiresReload
            If result.RequiresReload Then SaveStatus.ReportSaveUnknown(operation)
            ' The message depends on the result: a reload notice first, then a specific message
            ' for LINE_ORDER_STALE, then a generic failure.
            FrmVelratoErrorDetails.ShowFailure(If(result.RequiresReload, "تعذر تأكيد الحفظ. أعد فتح الفاتورة قبل متابعة العمل.", If(result.ErrorCode = "LINE_ORDER_STALE", "تغيرت بيانات الفاتورة. أعد قراءتها ثم رتب الأسطر.", "لم يُحفظ ترتيب الأسطر. تحقق من صلاحية التعديل وحالة الفاتورة ثم أعد المحاولة.")),
                New InvalidOperationException("SILA_INVOICE_" & result.ErrorCode), "FrmFatora.SaveLineOrder", Me, "", "")
            UpdateInvoiceLineOrderCommands()
            Return False
        End If
        ' The stored snapshot is replaced only if the service's before-snapshot matches the one
        ' sent and the stored snapshot is still unchanged after the save. This keeps a newer
        ' snapshot from being overwritten.
        If result.NativeAfterSnapshot IsNot Nothing AndAlso
            String.Equals(pricingSnapshot, result.NativeBeforeSnapshot, StringComparison.Ordinal) AndAlso
            String.Equals(GetInvoiceDocumentSnapshot(_invoiceOrderConnection, _invoiceOrderInvoice, _invoiceOrderSheet), pricingSnapshot, StringComparison.Ordinal) Then
            UpdateInvoiceDocumentSnapshot(result.NativeAfterSnapshot, _invoiceOrderConnection, _invoiceOrderInvoice, _invoiceOrderSheet)
        End If
        ' The returned stamp becomes the basis for the next save; keeping the old one would mark
        ' the next save as stale.
        _invoiceOrderStamp = result.OpeningStamp
        _invoiceOrderDirty = False
        _invoiceOrderDiscardApproved = False
        ' Saved is reported only when no other unsaved input remains on the form.
        If Not SaveStatus.HasUnsavedInputChanges Then SaveStatus.ReportSaved(operation, "تم حفظ ترتيب الأسطر")
        SaveStatus.RefreshStatus()
        UpdateInvoiceLineOrderCommands()
        Return True
    End Function

    Private Function ConfirmInvoiceLineOrderDiscard() As Boolean
        ' Returns true when nothing is dirty or discard was already approved. Otherwise it asks,
        ' with No as the default, and approval lasts until the next move, save or read clears it.
        If Not _invoiceOrderDirty OrElse _invoiceOrderDiscardApproved Then Return True
        _invoiceOrderDiscardApproved = XtraMessageBox.Show(Me, "لم يُحفظ ترتيب الأسطر. هل تريد تجاهله ومتابعة فتح المستند؟", "ترتيب الأسطر", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = DialogResult.Yes
        Return _invoiceOrderDiscardApproved
    End Function

    Private Function InvoiceLineOrderReadyForPrint() As Boolean
        ' The two guards share one condition and differ only in message text. Each blocks while
        ' the order is dirty or waiting for a reload.
        If Not _invoiceOrderDirty AndAlso Not _invoiceOrderNeedsReload Then Return True
        XtraMessageBox.Show(Me, "احفظ ترتيب الأسطر أولًا، أو أعد قراءة الفاتورة لاستعادة ترتيبها المحفوظ، ثم اطبعها.", "ترتيب الأسطر", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Return False
    End Function
    Private Function InvoiceLineOrderReadyForMutation() As Boolean
        If Not _invoiceOrderDirty AndAlso Not _invoiceOrderNeedsReload Then Return True
        XtraMessageBox.Show(Me, "احفظ ترتيب الأسطر أولًا، أو أعد قراءة الفاتورة لاستعادة ترتيبها المحفوظ، ثم أكمل الإدخال.", "ترتيب الأسطر", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Return False
    End Function

    Private Sub BarInvoiceOrderSave_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarInvoiceOrderSave.ItemClick
        SavePendingInvoiceLineOrder()
    End Sub

    Private Sub NotifyLockedEditAttempt()
        Try
            ' No notice is shown when the manufacturing batch UI is active and editable.
            If IsManufacturingBatchUiActive AndAlso ManufacturingBatchCanEdit() Then Return
            VelratoDocumentEditState.NotifyAttempt(Me)
        Catch
            ' لا نكسر واجهة الإدخال بسبب فشل تحذيري
        End Try
    End Sub

    Private Sub NotifyLockedEnterKey(e As KeyEventArgs)
        ' Only Enter triggers the notice, and a null argument is ignored.
        If e IsNot Nothing AndAlso e.KeyCode = Keys.Enter Then
            NotifyLockedEditAttempt()
        End If
    End Sub

#Region "بند المصاريف المضمّن في شاشة الفواتير"

    Friend ReadOnly Property InvoiceExpenseDraftLines As IEnumerable(Of VelratoInvoiceExpenseLine)
        Get
            ' Returns an empty list when the expense entry has not been created; otherwise it
            ' returns the entry's committed lines.
            If _expenseEntry Is Nothing Then Return New List(Of VelratoInvoiceExpenseLine)()
            Return _expenseEntry.CommitLines()
        End Get
    End Property

    Friend ReadOnly Property InvoiceExpenseExpectedLines As IEnumerable(Of VelratoInvoiceExpenseLine)
        Get
            ' ToArray materializes the result, so later changes to which lines _expenseExpected
            ' holds do not affect it.
            Return _expenseExpected.Select(Function(line) SilaInvoiceExpenseGridUi.CloneLine(line)).ToArray()
        End Get
    End Property

    Friend ReadOnly Property InvoiceExpenseDraftAllocationMode As SilaInvoiceExpenseAllocationMode
        Get
            ' Manufacturing batch mode takes precedence. Otherwise the selected index is cast to
            ' the mode, and a missing combo or no selection (-1) yields 0.
            If IsManufacturingBatchUiActive Then Return ManufacturingBatchAllocationMode
            Return CType(If(_expenseMode Is Nothing OrElse _expenseMode.SelectedIndex < 0, 0, _expenseMode.SelectedIndex), SilaInvoiceExpenseAllocationMode)
        End Get
    End Property

    Friend ReadOnly Property InvoiceExpenseAllocationMode As Integer
        Get
            Return CInt(InvoiceExpenseDraftAllocationMode)
        End Get
    End Property

    Friend ReadOnly Property HasPendingInvoiceExpenseEdits As Boolean
        Get
            Return _expenseDirty
        End Get
    End Property

    Friend ReadOnly Property InvoiceExpenseSnapshotReady As Boolean
        Get
            ' Like the line-order check, this requires the captured expense identity to match the
            ' current invoice, sheet, form type and connection, and no read to be pending or
            ' failed.
            Return _expenseEntry IsNot Nothing AndAlso Not _expenseReadPending AndAlso
                   Not _expenseReadFailed AndAlso
                   _expenseInvoice = OBJ.ToDec(FatoraID.Text) AndAlso
                   _expenseDocumentType = DocumentType_Sheet AndAlso
                   _expenseFormType = FormType_Number AndAlso
                   String.Equals(_expenseConnection, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal)
        End Get
    End Property

    ''' <summary>
    ''' Starts from each non-deleted row's stored percent, with null becoming 0. In-memory overrides
    ''' apply only to IDs in the table. Example: rows 10→25 and 11→null with overrides {11:40, 12:5}
    ''' give {10:25, 11:40}.
    ''' </summary>
    Friend Function GetInvoiceAllocationPercentages() As IDictionary(Of Long, Decimal)
        Dim percentages As New Dictionary(Of Long, Decimal)()
        Dim movement = InvoiceMovementTable()
        If movement Is Nothing OrElse Not movement.Columns.Contains("CostAllocationPercent6") Then Return percentages
        For Each row As System.Data.DataRow In movement.Rows
            If row.RowState = System.Data.DataRowState.Deleted OrElse row.IsNull("IDNumber") Then Continue For
            percentages(CLng(row("IDNumber"))) = If(row.IsNull("CostAllocationPercent6"), 0D, Convert.ToDecimal(row("CostAllocationPercent6")))
        Next
        For Each pair In _expensePercentages
            If percentages.ContainsKey(pair.Key) Then percentages(pair.Key) = pair.Value
        Next
        Return percentages
    End Function

    Friend Function GetInvoiceAllocationInputs() As IDictionary(Of Long, VelratoInvoiceExpenseAllocationInput)
        Dim inputs As New Dictionary(Of Long, VelratoInvoiceExpenseAllocationInput)()
        Dim movement = InvoiceMovementTable()
        If movement Is Nothing Then Return inputs
        For Each pair In GetInvoiceAllocationPercentages()
            ' Rows are found by a linear scan for each key.
            Dim row = movement.Rows.Cast(Of System.Data.DataRow)().FirstOrDefault(Function(item) Not item.IsNull("IDNumber") AndAlso CLng(item("IDNumber")) = pair.Key)
            Dim manual As Decimal? = Nothing
            If row IsNot Nothing AndAlso movement.Columns.Contains("ManualExpenseAllocation") AndAlso Not row.IsNull("ManualExpenseAllocation") Then
                manual = Convert.ToDecimal(row("ManualExpenseAllocation"))
            End If
            ' An in-memory manual amount overrides the column value; Nothing means no manual
            ' amount.
            If _expenseManualAmounts.ContainsKey(pair.Key) Then manual = _expenseManualAmounts(pair.Key)
            inputs(pair.Key) = New VelratoInvoiceExpenseAllocationInput() With {.Percent = pair.Value, .ManualAmount = manual}
        Next
        Return inputs
    End Function

    Private Function InvoiceExpenseUiApplies() As Boolean
        ' Applies only when TreeJardType is 1 and the form type is 2, 4 or 14.
        Return ProgDr IsNot Nothing _
            AndAlso OBJ.ToDec(ProgDr("TreeJardType")) = 1 _
            AndAlso (FormType_Number = 2 OrElse FormType_Number = 4 OrElse FormType_Number = 14)
    End Function

    Private Function InvoiceExpenseCanEdit() As Boolean
        ' Besides the other checks, editing needs a draft (DocumentWait 1). The only exception is
        ' form type 14 with ManufacturingApprovedEditEligible, and DonDocumentLable must be
        ' hidden.
        If Not InvoiceExpenseUiApplies() OrElse _expenseReadPending OrElse _expenseReadFailed _
            OrElse OBJ.ToDec(FatoraID.Text) <= 0 OrElse OBJ.ToDec(Del.Text) = 1 _
            OrElse (OBJ.ToDec(DocumentWait.Text) <> 1 AndAlso (FormType_Number <> 14 OrElse Not ManufacturingApprovedEditEligible())) _
            OrElse _expenseInvoice <> OBJ.ToDec(FatoraID.Text) OrElse _expenseDocumentType <> DocumentType_Sheet _
            OrElse _expenseFormType <> FormType_Number _
            OrElse Not String.Equals(_expenseConnection, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) _
            OrElse DonDocumentLable.Visible OrElse _expenseQaidLocked OrElse HasPendingItemEntry() Then Return False
        Return SilaPermissionEvaluator.CanExecuteDocument(CLng(FormType_Number), "Edit", True)
    End Function

#End Region

End Class
