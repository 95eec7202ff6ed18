' Handles keyboard shortcuts and the Enter-key flow for the entry grid of FrmQaidMaly. Ctrl+Enter
' fills a row's Currma or Currda from the balance read for its TreeID. The add key with Ctrl
' pushes the AlfarqAlmaly amount into the focused row and commits it, Shift+Enter in the Note cell
' inserts a line break, and plain Enter either moves to the next editable column or commits the
' row. The commit paths share one order of calls: QaidGridNormalizeRow,
' QaidGridRefreshTotalsFromRows, the commit-minimum and save-minimum checks, then
' QaidGridTrySaveRow, followed by focus placed with QaidGridFocusCellDeferred or the pending-focus
' pair. The shared fields QaidGridLastSaveSucceeded and QaidGridLastSavedIDNumber carry the result
' of the last save back to the callers.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns

Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Set by QaidGridApplyAlfarqAlmalyToFocusedRow just before QaidApplyAlfarqAlmalyToEditors
    ''' runs; typed Object so it can hold either the focused amount editor or the Currma or Currda
    ''' editor.
    ''' </summary>
    Private FormActiveControl As Object

    ''' <summary>
    ''' Fills the row's amount from the balance that QaidGridReadTreeMelsavel returns for its
    ''' TreeID, divided by CurrSarf and made positive, and reports the cell to focus through
    ''' focusColumn. Returns False with no amount change for a missing or deleted row, a zero TreeID
    ''' or an unknown mode. Example: a balance of -250 with CurrSarf 2.5 gives an amount of 100,
    ''' which ReverseByBalance places in Currma.
    ''' </summary>
    Private Function QaidGridApplyTreeMelsavelShortcut(ByVal rowHandle As Integer, ByVal row As DataRow,
                                                    ByVal mode As QaidGridShortcutAmountMode,
                                                    ByRef focusColumn As GridColumn) As Boolean
        Dim curr As Decimal
        Dim melsavel As Decimal
        Dim amount As Decimal
        Dim focusName As String

        focusColumn = Nothing

        If IsNothing(row) OrElse row.RowState = DataRowState.Deleted Then Return False
        If QaidGridLong(row, "TreeID") = 0 Then Return False

        curr = QaidGridDec(row, "CurrSarf")
        ' A zero rate is replaced by 1 and written back to the row, so the division below cannot
        ' divide by zero.
        If curr = 0 Then curr = 1
        QaidGridSetField(row, "CurrSarf", curr)

        melsavel = QaidGridReadTreeMelsavel(QaidGridLong(row, "TreeID"))
        ' The sign is dropped here; the side is picked by mode alone, or for ReverseByBalance by
        ' the sign of melsavel.
        amount = Math.Abs(melsavel / curr)
        focusName = ""

        If mode = QaidGridShortcutAmountMode.Debit Then
            QaidGridSetField(row, "Currma", amount)
            QaidGridSetField(row, "Currda", 0D)
            focusColumn = colCurrma
            focusName = colCurrma.Name
        ElseIf mode = QaidGridShortcutAmountMode.Credit Then
            QaidGridSetField(row, "Currma", 0D)
            QaidGridSetField(row, "Currda", amount)
            focusColumn = colCurrda
            focusName = colCurrda.Name
        ElseIf mode = QaidGridShortcutAmountMode.ReverseByBalance Then
            ' Places the amount on the side opposite the balance. A zero balance clears both
            ' amounts and focuses Currma but leaves focusName empty, so normalization runs with no
            ' preferred column.
            If melsavel > 0 Then
                QaidGridSetField(row, "Currma", 0D)
                QaidGridSetField(row, "Currda", amount)
                focusColumn = colCurrda
                focusName = colCurrda.Name
            ElseIf melsavel < 0 Then
                QaidGridSetField(row, "Currma", amount)
                QaidGridSetField(row, "Currda", 0D)
                focusColumn = colCurrma
                focusName = colCurrma.Name
            Else
                QaidGridSetField(row, "Currma", 0D)
                QaidGridSetField(row, "Currda", 0D)
                focusColumn = colCurrma
            End If
        Else
            ' CurrSarf may already have been written as 1 above, even on this early return.
            Return False
        End If

        ' Normalizes first, then retotals, then reloads the editors so they show the row's final
        ' values.
        QaidGridNormalizeRow(rowHandle, focusName, row)
        QaidGridRefreshTotalsFromRows()
        QaidGridLoadEditorsFromRow(rowHandle, row)
        Return True
    End Function
    ''' <summary>
    ''' Runs the full commit path for a row changed by a shortcut. On any failed step it shows the
    ''' returned message in a warning box (only when non-blank), sends focus back to fallbackColumn
    ''' on the row and returns False. After a save, focus goes to the first entry column: through
    ''' pending focus with ID 0 when QaidGridLastSaveSucceeded is set, otherwise on the new-item
    ''' row.
    ''' </summary>
    Private Function QaidGridCommitShortcutRow(ByVal rowHandle As Integer, ByVal row As DataRow,
                                               ByVal fallbackColumn As GridColumn) As Boolean
        Dim message As String

        If IsNothing(row) OrElse row.RowState = DataRowState.Deleted Then Return False

        message = ""
        QaidGridNormalizeRow(rowHandle, "", row)
        QaidGridRefreshTotalsFromRows()

        If Not QaidGridRowHasCommitMinimum(row, message) Then
            If Not IsNothing(message) AndAlso message.Trim <> "" Then
                XtraMessageBox.Show(message, "رسـالة", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
            End If
            ' Only this first failure checks QaidGridRowCanRead before refocusing.
            If QaidGridRowCanRead(row) Then QaidGridFocusCellDeferred(row, fallbackColumn, True)
            Return False
        End If

        ' The empty Note is filled from the header QaidNote before the save-minimum check, so that
        ' check sees the filled-in value.
        If QaidGridText(row, "Note") = "" Then QaidGridSetField(row, "Note", QaidNote.Text.Trim)

        If Not QaidGridRowHasSaveMinimum(row, message) Then
            If Not IsNothing(message) AndAlso message.Trim <> "" Then
                XtraMessageBox.Show(message, "رسـالة", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
            End If
            QaidGridFocusCellDeferred(row, fallbackColumn, True)
            Return False
        End If

        If Not QaidGridTrySaveRow(rowHandle, message, row) Then
            If Not IsNothing(message) AndAlso message.Trim <> "" Then
                XtraMessageBox.Show(message, "رسـالة", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
            End If
            QaidGridFocusCellDeferred(row, fallbackColumn, True)
            Return False
        End If

        ' Totals are recomputed again so they match the rows as they stand after
        ' QaidGridTrySaveRow.
        QaidGridRefreshTotalsFromRows()
        If QaidGridLastSaveSucceeded Then
            QaidGridSetPendingFocus(0, QaidGridFirstEntryColumn(), True, True, True)
            QaidGridApplyPendingFocus()
        Else
            QaidGridFocusCellDeferred(GridControl.NewItemRowHandle, QaidGridFirstEntryColumn(), True)
        End If
        Return True
    End Function
    ''' <summary>
    ''' Ctrl+Enter handler. The mode comes from the focused column, and NotSet leaves the key
    ''' unhandled. If QaidGridShortcutOpenTreeIfNeeded declines, the key is still consumed and focus
    ''' is restored with no amount filled. Otherwise focus goes to the column chosen by the fill, or
    ''' to the original column when the fill returns False.
    ''' </summary>
    Private Function QaidGridHandleBalanceShortcut(ByVal e As KeyEventArgs) As Boolean
        Dim fallbackColumn As GridColumn
        Dim mode As QaidGridShortcutAmountMode
        Dim row As DataRow
        Dim rowHandle As Integer
        Dim addedRowWasEmpty As Boolean
        Dim treeFocusColumn As GridColumn

        fallbackColumn = GridView1.FocusedColumn
        mode = QaidGridShortcutModeFromColumn(fallbackColumn)
        If mode = QaidGridShortcutAmountMode.NotSet Then Return False

        row = Nothing
        rowHandle = -1
        addedRowWasEmpty = False
        If Not QaidGridShortcutGetFocusedRow(fallbackColumn, row, rowHandle, addedRowWasEmpty) Then Return False
        If Not QaidGridShortcutOpenTreeIfNeeded(row, fallbackColumn, addedRowWasEmpty) Then
            e.Handled = True
            e.SuppressKeyPress = True
            If Not IsNothing(row) AndAlso row.RowState <> DataRowState.Deleted Then
                QaidGridFocusCellDeferred(row, fallbackColumn, True)
            End If
            Return True
        End If

        ' The handle is taken again here, so the fill uses the handle after
        ' QaidGridShortcutOpenTreeIfNeeded has run.
        rowHandle = QaidGridFocusRow(row, fallbackColumn)
        treeFocusColumn = fallbackColumn
        If QaidGridApplyTreeMelsavelShortcut(rowHandle, row, mode, treeFocusColumn) Then
            QaidGridFocusCellDeferred(row, treeFocusColumn, True)
        Else
            QaidGridFocusCellDeferred(row, fallbackColumn, True)
        End If
        e.Handled = True
        e.SuppressKeyPress = True
        Return True
    End Function
    ''' <summary>
    ''' Pushes AlfarqAlmaly into the focused row and commits it, using the focused column if it is
    ''' editable and the first entry column otherwise. QaidGridApplyingAlfarqAlmaly is cleared in
    ''' Finally on every exit and makes a nested call return False at once. Returns False only when
    ''' no target could be found; once a row is obtained it returns True even if later steps stop,
    ''' so the caller consumes the key.
    ''' </summary>
    Private Function QaidGridApplyAlfarqAlmalyToFocusedRow() As Boolean
        Dim focusColumn As GridColumn
        Dim row As DataRow
        Dim rowHandle As Integer
        Dim addedRowWasEmpty As Boolean
        Dim focusName As String

        If QaidGridApplyingAlfarqAlmaly Then Return False
        If Not QaidGridCanEditRows() Then Return False
        focusColumn = GridView1.FocusedColumn
        If IsNothing(focusColumn) OrElse Not QaidGridCanEditColumn(focusColumn) Then
            focusColumn = QaidGridFirstEntryColumn()
        End If
        If IsNothing(focusColumn) Then Return False
        QaidGridApplyingAlfarqAlmaly = True
        Try
            row = Nothing
            rowHandle = -1
            addedRowWasEmpty = False
            If Not QaidGridShortcutGetFocusedRow(focusColumn, row, rowHandle, addedRowWasEmpty) Then Return False

            QaidGridLoadEditorsFromRow(rowHandle, row)
            FormActiveControl = QaidGridFocusedAmountEditor()
            ' With no amount editor focused, the sign of AlfarqAlmaly picks the target: negative
            ' goes to Currma and positive to Currda. At zero, FormActiveControl stays Nothing.
            If IsNothing(FormActiveControl) Then
                If OBJ.ToDec(AlfarqAlmaly.Text, Nothing) < 0 Then
                    FormActiveControl = Currma
                ElseIf OBJ.ToDec(AlfarqAlmaly.Text, Nothing) > 0 Then
                    FormActiveControl = Currda
                End If
            End If
            ' The editors were loaded from the row above, are adjusted here, and are copied back
            ' into the row after refocusing, so the row receives the adjusted values.
            QaidApplyAlfarqAlmalyToEditors(False)
            rowHandle = QaidGridFocusRow(row, focusColumn)
            ' A row that has vanished still returns True, so the key is consumed with nothing
            ' committed.
            If rowHandle < 0 OrElse IsNothing(row) OrElse row.RowState = DataRowState.Deleted Then
                Return True
            End If
            QaidGridCopyEditorsToRow(rowHandle, row)
            ' A row with no TreeID first needs the tree step. If that step declines, the method
            ' stops without committing, and the handle is re-read if it succeeds.
            If QaidGridLong(row, "TreeID") = 0 Then
                If Not QaidGridShortcutOpenTreeIfNeeded(row, focusColumn, addedRowWasEmpty) Then
                    Return True
                End If
                rowHandle = QaidGridFocusRow(row, focusColumn)
            End If

            If QaidGridRowCanRead(row) AndAlso QaidGridLong(row, "TreeID") <> 0 Then
                QaidGridSetTreeDisplayFields(row)
            End If
            focusName = ""
            ' Currma takes priority when both amounts are non-zero; when both are zero,
            ' normalization is skipped.
            If QaidGridDec(row, "Currma") <> 0 Then
                focusName = colCurrma.Name
            ElseIf QaidGridDec(row, "Currda") <> 0 Then
                focusName = colCurrda.Name
            End If
            If focusName <> "" Then QaidGridNormalizeRow(rowHandle, focusName, row)
            QaidGridRefreshTotalsFromRows()
            ' The commit result is ignored; the method reports True whether or not the save
            ' happened.
            QaidGridCommitShortcutRow(rowHandle, row, focusColumn)
            Return True
        Finally
            QaidGridApplyingAlfarqAlmaly = False
        End Try
    End Function
    Private Function QaidGridHandleAddShortcut(ByVal e As KeyEventArgs) As Boolean
        ' The key is marked handled only when the AlfarqAlmaly apply returned True.
        If Not QaidGridApplyAlfarqAlmalyToFocusedRow() Then Return False

        e.Handled = True
        e.SuppressKeyPress = True
        Return True
    End Function
    ''' <summary>
    ''' Entry point for Ctrl shortcuts: requires Ctrl without Alt or Shift, one of Add, Oemplus or
    ''' Enter, an editable grid and an edit-target row. The add-key test runs before the Enter test,
    ''' so any key that QaidGridShortcutIsAddKey accepts never reaches the balance shortcut.
    ''' </summary>
    Private Function QaidGridHandleShortcut(ByVal e As KeyEventArgs) As Boolean
        If IsNothing(e) Then Return False
        If Not e.Control OrElse e.Alt OrElse e.Shift Then Return False
        If e.KeyCode <> Keys.Add AndAlso e.KeyCode <> Keys.Oemplus AndAlso e.KeyCode <> Keys.Enter Then Return False
        If Not QaidGridCanEditRows() Then Return False
        If Not QaidGridIsEditTargetRow(GridView1.FocusedRowHandle) Then Return False
        If QaidGridShortcutIsAddKey(e) Then Return QaidGridHandleAddShortcut(e)
        If e.KeyCode = Keys.Enter Then Return QaidGridHandleBalanceShortcut(e)
        Return False
    End Function
    ''' <summary>
    ''' Inserts CRLF into the Note cell editor on Shift+Enter. When no editor was open, it opens one
    ''' and puts the caret at the end with nothing selected, so the break is appended. When an
    ''' editor was already open, the break replaces the current selection at the caret. Any
    ''' exception returns False and leaves the key unhandled.
    ''' </summary>
    Private Function QaidGridHandleNoteShiftEnter(ByVal e As KeyEventArgs) As Boolean
        Dim editor As TextEdit

        If IsNothing(e) Then Return False
        If e.KeyCode <> Keys.Enter OrElse Not e.Shift OrElse e.Control OrElse e.Alt Then Return False
        If Not QaidGridCanEditRows() Then Return False
        If Not QaidGridIsEditTargetRow(GridView1.FocusedRowHandle) Then Return False
        If IsNothing(GridView1.FocusedColumn) OrElse GridView1.FocusedColumn.Name <> colNote.Name Then Return False
        If Not QaidGridCanEditColumn(colNote) Then Return False
        Try
            Dim editorWasActive As Boolean = Not IsNothing(GridView1.ActiveEditor)
            If Not editorWasActive Then GridView1.ShowEditor()
            editor = TryCast(GridView1.ActiveEditor, TextEdit)
            If IsNothing(editor) Then Return False
            If Not editorWasActive Then
                Dim textEditorText As String = If(IsNothing(editor.Text), "", editor.Text)
                editor.SelectionStart = textEditorText.Length
                editor.SelectionLength = 0
            End If
            editor.SelectedText = vbCrLf
        Catch
            Return False
        End Try

        e.Handled = True
        e.SuppressKeyPress = True

        Return True
    End Function
    ''' <summary>
    ''' Integer.MinValue marks an omitted argument and means the focused row. Only the new-item row
    ''' or a data row is redrawn. LayoutChanged is posted with BeginInvoke so it runs after the
    ''' current key handling, and only when a column with colNote's name exists. Errors are
    ''' swallowed.
    ''' </summary>
    Private Sub QaidGridRefreshNoteRowHeight(Optional ByVal rowHandle As Integer = Integer.MinValue)
        Try
            If rowHandle = Integer.MinValue Then rowHandle = GridView1.FocusedRowHandle
            If rowHandle = GridControl.NewItemRowHandle OrElse GridView1.IsDataRow(rowHandle) Then
                GridView1.RefreshRow(rowHandle)
            End If
            BeginInvoke(New MethodInvoker(Sub()
                                              Dim noteColumn As GridColumn

                                              noteColumn = GridView1.Columns(colNote.Name)
                                              If Not IsNothing(noteColumn) Then
                                                  GridView1.LayoutChanged()
                                              End If
                                          End Sub))
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Shift+Enter refreshes the row handle captured before the insert. Plain Enter goes to
    ''' QaidGridHandleEnterKey, and if that declines, the key is still suppressed so the Note editor
    ''' never receives a bare Enter. Ctrl or Alt combinations pass through.
    ''' </summary>
    Private Sub QaidGridNoteEditor_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        Dim noteFocusedRowHandle As Integer

        If IsNothing(e) OrElse e.KeyCode <> Keys.Enter OrElse e.Control OrElse e.Alt Then Return
        noteFocusedRowHandle = GridView1.FocusedRowHandle
        If e.Shift Then
            If QaidGridHandleNoteShiftEnter(e) Then QaidGridRefreshNoteRowHeight(noteFocusedRowHandle)
            Return
        End If
        If QaidGridHandleEnterKey(e) Then
            Return
        End If

        e.Handled = True
        e.SuppressKeyPress = True
    End Sub
    ''' <summary>
    ''' The field is cleared even when RemoveHandler throws, so no stale editor reference remains.
    ''' </summary>
    Private Sub QaidGridDetachNoteEditor()
        Try
            If IsNothing(QaidGridActiveNoteEditor) Then Return
            RemoveHandler QaidGridActiveNoteEditor.KeyDown, AddressOf QaidGridNoteEditor_KeyDown
            QaidGridActiveNoteEditor = Nothing
        Catch
            QaidGridActiveNoteEditor = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Picks the first column still needing input, in this order: Currma when both sides or neither
    ''' side holds an amount (in either the Curr or the plain ma/da fields), then TreeID, currency,
    ''' CurrSarf, TreeCostID when ProgDr's EnterTreeCost is 1, then Note. Example: Currma 50, Currda
    ''' 0, TreeID and currency set, CurrSarf 0 gives colCurrSarf.
    ''' </summary>
    Private Function QaidGridRequiredColumn(ByVal row As DataRow) As GridColumn
        Dim debitPresent As Boolean
        Dim creditPresent As Boolean

        If IsNothing(row) Then Return QaidGridFirstEntryColumn()
        debitPresent = QaidGridDec(row, "Currma") <> 0 OrElse QaidGridDec(row, "ma") <> 0
        creditPresent = QaidGridDec(row, "Currda") <> 0 OrElse QaidGridDec(row, "da") <> 0

        If debitPresent = creditPresent Then Return colCurrma
        If QaidGridLong(row, "TreeID") = 0 Then Return colTreeName
        If QaidGridLong(row, "CurrID") = 0 OrElse QaidGridText(row, "CurrName") = "" Then Return colCurrName
        If QaidGridDec(row, "CurrSarf") = 0 Then Return colCurrSarf

        If Not IsNothing(ProgDr) AndAlso OBJ.ToDec(ProgDr("EnterTreeCost"), Nothing) = 1 _
            AndAlso QaidGridLong(row, "TreeCostID") = 0 Then Return colTreeCostName
        If QaidGridText(row, "Note") = "" Then Return colNote
        Return colTreeName
    End Function
    ''' <summary>
    ''' An empty header QaidNote takes priority, so focus is queued there and the row is left alone.
    ''' The new-item row is focused by handle; other rows are focused by DataRow unless deleted.
    ''' </summary>
    Private Sub QaidGridFocusCommitIssue(ByVal row As DataRow, ByVal rowHandle As Integer, ByVal column As GridColumn)
        If QaidNote.Text.Trim = "" Then
            QaidGridQueueQaidNoteFocus(True)
            Return
        End If

        If IsNothing(column) Then column = QaidGridRequiredColumn(row)
        If rowHandle = GridControl.NewItemRowHandle Then
            QaidGridFocusCellDeferred(rowHandle, column, True)
            Return
        End If

        If Not IsNothing(row) AndAlso row.RowState <> DataRowState.Deleted Then
            QaidGridFocusCellDeferred(row, column, True)
        End If
    End Sub
    ''' <summary>
    ''' Commits one draft row and returns Failed, Empty, Incomplete or Saved, with the row, saved
    ''' IDNumber, message and column to focus passed out ByRef. The active editor is posted first,
    ''' and the new-item row is swapped for a lookup row that is found or created. The row then goes
    ''' through a token and is resolved again, and its handle is found from that token; all later
    ''' steps use this resolved row and handle.
    ''' </summary>
    Private Function QaidGridCommitDraftRow(ByVal requestedRow As DataRow, ByVal requestedRowHandle As Integer,
                                            ByRef committedRow As DataRow, ByRef savedIDNumber As Long,
                                            ByRef errorText As String, ByRef focusColumn As GridColumn) As QaidGridCommitResult
        Dim toker As QaidGridRowToken
        Dim committedRowHandle As Integer

        committedRow = requestedRow
        savedIDNumber = 0
        errorText = ""
        focusColumn = Nothing
        If Not QaidGridPostEditorForCommit(errorText) Then Return QaidGridCommitResult.Failed

        If requestedRowHandle = GridControl.NewItemRowHandle Then
            Dim lookupRowCreated As Boolean = False
            committedRow = QaidGridGetOrCreateFocusedLookupRow(lookupRowCreated)
        ElseIf IsNothing(committedRow) Then
            committedRow = QaidGridGetDataRow(requestedRowHandle)
        End If
        If Not QaidGridRowCanRead(committedRow) Then
            errorText = "لم يتم العثور على مسودة بند القيد"
            Return QaidGridCommitResult.Failed
        End If

        toker = QaidGridCreateRowToken(committedRow)
        committedRow = QaidGridResolveRowToken(toker, Nothing)
        If IsNothing(committedRow) Then
            errorText = "لم يتم العثور على مسودة بند القيد"
            Return QaidGridCommitResult.Failed
        End If
        If QaidGridRowIsEmpty(committedRow) Then Return QaidGridCommitResult.Empty
        committedRowHandle = QaidGridFindRowHandle(toker)
        If committedRowHandle < 0 Then
            errorText = "لم يتم العثور على مسودة بند القيد"
            Return QaidGridCommitResult.Failed
        End If

        ' The default currency is applied before the amount test. On failure, the commit check
        ' runs only to fill errorText, and focus goes to Currma.
        QaidGridEnsureDefaultCurrency(committedRow)
        If Not QaidGridRowHasValidCurrencyAmount(committedRow) Then
            QaidGridRowHasCommitMinimum(committedRow, errorText)
            focusColumn = colCurrma
            Return QaidGridCommitResult.Incomplete
        End If

        QaidGridNormalizeRow(committedRowHandle, "", committedRow)
        If QaidGridText(committedRow, "Note") = "" Then QaidGridSetField(committedRow, "Note", QaidNote.Text.Trim)
        ' Computed after normalizing and filling Note, so an Incomplete result points at the
        ' column QaidGridRequiredColumn still finds lacking.
        focusColumn = QaidGridRequiredColumn(committedRow)
        If Not QaidGridRowHasCommitMinimum(committedRow, errorText) Then Return QaidGridCommitResult.Incomplete
        If Not QaidGridRowHasSaveMinimum(committedRow, errorText) Then Return QaidGridCommitResult.Incomplete

        ' Cleared first so values left by an earlier save cannot be read as this save's result.
        QaidGridLastSaveSucceeded = False
        QaidGridLastSavedIDNumber = 0
        If Not QaidGridTrySaveRow(committedRowHandle, errorText, committedRow) Then Return QaidGridCommitResult.Failed
        ' Saved requires both the success flag and a positive ID, after which the row is
        ' re-resolved by that ID. A True save return without both falls through to Failed with a
        ' default message and the row re-resolved from the original token.
        If QaidGridLastSaveSucceeded AndAlso QaidGridLastSavedIDNumber > 0 Then
            savedIDNumber = QaidGridLastSavedIDNumber
            Dim savedToken As New QaidGridRowToken
            savedToken.IDNumber = savedIDNumber
            committedRow = QaidGridResolveRowToken(savedToken, Nothing)
            Return QaidGridCommitResult.Saved
        End If
        If errorText.Trim = "" Then errorText = "لم يتم حفظ بند القيد، الرجاء التأكد من بيانات الصف"
        committedRow = QaidGridResolveRowToken(toker, Nothing)
        Return QaidGridCommitResult.Failed
    End Function
    ''' <summary>
    ''' Resolves the requested row through a token and delegates to QaidGridCommitDraftRow with the
    ''' handle found from that token. An empty token or one that no longer resolves returns Failed
    ''' without setting any ByRef output.
    ''' </summary>
    Private Function QaidGridCommitAccountCheckpoint(ByVal requestedRow As DataRow, ByVal requestedRowHandle As Integer,
                                                     ByRef committedRow As DataRow, ByRef savedIDNumber As Long,
                                                     ByRef errorText As String, ByRef focusColumn As GridColumn) As QaidGridCommitResult
        Dim requestedToken As QaidGridRowToken
        Dim resolvedRow As DataRow
        Dim commitResult As QaidGridCommitResult

        requestedToken = QaidGridCreateRowToken(requestedRow)
        If requestedToken.IsEmpty Then Return QaidGridCommitResult.Failed
        resolvedRow = QaidGridResolveRowToken(requestedToken, Nothing)
        If IsNothing(resolvedRow) Then Return QaidGridCommitResult.Failed

        commitResult = QaidGridCommitDraftRow(resolvedRow, QaidGridFindRowHandle(requestedToken), committedRow, savedIDNumber, errorText, focusColumn)
        If commitResult = QaidGridCommitResult.Saved AndAlso savedIDNumber = 0 Then Return QaidGridCommitResult.Failed
        Return commitResult
    End Function
    ''' <summary>
    ''' Plain Enter handler. It returns False only for modifier keys, a non-editable grid, row or
    ''' column. Past those checks it always consumes the key and returns True. On colTreeName of a
    ''' new row it commits a checkpoint. On other non-Note columns of a new row it posts the draft
    ''' and moves right. Otherwise it commits the focused row and advances.
    ''' </summary>
    Private Function QaidGridHandleEnterKey(ByVal e As KeyEventArgs) As Boolean
        Dim editColumn As GridColumn
        Dim nextColumn As GridColumn
        Dim isLastColumn As Boolean
        Dim isNoteColumn As Boolean
        Dim row As DataRow
        Dim requestedNewRow As Boolean
        Dim message As String
        Dim committedRow As DataRow
        Dim rowSaved As Boolean
        Dim savedIDNumber As Long
        Dim focusColumn As GridColumn
        Dim requestedRowHandle As Integer
        Dim checkpointResult As QaidGridCommitResult

        If IsNothing(e) Then Return False
        If e.KeyCode <> Keys.Enter OrElse e.Shift OrElse e.Control OrElse e.Alt Then Return False
        ' While this flag is set, Enter is swallowed with no further action.
        If QaidGridTerminalEnterDispatching Then
            e.Handled = True
            e.SuppressKeyPress = True
            Return True
        End If
        If Not QaidGridCanEditRows() Then Return False
        If Not QaidGridIsEditTargetRow(GridView1.FocusedRowHandle) Then Return False

        editColumn = GridView1.FocusedColumn
        If IsNothing(editColumn) OrElse Not QaidGridCanEditColumn(editColumn) Then Return False
        nextColumn = QaidGridNextEditableColumn(editColumn)
        isLastColumn = IsNothing(nextColumn)
        isNoteColumn = editColumn.Name = colNote.Name
        row = QaidGridGetDataRow(GridView1.FocusedRowHandle)
        ' AndAlso binds tighter than OrElse, so a row is new when it is the new-item row, or when
        ' it exists with IDNumber 0.
        requestedNewRow = GridView1.FocusedRowHandle = GridControl.NewItemRowHandle OrElse Not IsNothing(row) AndAlso QaidGridLong(row, "IDNumber") = 0
        message = ""
        committedRow = Nothing
        rowSaved = False
        savedIDNumber = 0
        focusColumn = editColumn
        requestedRowHandle = GridView1.FocusedRowHandle

        ' Suppressed before branching, so every path below returns True with the key consumed.
        e.Handled = True
        e.SuppressKeyPress = True

        If requestedNewRow AndAlso editColumn.Name = colTreeName.Name Then
            If Not QaidGridEnsureTreeLookupAmount() Then Return True
            checkpointResult = QaidGridCommitAccountCheckpoint(row, GridView1.FocusedRowHandle, committedRow, savedIDNumber, message, focusColumn)
            ' After a checkpoint save, focus moves to the next column of the saved row by its ID.
            ' If colTreeName has no next editable column, focus goes to the first entry column
            ' with ID 0.
            If checkpointResult = QaidGridCommitResult.Saved Then
                If IsNothing(nextColumn) Then
                    QaidGridSetPendingFocus(0, QaidGridFirstEntryColumn(), True, True, True)
                Else
                    QaidGridSetPendingFocus(savedIDNumber, nextColumn, False, True, True)
                End If
                QaidGridApplyPendingFocus()
                Return True
            End If
            If message.Trim <> "" Then XtraMessageBox.Show(message, "رسـالة", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
            QaidGridFocusCommitIssue(committedRow, GridView1.FocusedRowHandle, focusColumn)
            Return True
        End If

        If requestedNewRow AndAlso Not isNoteColumn Then
            ' A new row is not advanced from its last editable column; focus stays on the cell.
            If IsNothing(nextColumn) Then
                QaidGridFocusCellDeferred(row, editColumn, True)
                Return True
            End If
            If Not QaidGridPostDraftEditor(message, committedRow, requestedRowHandle) Then
                If Not IsNothing(message) AndAlso message.Trim <> "" Then XtraMessageBox.Show(message, Me.Text, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
                If Not IsNothing(committedRow) Then
                    QaidGridFocusCellDeferred(committedRow, editColumn, True)
                Else
                    QaidGridFocusCellDeferred(requestedRowHandle, editColumn, True)
                End If
                Return True
            End If
            ' The new-item row is refocused by handle, and other rows by the posted DataRow.
            If requestedRowHandle = GridControl.NewItemRowHandle Then
                QaidGridFocusCellDeferred(requestedRowHandle, nextColumn, True)
            Else
                QaidGridFocusCellDeferred(committedRow, nextColumn, True)
            End If
            Return True
        End If

        ' Saved rows, and the Note column of a new row, reach this point and go through
        ' QaidGridTryCommitFocusedRow.
        If Not QaidGridTryCommitFocusedRow(message, committedRow, rowSaved) Then
            If Not IsNothing(message) AndAlso message.Trim <> "" Then XtraMessageBox.Show(message, "رسـالة", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
            QaidGridFocusCellDeferred(committedRow, editColumn, True)
            Return True
        End If

        ' Moves to a new entry row only when the row has a non-zero IDNumber and passes both
        ' minimum checks; otherwise focus stays on the cell. Messages from these checks are
        ' discarded.
        If isLastColumn OrElse isNoteColumn Then
            Dim committedRowCompleted As Boolean

            committedRowCompleted = False
            If Not IsNothing(committedRow) AndAlso committedRow.RowState <> DataRowState.Deleted Then
                Dim commitMessage As String
                commitMessage = ""
                committedRowCompleted = QaidGridLong(committedRow, "IDNumber") <> 0 AndAlso
                                        QaidGridRowHasCommitMinimum(committedRow, commitMessage) AndAlso
                                        QaidGridRowHasSaveMinimum(committedRow, commitMessage)
            End If
            If committedRowCompleted Then
                QaidGridMoveToNewEntryRowFromTerminalEnter()
            Else
                QaidGridFocusCellDeferred(committedRow, editColumn, True)
            End If
        ElseIf rowSaved AndAlso QaidGridLastSavedIDNumber <> 0 Then
            QaidGridSetPendingFocus(QaidGridLastSavedIDNumber, nextColumn, False, True, True)
            QaidGridApplyPendingFocus()
        Else
            QaidGridFocusCellDeferred(committedRow, nextColumn, True)
        End If
        Return True
    End Function
End Class
