' Lets the user count physical quantities directly in the memo grid and saves each count in the
' background. Editing is limited to the G_PhysicalKmia column. Entered text is checked and
' rounded, and each committed change becomes a partial SaveRequest. EnqueueSave keeps one pending
' partial request per row key, marks that key as waiting and restarts SaveTimer, so quick entries
' are grouped before StartSaveQueue runs. ExecuteSaveChunk does the server work without touching
' form state, and ApplySaveOutcome then merges the reloaded rows and sets per-key states. The
' form-level dictionaries _requested, _saveStates, _saveErrors, _saveWarnings and _rowIndex are
' all keyed by RowKey and must stay consistent with each other.
Imports System.ComponentModel
Imports System.Globalization
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting

Partial Public Class FrmItemJardMemo
    Inherits XtraForm

    ''' <summary>
    ''' Editing opens only on the quantity column, and only while counts are editable and no load or
    ''' busy operation is running. Any other attempt is cancelled and may show the approved-memo
    ''' hint. A row is also refused when there is no focused row, or when its table has a
    ''' SheetItemAllowed column set to zero; tables without that column allow editing.
    ''' </summary>
    Private Sub GridView1_ShowingEditor(sender As Object, e As CancelEventArgs) _
        Handles GridView1.ShowingEditor
        If GridView1.FocusedColumn IsNot G_PhysicalKmia OrElse Not _canEditCounts OrElse _busy OrElse _loadingRows Then
            e.Cancel = True
            ShowApprovedMemoEditHint()
            Exit Sub
        End If
        Dim row As DataRow = GridView1.GetFocusedDataRow()
        If row Is Nothing OrElse row.Table.Columns.Contains("SheetItemAllowed") AndAlso Dec(row, "SheetItemAllowed") = 0D Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' The hint appears only for a saved session (non-zero id) that is not deleted and whose status
    ''' is Approved in any letter case. All other refusals are cancelled without a message.
    ''' </summary>
    Private Sub ShowApprovedMemoEditHint()
        If OBJ.ToDec(SessionID.Text, Nothing) <> 0 AndAlso Not CurrentSessionDeleted AndAlso
           String.Equals(CurrentSessionStatus, "Approved", StringComparison.OrdinalIgnoreCase) Then
            SetStatus("المذكرة معتمدة؛ علّقها بزر «تعليق» قبل تعديلها.")
        End If
    End Sub

    Private Sub AttachApprovedMemoEditHints(sender As Object, e As EventArgs) _
        Handles MyBase.Load
        ' Registered at form load so that grid edit attempts watched by that helper show the same
        ' hint as a refused editor.
        VelratoDocumentEditState.WatchGridAttempts(GridControl1, AddressOf ShowApprovedMemoEditHint)
    End Sub

    Private Sub GridView1_ShownEditor(sender As Object, e As EventArgs) _
        Handles GridView1.ShownEditor
        ' Cleared on every new editor so a blank-entry flag left by an earlier cell cannot
        ' suppress this cell's change.
        _blankEditorText = False
        Dim editor As TextEdit = TryCast(GridView1.ActiveEditor, TextEdit)
        Dim row As DataRow = GridView1.GetFocusedDataRow()
        If editor IsNot Nothing AndAlso row IsNot Nothing Then
            ' A row that is not yet counted (JardDone is not 1) and has no pending request opens
            ' with an empty editor, so typing enters a fresh count. Counted rows keep their value,
            ' selected so it can be overwritten.
            If Dec(row, "JardDone") <> 1D AndAlso Not _requested.ContainsKey(RowKey(row)) Then
                editor.EditValue = Nothing
            End If
            editor.SelectAll()
        End If
    End Sub

    Private Sub GridView1_ValidatingEditor(sender As Object, e As BaseContainerValidateEditorEventArgs) _
        Handles GridView1.ValidatingEditor
        If GridView1.FocusedColumn Is G_PhysicalKmia Then
            Dim entered As String = Convert.ToString(e.Value).Trim()
            Dim quantity As Decimal
            ' A blank entry puts the row's current PhysicalKmia back (0 when there is no row) and
            ' sets _blankEditorText so that CellValueChanged skips queuing. Clearing a cell
            ' therefore never records a zero count.
            If entered = "" Then
                Dim row As DataRow = GridView1.GetFocusedDataRow()
                _blankEditorText = True
                e.Value = If(row Is Nothing, CObj(0D), row("PhysicalKmia"))
                Exit Sub
            End If
            _blankEditorText = False
            ' The text goes through CalcQema and then OBJ.ToDec before the sign check. Only
            ' negative results are rejected.
            quantity = CDec(OBJ.ToDec(CalcQema(entered), Nothing))
            If quantity < 0D Then
                e.Valid = False
                e.ErrorText = "الكمية لا تكون سالبة."
                Exit Sub
            End If
            ' Kept to three decimals, matching the "0.###" status format; for example 2.34567 is
            ' stored as 2.346.
            e.Value = Math.Round(quantity, 3)
        End If
    End Sub

    Private Sub GridView1_InvalidValueException(sender As Object, e As InvalidValueExceptionEventArgs) _
        Handles GridView1.InvalidValueException
        ' Shows the validation message in a dialog with the memo caption instead of raising the
        ' exception.
        e.ExceptionMode = ExceptionMode.DisplayError
        e.WindowCaption = "مذكرة الجرد"
    End Sub

    Private Sub GridView1_CellValueChanged(sender As Object, e As CellValueChangedEventArgs) _
        Handles GridView1.CellValueChanged
        ' Only data rows of the quantity column are handled; negative handles are not data rows.
        If e.Column Is G_PhysicalKmia AndAlso e.RowHandle >= 0 Then
            ' The blank-entry flag is consumed once here, so the restored value is not saved again
            ' as a new count.
            If _blankEditorText Then
                _blankEditorText = False
                Exit Sub
            End If
            Dim row As DataRow = GridView1.GetDataRow(e.RowHandle)
            If row IsNot Nothing Then
                QueueGridCount(row, CDec(OBJ.ToDec(e.Value, Nothing)))
            End If
        End If
    End Sub

    Private Sub QueueGridCount(row As DataRow, quantity As Decimal)
        ' Permission, sheet-item and session checks run on every change. If any of them fails, the
        ' row's uncommitted edit is rejected so the grid shows the last accepted value again.
        If Not SilaPermissionEvaluator.CanExecuteResource("inventory.countmemo", "Create", True) Then
            XtraMessageBox.Show("عذرًا... ليست لديك صلاحية إنشاء مذكرة جرد.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            RestoreRowValue(row)
            Exit Sub
        End If
        If Not CanUseSheetItems(True) OrElse Not EnsureSession() Then
            RestoreRowValue(row)
            Exit Sub
        End If
        ' A partial request carries only the row data. UnitFactor falls back to 1 when UnitKmia is
        ' zero or negative, so UnitKmia 12 gives 12 and UnitKmia 0 gives 1.
        Dim request As New SaveRequest With {
            .Key = RowKey(row),
            .FullSave = False,
            .ItemID = Convert.ToInt64(Dec(row, "ItemID")),
            .UnitID = Convert.ToInt64(Dec(row, "UnitID")),
            .UnitName = Convert.ToString(row("UnitName")),
            .UnitFactor = If(Dec(row, "UnitKmia") > 0D, Dec(row, "UnitKmia"), 1D),
            .Quantity = quantity,
            .SlahiaText = SlahiaTextOf(row),
            .DisplayName = Convert.ToString(row("ItemName")).Trim()
        }
        EnqueueSave(request)
    End Sub

    Private Sub RestoreRowValue(row As DataRow)
        Try
            ' RejectChanges returns the row to its last accepted values. A failure here is
            ' ignored, so the refusal path still exits normally.
            row.RejectChanges()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub EnqueueSave(request As SaveRequest)
        ' Partial requests replace any queued request with the same key, so only the latest
        ' quantity is sent. A full save is appended without removing anything, so earlier entries
        ' for its key remain queued.
        If Not request.FullSave Then
            _saveQueue.RemoveAll(Function(queued) queued.Key = request.Key)
        End If
        _saveQueue.Add(request)
        _requested(request.Key) = request
        _saveStates(request.Key) = StateWaiting
        _saveErrors.Remove(request.Key)
        _saveWarnings.Remove(request.Key)
        _stickyKeys.Add(request.Key)
        Dim row As DataRow = Nothing
        If _rowIndex.TryGetValue(request.Key, row) Then
            row.ClearErrors()
            ' The row shows the queued quantity at once. AcceptChanges makes that value the new
            ' baseline, so a later RestoreRowValue returns to it and not to the value before the
            ' edit.
            If CDec(OBJ.ToDec(row("PhysicalKmia"), Nothing)) <> request.Quantity Then
                row("PhysicalKmia") = request.Quantity
            End If
            row.AcceptChanges()
        End If
        SaveStatus.ReportEdited()
        GridView1.LayoutChanged()
        If request.Reveal Then
            RevealCountedRow(request.Key)
        End If
        ' Each partial edit restarts the timer, so a run of quick entries is saved together after
        ' the last one. A full save bypasses the delay and starts the queue immediately.
        SaveTimer.Stop()
        If request.FullSave Then
            StartSaveQueue()
            Exit Sub
        End If
        SaveTimer.Start()
    End Sub

    Private Sub RevealCountedRow(key As String)
        Dim row As DataRow = Nothing
        ' Nothing moves while an editor is open. A row without a visible handle, such as one
        ' outside the current filter, is remembered in _revealAfterSave, and ApplySaveOutcome
        ' retries it later.
        If _rows IsNot Nothing AndAlso Not GridView1.IsEditing AndAlso _rowIndex.TryGetValue(key, row) Then
            Dim handle As Integer = GridView1.GetRowHandle(_rows.Rows.IndexOf(row))
            If handle = GridControl.InvalidRowHandle OrElse handle < 0 Then
                _revealAfterSave.Add(key)
                Exit Sub
            End If
            _revealAfterSave.Remove(key)
            GridView1.FocusedRowHandle = handle
            GridView1.MakeRowVisible(handle)
        End If
    End Sub

    Private Sub SaveTimer_Tick(sender As Object, e As EventArgs) _
        Handles SaveTimer.Tick
        ' Stopping first makes the timer fire once per pause in typing instead of repeatedly while
        ' the queue runs.
        SaveTimer.Stop()
        StartSaveQueue()
    End Sub

    ''' <summary>
    ''' Shared and free of form state; everything it finds is returned in the SaveOutcome. For a
    ''' full-save chunk only chunk(0) is sent. A partial chunk is sent as one batch.
    ''' </summary>
    Private Shared Function ExecuteSaveChunk(sessionNo As Long, chunk As List(Of SaveRequest)) As SaveOutcome
        Dim outcome As New SaveOutcome()
        Dim watch As Stopwatch = Stopwatch.StartNew()
        If chunk(0).FullSave Then
            Dim fullRequest As SaveRequest = chunk(0)
            Try
                outcome.Warnings.AddRange(SilaItemJardMemoService.SaveLineWithWarnings(sessionNo, fullRequest.ItemID, fullRequest.UnitID, fullRequest.Quantity, fullRequest.SlahiaText, "Manual", "", fullRequest.ItemName, "", "", fullRequest.ItemAlwasf, fullRequest.ItemCost))
                outcome.Saved.Add(fullRequest.Key)
            Catch ex As Exception
                outcome.Errors(fullRequest.Key) = ShortReason(ex)
            End Try
        Else
            Try
                outcome.Warnings.AddRange(SilaItemJardMemoService.SaveLinesBatchWithWarnings(sessionNo, BuildBatchLines(chunk), "Manual", Nothing).Warnings)
                For Each savedRequest As SaveRequest In chunk
                    outcome.Saved.Add(savedRequest.Key)
                Next
            Catch ex As Exception
                ' When a batch of several lines fails, each line is retried on its own so one bad
                ' line does not fail the rest. For example, with five lines and one bad one, four
                ' keys are saved and one gets an error.
                If chunk.Count = 1 Then
                    outcome.Errors(chunk(0).Key) = ShortReason(ex)
                Else
                    For Each lineRequest As SaveRequest In chunk
                        Try
                            outcome.Warnings.AddRange(SilaItemJardMemoService.SaveLinesBatchWithWarnings(sessionNo, BuildBatchLines(New List(Of SaveRequest) From {lineRequest}), "Manual", Nothing).Warnings)
                            outcome.Saved.Add(lineRequest.Key)
                        Catch lineEx As Exception
                            outcome.Errors(lineRequest.Key) = ShortReason(lineEx)
                        End Try
                    Next
                End If
            End Try
        End If
        ' The measured time covers saving only, not the row reload that follows.
        outcome.SaveMilliseconds = watch.ElapsedMilliseconds
        ' Reloads the chunk's items from the server. A reload failure only sets RefreshFailed, and
        ' keys already in Saved stay saved.
        Try
            outcome.Rows = SilaItemJardMemoService.LoadItemRowsForSession(sessionNo, chunk.Select(Function(request) request.ItemID))
        Catch ex As Exception
            outcome.RefreshFailed = True
        End Try
        Return outcome
    End Function

    Private Shared Function BuildBatchLines(chunk As List(Of SaveRequest)) As List(Of SilaItemJardMemoImportLine)
        Dim lines As New List(Of SilaItemJardMemoImportLine)()
        For index As Integer = 0 To chunk.Count - 1
            Dim request As SaveRequest = chunk(index)
            ' RowNumber is the 1-based position within the chunk, not the grid row.
            lines.Add(New SilaItemJardMemoImportLine With {
                .RowNumber = index + 1,
                .ItemID = request.ItemID,
                .UnitID = request.UnitID,
                .PhysicalQty = request.Quantity,
                .SlahiaDateText = request.SlahiaText,
                .ItemCost = Nothing,
                .Note = ""
            })
        Next
        Return lines
    End Function

    ''' <summary>
    ''' Runs on the form after ExecuteSaveChunk. It merges the fresh rows, sets each key's state,
    ''' error and warning, and then writes a single status line.
    ''' </summary>
    Private Sub ApplySaveOutcome(chunk As List(Of SaveRequest), outcome As SaveOutcome, operation As SilaSaveStatusOperation)
        _lastSaveMilliseconds = outcome.SaveMilliseconds
        If outcome.Rows IsNot Nothing Then
            MergeItemRows(chunk.Select(Function(request) request.ItemID).Distinct().ToList(), outcome.Rows)
        End If
        ' Reveals that were put off are retried only once the queue is empty, so focus does not
        ' jump while more saves are pending.
        If _revealAfterSave.Count > 0 AndAlso _saveQueue.Count = 0 Then
            For Each revealRequest As SaveRequest In chunk
                If _revealAfterSave.Contains(revealRequest.Key) Then
                    RevealCountedRow(revealRequest.Key)
                End If
            Next
        End If
        For Each chunkRequest As SaveRequest In chunk
            ' A key queued again during this save is not marked saved, and it stays in _requested,
            ' so the newer value remains the pending one. An error for the key is still recorded.
            Dim stillQueued As Boolean = _saveQueue.Any(Function(queued) queued.Key = chunkRequest.Key)
            Dim errorText As String = Nothing
            If outcome.Errors.TryGetValue(chunkRequest.Key, errorText) Then
                _saveStates(chunkRequest.Key) = StateFailed
                _saveErrors(chunkRequest.Key) = errorText
                Dim row As DataRow = Nothing
                If _rowIndex.TryGetValue(chunkRequest.Key, row) Then
                    row.SetColumnError("PhysicalKmia", errorText)
                End If
            ElseIf Not stillQueued Then
                _saveStates(chunkRequest.Key) = StateSaved
                _saveErrors.Remove(chunkRequest.Key)
                ' Warnings are matched by ItemID, so two unit rows of the same item can both show
                ' the first warning for that item.
                Dim warning As SilaItemJardMemoSaveWarning = outcome.Warnings.FirstOrDefault(Function(w) w.ItemID = chunkRequest.ItemID)
                If warning IsNot Nothing Then
                    _saveWarnings(chunkRequest.Key) = warning.Text
                Else
                    _saveWarnings.Remove(chunkRequest.Key)
                End If
            End If
            If Not stillQueued Then
                _requested.Remove(chunkRequest.Key)
            End If
        Next
        ' Only when ReportSaved for this operation returns False, and nothing is queued, failed,
        ' being edited or left in a side entry, is a fresh operation reported as saved. All save
        ' states must also be free of failed, waiting and saving.
        If outcome.Saved.Count > 0 AndAlso Not SaveStatus.ReportSaved(operation, "تم الحفظ") AndAlso _saveQueue.Count = 0 AndAlso
           outcome.Errors.Count = 0 AndAlso Not GridView1.IsEditing AndAlso Not HasUnsavedSideEntry() Then
            If Not _saveStates.Values.Any(Function(state) state = StateFailed OrElse state = StateWaiting OrElse state = StateSaving) Then
                SaveStatus.ReportSaved(SaveStatus.BeginOperation(), "تم الحفظ")
            End If
        End If
        ' The status shows the first failed key's reason. Otherwise a single save shows name,
        ' quantity and unit (2.5 shows as "2.5"), and larger chunks show a count. Warnings then
        ' replace this text when there are no errors.
        If outcome.Errors.Count > 0 Then
            Dim failed As SaveRequest = chunk.First(Function(request) outcome.Errors.ContainsKey(request.Key))
            SetStatus("لم يُحفظ: " & failed.DisplayName & " — " & outcome.Errors(failed.Key))
        ElseIf chunk.Count = 1 Then
            Dim savedRequest As SaveRequest = chunk(0)
            SetStatus("تم: " & savedRequest.DisplayName & " × " & savedRequest.Quantity.ToString("0.###", CultureInfo.CurrentCulture) &
                      If(savedRequest.UnitName.Trim() = "", "", " " & savedRequest.UnitName.Trim()))
        Else
            SetStatus("حُفظت " & QuantitiesCountText(chunk.Count) & ".")
        End If
        If outcome.Errors.Count = 0 AndAlso outcome.Warnings.Count > 0 Then
            ' With three warnings, the first warning's text is shown followed by "(+2 ...)".
            SetStatus(outcome.Warnings(0).Text &
                      If(outcome.Warnings.Count > 1, " (+" & (outcome.Warnings.Count - 1).ToString("n0", CultureInfo.CurrentCulture) & " أخرى)", ""))
        End If
        If outcome.RefreshFailed Then
            ' The refresh note is added to whatever status was set above.
            SetStatus(StatusLabel.Text & " (تعذر تحديث السطر؛ اضغط «فتح» لإعادة القراءة)")
        End If
        GridView1.LayoutChanged()
        RefreshCountsAndFooter()
    End Sub

    ''' <summary>
    ''' Fresh rows are keyed by RowKey. Grid rows whose ItemID is among itemIds are updated in place
    ''' when their key returns. Keys that no longer come back are removed, and new keys are added.
    ''' </summary>
    Private Sub MergeItemRows(itemIds As List(Of Long), fresh As DataTable)
        If _rows IsNot Nothing AndAlso fresh IsNot Nothing Then
            Dim focusedRow As DataRow = GridView1.GetFocusedDataRow()
            Dim freshByKey As New Dictionary(Of String, DataRow)(StringComparer.Ordinal)
            Dim removedAny As Boolean
            Dim affected As List(Of KeyValuePair(Of String, DataRow))
            For Each freshRow As DataRow In fresh.Rows
                freshByKey(RowKey(freshRow)) = freshRow
            Next
            Dim ids As New HashSet(Of Long)(itemIds)
            removedAny = False
            affected = _rowIndex.Where(Function(entry) ids.Contains(CLng(Dec(entry.Value, "ItemID")))).ToList()
            For Each pair As KeyValuePair(Of String, DataRow) In affected
                Dim match As DataRow = Nothing
                If freshByKey.TryGetValue(pair.Key, match) Then
                    CopyRowValues(match, pair.Value)
                    freshByKey.Remove(pair.Key)
                Else
                    removedAny = True
                End If
            Next
            ' Structural changes happen only when a key appeared or disappeared, and they are
            ' wrapped in Begin/EndDataUpdate so the view refreshes once.
            If freshByKey.Count > 0 OrElse removedAny Then
                GridView1.BeginDataUpdate()
                Try
                    For Each pair As KeyValuePair(Of String, DataRow) In affected
                        If Not fresh.Rows.Cast(Of DataRow)().Any(Function(r) RowKey(r) = pair.Key) Then
                            _rowIndex.Remove(pair.Key)
                            _rows.Rows.Remove(pair.Value)
                        End If
                    Next
                    For Each pair As KeyValuePair(Of String, DataRow) In freshByKey
                        Dim added As DataRow = _rows.NewRow()
                        CopyRowValues(pair.Value, added)
                        _rows.Rows.Add(added)
                        added.AcceptChanges()
                        _rowIndex(pair.Key) = added
                    Next
                Finally
                    GridView1.EndDataUpdate()
                End Try
            End If
            ' Adding or removing rows can shift handles. Focus is therefore put back on the
            ' previously focused row if it still exists and no editor is open.
            If focusedRow IsNot Nothing AndAlso focusedRow.RowState <> DataRowState.Detached Then
                Dim handle As Integer = GridView1.GetRowHandle(_rows.Rows.IndexOf(focusedRow))
                If handle <> GridControl.InvalidRowHandle AndAlso handle <> GridView1.FocusedRowHandle AndAlso Not GridView1.IsEditing Then
                    GridView1.FocusedRowHandle = handle
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only columns present in both tables are copied. DeriveRow then recomputes values from
    ''' _itemCodes, and AcceptChanges keeps the merged values from counting as user edits.
    ''' </summary>
    Private Sub CopyRowValues(source As DataRow, target As DataRow)
        target.BeginEdit()
        For Each column As DataColumn In source.Table.Columns
            If target.Table.Columns.Contains(column.ColumnName) Then
                target(column.ColumnName) = source(column)
            End If
        Next
        DeriveRow(target, _itemCodes)
        target.EndEdit()
        target.AcceptChanges()
    End Sub

    ' دخول سطر المذكرة: ENTER ينقل الخلية إلى الصنف التالي بعد اختبار القيمة.
    ' الشبكة هنا مسطّحة (صف واحد لكل صنف) لذا فالنقل إلى خلية الكمية في الصنف التالي.
    Private Sub GridControl1_EditorKeyDown(sender As Object, e As KeyEventArgs) _
        Handles GridControl1.EditorKeyDown
        ' Enter inside an open editor and Enter on the grid itself follow the same route.
        HandleGridEnter(e)
    End Sub

    Private Sub GridView1_KeyDown(sender As Object, e As KeyEventArgs) _
        Handles GridView1.KeyDown
        If e.KeyCode = Keys.Enter Then
            HandleGridEnter(e)
        End If
    End Sub

    Private Sub HandleGridEnter(e As KeyEventArgs)
        ' Only a plain Enter is taken over; Enter with any modifier keeps its default behavior.
        If e.KeyCode <> Keys.Enter OrElse e.Modifiers <> Keys.None Then Exit Sub
        If Not _canEditCounts OrElse _busy OrElse _loadingRows Then Exit Sub
        ' The key is swallowed only while counts are editable, so read-only or busy states keep
        ' the grid's normal handling.
        e.Handled = True
        e.SuppressKeyPress = True

        ' المؤشر على عمود غير الكمية: انقل إليها.
        If GridView1.FocusedColumn IsNot G_PhysicalKmia Then
            GridView1.FocusedColumn = G_PhysicalKmia
            GridView1.ShowEditor()
            Exit Sub
        End If

        If GridView1.IsEditing Then
            ' If validation rejects the value, for example a negative quantity, the focus stays on
            ' the same cell.
            If Not GridView1.PostEditor() Then Exit Sub
            GridView1.CloseEditor()
        End If

        ' خلية الكمية في الصنف التالي، وعند النهاية تبقى.
        If GridView1.FocusedRowHandle >= 0 AndAlso _
           GridView1.FocusedRowHandle < GridView1.RowCount - 1 Then GridView1.MoveNext()
        ' On the last row no move happens, so the focus stays there.
        GridView1.FocusedColumn = G_PhysicalKmia
        ' Opening the editor is deferred until after the current key event finishes. The
        ' IsDisposed check covers the form closing before the deferred call runs.
        BeginInvoke(New MethodInvoker(Sub() If Not IsDisposed Then GridView1.ShowEditor()))
    End Sub

    ''' <summary>
    ''' Pending classification edits are flushed before the session fields are cleared. The clearing
    ''' happens inside the BeginLoading scope, and the workspace is reported as new after that scope
    ''' closes.
    ''' </summary>
    Private Sub ResetWorkspace()
        ClassificationEditor.FlushPending()
        Using SaveStatus.BeginLoading()
            SilaDeletedDocumentUi.Apply(Me, False)
            CurrentSessionDeleted = False
            SavedClassification = SilaDocumentClassificationLevel.Normal
            ClassificationEditor.Level = SavedClassification
            DeletedDocumentLable.Visible = False
            SessionID.Text = ""
            _positionNo = 0L
            _positionTotal = 0L
            CurrentSessionStatus = ""
            CurrentFatoraID = 0L
            CurrentDocumentNo = ""
            CurrentQaidID = 0L
            CurrentSessionDateText = ""
            SelectedFatoraID = 0L
            ShiftID.Text = "0"
            ClearItemFields()
        End Using
        SaveStatus.ReportNew()
    End Sub

    ''' <summary>
    ''' Clears the side entry fields and also resets the quick-entry unit factor to 1 and the
    ''' recount choice.
    ''' </summary>
    Private Sub ClearItemFields()
        ItemID.Text = ""
        ItemName.Text = ""
        Txt_Barcode.Text = ""
        UnitID.Text = ""
        UnitName.Text = ""
        UnitKmia.Text = ""
        SlahiaDate.Text = ""
        PhysicalKmia.Text = ""
        ItemMelsavel.Text = ""
        ItemCost.Text = ""
        SelectedItemCategoryID = 0L
        ItemCategory.Text = ""
        ItemAlwasf.Text = ""
        CurrentItemHasSlahia = False
        SlahiaDate.Enabled = False
        SideEntryBaseline = ""
        _quickUnitFactor = 1D
        _quickAddOnePending = False
        ResetRecountChoice()
    End Sub

    Private Sub ResetRecountChoice()
        _recountKey = ""
        _recountAdd = False
        _recountOldQuantity = 0D
        _recountOldFactor = 1D
    End Sub

    ''' <summary>
    ''' A pending request takes precedence because it holds the newest quantity. Without one, the
    ''' grid row counts only when JardDone is 1. Factor falls back to 1 when it is not positive.
    ''' When nothing is found the ByRef outputs are left unchanged.
    ''' </summary>
    Private Function TryGetCountedBefore(key As String, ByRef quantity As Decimal, ByRef factor As Decimal, ByRef unitText As String) As Boolean
        Dim found As Boolean
        Dim request As SaveRequest = Nothing
        If _requested.TryGetValue(key, request) Then
            quantity = request.Quantity
            factor = If(request.UnitFactor > 0D, request.UnitFactor, 1D)
            unitText = If(request.UnitName, "")
            found = True
        Else
            Dim row As DataRow = Nothing
            If _rowIndex.TryGetValue(key, row) AndAlso Dec(row, "JardDone") = 1D Then
                quantity = Dec(row, "PhysicalKmia")
                factor = If(Dec(row, "UnitKmia") > 0D, Dec(row, "UnitKmia"), 1D)
                unitText = Convert.ToString(row("UnitName"))
                found = True
            Else
                found = False
            End If
        End If
        Return found
    End Function

End Class
