' Commits one journal grid row at a time through the form's own editors: the row is loaded into
' the editors, BtnAddQaidRow_Click performs the save, and a verification step compares the result
' with snapshots taken beforehand. Lookup columns open their picker dialogs through the same
' editor round-trip, and a draft row is created or removed around each dialog. Shared flags
' (QaidGridSavingRow, QaidGridLookupOpening, QaidGridLookupSuppressValidate,
' QaidGridCommitInProgress) stop re-entry while a save or a dialog is running. Refreshes and fills
' requested meanwhile are queued and replayed by the Resume methods, which every save and lookup
' calls in its Finally block. Keyboard handling, amount parsing and a debit-or-credit check decide
' when a lookup may open.
Imports System.Data.SqlClient
Imports System.Threading
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.DXErrorProvider
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Returns True in every no-op case: re-entry, read-only grid, missing row, empty row,
    ''' unchanged existing row, or an incomplete new draft. It returns False with errorText only
    ''' when a save fails, or when an existing row fails a minimum check; existing rows are then
    ''' restored from the captured snapshot.
    ''' </summary>
    Private Function QaidGridTrySaveRow(rowHandle As Integer, ByRef errorText As String, Optional eventRow As Object = Nothing) As Boolean

        errorText = ""

        ' BtnAddQaidRow_Click below can raise grid events that call back into this method, so a
        ' nested call reports success at once instead of saving twice.
        If QaidGridSavingRow Then
            Return True
        End If

        If Not QaidGridCanEditRows() Then
            Return True
        End If

        Dim row As DataRow = QaidGridGetDataRow(rowHandle, eventRow)
        If IsNothing(row) Then
            Return True
        End If

        ' The default currency is filled before the emptiness and change checks, and again after
        ' normalization, because QaidGridNormalizeRow may hand back a different DataRow.
        QaidGridEnsureDefaultCurrency(row)

        If QaidGridRowIsEmpty(row) Then
            QaidGridClearSnapshot()
            Return True
        End If

        ' A non-zero IDNumber marks a row that is already stored. This decides whether later
        ' failures restore the snapshot and reject, or quietly leave a new draft in place.
        Dim existingIDNumber As Boolean = QaidGridLong(row, "IDNumber") <> 0

        If existingIDNumber AndAlso Not QaidGridSnapshotHasChanges(row) Then
            QaidGridClearSnapshot()
            Return True
        End If

        QaidGridNormalizeRow(rowHandle, "", row)

        ' Normalization can replace the row object, so it is fetched again; if it has gone there
        ' is nothing left to save.
        row = QaidGridGetDataRow(rowHandle, row)
        If IsNothing(row) Then
            Return True
        End If

        QaidGridEnsureDefaultCurrency(row)

        ' The token lets the row be found again after the save handler has rebuilt or reordered
        ' the grid.
        Dim rowToken As QaidGridRowToken = QaidGridCreateRowToken(row)
        Dim errorMessage As String = ""

        ' An incomplete new draft is not an error: it stays in the grid so the user can finish it.
        ' Only an existing row is reverted and rejected.
        If Not QaidGridRowHasCommitMinimum(row, errorMessage) Then
            If existingIDNumber Then
                errorText = errorMessage
                QaidGridRestoreSnapshot(rowHandle)
                Return False
            End If

            QaidGridClearSnapshot()
            Return True
        End If

        ' A line with no note of its own takes the trimmed header note before the save checks run.
        If QaidGridText(row, "Note") = "" Then
            QaidGridSetField(row, "Note", QaidNote.Text.Trim)
        End If

        If Not QaidGridRowHasSaveMinimum(row, errorMessage) Then
            If Not existingIDNumber Then
                QaidGridClearSnapshot()
                Return True
            End If

            errorText = errorMessage
            QaidGridRestoreSnapshot(rowHandle)
            Return False
        End If

        ' The persistence snapshot is taken before the save so QaidGridVerifyLegacySave can
        ' compare what was stored against what was meant to be stored.
        Dim legacyRow As DataRow = QaidGridCreatePersistenceSnapshot(row)
        If IsNothing(legacyRow) Then
            errorText = "لم يتم العثور على بيانات بند القيد"
            Return False
        End If

        ' For a new line on an entry that already has a QaidID, the stored line IDs are read
        ' first, so verification can find the newly inserted ID by difference. Otherwise the set
        ' stays empty.
        Dim existingPersistedIDs As New HashSet(Of Long)()
        If Not existingIDNumber AndAlso OBJ.ToDec(QaidID.Text) > 0 Then
            Dim persistedRows As DataTable = QaidGridReadPersistedRows(CType(OBJ.ToDec(QaidID.Text), Long))
            If IsNothing(persistedRows) Then
                errorText = "تعذر قراءة بنود القيد قبل الحفظ"
                Return False
            End If

            existingPersistedIDs = QaidGridBuildPersistedIDSet(persistedRows)
        End If

        ' Recorded before the first attempt: a second attempt is made only if TreeCostID was 0
        ' here and is non-zero once the editors are copied back after a failure.
        Dim shouldRetryTree As Boolean = QaidGridLong(row, "TreeCostID") = 0
        ' The load version is bumped and recorded as completed together, so the current version
        ' becomes the latest finished one before the save starts.
        Dim currentVersion As Integer = Interlocked.Increment(QaidGridLoadVersion)
        QaidGridCompletedLoadVersion = currentVersion

        ' These flags are set before the Try. The Finally resets every one of them, so each early
        ' Return inside the Try leaves them cleared.
        QaidGridSavingRow = True
        QaidGridCommitInProgress = True
        QaidGridSavingDraftKey = rowToken.DraftKey
        QaidGridLastSaveSucceeded = False
        QaidGridLastSavedIDNumber = 0

        Try
            ' The row is resolved again through the token, because the row object may no longer be
            ' current.
            row = QaidGridResolveRowToken(rowToken, Nothing)
            rowHandle = QaidGridFindRowHandle(rowToken)
            If IsNothing(row) OrElse rowHandle < 0 Then
                errorText = "لم يتم العثور على مسودة بند القيد"
                Return False
            End If

            ' The save runs through the form editors. For a new row IDNumber is forced to "0"
            ' after the load, so the add handler treats the row as a new line.
            QaidGridLoadEditorsFromRow(rowHandle, row)
            If Not existingIDNumber Then
                IDNumber.Text = "0"
            End If
            BtnAddQaidRow_Click(Nothing, Nothing)

            Dim savedIDNumber As Long = 0
            ' Verification alone decides success and fills savedIDNumber and errorText; the
            ' handler's own outcome is not read directly.
            If QaidGridVerifyLegacySave(existingIDNumber, rowToken, legacyRow, existingPersistedIDs, savedIDNumber, errorText) Then
                QaidGridMarkCommittedRow(rowToken)
                QaidGridClearSnapshot()
                Return True
            End If

            ' After a failed attempt, the editor values are copied back into the row so anything
            ' the handler changed or completed stays visible in the grid.
            row = QaidGridResolveRowToken(rowToken, Nothing)
            rowHandle = QaidGridFindRowHandle(rowToken)
            If Not existingIDNumber Then
                IDNumber.Text = "0"
            End If
            If Not IsNothing(row) AndAlso rowHandle >= 0 Then
                QaidGridCopyEditorsToRow(rowHandle, row)
            End If

            If shouldRetryTree AndAlso Not IsNothing(row) AndAlso QaidGridLong(row, "TreeCostID") <> 0 Then
                legacyRow = QaidGridCreatePersistenceSnapshot(row)
                ' The message and the last-save flags are reset so the second verification starts
                ' from the same state as the first.
                errorText = ""

                QaidGridLastSaveSucceeded = False
                QaidGridLastSavedIDNumber = 0
                QaidGridLoadEditorsFromRow(rowHandle, row)
                If Not existingIDNumber Then
                    IDNumber.Text = "0"
                End If
                BtnAddQaidRow_Click(Nothing, Nothing)

                savedIDNumber = 0
                If QaidGridVerifyLegacySave(existingIDNumber, rowToken, legacyRow, existingPersistedIDs, savedIDNumber, errorText) Then
                    QaidGridMarkCommittedRow(rowToken)
                    QaidGridClearSnapshot()
                    Return True
                End If

                row = QaidGridResolveRowToken(rowToken, Nothing)
                rowHandle = QaidGridFindRowHandle(rowToken)
                If Not existingIDNumber Then
                    IDNumber.Text = "0"
                End If
                If Not IsNothing(row) AndAlso rowHandle >= 0 Then
                    QaidGridCopyEditorsToRow(rowHandle, row)
                End If
            End If

            ' A fallback message is built only when verification gave none. A non-empty ERR is
            ' sent to VelratoFailureDiagnostics and the user gets a generic message; otherwise a
            ' row-not-saved message is used.
            If errorText.Trim = "" Then
                If Not IsNothing(ERR) AndAlso ERR.Trim <> "" Then
                    VelratoFailureDiagnostics.Capture(New InvalidOperationException(ERR), "FrmQaidMaly.QaidGridTrySaveRow", "", Nothing)
                    errorText = "تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة."
                Else
                    errorText = "لم يتم حفظ بند القيد، الرجاء التأكد من بيانات الصف"
                End If
            End If

            ' Only stored rows go back to their snapshot; a failed new draft keeps what the user
            ' typed.
            If existingIDNumber Then
                QaidGridRestoreSnapshot(rowHandle)
            End If

            Return False
        Finally
            ' A pending refresh of the saved row is dropped only after a failure. After a success
            ' it stays queued for QaidGridResumeFillAfterCommit, which runs after the flags are
            ' cleared.
            If Not QaidGridLastSaveSucceeded Then
                QaidGridClearPendingSavedRowRefresh()
            End If
            QaidGridSavingDraftKey = ""
            QaidGridSavingRow = False
            QaidGridCommitInProgress = False
            QaidGridResumeFillAfterCommit()
        End Try
    End Function

    ''' <summary>
    ''' Exactly four columns are treated as lookups, matched by column name rather than by object
    ''' reference.
    ''' </summary>
    Private Function QaidGridIsLookupColumn(column As GridColumn) As Boolean
        If IsNothing(column) Then Return False
        Return column.Name = colTreeName.Name OrElse
               column.Name = colTreeCostName.Name OrElse
               column.Name = colCurrName.Name OrElse
               column.Name = colGarmetraAmalName.Name
    End Function

    ''' <summary>
    ''' Pushes a value still being typed into the row source before it is read; any exception from
    ''' posting is ignored so callers carry on.
    ''' </summary>
    Private Sub QaidGridPostEditorValue()
        Try
            If Not IsNothing(GridView1.ActiveEditor) Then GridView1.PostEditor()
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' One dialog instance is reused and recreated only if it is missing or disposed. Its query,
    ''' condition and search text are cleared on every use so earlier searches do not carry over.
    ''' </summary>
    Private Sub QaidGridPrepareTreeSearchDialog()
        If IsNothing(TempFrmSearchTree) OrElse TempFrmSearchTree.IsDisposed Then
            TempFrmSearchTree = New FrmSearchTree()
        End If

        TempFrmSearchTree.PrepareForDialog(Nothing)
        TempFrmSearchTree.SQLQuery = ""
        TempFrmSearchTree.SQLConditional = ""
        TempFrmSearchTree.InitialSearchText = ""
    End Sub

    ''' <summary>
    ''' A non-positive ID never overwrites a positive one already queued. Example: a queue of (15,
    ''' True) followed by (0, False) keeps 15/True, while a queue of (0, …) followed by (20, …)
    ''' becomes 20.
    ''' </summary>
    Private Sub QaidGridQueueFillAfterLookup(focusedRowIDNumber As Integer, ensureFocusedRowVisible As Boolean)
        QaidGridFillPendingAfterLookup = True
        If focusedRowIDNumber > 0 OrElse QaidGridFillPendingFocusedRowIDNumber <= 0 Then
            QaidGridFillPendingFocusedRowIDNumber = focusedRowIDNumber
            QaidGridFillPendingEnsureFocusedRowVisible = ensureFocusedRowVisible
        End If
    End Sub

    ''' <summary>
    ''' Runs any pending saved-row refresh first, then resets the lookup fill state; -1 means no
    ''' focused row is queued.
    ''' </summary>
    Private Sub QaidGridResumeFillAfterLookup()
        If QaidGridSavedRowRefreshPending Then
            Dim refreshIDNumber As Long = QaidGridSavedRowRefreshPendingIDNumber
            Dim refreshDraftKey As String = QaidGridSavedRowRefreshPendingDraftKey
            QaidGridSavedRowRefreshPending = False
            QaidGridSavedRowRefreshPendingIDNumber = 0
            QaidGridSavedRowRefreshPendingDraftKey = ""
            QaidGridRefreshSavedRow(refreshIDNumber, refreshDraftKey)
        End If
        QaidGridFillPendingAfterLookup = False
        QaidGridFillPendingFocusedRowIDNumber = -1
        QaidGridFillPendingEnsureFocusedRowVisible = False
    End Sub

    ''' <summary>
    ''' Same queueing rule as the lookup queue, kept in separate fields so commit and lookup
    ''' requests do not overwrite each other.
    ''' </summary>
    Private Sub QaidGridQueueFillAfterCommit(focusedRowIDNumber As Integer, ensureFocusedRowVisible As Boolean)
        QaidGridFillPendingAfterCommit = True
        If focusedRowIDNumber > 0 OrElse QaidGridFillPendingCommitFocusedRowIDNumber <= 0 Then
            QaidGridFillPendingCommitFocusedRowIDNumber = focusedRowIDNumber
            QaidGridFillPendingCommitEnsureFocusedRowVisible = ensureFocusedRowVisible
        End If
    End Sub

    ''' <summary>
    ''' While a lookup dialog is open the refresh stays pending. The lookup's Finally clears
    ''' QaidGridLookupOpening before calling this, so the refresh then runs.
    ''' </summary>
    Private Sub QaidGridResumeFillAfterCommit()
        If QaidGridSavedRowRefreshPending AndAlso Not QaidGridLookupOpening Then
            Dim refreshIDNumber As Long = QaidGridSavedRowRefreshPendingIDNumber
            Dim refreshDraftKey As String = QaidGridSavedRowRefreshPendingDraftKey
            QaidGridSavedRowRefreshPending = False
            QaidGridSavedRowRefreshPendingIDNumber = 0
            QaidGridSavedRowRefreshPendingDraftKey = ""
            QaidGridRefreshSavedRow(refreshIDNumber, refreshDraftKey)
        End If
        QaidGridFillPendingAfterCommit = False
        QaidGridFillPendingCommitFocusedRowIDNumber = -1
        QaidGridFillPendingCommitEnsureFocusedRowVisible = False
    End Sub

    ''' <summary>
    ''' Debounces lookups per column for 200 ms, and blocks any lookup while one is open. Example:
    ''' if a column is marked at t, a call for that column at t+150 ms returns True and one at t+250
    ''' ms returns False; a call for a different column returns False.
    ''' </summary>
    Private Function QaidGridLookupWasHandledRecently(column As GridColumn) As Boolean
        If QaidGridLookupOpening Then Return True
        If IsNothing(column) Then Return False
        If QaidGridLastLookupColumnName <> column.Name Then Return False

        Return (DateTime.UtcNow - QaidGridLastLookupTime).TotalMilliseconds < 200
    End Function

    Private Sub QaidGridMarkLookupHandled(column As GridColumn)
        If IsNothing(column) Then Return
        QaidGridLastLookupColumnName = column.Name
        QaidGridLastLookupTime = DateTime.UtcNow
    End Sub

    ''' <summary>
    ''' The cell text is first evaluated by CalcQema. If that yields Nothing, the raw value is
    ''' converted directly. Either way the sign is dropped, so a debit or credit of -50 counts as
    ''' 50.
    ''' </summary>
    Private Function QaidGridAmountFromCellValue(value As Object) As Decimal
        If IsNothing(value) OrElse IsDBNull(value) Then Return 0

        Dim text As String = value.ToString.Trim()
        If text = "" Then Return 0

        Dim qema = CalcQema(text)
        If IsNothing(qema) Then Return Math.Abs(OBJ.ToDec(value))

        Return Math.Abs(OBJ.ToDec(qema))
    End Function

    ''' <summary>
    ''' Exactly one side must be non-zero. For example, 100/0 gives True, while 100/50 and 0/0 both
    ''' give False.
    ''' </summary>
    Private Function QaidGridRowHasValidCurrencyAmount(row As DataRow) As Boolean
        If IsNothing(row) OrElse row.RowState = DataRowState.Deleted Then Return False

        Dim currma As Decimal = Math.Abs(QaidGridDec(row, "Currma"))
        Dim currda As Decimal = Math.Abs(QaidGridDec(row, "Currda"))

        Return (currma > 0) Xor (currda > 0)
    End Function

    ''' <summary>
    ''' The new-item row has no DataRow yet, so its amounts come from the raw cell values. Posting
    ''' the editor first makes an amount still being typed count.
    ''' </summary>
    Private Function QaidGridFocusedRowHasValidAmountForTreeLookup() As Boolean
        QaidGridPostEditorValue()

        Dim debitAmount As Decimal = 0
        Dim creditAmount As Decimal = 0

        If GridView1.FocusedRowHandle = GridControl.NewItemRowHandle Then
            debitAmount = QaidGridAmountFromCellValue(QaidGridNewItemCellValue(colCurrma))
            creditAmount = QaidGridAmountFromCellValue(QaidGridNewItemCellValue(colCurrda))
        Else
            Dim row As DataRow = QaidGridGetDataRow(GridView1.FocusedRowHandle)
            Return QaidGridRowHasValidCurrencyAmount(row)
        End If

        Return (debitAmount > 0) Xor (creditAmount > 0)
    End Function

    ''' <summary>
    ''' When neither or both amounts are set, focus moves to the debit cell after the current event,
    ''' and False tells the caller not to open the account lookup.
    ''' </summary>
    Private Function QaidGridEnsureTreeLookupAmount() As Boolean
        If QaidGridFocusedRowHasValidAmountForTreeLookup() Then Return True

        Dim rowHandle As Integer = GridView1.FocusedRowHandle
        Dim row As DataRow = QaidGridGetDataRow(rowHandle)

        If rowHandle = GridControl.NewItemRowHandle Then
            QaidGridFocusCellDeferred(rowHandle, colCurrma, True)
        ElseIf Not IsNothing(row) Then
            QaidGridFocusCellDeferred(row, colCurrma, True)
        End If

        Return False
    End Function

    ''' <summary>
    ''' Ignored for read-only columns and for repeat triggers within the debounce window.
    ''' </summary>
    Private Sub QaidGridOpenLookup(column As GridColumn)

        If Not QaidGridCanEditColumn(column) Then Return
        If QaidGridLookupWasHandledRecently(column) Then Return

        ' Validation is suppressed while the dialog is open, so the grid does not validate the
        ' half-edited row when focus leaves it.
        QaidGridLookupOpening = True
        QaidGridLookupSuppressValidate = True
        QaidGridMarkLookupHandled(column)

        Try
            Dim createdDraft As Boolean = False
            Dim row As DataRow = QaidGridGetOrCreateFocusedLookupRow(createdDraft)
            If IsNothing(row) Then Return

            Dim rowToken As QaidGridRowToken = QaidGridCreateRowToken(row)
            ' The value snapshot lets QaidGridRestoreTokenRow find or rebuild the row if the
            ' dialog's handlers disturb the grid.
            Dim rowSnapshot As Dictionary(Of String, Object) = QaidGridCreateValueSnapshot(row)
            Dim focusAfterLookupRowHandle As Integer = QaidGridFocusRow(rowToken, column)
            If focusAfterLookupRowHandle >= 0 Then QaidGridCaptureSnapshot(focusAfterLookupRowHandle)

            ' The picker handlers work on the form editors, so the row is loaded into them first
            ' and copied back afterwards.
            QaidGridLoadEditorsFromRow(focusAfterLookupRowHandle, row)
            If column.Name = colTreeName.Name Then
                TreeName_ButtonClick(Nothing, Nothing)
            ElseIf column.Name = colTreeCostName.Name Then
                TreeCostName_ButtonClick(Nothing, Nothing)
            ElseIf column.Name = colCurrName.Name Then
                CurrName_ButtonClick(Nothing, Nothing)
            ElseIf column.Name = colGarmetraAmalName.Name Then
                GarmetraAmalName_ButtonClick(Nothing, Nothing)
            End If

            row = QaidGridRestoreTokenRow(rowToken, rowSnapshot)
            If IsNothing(row) Then Return

            focusAfterLookupRowHandle = QaidGridFocusRow(rowToken, column)
            QaidGridCopyEditorsToRow(focusAfterLookupRowHandle, row)
            If column.Name = colTreeName.Name Then QaidGridSetTreeDisplayFields(row)

            ' Choosing an account on an unsaved row commits it at once as a checkpoint. On
            ' success, focus is queued for the next editable column of the saved row, or for the
            ' first entry column when no next column exists.
            If column.Name = colTreeName.Name AndAlso QaidGridLong(row, "TreeID") <> 0 AndAlso QaidGridLong(row, "IDNumber") = 0 Then
                Dim commitRow As DataRow = row
                Dim commitMessage As String = ""
                Dim commitNextColumn As GridColumn = column
                Dim savedIDNumber As Long = 0
                Dim commitResult As QaidGridCommitResult = QaidGridCommitAccountCheckpoint(row, focusAfterLookupRowHandle, commitRow, savedIDNumber, commitMessage, commitNextColumn)

                If commitResult = QaidGridCommitResult.Saved Then
                    Dim nextColumn As GridColumn = QaidGridNextEditableColumn(column)
                    If IsNothing(nextColumn) Then
                        QaidGridSetPendingFocus(0, QaidGridFirstEntryColumn(), True, True, True)
                    Else
                        QaidGridSetPendingFocus(savedIDNumber, nextColumn, False, True, True)
                    End If
                Else
                    ' On any other result the message is shown if there is one, and focus goes to
                    ' the column the commit reported as the problem.
                    If commitMessage.Trim <> "" Then XtraMessageBox.Show(commitMessage, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    QaidGridFocusCommitIssue(commitRow, QaidGridFindRowHandle(commitRow), commitNextColumn)
                End If

                Return
            End If

            ' A draft created only to host this lookup and still empty, for example because the
            ' dialog was cancelled, is removed. QaidGridInternalUpdate marks the removal as
            ' internal.
            If createdDraft AndAlso QaidGridRowIsEmpty(row) Then
                QaidGridInternalUpdate = True
                Try
                    If QaidGridRowCanRead(row) AndAlso Not IsNothing(row.Table) Then row.Table.Rows.Remove(row)
                    GridView1.RefreshData()
                    QaidGridClearSnapshot()
                Finally
                    QaidGridInternalUpdate = False
                End Try
                Return
            End If

            ' For every other column, the row is normalized, totals are recomputed, and focus
            ' returns to the same column after the current event.
            row = QaidGridResolveRowToken(rowToken, Nothing)
            If IsNothing(row) Then Return

            focusAfterLookupRowHandle = QaidGridFindRowHandle(rowToken)
            QaidGridNormalizeRow(focusAfterLookupRowHandle, "", row)
            QaidGridRefreshTotalsFromRows()
            QaidGridFocusCellDeferred(rowToken, column, True)
        Finally
            QaidGridLookupSuppressValidate = False
            QaidGridLookupOpening = False
            QaidGridMarkLookupHandled(column)
            QaidGridResumeFillAfterCommit()
            QaidGridResumeFillAfterLookup()
            QaidGridApplyPendingFocus()
            QaidGridApplyPendingFocusDeferred()
        End Try
    End Sub

    ''' <summary>
    ''' Enter opens a lookup only on an empty cell; the cost-tree column also needs EnterTreeCost =
    ''' 1 in ProgDr, and the last lookup column never opens on Enter. Up or Down opens any lookup
    ''' column, and Back or Delete clears it. True means the key was consumed.
    ''' </summary>
    Private Function QaidGridHandleLookupKey(e As KeyEventArgs) As Boolean
        If IsNothing(GridView1.FocusedColumn) Then Return False
        If Not QaidGridIsEditTargetRow(GridView1.FocusedRowHandle) Then Return False
        If Not QaidGridIsLookupColumn(GridView1.FocusedColumn) Then Return False

        If e.KeyCode = Keys.Enter Then

            Dim text As String = (GridView1.GetFocusedRowCellDisplayText(GridView1.FocusedColumn) & "").Trim()
            Dim openLookup As Boolean = False

            If GridView1.FocusedColumn.Name = colTreeName.Name Then
                openLookup = text = ""
            ElseIf GridView1.FocusedColumn.Name = colTreeCostName.Name Then
                openLookup = text = "" AndAlso Not IsNothing(ProgDr) AndAlso OBJ.ToDec(ProgDr("EnterTreeCost")) = 1
            ElseIf GridView1.FocusedColumn.Name = colCurrName.Name Then
                openLookup = text = ""
            End If

            If Not openLookup Then Return False

            QaidGridOpenLookup(GridView1.FocusedColumn)
            e.Handled = True
            e.SuppressKeyPress = True
            Return True
        End If

        If e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
            QaidGridOpenLookup(GridView1.FocusedColumn)
            e.Handled = True
            e.SuppressKeyPress = True
            Return True
        End If

        If e.KeyCode = Keys.Back OrElse e.KeyCode = Keys.Delete Then
            QaidGridClearLookup(GridView1.FocusedColumn)
            e.Handled = True
            e.SuppressKeyPress = True
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' The currency and base amount columns share one editor per side, debit or credit.
    ''' </summary>
    Private Function QaidGridFocusedAmountEditor() As TextEdit
        If IsNothing(GridView1.FocusedColumn) Then Return Nothing
        If GridView1.FocusedColumn.Name = colCurrma.Name OrElse GridView1.FocusedColumn.Name = colma.Name Then Return Currma
        If GridView1.FocusedColumn.Name = colCurrda.Name OrElse GridView1.FocusedColumn.Name = colda.Name Then Return Currda

        Return Nothing
    End Function

    ''' <summary>
    ''' Both the numpad plus key and the main-keyboard plus key count as the add shortcut.
    ''' </summary>
    Private Function QaidGridShortcutIsAddKey(e As KeyEventArgs) As Boolean
        If IsNothing(e) Then Return False
        Return e.KeyCode = Keys.Add OrElse e.KeyCode = Keys.Oemplus
    End Function

    ''' <summary>
    ''' The account column maps to ReverseByBalance, each amount column to its side, and anything
    ''' else to NotSet.
    ''' </summary>
    Private Function QaidGridShortcutModeFromColumn(column As GridColumn) As QaidGridShortcutAmountMode
        If IsNothing(column) Then Return QaidGridShortcutAmountMode.NotSet
        If column.Name = colTreeName.Name Then Return QaidGridShortcutAmountMode.ReverseByBalance
        If column.Name = colCurrma.Name OrElse column.Name = colma.Name Then Return QaidGridShortcutAmountMode.Debit
        If column.Name = colCurrda.Name OrElse column.Name = colda.Name Then Return QaidGridShortcutAmountMode.Credit

        Return QaidGridShortcutAmountMode.NotSet
    End Function

    ''' <summary>
    ''' The out values are reset first, so a False result always leaves Nothing, -1 and False. A
    ''' snapshot is captured only when the row could be focused.
    ''' </summary>
    Private Function QaidGridShortcutGetFocusedRow(originalColumn As GridColumn, ByRef row As DataRow, ByRef rowHandle As Integer, ByRef createdDraft As Boolean) As Boolean
        row = Nothing
        rowHandle = -1
        createdDraft = False

        QaidGridPostEditorValue()

        row = QaidGridGetOrCreateFocusedLookupRow(createdDraft)
        If IsNothing(row) Then Return False

        rowHandle = QaidGridFocusRow(row, originalColumn)
        If rowHandle >= 0 Then QaidGridCaptureSnapshot(rowHandle)

        Return rowHandle >= 0
    End Function

    ''' <summary>
    ''' Returns True at once if the row already has an account. Otherwise it runs the account dialog
    ''' the same way QaidGridOpenLookup does, returns whether an account is set afterwards, and
    ''' removes an empty draft it created; pending focus is left for the caller.
    ''' </summary>
    Private Function QaidGridShortcutOpenTreeIfNeeded(ByRef row As DataRow, originalColumn As GridColumn, createdDraft As Boolean) As Boolean
        If Not QaidGridRowCanRead(row) Then Return False
        If QaidGridLong(row, "TreeID") <> 0 Then Return True

        Dim rowToken As QaidGridRowToken = QaidGridCreateRowToken(row)
        Dim rowSnapshot As Dictionary(Of String, Object) = QaidGridCreateValueSnapshot(row)

        QaidGridLookupOpening = True
        QaidGridLookupSuppressValidate = True
        QaidGridMarkLookupHandled(colTreeName)

        Try
            Dim focusAfterLookupRowHandle As Integer = QaidGridFocusRow(rowToken, colTreeName)
            If focusAfterLookupRowHandle >= 0 Then
                QaidGridCaptureSnapshot(focusAfterLookupRowHandle)
                QaidGridLoadEditorsFromRow(focusAfterLookupRowHandle, row)
            End If

            TreeName_ButtonClick(Nothing, Nothing)

            row = QaidGridRestoreTokenRow(rowToken, rowSnapshot)
            If IsNothing(row) Then Return False

            focusAfterLookupRowHandle = QaidGridFocusRow(rowToken, originalColumn)
            If focusAfterLookupRowHandle >= 0 Then QaidGridCopyEditorsToRow(focusAfterLookupRowHandle, row)

            If QaidGridRowCanRead(row) AndAlso QaidGridLong(row, "TreeID") <> 0 Then
                QaidGridSetTreeDisplayFields(row)
            End If

            If createdDraft AndAlso QaidGridRowCanRead(row) AndAlso QaidGridRowIsEmpty(row) Then
                QaidGridInternalUpdate = True
                Try
                    row.Table.Rows.Remove(row)
                    row = Nothing
                    GridView1.RefreshData()
                    QaidGridClearSnapshot()
                Finally
                    QaidGridInternalUpdate = False
                End Try
                Return False
            End If

            Return QaidGridRowCanRead(row) AndAlso QaidGridLong(row, "TreeID") <> 0
        Finally
            QaidGridLookupSuppressValidate = False
            QaidGridLookupOpening = False
            QaidGridMarkLookupHandled(colTreeName)
            QaidGridResumeFillAfterCommit()
            QaidGridResumeFillAfterLookup()
        End Try

    End Function

    ''' <summary>
    ''' Returns 0 for account 0 without querying; otherwise it reads TreeMelsavel for that TreeID,
    ''' with the ID written into the SQL as a number.
    ''' </summary>
    Private Function QaidGridReadTreeMelsavel(treeIDValue As Long) As Decimal
        If treeIDValue = 0 Then Return 0

        Return OBJ.ToDec(OBJ.GetValue("SELECT TreeMelsavel FROM TblTree WHERE TreeID=" & treeIDValue, "TreeMelsavel"))
    End Function
End Class
