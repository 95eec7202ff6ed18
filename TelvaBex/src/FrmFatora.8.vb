' Builds and maintains the invoice expense tab of the invoice form. It creates the tab, the
' allocation-mode combo and the expense grid once, adds four read-only cost columns to the
' movement grid, and keeps them in sync with the form type, the user's role and the loaded data.
' RefreshInvoiceExpenseUi chooses one of three paths: reuse the cached expense state, clear it, or
' start an asynchronous read. Version counters and context checks make sure a read that finishes
' after the invoice, sheet, form type or connection changed is not applied. Edits in the expense
' grid mark the form dirty and trigger a reallocation.
Option Strict Off

Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports TelvaBex.VelratoStatementPosting
Imports TelvaBex.VelratoTemplateAssetBinder
Imports DevExpress.Data
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraEditors.Controls


Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Friend Sub InitializeInvoiceExpenseUi()
        ' The guard makes this safe to call repeatedly; RefreshInvoiceExpenseUi calls it on every
        ' refresh, and only the first call with a live connection builds anything.
        If _expensePage IsNot Nothing OrElse OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing Then Return
        ' This is the connection the cache is compared against later. ResetInvoiceExpenseView sets
        ' it to an empty string, so the next refresh always reloads.
        _expenseConnection = OBJ.SQLconn.ConnectionString
        _expensePage = New VelratoInvoiceExpensesPage
        _expenseMode = New DevExpress.XtraEditors.ComboBoxEdit
        _expenseMode.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        ' The item order is significant: the menu items copy these three captions by index, and
        ' index 2 is the mode that shows the percentage column.
        _expenseMode.Properties.Items.AddRange(New Object() {"حسب قيمة الأصناف", "حسب الكمية الأساسية", "حسب نسب التكلفة"})
        _expenseMode.SelectedIndex = 0
        AddHandler _expenseMode.SelectedIndexChanged, AddressOf ExpenseAllocationModeChanged
        _expenseEntry = New SilaInvoiceExpenseGridUi(_expenseConnection, False, False) With {.Dock = DockStyle.Fill}
        ' These delegates let the grid ask the form whether edits are allowed and why not, instead
        ' of deciding that itself.
        _expenseEntry.MutationAllowed = AddressOf InvoiceExpenseCanEdit
        _expenseEntry.MutationDeniedReason = AddressOf InvoiceExpenseEditBlockedReason
        AddHandler _expenseEntry.ExpensesChanged, AddressOf InvoiceExpenseChanged
        _expensePage.Controls.Add(_expenseEntry)
        XtraTabControl1.TabPages.Add(_expensePage)
        AddHandler FatoraTotalMasrof.Click, AddressOf OpenInvoiceExpensesTab
        AddHandler LabelControl43.Click, AddressOf OpenInvoiceExpensesTab
        FatoraTotalMasrof.ToolTip = "إجمالي المصاريف الصناعية؛ انقر لفتح مصاريف الفاتورة"
        ' Each column starts hidden; ApplyInvoiceExpenseUiState decides later which ones to show.
        _expenseColumnPercent = AddInvoiceExpenseColumn("CostAllocationPercent6", "نسبة توزيع التكلفة", "0.######'%'")
        _expenseColumnBefore = AddInvoiceExpenseColumn("CostBeforeExpenses6", "تكلفة الوحدة قبل المصاريف", "n6")
        _expenseColumnAllocated = AddInvoiceExpenseColumn("ExpenseAllocated3", "المصاريف المحملة", "n3")
        _expenseColumnAfter = AddInvoiceExpenseColumn("CostAfterExpenses6", "تكلفة الوحدة بعد المصاريف", "n6")
        ' With custom summaries, the footer totals come from InvoiceExpensePercentageSummary,
        ' which sums the bound table rather than the grid's visible rows.
        _expenseColumnPercent.SummaryItem.SummaryType = DevExpress.Data.SummaryItemType.Custom
        _expenseColumnPercent.SummaryItem.DisplayFormat = "{0:n6}%"
        _expenseColumnAllocated.SummaryItem.SummaryType = DevExpress.Data.SummaryItemType.Custom
        _expenseColumnAllocated.SummaryItem.DisplayFormat = "{0:n3}"
        AddHandler GridView1.CustomSummaryCalculate, AddressOf InvoiceExpensePercentageSummary
        ' This must run after the combo items are filled, because the menu captions are read from
        ' them.
        InitializeInvoiceExpenseAllocationMenu()
        AddHandler GridView1.DoubleClick, AddressOf InvoiceAllocationPercentDoubleClick
        InitializeInvoiceExpensePresentation()
        ' This runs last, because ApplyInvoiceExpenseUiState uses the page, the grid, the columns
        ' and the menu without null checks.
        ApplyInvoiceExpenseUiState()
        SilaScreenLayoutMenuHelper.AttachLateInvoiceLayoutPage(Me, _expensePage)
    End Sub

    ''' <summary>
    ''' An existing column is reused when the field is already in the view, so a second call
    ''' configures it again instead of adding a duplicate.
    ''' </summary>
    Private Function AddInvoiceExpenseColumn(ByVal field As String, ByVal caption As String, ByVal format As String) As DevExpress.XtraGrid.Columns.GridColumn
        Dim column = GridView1.Columns.ColumnByFieldName(field)
        If column Is Nothing Then column = GridView1.Columns.AddField(field)
        SilaGridAlignment.CenterColumn(column)
        column.Caption = caption
        column.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        column.DisplayFormat.FormatString = format
        column.OptionsColumn.AllowEdit = False
        column.OptionsColumn.ReadOnly = True
        column.OptionsColumn.AllowFocus = False
        column.Visible = False
        column.Width = 170
        column.MinWidth = 150
        column.AppearanceCell.Options.UseTextOptions = True
        column.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        column.AppearanceHeader.Options.UseTextOptions = True
        column.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Return column
    End Function

    Private Sub InitializeInvoiceExpenseAllocationMenu()
        _expenseAllocationMenu = New DevExpress.XtraBars.BarSubItem(BarManager1, "توزيع مصاريف الفاتورة")
        _expenseAllocationMenu.ImageOptions.SvgImage = BarShowItemPrice.ImageOptions.SvgImage
        ' The range 0 to 2 matches the three allocation modes added to the combo.
        For index As Integer = 0 To 2
            ' Each handler captures its own copy of the index, so every menu item selects its own
            ' mode instead of sharing the loop variable.
            Dim captured = index
            ' All three items share one group index, so checking one of them unchecks the others.
            Dim item As New DevExpress.XtraBars.BarCheckItem(BarManager1) With {
                .Caption = Convert.ToString(_expenseMode.Properties.Items(index)),
                .GroupIndex = 7429
            }
            AddHandler item.ItemClick, Sub() SelectExpenseAllocationMethod(captured)
            _expenseAllocationMenuItems.Add(item)
            _expenseAllocationMenu.ItemLinks.Add(item)
        Next
        ' The True argument starts a new group, which separates the submenu from the items above
        ' it in the popup menu.
        PopupMenu1.ItemLinks.Add(_expenseAllocationMenu, True)
    End Sub

    ''' <summary>
    ''' Only the Finalize stage of total summaries for the two expense fields is handled. It sums
    ''' the field over rows that are not deleted or detached, and null counts as zero. For example,
    ''' rows 30, null and 70 plus a deleted row of 50 give 100.
    ''' </summary>
    Private Sub InvoiceExpensePercentageSummary(ByVal sender As Object, ByVal e As DevExpress.Data.CustomSummaryEventArgs)
        Dim item = TryCast(e.Item, DevExpress.XtraGrid.GridSummaryItem)
        If Not e.IsTotalSummary OrElse item Is Nothing Then Return
        If item.FieldName <> "CostAllocationPercent6" AndAlso item.FieldName <> "ExpenseAllocated3" Then Return
        If e.SummaryProcess <> CustomSummaryProcess.Finalize Then Return
        ' If the table or the field is missing, the total is 0.
        Dim table = InvoiceMovementTable()
        e.TotalValue = If(table Is Nothing OrElse Not table.Columns.Contains(item.FieldName),
            0D,
            table.Rows.Cast(Of DataRow)().Where(Function(row) row.RowState <> DataRowState.Deleted AndAlso row.RowState <> DataRowState.Detached).Sum(Function(row) If(row.IsNull(item.FieldName), 0D, CDec(row(item.FieldName)))))
    End Sub

    ''' <summary>
    ''' A new TaskCompletionSource is published in _expenseApplicationTask so callers can wait for
    ''' this refresh. It completes with True when no asynchronous read starts and with False on an
    ''' exception; otherwise RefreshInvoiceExpenseUiAsync completes it.
    ''' RunContinuationsAsynchronously stops awaiting code from running inside TrySetResult.
    ''' </summary>
    Friend Sub RefreshInvoiceExpenseUi()
        Dim state As New TaskCompletionSource(Of Boolean)(TaskCreationOptions.RunContinuationsAsynchronously)
        _expenseApplicationTask = state.Task
        Dim refreshStarted = False
        Try
            If IsDisposed OrElse Disposing Then Return
            ' With lazy book pages enabled, the tab is not built at all for form types other than
            ' 14 unless expenses apply.
            If VelratoStartupPerformanceSwitches.InvoiceLazyBookPages AndAlso _expensePage Is Nothing AndAlso FormType_Number <> 14 AndAlso Not InvoiceExpenseUiApplies() Then Return
            InitializeInvoiceExpenseUi()
            If _expensePage Is Nothing Then Return
            ApplyInvoiceExpenseUiState()
            If Not InvoiceExpenseUiApplies() Then Return
            ' This flag is used once: manufacturing batch data already in memory is kept and only
            ' the totals and allocation are recomputed.
            If _preserveBatchExpenseRead AndAlso IsManufacturingBatchUiActive Then
                _preserveBatchExpenseRead = False
                RefreshExpenseTotalsAndAllocation()
                Return
            End If
            Dim invoice = CLng(OBJ.ToDec(FatoraID.Text, Nothing))
            Dim sheet = CLng(DocumentType_Sheet)
            Dim connection = OBJ.SQLconn.ConnectionString
            ' A non-positive invoice id clears the view and reads nothing.
            If invoice <= 0 Then
                ResetInvoiceExpenseView()
                Return
            End If
            ' Same context with unsaved edits: the user's changes are kept and only recalculated,
            ' not overwritten by a reload.
            If invoice = _expenseInvoice AndAlso sheet = _expenseDocumentType AndAlso _expenseFormType = FormType_Number AndAlso String.Equals(connection, _expenseConnection, StringComparison.Ordinal) AndAlso _expenseDirty Then
                RefreshExpenseTotalsAndAllocation()
                Return
            End If
            ' When the context changed, the view is cleared first so the previous invoice's lines
            ' are not shown during the read. The same context without edits reloads without
            ' clearing.
            If invoice <> _expenseInvoice OrElse sheet <> _expenseDocumentType OrElse _expenseFormType <> FormType_Number OrElse Not String.Equals(connection, _expenseConnection, StringComparison.Ordinal) Then ResetInvoiceExpenseView()
            ' This is set before the call so the Finally block leaves the task to the asynchronous
            ' method.
            refreshStarted = True
            RefreshInvoiceExpenseUiAsync(invoice, sheet, connection, state)
        Catch ex As Exception
            state.TrySetResult(False)
            ' After an exception, TrySetResult(True) in Finally has no effect, because the task
            ' already completed with False.
            Throw
        Finally
            If Not refreshStarted Then state.TrySetResult(True)
        End Try
    End Sub

    ''' <summary>
    ''' Both version counters are incremented, which makes any read still in flight fail its
    ''' IsCurrent check and be discarded. _expenseUpdating keeps InvoiceExpenseChanged from marking
    ''' the form dirty while the grid is cleared.
    ''' </summary>
    Friend Sub ResetInvoiceExpenseView()
        If IsDisposed OrElse Disposing Then Return
        _expenseVersion += 1
        _expenseLegacySourceVersion += 1
        _legacySourceApplicationTask = Task.FromResult(True)
        _expenseUpdating = True
        Try
            If _expenseEntry IsNot Nothing Then _expenseEntry.ClearDisplay()
            _expenseExpected.Clear()
            _expensePercentages.Clear()
            _expenseManualAmounts.Clear()
            ' The values -1 and an empty connection can never equal a real context, so the next
            ' refresh takes the reload path.
            _expenseInvoice = -1
            _expenseDocumentType = -1
            _expenseFormType = 0
            _expenseConnection = ""
            _expenseLegacyTotal = 0D
            _expenseLegacySourceCount = 0
            _expenseQaidLocked = False
            _expenseDirty = False
            _expenseReadPending = False
            _expenseReadFailed = False
            _expenseReportedReadFailure = Nothing
            If _expenseStatus IsNot Nothing Then _expenseStatus.Text = ""
            If _expenseMode IsNot Nothing Then _expenseMode.SelectedIndex = 0
            SetInvoiceExpensePreviewError("")
            Using BeginProgrammaticUpdate(False)
                FatoraTotalMasrof.Text = Decimal.Zero.ToString("n3")
            End Using
        Finally
            _expenseUpdating = False
        End Try
        ApplyInvoiceExpenseUiState()
    End Sub

    ''' <summary>
    ''' A read result is still valid only if the form is alive, no reset happened since the read
    ''' started, and the form's current invoice id, sheet, form type and connection equal the ones
    ''' the read started with.
    ''' </summary>
    Private Function IsCurrentInvoiceExpenseRead(ByVal version As Integer, ByVal invoice As Long, ByVal sheet As Long, ByVal connection As String, ByVal formType As Integer) As Boolean
        Return Not IsDisposed AndAlso Not Disposing AndAlso version = _expenseVersion AndAlso invoice = OBJ.ToDec(FatoraID.Text, Nothing) AndAlso sheet = DocumentType_Sheet AndAlso formType = FormType_Number AndAlso String.Equals(connection, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' This is stricter than IsCurrentInvoiceExpenseRead: the legacy-source version must also be
    ''' unchanged, and the cached context fields must describe the same invoice.
    ''' </summary>
    Private Function IsCurrentInvoiceExpenseSourceRead(ByVal version As Integer, ByVal sourceVersion As Integer, ByVal invoice As Long, ByVal sheet As Long, ByVal connection As String, ByVal formType As Integer) As Boolean
        Return IsCurrentInvoiceExpenseRead(version, invoice, sheet, connection, formType) AndAlso sourceVersion = _expenseLegacySourceVersion AndAlso _expenseInvoice = invoice AndAlso _expenseDocumentType = sheet AndAlso _expenseFormType = formType AndAlso String.Equals(_expenseConnection, connection, StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Loads the stored expense baseline synchronously for form type 14. All four reads finish
    ''' before any field changes, so a failed read leaves the previous state in place.
    ''' </summary>
    Private Sub ReloadManufacturingApprovalExpenseBaseline(ByVal connection As String, ByVal invoice As Long, ByVal sheet As Long)
        If Not InvoiceExpenseUiApplies() Then Return
        _expenseVersion += 1
        _expenseLegacySourceVersion += 1
        _legacySourceApplicationTask = Task.FromResult(True)
        Dim version = _expenseVersion
        _expenseReadPending = True
        _expenseReadFailed = False
        Try
            Dim expected = VelratoInvoiceExpenseService.LoadLines(connection, invoice, sheet)
            Dim legacy = VelratoInvoiceExpenseService.LoadLegacySources(connection, invoice, sheet)
            Dim mode = VelratoInvoiceExpenseService.LoadAllocationMode(connection, invoice, sheet)
            Dim qaidLocked = ReadInvoiceExpenseQaidLock(connection, invoice, sheet)
            ' The hard-coded 14 means the check passes only when the form is still the
            ' manufacturing type.
            If Not IsCurrentInvoiceExpenseRead(version, invoice, sheet, connection, 14) Then Throw New InvalidOperationException("تغير سياق مصاريف مذكرة التصنيع أثناء قراءة المسودة.")
            _expenseUpdating = True
            Try
                ' The baseline list is kept separate from the lines bound to the grid, so later
                ' edits can be compared against it.
                _expenseExpected = expected.Select(Function(line As VelratoInvoiceExpenseLine) SilaInvoiceExpenseGridUi.CloneLine(line)).ToList()
                _expenseEntry.SetConnectionContext(connection)
                _expenseEntry.BindLines(expected)
                ' Only posted sources count toward the legacy total, while the count includes
                ' every row. For example, 100 posted and 40 unposted give a total of 100 and a
                ' count of 2.
                _expenseLegacyTotal = legacy.Rows.Cast(Of DataRow)().Where(Function(row) CBool(row("IsPosted"))).Sum(Function(row) Convert.ToDecimal(row("BaseAmount")))
                _expenseLegacySourceCount = legacy.Rows.Count
                _expenseQaidLocked = qaidLocked
                ' Mode values must be 0 to 2, because they are used directly as combo indexes.
                _expenseMode.SelectedIndex = CInt(mode)
                _expenseInvoice = invoice
                _expenseDocumentType = sheet
                _expenseFormType = 14
                _expenseConnection = connection
                _expenseDirty = False
                _expenseReadPending = False
                _expenseReportedReadFailure = Nothing
            Finally
                _expenseUpdating = False
            End Try
            ClearAllocationInputsForRemovedInvoiceExpenses()
            RefreshExpenseTotalsAndAllocation()
        Catch ex As Exception
            ' A failure is recorded only while its context is current, so a stale read cannot
            ' overwrite the status of a newer one.
            If IsCurrentInvoiceExpenseRead(version, invoice, sheet, connection, 14) Then
                _expenseReadPending = False
                _expenseReadFailed = True
                _expenseStatus.Text = "تعذر قراءة المسودة قبل الاعتماد: " & ex.GetBaseException().Message
            End If
            ' The exception is rethrown so the caller sees the failure as well as the status text.
            Throw
        Finally
            If IsCurrentInvoiceExpenseRead(version, invoice, sheet, connection, 14) Then ApplyInvoiceExpenseUiState()
        End Try
    End Sub

    ''' <summary>
    ''' The key combines connection, invoice, sheet and message, so the same failure for the same
    ''' invoice shows one message box. ResetInvoiceExpenseView clears the key, which allows it to
    ''' show again.
    ''' </summary>
    Private Sub ReportInvoiceExpenseReadFailure(ByVal connection As String, ByVal invoice As Long, ByVal sheet As Long, ByVal message As String)
        If IsDisposed OrElse Disposing Then Return
        Dim key = connection & "|" & invoice.ToString() & "|" & sheet.ToString() & "|" & message
        If String.Equals(key, _expenseReportedReadFailure, StringComparison.Ordinal) Then Return
        _expenseReportedReadFailure = key
        XtraMessageBox.Show(Me, message, "مصاريف الفاتورة", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' The same text goes on the credit column and three cost columns; an empty message clears all
    ''' of the tooltips.
    ''' </summary>
    Private Sub SetInvoiceExpensePreviewError(ByVal message As String)
        If _expenseEntry IsNot Nothing Then _expenseEntry.ExpenseView.Columns("CurrCredit").ToolTip = message
        For Each column In {_expenseColumnBefore, _expenseColumnAllocated, _expenseColumnAfter}
            If column IsNot Nothing Then column.ToolTip = message
        Next
    End Sub

    Private Sub ApplyInvoiceExpenseUiState()
        If _expensePage Is Nothing OrElse IsDisposed OrElse Disposing Then Return
        _expensePage.PageVisible = InvoiceExpenseUiApplies()
        Dim editable = InvoiceExpenseCanEdit()
        ' Form type 4 labels the amount column as debit; every other type labels it as credit.
        _expenseEntry.ExpenseView.Columns("CurrCredit").Caption = If(FormType_Number = 4, "المدين", "الدائن")
        _expenseEntry.RefreshMutationState()
        ' The allocation menu is shown only for form types 2 and 4 while the expense tab is
        ' visible.
        _expenseAllocationMenu.Visibility = If(_expensePage.PageVisible AndAlso (FormType_Number = 2 OrElse FormType_Number = 4), BarItemVisibility.Always, BarItemVisibility.Never)
        _expenseAllocationMenu.Enabled = editable
        For index As Integer = 0 To _expenseAllocationMenuItems.Count - 1
            _expenseAllocationMenuItems(index).Checked = index = _expenseMode.SelectedIndex
        Next
        ' If the expense tab is hidden while it is selected, the details tab is selected instead,
        ' so no hidden tab stays active.
        If Not _expensePage.PageVisible AndAlso XtraTabControl1.SelectedTabPage Is _expensePage Then XtraTabControl1.SelectedTabPage = XtraTabPageFatoraDetails
        ' Cost columns appear only for types 2 and 4, for matching display context, and when there
        ' are expense rows or legacy sources.
        Dim visible = _expensePage.PageVisible AndAlso (FormType_Number = 2 OrElse FormType_Number = 4) AndAlso InvoiceExpenseDisplayContextMatches() AndAlso (_expenseEntry.HasExpenseRows OrElse _expenseLegacySourceCount > 0)
        ' With no user row, the role counts as allowed; otherwise both permission fields must be
        ' nonzero.
        Dim costRole = TelvaBexModule.UserDr Is Nothing OrElse (OBJ.ToDec(TelvaBexModule.UserDr("BarMojmalDakhl"), Nothing) <> 0 AndAlso OBJ.ToDec(TelvaBexModule.UserDr("ShowSarPay"), Nothing) <> 0)
        Dim displayAllocatedCost = visible AndAlso costRole
        For Each column In {_expenseColumnBefore, _expenseColumnAllocated, _expenseColumnAfter, _expenseColumnPercent}
            column.OptionsColumn.AllowFocus = False
            column.MinWidth = 150
            column.OptionsColumn.AllowEdit = False
            column.OptionsColumn.ReadOnly = True
            column.OptionsColumn.AllowShowHide = False
            ' The percentage column shows only in mode 2. The before-expenses column hides when
            ' the purchase price already equals the base unit cost, because it would repeat that
            ' price.
            column.Visible = displayAllocatedCost AndAlso ((column IsNot _expenseColumnPercent OrElse _expenseMode.SelectedIndex = 2) AndAlso (column IsNot _expenseColumnBefore OrElse Not InvoicePurchasePriceIsBaseCost()))
        Next
        If visible Then
            ' The original visibility is saved only on the first hide, so repeated calls do not
            ' record the forced False value.
            If Not _expenseHiddenLegacyCost Then _expenseLegacyCostVisible = colItemCost.Visible
            _expenseHiddenLegacyCost = True
            colItemCost.Visible = False
            colItemCost.OptionsColumn.AllowShowHide = False
        ElseIf _expenseHiddenLegacyCost Then
            _expenseHiddenLegacyCost = False
            ' On restore, the column comes back only if it was visible before and the role still
            ' allows cost.
            colItemCost.Visible = _expenseLegacyCostVisible AndAlso costRole
            colItemCost.OptionsColumn.AllowShowHide = costRole
        End If
        If FormType_Number = 2 OrElse FormType_Number = 4 Then
            ' Any " - unit" suffix is kept: a caption "X - Box" becomes the purchase-price label
            ' followed by " - Box".
            Dim unitText = If(colCurrSar.Caption.Contains(" - "), colCurrSar.Caption.Substring(colCurrSar.Caption.IndexOf(" - ", StringComparison.Ordinal)), "")
            colCurrSar.Caption = "سعر الشراء" & unitText
            colCurrSar.ToolTip = "سعر شراء وحدة السطر بعملة الفاتورة."
        End If
        _expenseColumnBefore.ToolTip = "تكلفة الشراء بالعملة الأساسية لكل وحدة أساسية، قبل تحميل المصاريف. تظهر عند اختلافها عن سعر وحدة السطر."
        _expenseColumnAllocated.ToolTip = "إجمالي المصروف المحمل على السطر بالعملة الأساسية؛ انقر مرتين لإدخال مبلغ ثابت وتوليد نسبته."
        _expenseColumnAfter.ToolTip = "تكلفة الوحدة الأساسية بعد المصاريف، بالعملة الأساسية."
        _expenseColumnPercent.ToolTip = "انقر مرتين لإدخال نسبة أو معادلة؛ 20 تعني 20% و0.5 تعني 0.5%."
        ' Visible cost columns are placed right after colSum in the order before, percent,
        ' allocated, after. With colSum at 5 and percent hidden, they get 6, 7 and 8.
        If displayAllocatedCost AndAlso colSum.Visible Then
            Dim nextIndex = colSum.VisibleIndex + 1
            For Each column In {_expenseColumnBefore, _expenseColumnPercent, _expenseColumnAllocated, _expenseColumnAfter}
                If column.Visible Then
                    column.VisibleIndex = nextIndex
                    nextIndex += 1
                End If
            Next
        End If
        FitInvoiceMovementColumns()
        ApplyInvoiceExpensePanelHeight()
    End Sub

    ''' <summary>
    ''' Returns True only if at least one counted line exists and every counted line has unit factor
    ''' 1, the system currency, exchange rate 1 and a before-expense cost equal to CurrSar at 6
    ''' decimals. Deleted rows, type-1 items and lines with non-positive quantity are skipped.
    ''' </summary>
    Private Function InvoicePurchasePriceIsBaseCost() As Boolean
        Dim table = InvoiceMovementTable()
        If table Is Nothing OrElse Not table.Columns.Contains("CostBeforeExpenses6") Then Return False
        Dim hasCostLine As Boolean
        For Each row As DataRow In table.Rows
            If row.RowState = DataRowState.Deleted Then Continue For
            ' ExpenseItemType is preferred when present, with ItemType as the fallback.
            Dim itemTypeColumn = If(table.Columns.Contains("ExpenseItemType"), "ExpenseItemType", "ItemType")
            If table.Columns.Contains(itemTypeColumn) AndAlso OBJ.ToDec(row(itemTypeColumn), Nothing) = 1 Then Continue For
            If OBJ.ToDec(row("Kmia"), Nothing) <= 0 Then Continue For
            hasCostLine = True
            If OBJ.ToDec(row("UnitKmia"), Nothing) <> 1 OrElse OBJ.ToDec(row("CurrID"), Nothing) <> SysCurrID OrElse OBJ.ToDec(row("CurrSarf"), Nothing) <> 1 OrElse row.IsNull("CostBeforeExpenses6") OrElse Decimal.Round(CDec(row("CostBeforeExpenses6")), 6) <> Decimal.Round(CDec(row("CurrSar")), 6) Then Return False
        Next
        Return hasCostLine
    End Function

    ''' <summary>
    ''' Programmatic binding raises this event too; _expenseUpdating filters it out. Real edits set
    ''' _expenseDirty, which makes RefreshInvoiceExpenseUi keep them instead of reloading.
    ''' </summary>
    Private Sub InvoiceExpenseChanged(ByVal sender As Object, ByVal e As EventArgs)
        If _expenseUpdating Then Return
        _expenseDirty = True
        is_Dirty = True
        ClearAllocationInputsForRemovedInvoiceExpenses()
        RefreshExpenseTotalsAndAllocation()
        ApplyInvoiceExpenseUiState()
    End Sub

End Class
