' Keeps the invoice's expense lines and their spread over purchase movement rows in step between
' the form, its grid table and the database. Edits land in the pending dictionaries
' `_expensePercentages` and `_expenseManualAmounts` and set `_expenseDirty`.
' `RefreshExpenseTotalsAndAllocation` sums the lines, writes those pending inputs into the grid
' table and copies the preview results back into it. `ValidateInvoiceExpenseInputs` runs the same
' preview as a check. Both save paths go through `SaveExpenseDraftTransaction` and then clear the
' pending state. Form types 2 and 4 use the row allocation, while form type 14 uses the
' manufacturing batch path instead.
Imports TelvaBex.SilaUiPersistedState
Imports System.Runtime.InteropServices
Imports Newtonsoft.Json
Imports System.Security.Cryptography
Imports System.Net.Http.Headers
Imports ExcelDataReader
Imports System.Data.Common
Imports System.ServiceProcess
Imports System.Text.Json
Imports System.Numerics
Imports DevExpress.DataAccess.BigQuery
Imports DevExpress.XtraReports
Imports DevExpress.DocumentServices.ServiceModel.CustomBrickGallery
Imports DevExpress.ClipboardSource.SpreadsheetML
Imports DevExpress.Office.History
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraScheduler.Internal
Imports DevExpress.Drawing.Html
Imports DevExpress.XtraCharts
Imports DevExpress.XtraVerticalGrid
Imports DevExpress.Utils.Extensions
Imports DevExpress.XtraGrid.Views.Card

Partial Public Class FrmFatora
    Inherits XtraForm

    ''' <summary>
    ''' Clears per-line allocation inputs once no expense remains to allocate. It applies only to
    ''' form types 2 and 4, after the snapshot is read, while editing is allowed, with no current
    ''' expense rows and no legacy sources. Only rows whose FatoraID and DocumentType match the
    ''' loaded expense invoice are touched.
    ''' </summary>
    Private Sub ClearAllocationInputsForRemovedInvoiceExpenses()
        Dim cleared As Boolean
        If FormType_Number <> 2 AndAlso FormType_Number <> 4 Then Exit Sub
        If Not InvoiceExpenseSnapshotReady OrElse Not InvoiceExpenseCanEdit() OrElse
            _expenseEntry.HasExpenseRows OrElse _expenseLegacySourceCount <> 0 Then
            Exit Sub
        End If

        Dim table = InvoiceMovementTable()
        ' Without these columns the grid never carried allocation data, so there is nothing to
        ' clear.
        If table Is Nothing OrElse Not table.Columns.Contains("ManualExpenseAllocation") OrElse
           Not table.Columns.Contains("FatoraID") OrElse
           Not table.Columns.Contains("DocumentType") Then
            Exit Sub
        End If

        For Each row As DataRow In table.Rows
            If row.RowState <> DataRowState.Deleted AndAlso
                Not row.IsNull("IDNumber") AndAlso
                Not row.IsNull("FatoraID") AndAlso
                Not row.IsNull("DocumentType") AndAlso
                Convert.ToInt64(row("FatoraID")) = _expenseInvoice AndAlso
                Convert.ToInt64(row("DocumentType")) = _expenseDocumentType Then
                Dim lineId = Convert.ToInt64(row("IDNumber"))
                ' Both stored percent columns are read, and a missing column or a null counts as
                ' zero, so any nonzero saved value makes the row a candidate for clearing.
                Dim savedPercent6 = If(table.Columns.Contains("CostAllocationPercent6") AndAlso Not row.IsNull("CostAllocationPercent6"),
                    Convert.ToDecimal(row("CostAllocationPercent6")), 0D)
                Dim savedPercent4 = If(table.Columns.Contains("CostAllocationPercent") AndAlso Not row.IsNull("CostAllocationPercent"),
                    Convert.ToDecimal(row("CostAllocationPercent")), 0D)
                ' A manual entry counts only when it holds a value, so an entry already set to
                ' Nothing by an earlier pass does not count again.
                Dim hasManualInput = _expenseManualAmounts.ContainsKey(lineId) AndAlso
                    _expenseManualAmounts(lineId).HasValue
                ' Despite its name this holds the pending percent value itself, and only a nonzero
                ' value counts as input.
                Dim hasPercentInput = If(_expensePercentages.ContainsKey(lineId),
                    _expensePercentages(lineId), 0D)
                ' A row is changed only when some input exists, so `cleared` becomes True only on
                ' a real change and the form is not marked dirty for nothing.
                If Not row.IsNull("ManualExpenseAllocation") OrElse hasManualInput OrElse
                    savedPercent6 <> 0D OrElse savedPercent4 <> 0D OrElse hasPercentInput <> 0D Then
                    ' The column is created before writing, because assigning to a column a
                    ' DataRow does not have throws.
                    If Not table.Columns.Contains("CostAllocationPercent6") Then
                        table.Columns.Add("CostAllocationPercent6", GetType(Decimal))
                    End If
                    row("ManualExpenseAllocation") = DBNull.Value
                    row("CostAllocationPercent6") = 0D
                    If table.Columns.Contains("CostAllocationPercent") Then
                        row("CostAllocationPercent") = 0D
                    End If
                    ' Keys are kept and set to empty values rather than removed, so the next
                    ' refresh writes DBNull and 0 back into these rows instead of leaving old
                    ' values.
                    _expenseManualAmounts(lineId) = Nothing
                    _expensePercentages(lineId) = 0D
                    cleared = True
                End If
            End If
        Next

        ' Both flags are set so that the expense save path and the form-wide dirty check each see
        ' the change.
        If cleared Then
            _expenseDirty = True
            is_Dirty = True
        End If
    End Sub

    ''' <summary>
    ''' Ignored while `_expenseUpdating` is set or before the expense page exists. Otherwise it runs
    ''' the general change handler and then reapplies the UI state for the new mode.
    ''' </summary>
    Private Sub ExpenseAllocationModeChanged(sender As Object, e As EventArgs)
        If _expenseUpdating OrElse _expensePage Is Nothing Then Return
        InvoiceExpenseChanged(sender, e)
        ApplyInvoiceExpenseUiState()
    End Sub

    ''' <summary>
    ''' The grid may be bound to a DataTable or to a DataView. Either way the underlying table is
    ''' returned, or Nothing when the source is neither.
    ''' </summary>
    Private Function InvoiceMovementTable() As DataTable
        Return If(TryCast(GridControl1.DataSource, DataTable),
            TryCast(GridControl1.DataSource, DataView)?.Table)
    End Function

    ''' <summary>
    ''' Recomputes the expense total and, for purchase form types, the per-line allocation preview.
    ''' It does nothing while the expense read is pending or has failed, so stale figures are never
    ''' shown.
    ''' </summary>
    Private Sub RefreshExpenseTotalsAndAllocation()
        If _expenseEntry Is Nothing OrElse IsDisposed OrElse Disposing OrElse
            _expenseReadPending OrElse _expenseReadFailed Then
            Exit Sub
        End If

        Dim currentLineExpenses As Decimal
        Try
            ' `CommitLines` can throw on bad entries. The message goes to both the status and the
            ' preview error, and the method stops before the total field is touched.
            currentLineExpenses = VelratoInvoiceExpenseService.SumExpenseLines(_expenseEntry.CommitLines())
        Catch ex As Exception
            _expenseStatus.Text = VelratoFailureDiagnostics.CustomerFailureMessage(
                ex, "FrmFatora.RefreshExpenseTotalsAndAllocation", ex.Message)
            SetInvoiceExpensePreviewError(ex.Message)
            Exit Sub
        End Try
        SetInvoiceExpensePreviewError("")
        ' The total adds the legacy total to the current lines. For example, lines summing to 150
        ' plus a legacy total of 50 show as 200.000, with three decimals.
        Dim totalExpenses = currentLineExpenses + _expenseLegacyTotal
        ' The write happens inside a programmatic-update scope, which the Using block closes even
        ' if the write fails.
        Using BeginProgrammaticUpdate(False)
            FatoraTotalMasrof.Text = totalExpenses.ToString("n3")
        End Using

        ' The status is chosen in this order: an unsaved invoice (ID ≤ 0) first. Next comes
        ' read-only when DocumentWait is not 1, unless this is form type 14 and eligible for
        ' approved edit. Then DocumentWait 0 gets its own message. Any other case, such as
        ' DocumentWait 1 on a saved invoice, gets the last message.
        _expenseStatus.Text = If(OBJ.ToDec(FatoraID.Text) <= 0,
            "احفظ بيانات الفاتورة أولاً.",
            If(OBJ.ToDec(DocumentWait.Text) <> 1 AndAlso
                Not CBool(FormType_Number = 14 AndAlso ManufacturingApprovedEditEligible()),
                "المصاريف للقراءة؛ أعد الفاتورة إلى الانتظار لتعديل البنود.",
                If(OBJ.ToDec(DocumentWait.Text) = 0,
                    "تعديلات المصاريف على المذكرة المعتمدة تُحفظ مع إعادة اعتمادها في معاملة واحدة.",
                    "السطور ذات القيمة صفر لا تُنشئ حركة مالية.")))

        ' Form type 14 shows the batch cost preview instead and returns before the grid table is
        ' touched.
        If FormType_Number = 14 Then
            RefreshManufacturingBatchCostPreview()
            Return
        End If
        If FormType_Number <> 2 AndAlso FormType_Number <> 4 Then Exit Sub

        Dim table = InvoiceMovementTable()
        ' An unbound or empty grid has nothing to allocate, so the status set above stays as it
        ' is.
        If table Is Nothing OrElse table.Rows.Count = 0 Then Exit Sub

        Try
            ' Input columns are added on demand so that pending inputs can be written into the
            ' table before the preview reads it.
            If Not table.Columns.Contains("CostAllocationPercent6") Then
                table.Columns.Add("CostAllocationPercent6", GetType(Decimal))
            End If
            If Not table.Columns.Contains("ManualExpenseAllocation") Then
                table.Columns.Add("ManualExpenseAllocation", GetType(Decimal))
            End If
            For Each row As DataRow In table.Rows
                If row.RowState = DataRowState.Deleted Then Continue For
                ' `IDNumber` is the key into the pending dictionaries and must not be null here.
                Dim lineId = CLng(row("IDNumber"))
                ' A pending manual entry overrides the row. An entry holding Nothing writes
                ' DBNull, which removes the stored manual amount.
                If _expenseManualAmounts.ContainsKey(lineId) Then
                    row("ManualExpenseAllocation") =
                        If(_expenseManualAmounts(lineId).HasValue,
                        CType(_expenseManualAmounts(lineId), Object), DBNull.Value)
                End If
                ' A pending percentage wins. Otherwise an empty percent is seeded from the stored
                ' CostAllocationPercent, or from 0 when that is missing.
                If _expensePercentages.ContainsKey(lineId) Then
                    row("CostAllocationPercent6") = _expensePercentages(lineId)
                ElseIf row.IsNull("CostAllocationPercent6") Then
                    ' عند عدم وجود تقدير محفوظ، يظهر التوزيع التشغيلي الرسمي أولاً.
                    row("CostAllocationPercent6") = If(table.Columns.Contains("CostAllocationPercent") AndAlso
                        Not row.IsNull("CostAllocationPercent"),
                        Convert.ToDecimal(row("CostAllocationPercent")), 0D)
                End If
            Next
            ' The preview works from the table, the invoice total, the exchange rate, the summed
            ' expenses and the draft mode. The final False is the same flag the validator passes
            ' as `requireComplete`, so incomplete inputs are tolerated here.
            Dim previewTable = VelratoInvoiceExpenseService.PreviewPurchaseAllocation(
                table,
                OBJ.ToDec(FatoraTotal.Text),
                OBJ.ToDec(CurrSarf.Text),
                totalExpenses,
                InvoiceExpenseDraftAllocationMode,
                False)
            ' The result columns are made sure to exist before preview values are copied into
            ' them.
            For Each columnName As String In {"CostAllocationPercent6", "CostBeforeExpenses6", "ExpenseAllocated3", "CostAfterExpenses6"}
                If Not table.Columns.Contains(columnName) Then
                    table.Columns.Add(columnName, GetType(Decimal))
                End If
            Next
            For Each row As DataRow In table.Rows
                If row.RowState = DataRowState.Deleted Then Continue For
                Dim lineId = Convert.ToInt64(row("IDNumber"))
                ' Preview rows are matched by IDNumber. A line missing from the preview keeps its
                ' previous values.
                Dim preview = previewTable.Select("IDNumber=" & lineId).FirstOrDefault
                If preview IsNot Nothing Then
                    row("CostBeforeExpenses6") = preview("CostBeforeExpenses6")
                    row("ExpenseAllocated3") = preview("ExpenseAllocated3")
                    row("CostAfterExpenses6") = preview("ItemCost6")
                    row("CostAllocationPercent6") = preview("CostAllocationPercent6")
                    ' Only lines that already have a pending percentage take the preview's value
                    ' back into the dictionary, so the next refresh starts from it. No new keys
                    ' are added here.
                    If _expensePercentages.ContainsKey(lineId) Then
                        _expensePercentages(lineId) = Convert.ToDecimal(preview("CostAllocationPercent6"))
                    End If
                End If
            Next
            ' The grid is refreshed because values were written straight into the underlying
            ' table.
            GridView1.RefreshData()
            ' The total sums the percents of rows that are not deleted and not null, and it is
            ' shown only when mode index 2 is selected. For example, rows at 40, 35 and 25 give
            ' "100".
            Dim totalPercent = table.Rows.Cast(Of DataRow).
                Where(Function(row) row.RowState <> DataRowState.Deleted AndAlso
                    Not row.IsNull("CostAllocationPercent6")).
                Sum(Function(row) Convert.ToDecimal(row("CostAllocationPercent6")))
            If _expenseMode.SelectedIndex = 2 Then
                _expenseStatus.Text &= "  مجموع نسب جميع البنود: " & totalPercent.ToString("0.######") & "%"
            End If
        Catch ex As Exception
            ' A preview failure replaces the status text, but the total expense field written
            ' earlier keeps its new value.
            _expenseStatus.Text =
                VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmFatora.RefreshExpenseTotalsAndAllocation", "معاينة التوزيع: " & ex.Message)
            SetInvoiceExpensePreviewError(_expenseStatus.Text)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the expense UI does not apply. For a saved invoice it blocks while the
    ''' read is pending or failed, or when the loaded expense state belongs to another invoice,
    ''' sheet type or connection than the one the form shows.
    ''' </summary>
    Friend Function ValidateInvoiceExpenseInputs(
        Optional requireComplete As Boolean = False) As Boolean
        If Not InvoiceExpenseUiApplies() Then Return True
        If _expenseReadPending OrElse _expenseReadFailed OrElse
            (OBJ.ToDec(FatoraID.Text) > 0 AndAlso
            (_expenseInvoice <> OBJ.ToDec(FatoraID.Text) OrElse
             _expenseDocumentType <> DocumentType_Sheet OrElse
             Not String.Equals(_expenseConnection, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal))) Then
            XtraMessageBox.Show(Me,
                If(_expenseReadFailed, _expenseStatus.Text,
                "انتظر اكتمال قراءة المصروفات أو أعد تحديثها."),
                "مصاريف الفاتورة",
                MessageBoxButtons.OK,
                MessageBoxIcon.Warning)
            Return False
        End If
        Try
            ' A negative amount is rejected. A positive amount needs an account, a currency and a
            ' rate. Zero-value lines pass without them.
            Dim draftLines = InvoiceExpenseDraftLines.ToList()
            For Each item In draftLines
                If item.CurrCredit < 0D Then
                    Throw New InvalidOperationException("قيمة المصروف لا تكون سالبة.")
                End If
                If item.CurrCredit > 0D AndAlso
                    (item.TreeID <= 0 OrElse item.CurrID <= 0 OrElse item.CurrSarf <= 0D) Then
                    Throw New InvalidOperationException(
                        "أكمل الحساب والعملة وسعر الصرف لكل سطر له قيمة.")
                End If
            Next
            Dim table = InvoiceMovementTable()
            ' Running the preview with `requireComplete` turns allocation problems into
            ' exceptions. These are caught below, shown as a warning, and make the method return
            ' False.
            If (FormType_Number = 2 OrElse FormType_Number = 4) AndAlso table IsNot Nothing Then
                VelratoInvoiceExpenseService.PreviewPurchaseAllocation(
                    table,
                    OBJ.ToDec(FatoraTotal.Text),
                    OBJ.ToDec(CurrSarf.Text),
                    VelratoInvoiceExpenseService.SumExpenseLines(draftLines) _
                    + _expenseLegacyTotal,
                    InvoiceExpenseDraftAllocationMode,
                    requireComplete)
            End If
            Return True
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                ex,
                "FrmFatora.ValidateInvoiceExpenseInputs",
                Me,
                ex.Message,
                MessageBoxIcon.Warning,
                "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Saves only when editing is allowed and something changed. A failed validation becomes an
    ''' exception so the caller aborts its own save.
    ''' </summary>
    Friend Sub SaveInvoiceExpenseDraft()
        If Not InvoiceExpenseCanEdit() OrElse Not _expenseDirty Then Exit Sub
        If Not ValidateInvoiceExpenseInputs(False) Then Throw New InvalidOperationException("تعذر حفظ بنود المصاريف.")
        Dim draftLines = InvoiceExpenseDraftLines.ToList()
        Dim sourceConnection = _expenseConnection
        Dim sourceInvoice = _expenseInvoice
        Dim sourceDocumentType = _expenseDocumentType
        Dim sourceFormType = _expenseFormType
        ' The snapshot read for the loaded expense invoice is the baseline that the transaction
        ' compares against.
        Dim sourceSnapshot = GetInvoiceDocumentSnapshot(_expenseConnection, _expenseInvoice, _expenseDocumentType)
        Dim committedSnapshot = SaveExpenseDraftTransaction(
            sourceConnection,
            sourceInvoice,
            sourceDocumentType,
            sourceFormType,
            sourceSnapshot,
            draftLines,
            InvoiceExpenseDraftAllocationMode,
            _expenseExpected,
            GetInvoiceAllocationInputs())
        ' After the commit the stored snapshot is replaced, so the next save compares against the
        ' committed state. The pending inputs are then cleared and the UI is refreshed.
        UpdateInvoiceDocumentSnapshot(committedSnapshot, _expenseConnection, _expenseInvoice, _expenseDocumentType)
        NotifyInvoiceExpenseSaved()
    End Sub

    ''' <summary>
    ''' Runs before leaving the document. It returns False to stop navigation, after first asking
    ''' about discarding the line order and returning True at once when there is nothing pending.
    ''' </summary>
    Friend Function PersistPendingInvoiceExpensesBeforeNavigation() As Boolean
        If Not ConfirmInvoiceLineOrderDiscard() Then Return False
        If Not _expenseDirty Then Return True
        Try
            ' Saving needs a saved invoice, a document type and a connection, all taken from the
            ' loaded expense state rather than from the form fields.
            If _expenseInvoice <= 0 OrElse _expenseDocumentType <= 0 OrElse
                String.IsNullOrWhiteSpace(_expenseConnection) Then
                Throw New InvalidOperationException("لم تحفظ بيانات الفاتورة المرتبطة بالمصاريف.")
            End If
            If _expenseReadPending OrElse _expenseReadFailed Then
                Throw New InvalidOperationException("انتظر اكتمال قراءة المصروفات قبل الانتقال.")
            End If
            ' Permission is checked against the form type of the loaded expense invoice.
            If Not SilaPermissionEvaluator.CanExecuteDocument(
                _expenseFormType, "Edit", True) Then
                Throw New UnauthorizedAccessException(
                    "ليس لديك صلاحية تعديل مصروفات هذه الفاتورة.")
            End If
            Dim currentLines = _expenseEntry.CommitLines()
            Dim currentAllocations As IDictionary(Of Long, VelratoInvoiceExpenseAllocationInput)
            ' When the form still shows the same invoice, sheet type and connection, the inputs
            ' are read from the grid. Otherwise the grid may hold another document, so the inputs
            ' are built from the pending percentage dictionary, with manual amounts attached by
            ' key.
            If _expenseInvoice = OBJ.ToDec(FatoraID.Text) AndAlso
                _expenseDocumentType = DocumentType_Sheet AndAlso
                String.Equals(_expenseConnection, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) Then
                currentAllocations = GetInvoiceAllocationInputs()
            Else
                currentAllocations = _expensePercentages.
                    ToDictionary(Function(pair) pair.Key,
                        Function(pair) New VelratoInvoiceExpenseAllocationInput With {
                            .Percent = pair.Value,
                            .ManualAmount = If(_expenseManualAmounts.ContainsKey(pair.Key),
                                _expenseManualAmounts(pair.Key), CType(Nothing, Decimal?))})
            End If
            Dim committedLines As List(Of VelratoInvoiceExpenseLine) = Nothing
            ' `committedLines` receives the reloaded lines through the ByRef parameter.
            Dim committedSnapshot = SaveExpenseDraftTransaction(
                _expenseConnection,
                _expenseInvoice,
                _expenseDocumentType,
                _expenseFormType,
            GetInvoiceDocumentSnapshot(
                _expenseConnection, _expenseInvoice, _expenseDocumentType),
                currentLines,
                InvoiceExpenseDraftAllocationMode,
                _expenseExpected,
                currentAllocations,
                committedLines)
            UpdateInvoiceDocumentSnapshot(committedSnapshot, _expenseConnection, _expenseInvoice, _expenseDocumentType)
            ' The expected baseline becomes clones of the committed lines and the entry is rebound
            ' to them, so the next save compares against what was actually stored.
            _expenseExpected = committedLines.
                Select(Function(line) SilaInvoiceExpenseGridUi.CloneLine(line)).ToList()
            _expenseEntry.BindLines(committedLines)
            _expenseDirty = False
            _expensePercentages.Clear()
            _expenseManualAmounts.Clear()
            Return True
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر حفظ المصاريف قبل الانتقال.",
                ex,
                "FrmFatora.PersistPendingInvoiceExpensesBeforeNavigation",
                Me,
                "تعذر حفظ المصاريف قبل الانتقال: " & ex.Message,
                MessageBoxIcon.Warning,
                "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Works only on its arguments. An empty snapshot means the read never finished, so it is
    ''' refused. Inside a serializable transaction the snapshot is captured again and compared
    ''' ordinally. A mismatch throws, and leaving the Using block without `Commit` discards the
    ''' transaction.
    ''' </summary>
    Private Shared Function SaveExpenseDraftTransaction(
        connection As String,
        invoice As Long,
        sheet As Long,
        formType As Integer,
        expectedSnapshot As String,
        lines As IEnumerable(Of VelratoInvoiceExpenseLine),
        mode As SilaInvoiceExpenseAllocationMode,
        expected As IEnumerable(Of VelratoInvoiceExpenseLine),
        inputs As IDictionary(Of Long, VelratoInvoiceExpenseAllocationInput),
        Optional ByRef committedLines As List(Of VelratoInvoiceExpenseLine) = Nothing) As String
        If String.IsNullOrWhiteSpace(expectedSnapshot) Then
            Throw New DBConcurrencyException(
                "انتظر اكتمال قراءة المستند أو أعد تحميله قبل حفظ المصاريف.")
        End If
        Dim committedSnapshot As String
        Dim reloadedLines As List(Of VelratoInvoiceExpenseLine)
        Using connectionHandle = New SqlClient.SqlConnection(connection)
            connectionHandle.Open()
            Using tx = connectionHandle.BeginTransaction(IsolationLevel.Serializable)
                If Not String.Equals(
                    expectedSnapshot,
                    SilaInvoiceDocumentPostingService.CaptureSnapshot(connectionHandle, tx, invoice, sheet, formType, True),
                    StringComparison.Ordinal) Then
                    Throw New DBConcurrencyException(
                        "تغيرت بيانات المستند أو خاماته أو مصاريفه في جلسة أخرى؛ أعد تحميل المستند قبل حفظ المصاريف.")
                End If
                ' Form type 14 enters a batch writer scope, and other types get Nothing, which a
                ' Using block accepts. Allocation inputs are stored only for types other than 14.
                Using scope = If(formType = 14, SilaManufacturingBatchService.EnterBatchWriter(connectionHandle, tx), Nothing)
                    VelratoInvoiceExpenseService.SaveLines(
                        connectionHandle, tx, invoice, sheet, lines, mode, expected)
                    If formType <> 14 Then
                        VelratoInvoiceExpenseService.SaveAllocationInputs(
                            connectionHandle, tx, invoice, sheet, inputs)
                    End If
                    ' The lines are reloaded and the snapshot is captured again inside the same
                    ' transaction, so the returned values match exactly what is committed.
                    reloadedLines = VelratoInvoiceExpenseService.LoadLines(
                        connectionHandle, tx, invoice, sheet)
                    committedSnapshot = SilaInvoiceDocumentPostingService.CaptureSnapshot(
                        connectionHandle, tx, invoice, sheet, formType, True)
                End Using
                tx.Commit()
            End Using
        End Using
        ' The caller's list is assigned only after `Commit`, so a failure leaves it unchanged.
        committedLines = reloadedLines
        ' History is written after the commit, so a logging failure cannot roll back the save.
        TryLogInvoiceExpenseSaved(connection, invoice, sheet)
        Return committedSnapshot
    End Function

    ''' <summary>
    ''' When the connection is the form's current one, history is written directly. Otherwise an
    ''' entry is captured and published on a background task that is not awaited. Any exception is
    ''' swallowed so logging never fails a save.
    ''' </summary>
    Private Shared Sub TryLogInvoiceExpenseSaved(connection As String, invoice As Long, sheet As Long)
        Try
            If OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing AndAlso
                String.Equals(connection, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) Then
                SetUserHistory(sheet, invoice, "تعديل مصاريف الفاتورة",
                    "حفظ بنود المصاريف وطريقة تحميلها على المخزون")
            Else
                Dim history = CaptureUserHistoryEntry(
                    sheet, invoice, "تعديل مصاريف الفاتورة",
                    "حفظ بنود المصاريف وطريقة تحميلها على المخزون")
                Task.Run(Sub() SilaStockMutationSql.PublishHistory(connection, history))
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Pending inputs are cleared before the refresh, because the refresh writes the dictionaries
    ''' into the grid and would otherwise reapply them.
    ''' </summary>
    Friend Sub NotifyInvoiceExpenseSaved()
        AcceptInvoiceExpenseCommitState()
        RefreshInvoiceExpenseUi()
    End Sub

    Private Sub AcceptInvoiceExpenseCommitState()
        _expenseDirty = False
        _expensePercentages.Clear()
        _expenseManualAmounts.Clear()
    End Sub

    ''' <summary>
    ''' After a delete, the expense view and the batch UI are reset together.
    ''' </summary>
    Private Sub DiscardPendingInvoiceExpenseEditsAfterDelete()
        ResetInvoiceExpenseView()
        ResetManufacturingBatchUi()
    End Sub

    ''' <summary>
    ''' Applies only to form type 14 on a saved invoice whose DocumentWait is 1.
    ''' </summary>
    Friend Sub CopyManufacturingExpenseTemplateDefaults(productId As Long)
        If FormType_Number <> 14 OrElse Not InvoiceExpenseUiApplies() OrElse
            OBJ.ToDec(FatoraID.Text) <= 0 OrElse OBJ.ToDec(DocumentWait.Text) <> 1 Then Exit Sub

        ' تنسخ مصاريف القالب الافتراضية فقط عند إضافة الصنف إلى مذكرة مسودة غير مصفوفة.
        VelratoInvoiceExpenseService.CopyTemplateDefaults(
            OBJ.SQLconn.ConnectionString, CLng(OBJ.ToDec(FatoraID.Text)),
            CLng(DocumentType_Sheet), productId)
        ' The refresh picks up the copied template lines.
        RefreshInvoiceExpenseUi()
    End Sub

    ''' <summary>
    ''' The expense UI is initialized before its page is selected, and its contents are refreshed
    ''' afterwards.
    ''' </summary>
    Private Sub OpenInvoiceExpensesTab(sender As Object, e As EventArgs)
        If Not InvoiceExpenseUiApplies() Then Return
        InitializeInvoiceExpenseUi()
        XtraTabControl1.SelectedTabPage = _expensePage
        RefreshInvoiceExpenseUi()
    End Sub

End Class
