' Manages the form's entry grid: keyboard focus, committing the focused row, and unsaved draft
' rows. Focus on QaidNote is requested through a version counter, and each request is applied and
' then re-checked with BeginInvoke until it holds or a newer request replaces it. A commit posts
' the active editor, turns the grid's new-item row into a real DataRow, saves it, and stamps the
' saved row, arming a short window in which the next RowChanged for that IDNumber is ignored.
' Started unsaved rows are snapshotted as dictionaries so they can be merged into a newly bound
' table, with rows whose draft key already exists skipped. QaidGridDraftNavigationPosting and
' QaidGridInternalUpdate are set around this work and reset in Finally blocks.
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports System.ComponentModel
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI

Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Runs the pending grid focus again once the messages already queued have been processed; if
    ''' the post fails, for example because the window handle is gone, the failure is ignored.
    ''' </summary>
    Private Sub QaidGridApplyPendingFocusDeferred()
        Try
            Me.BeginInvoke(CType(Sub()
                                    QaidGridApplyPendingFocus()
                                End Sub, MethodInvoker))
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Only the newest request acts, because any later request has already raised
    ''' QaidGridFocusRequestVersion. Unless forceFocus is set, focus moves only while QaidID reads
    ''' as 0, which is a header that has no ID yet. A read-only or disabled note is never focused.
    ''' </summary>
    Private Sub QaidGridApplyQaidNoteFocus(ByVal requestVersion As Integer,
                                           ByVal scheduleVerification As Boolean,
                                           ByVal forceFocus As Boolean)
        If requestVersion <> QaidGridFocusRequestVersion Then
            Return
        End If

        If Not forceFocus AndAlso TelvaBexModule.OBJ.ToDec(QaidID.Text, Nothing) <> 0 Then
            Return
        End If
        If QaidNote.ReadOnly OrElse Not QaidNote.Enabled Then
            Return
        End If

        Me.ActiveControl = QaidNote
        QaidNote.Focus()
        ' Selecting all the text means typing replaces the existing note instead of appending to
        ' it.
        QaidNote.SelectAll()

        If scheduleVerification Then
            Try
                Me.BeginInvoke(CType(Sub()
                                        QaidGridVerifyQaidNoteFocus(requestVersion, 0)
                                    End Sub, MethodInvoker))
            Catch
            End Try
        End If
    End Sub

    ' Runs after the queued messages: a stale request stops; a note that lost the focus gets it
    ' again and is checked once more, up to three passes.
    Private Sub QaidGridVerifyQaidNoteFocus(ByVal requestVersion As Integer, ByVal attempt As Integer)
        If requestVersion <> QaidGridFocusRequestVersion OrElse IsDisposed OrElse QaidNote.ContainsFocus OrElse attempt >= 3 Then Return
        ' This re-apply passes scheduleVerification False, so only this method schedules the next
        ' pass and a request never runs two verification chains.
        QaidGridApplyQaidNoteFocus(requestVersion, False, False)
        Try
            Me.BeginInvoke(CType(Sub() QaidGridVerifyQaidNoteFocus(requestVersion, attempt + 1), MethodInvoker))
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The atomic increment makes every earlier queued apply or verify call stale. Clearing the
    ''' pending grid focus keeps a deferred grid focus from taking focus back from the note.
    ''' </summary>
    Private Sub QaidGridQueueQaidNoteFocus(ByVal forceFocus As Boolean)
        Dim requestVersion As Integer = Threading.Interlocked.Increment(QaidGridFocusRequestVersion)
        QaidGridClearPendingFocus()
        ' One attempt is made now, without its own verification, because the single verification
        ' chain for this request is posted just below.
        QaidGridApplyQaidNoteFocus(requestVersion, False, forceFocus)
        Try
            Me.BeginInvoke(CType(Sub()
                                    QaidGridVerifyQaidNoteFocus(requestVersion, 0)
                                End Sub, MethodInvoker))
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Picks where typing starts when an entry opens. A header without an ID gets the note box.
    ''' Editable rows get row handle 0 at the first entry column. Otherwise the row whose IDNumber
    ''' matches IDNumber.Text is focused on the tree-name column, and only if that number is
    ''' non-zero.
    ''' </summary>
    Private Sub QaidGridQueueInitialEntryFocus()
        If TelvaBexModule.OBJ.ToDec(QaidID.Text, Nothing) = 0 Then
            QaidGridQueueQaidNoteFocus(False)
            Return
        End If

        If QaidGridCanEditRows() Then
            QaidGridSetPendingFocus(0L, QaidGridFirstEntryColumn(), True, True, True)
        Else
            Dim currentQaidMalyID As Object = TelvaBexModule.OBJ.ToDec(IDNumber.Text, Nothing)
            If currentQaidMalyID <> 0 Then
                QaidGridSetPendingFocus(CLng(currentQaidMalyID), Me.colTreeName, False, True, False)
            End If
        End If

        ' The pending focus is applied once now and once more after the queued messages have been
        ' processed.
        QaidGridApplyPendingFocus()
        QaidGridApplyPendingFocusDeferred()
    End Sub

    ''' <summary>
    ''' Gives a saved row with no positive GridIndex its rank among readable rows by IDNumber. Rows
    ''' with IDNumber 5, 9 and 12 and a target row of 9 count 5 and 9, so the row gets GridIndex 2.
    ''' The row itself is counted when it is readable.
    ''' </summary>
    Private Sub QaidGridEnsureSavedRowGridIndex(ByVal row As DataRow,
                                                ByVal table As DataTable)
        If Not QaidGridRowCanWrite(row) OrElse IsNothing(table) OrElse Not table.Columns.Contains("GridIndex") Then Return
        If TelvaBexModule.OBJ.ToDec(QaidGridGetField(row, "GridIndex"), Nothing) > 0 Then Return

        Dim nextIndex As Integer = 0
        Dim currentQaidMalyID As Long = QaidGridLong(row, "IDNumber")
        For Each currentRow As DataRow In table.Rows
            If QaidGridRowCanRead(currentRow) AndAlso QaidGridLong(currentRow, "IDNumber") > 0 AndAlso QaidGridLong(currentRow, "IDNumber") <= currentQaidMalyID Then
                nextIndex += 1
            End If
        Next

        ' A row whose IDNumber is 0 or negative counts no rows, so it falls back to index 1.
        If nextIndex <= 0 Then nextIndex = 1
        QaidGridSetField(row, "GridIndex", nextIndex)
    End Sub

    ''' <summary>
    ''' The token is resolved to the live row, and nothing is done if it no longer resolves. The row
    ''' then receives the IDNumber from the last save and the current header values; QaidMalyID is
    ''' written as both QaidMalyID and DocumentID.
    ''' </summary>
    Private Sub QaidGridMarkCommittedRow(ByVal token As QaidGridRowToken)
        Dim row As DataRow = QaidGridResolveRowToken(token, Nothing)
        If IsNothing(row) Then Return

        If QaidGridLastSavedIDNumber > 0 Then
            QaidGridSetField(row, "IDNumber", QaidGridLastSavedIDNumber)
        End If

        QaidGridSetField(row, "QaidID", TelvaBexModule.OBJ.ToDec(QaidID.Text, Nothing))
        QaidGridSetField(row, "QaidMalyID", TelvaBexModule.OBJ.ToDec(QaidMalyID.Text, Nothing))
        QaidGridSetField(row, "DocumentType", DocumentType_Sheet)
        QaidGridSetField(row, "DocumentID", TelvaBexModule.OBJ.ToDec(QaidMalyID.Text, Nothing))
        QaidGridSetField(row, "DocumentWait", 1)
        QaidGridSetField(row, "Del", 0)

        Dim savedIDNumber As Long = QaidGridLong(row, "IDNumber")
        ' Only a row with a positive IDNumber is treated as committed. AcceptChanges makes it
        ' Unchanged, so it no longer shows as a pending edit, and a failure there is ignored.
        If savedIDNumber > 0 Then
            QaidGridEnsureSavedRowGridIndex(row, row.Table)
            Try
                row.AcceptChanges()
            Catch
            End Try
            QaidGridBoundQaidID = CLng(TelvaBexModule.OBJ.ToDec(QaidID.Text, Nothing))
            ' This arms QaidGridShouldSkipRowChanged for this IDNumber for 750 ms, a window that
            ' covers the RowChanged the refresh below can raise.
            QaidGridSkipNextRowChangedIDNumber = savedIDNumber
            QaidGridSkipNextRowChangedUntil = DateTime.UtcNow.AddMilliseconds(750)
            GridView1.RefreshData()
        End If
    End Sub

    Private Sub QaidGridMarkCommittedRow(ByVal row As DataRow)
        QaidGridMarkCommittedRow(QaidGridCreateRowToken(row))
    End Sub

    ''' <summary>
    ''' Each arming returns True once. If the IDNumber matches and the window is still open, the
    ''' state is cleared and True is returned. Once the window has passed, the state is cleared and
    ''' False is returned. A null, deleted or IDNumber-0 row returns False and leaves the armed
    ''' state alone. For example, with ID 42 armed at time t, a RowChanged at t+200 ms returns True
    ''' and a second one returns False.
    ''' </summary>
    Private Function QaidGridShouldSkipRowChanged(ByVal row As DataRow) As Boolean
        If IsNothing(row) OrElse row.RowState = DataRowState.Deleted Then Return False

        Dim currentQaidMalyID As Long = QaidGridLong(row, "IDNumber")
        If currentQaidMalyID = 0 Then Return False

        If QaidGridSkipNextRowChangedIDNumber = currentQaidMalyID AndAlso DateTime.UtcNow <= QaidGridSkipNextRowChangedUntil Then
            QaidGridSkipNextRowChangedIDNumber = 0
            QaidGridSkipNextRowChangedUntil = DateTime.MinValue
            Return True
        End If

        If DateTime.UtcNow > QaidGridSkipNextRowChangedUntil Then
            QaidGridSkipNextRowChangedIDNumber = 0
            QaidGridSkipNextRowChangedUntil = DateTime.MinValue
        End If

        Return False
    End Function

    ''' <summary>
    ''' With no active editor this returns True. If the grid rejects the posted value, or posting
    ''' throws, an error message is returned in errorText and the result is False. The exception is
    ''' recorded through VelratoFailureDiagnostics.
    ''' </summary>
    Private Function QaidGridPostEditorForCommit(ByRef errorText As String) As Boolean
        errorText = ""

        Try
            If Not IsNothing(GridView1.ActiveEditor) AndAlso Not GridView1.PostEditor() Then
                errorText = "القيمة غير صحيحة"
                Return False
            End If
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "FrmQaidMaly.QaidGridPostEditorForCommit", "", Nothing)
            errorText = "تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة."
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Posts the editor when leaving an unsaved row. draftRowHandle starts at the focused handle,
    ''' so the caller has a handle even when posting fails. QaidGridDraftNavigationPosting stays
    ''' True for the whole call and is cleared in Finally on every return.
    ''' </summary>
    Private Function QaidGridPostDraftEditor(ByRef errorText As String,
                                             ByRef draftRow As DataRow,
                                             ByRef draftRowHandle As Integer) As Boolean
        errorText = ""
        draftRow = Nothing
        draftRowHandle = GridView1.FocusedRowHandle

        QaidGridDraftNavigationPosting = True
        Try
            If Not QaidGridPostEditorForCommit(errorText) Then Return False

            Dim rowHandle As Integer = GridView1.FocusedRowHandle
            draftRowHandle = rowHandle
            ' For the new-item row, the row is normalized in place and draftRow stays Nothing.
            If rowHandle = GridControl.NewItemRowHandle Then
                QaidGridNormalizeRow(rowHandle, "", Nothing)
                Return True
            End If

            draftRow = QaidGridGetDataRow(rowHandle)
            If IsNothing(draftRow) OrElse draftRow.RowState = DataRowState.Deleted Then Return False

            ' The handle is read again after refocusing the row. When the result is negative,
            ' defaults, normalization and totals are skipped, but the call still reports success.
            rowHandle = QaidGridFocusRow(draftRow, GridView1.FocusedColumn)
            draftRowHandle = rowHandle
            If rowHandle >= 0 Then
                QaidGridApplyDefaultRow(draftRow)
                QaidGridNormalizeRow(rowHandle, "", Nothing)
                QaidGridRefreshTotalsFromRows()
            End If

            Return True
        Finally
            QaidGridDraftNavigationPosting = False
        End Try
    End Function

    ''' <summary>
    ''' Posts the editor, resolves the focused row, refocuses it and saves it. A new-item row is
    ''' first turned into a table row. When no row can be resolved, the result is True and
    ''' committedRow is Nothing, so there is nothing to save and nothing fails.
    ''' </summary>
    Private Function QaidGridTryCommitFocusedRow(ByRef errorText As String,
                                                 ByRef committedRow As DataRow,
                                                 ByRef savedThisCommit As Boolean) As Boolean
        errorText = ""
        committedRow = Nothing
        savedThisCommit = False

        If Not QaidGridPostEditorForCommit(errorText) Then Return False

        Dim row As DataRow = Nothing
        Dim rowHandle As Integer = GridView1.FocusedRowHandle
        If rowHandle = GridControl.NewItemRowHandle Then
            Dim createdRow As Boolean = False
            row = QaidGridGetOrCreateFocusedLookupRow(createdRow)
        Else
            row = QaidGridGetDataRow(rowHandle)
        End If
        If IsNothing(row) Then Return True

        rowHandle = QaidGridFocusRow(row, GridView1.FocusedColumn)

        ' Both save results are reset first, so savedThisCommit and QaidGridLastSavedIDNumber
        ' describe only this save.
        QaidGridLastSaveSucceeded = False
        QaidGridLastSavedIDNumber = 0
        If Not QaidGridTrySaveRow(rowHandle, errorText, row) Then
            ' When the save fails, the row is still returned so the caller has the row that
            ' failed.
            committedRow = row
            Return False
        End If

        savedThisCommit = QaidGridLastSaveSucceeded

        ' A row that the save left deleted returns True with committedRow Nothing.
        If Not IsNothing(row) AndAlso row.RowState <> DataRowState.Deleted Then
            committedRow = row
        End If
        Return True
    End Function

    ''' <summary>
    ''' When the new-item row is being edited in this column, the editor's EditValue is read, so
    ''' text that has been typed but not yet posted is included. Columns are matched by Name, and
    ''' any exception yields Nothing.
    ''' </summary>
    Private Function QaidGridNewItemCellValue(ByVal column As GridColumn) As Object
        If IsNothing(column) Then Return Nothing

        Try
            If GridView1.FocusedRowHandle = GridControl.NewItemRowHandle AndAlso
               Not IsNothing(GridView1.ActiveEditor) AndAlso
               Not IsNothing(GridView1.FocusedColumn) AndAlso
               GridView1.FocusedColumn.Name = column.Name Then
                Return GridView1.ActiveEditor.EditValue
            End If

            Return GridView1.GetRowCellValue(GridControl.NewItemRowHandle, column)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Nothing, DBNull and text that is empty or only spaces count as no value.
    ''' </summary>
    Private Function QaidGridNewItemValueHasText(ByVal value As Object) As Boolean
        If IsNothing(value) OrElse IsDBNull(value) Then Return False
        Return value.ToString().Trim() <> ""
    End Function

    Private Sub QaidGridCopyNewItemDecimalValue(ByVal row As DataRow,
                                                ByVal fieldName As String,
                                                ByVal column As GridColumn)
        Dim value As Object = QaidGridNewItemCellValue(column)
        ' An empty cell leaves the field as the defaults set it.
        If QaidGridNewItemValueHasText(value) Then
            ' The trimmed text goes through TelvaBexModule.CalcQema, and the result is stored as
            ' decimal.
            Dim calculatedValue As Double = TelvaBexModule.CalcQema(value.ToString().Trim())
            If IsNothing(calculatedValue) Then
                QaidGridSetField(row, fieldName, TelvaBexModule.OBJ.ToDec(value, Nothing))
            Else
                QaidGridSetField(row, fieldName, TelvaBexModule.OBJ.ToDec(calculatedValue, Nothing))
            End If
        End If
    End Sub

    Private Sub QaidGridCopyNewItemIntegerValue(ByVal row As DataRow,
                                                ByVal fieldName As String,
                                                ByVal column As GridColumn)
        Dim value As Object = QaidGridNewItemCellValue(column)
        If QaidGridNewItemValueHasText(value) Then
            ' CInt rounds halves to even, so 2.5 becomes 2 and 3.5 becomes 4. A value outside the
            ' Integer range makes CInt throw.
            QaidGridSetField(row, fieldName, CInt(TelvaBexModule.OBJ.ToDec(value, Nothing)))
        End If
    End Sub

    Private Sub QaidGridCopyNewItemLongValue(ByVal row As DataRow,
                                             ByVal fieldName As String,
                                             ByVal column As GridColumn)
        Dim value As Object = QaidGridNewItemCellValue(column)
        If QaidGridNewItemValueHasText(value) Then
            Dim valueNumber As Object = TelvaBexModule.OBJ.ToDec(value, Nothing)
            ' A zero ID is not copied, so a cell reading 0 keeps the default. The stored value is
            ' the decimal returned by ToDec.
            If valueNumber <> 0D Then
                QaidGridSetField(row, fieldName, valueNumber)
            End If
        End If
    End Sub

    Private Sub QaidGridCopyNewItemTextValue(ByVal row As DataRow,
                                             ByVal fieldName As String,
                                             ByVal column As GridColumn)
        Dim value As Object = QaidGridNewItemCellValue(column)
        If QaidGridNewItemValueHasText(value) Then
            QaidGridSetField(row, fieldName, value.ToString().Trim())
        End If
    End Sub

    ''' <summary>
    ''' Copies every entry column of the grid's new-item row into a DataRow, ignoring empty cells.
    ''' The currency default is applied after the copy, and the tree display fields are rebuilt only
    ''' when a TreeID was set.
    ''' </summary>
    Private Sub QaidGridCopyNewItemValuesToRow(ByVal row As DataRow)
        If IsNothing(row) Then Return

        QaidGridCopyNewItemDecimalValue(row, "Currma", Me.colCurrma)
        QaidGridCopyNewItemDecimalValue(row, "Currda", Me.colCurrda)
        QaidGridCopyNewItemDecimalValue(row, "CurrSarf", Me.colCurrSarf)
        QaidGridCopyNewItemDecimalValue(row, "ma", Me.colma)
        QaidGridCopyNewItemDecimalValue(row, "da", Me.colda)
        QaidGridCopyNewItemTextValue(row, "Note", Me.colNote)

        QaidGridCopyNewItemLongValue(row, "CurrID", Me.colCurrID)
        QaidGridCopyNewItemTextValue(row, "CurrName", Me.colCurrName)

        QaidGridCopyNewItemLongValue(row, "TreeID", Me.colTreeID)
        QaidGridCopyNewItemTextValue(row, "TreeName", Me.colTreeName)
        QaidGridCopyNewItemTextValue(row, "TreeParentName", Me.colTreeParentName)
        QaidGridCopyNewItemTextValue(row, "TreeCostName", Me.colTreeCostName)

        QaidGridCopyNewItemLongValue(row, "GarmetraAmalID", Me.colGarmetraAmalID)
        QaidGridCopyNewItemTextValue(row, "GarmetraAmalName", Me.colGarmetraAmalName)
        QaidGridCopyNewItemIntegerValue(row, "GarmetraAmalHarakaType", Me.colGarmetraAmalHarakaType)

        QaidGridEnsureDefaultCurrency(row)
        If QaidGridLong(row, "TreeID") <> 0 Then
            QaidGridSetTreeDisplayFields(row)
        End If
    End Sub

    ''' <summary>
    ''' A focused row that already exists is returned unchanged. Otherwise a new row is built from
    ''' the defaults plus the new-item values and added to the table.
    ''' </summary>
    Private Function QaidGridGetOrCreateFocusedLookupRow(ByRef createdDraft As Boolean) As DataRow
        createdDraft = False

        Dim table As DataTable = QaidGridGetDataTable()
        If IsNothing(table) Then Return Nothing

        ' The column is saved before posting so the new row is refocused where the user was
        ' working.
        Dim requestedColumn As GridColumn = GridView1.FocusedColumn
        QaidGridPostEditorValue()

        If GridView1.FocusedRowHandle <> GridControl.NewItemRowHandle Then
            Dim existingRow As DataRow = QaidGridGetDataRow(GridView1.FocusedRowHandle)
            If Not IsNothing(existingRow) Then Return existingRow
        End If

        Dim row As DataRow = table.NewRow()
        QaidGridApplyDefaultRow(row)
        QaidGridCopyNewItemValuesToRow(row)

        Try
            ' The grid's own new-item edit is cancelled before the row is added, so the typed
            ' values appear once, as the added row.
            If GridView1.FocusedRowHandle = GridControl.NewItemRowHandle Then
                GridView1.CancelUpdateCurrentRow()
            End If
        Catch
        End Try

        table.Rows.Add(row)
        createdDraft = True
        GridView1.RefreshData()
        QaidGridFocusRow(row, requestedColumn)
        Return row
    End Function

    Private Function QaidGridRowIsEmpty(ByVal rowHandle As Integer) As Boolean
        Return QaidGridRowIsEmpty(QaidGridGetDataRow(rowHandle))
    End Function

    ''' <summary>
    ''' Only user-entered fields are checked here; IDNumber is left out. A saved row cleared of all
    ''' its values is therefore empty, while QaidGridRowHasStarted still reports it as started.
    ''' </summary>
    Private Function QaidGridRowIsEmpty(ByVal row As DataRow) As Boolean
        If IsNothing(row) Then Return True
        If QaidGridLong(row, "TreeID") <> 0 Then Return False
        If QaidGridDec(row, "Currma") <> 0 OrElse QaidGridDec(row, "Currda") <> 0 Then Return False
        If QaidGridDec(row, "ma") <> 0 OrElse QaidGridDec(row, "da") <> 0 Then Return False
        If QaidGridLong(row, "GarmetraAmalID") <> 0 Then Return False
        If QaidGridText(row, "Note") <> "" Then Return False
        Return True
    End Function

    Private Function QaidGridRowHasStarted(ByVal row As DataRow) As Boolean
        If IsNothing(row) Then Return False
        If QaidGridLong(row, "IDNumber") <> 0 Then Return True
        If QaidGridLong(row, "TreeID") <> 0 Then Return True
        If QaidGridLong(row, "GarmetraAmalID") <> 0 Then Return True
        If QaidGridDec(row, "Currma") <> 0 OrElse QaidGridDec(row, "Currda") <> 0 Then Return True
        If QaidGridDec(row, "ma") <> 0 OrElse QaidGridDec(row, "da") <> 0 Then Return True
        If QaidGridText(row, "Note") <> "" Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Columns with an Expression are computed and cannot be assigned, so they are left out of the
    ''' snapshot. Keys ignore case, matching DataTable column lookup.
    ''' </summary>
    Private Function QaidGridCreateValueSnapshot(ByVal row As DataRow) As Dictionary(Of String, Object)
        If Not QaidGridRowCanRead(row) Then Return Nothing

        Dim result As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        For Each column As DataColumn In row.Table.Columns
            If column.Expression.Trim() = "" Then
                result(column.ColumnName) = QaidGridGetField(row, column.ColumnName)
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Returns the live row when the token still resolves. Otherwise only a never-saved draft, one
    ''' with IDNumber not positive and with a snapshot, is rebuilt from the snapshot values whose
    ''' columns exist in the table, with its draft key restored.
    ''' </summary>
    Private Function QaidGridRestoreTokenRow(ByVal token As QaidGridRowToken,
                                             ByVal snapshot As Dictionary(Of String, Object)) As DataRow
        Dim row As DataRow = QaidGridResolveRowToken(token, Nothing)
        If Not IsNothing(row) Then Return row

        If token.IDNumber > 0 OrElse IsNothing(snapshot) Then Return Nothing

        Dim table As DataTable = QaidGridGetDataTable()
        If IsNothing(table) Then Return Nothing

        row = table.NewRow()
        For Each item As KeyValuePair(Of String, Object) In snapshot
            If table.Columns.Contains(item.Key) Then
                QaidGridSetField(row, item.Key, item.Value)
            End If
        Next

        If token.DraftKey <> "" Then
            QaidGridSetField(row, QaidGridDraftKeyFieldName, token.DraftKey)
        End If

        QaidGridApplyDefaultRow(row)
        table.Rows.Add(row)
        GridView1.RefreshData()
        Return row
    End Function

    Private Function QaidGridSnapshotStartedDraft(ByVal row As DataRow) As Dictionary(Of String, Object)
        ' The draft currently being saved is skipped, so it is not carried over as a duplicate of
        ' the row the save creates.
        If QaidGridSavingDraftKey <> "" AndAlso QaidGridDraftKey(row) = QaidGridSavingDraftKey Then
            Return Nothing
        End If

        ' Only unsaved rows (IDNumber 0) that hold some user value are snapshotted.
        If Not QaidGridRowCanRead(row) OrElse QaidGridLong(row, "IDNumber") <> 0 OrElse Not QaidGridRowHasStarted(row) Then
            Return Nothing
        End If

        Return QaidGridCreateValueSnapshot(row)
    End Function

    ''' <summary>
    ''' Builds a row for the new-item values but never adds it to the table. It returns Nothing
    ''' unless the new-item row is focused and has some value.
    ''' </summary>
    Private Function QaidGridCreateNewItemDraftSnapshot() As DataRow
        If GridView1.FocusedRowHandle <> GridControl.NewItemRowHandle Then Return Nothing

        Dim table As DataTable = QaidGridGetDataTable()
        If IsNothing(table) Then Return Nothing

        Dim row As DataRow = table.NewRow()
        QaidGridApplyDefaultRow(row)
        QaidGridCopyNewItemValuesToRow(row)
        If Not QaidGridRowHasStarted(row) Then Return Nothing

        Return row
    End Function

    Private Function QaidGridCaptureStartedDrafts(ByVal targetQaidID As Long) As List(Of Dictionary(Of String, Object))
        Dim result As New List(Of Dictionary(Of String, Object))()
        Dim originalTable As DataTable = QaidGridGetDataTable()
        ' This covers a header that was bound with ID 0 and then saved. If the last row save
        ' succeeded and its IDNumber is in the current table, drafts are still captured. For
        ' example, with bound ID 0, a saved IDNumber of 17 present in the table and a target of
        ' 305, capture goes ahead even though 0 differs from 305.
        Dim draftInRemovedTable As Boolean = (QaidGridBoundQaidID = 0) AndAlso
                                             targetQaidID <> 0 AndAlso
                                             QaidGridLastSaveSucceeded AndAlso
                                             QaidGridLastSavedIDNumber <> 0 AndAlso
                                             QaidGridTableContainsIDNumber(originalTable, QaidGridLastSavedIDNumber)
        ' Drafts from a table bound to a different header are never carried over, so the result is
        ' an empty list.
        If QaidGridBoundQaidID <> targetQaidID AndAlso
           Not draftInRemovedTable Then
            Return result
        End If

        QaidGridDraftNavigationPosting = True
        Try
            QaidGridPostEditorValue()

            If Not IsNothing(originalTable) Then
                For Each row As DataRow In originalTable.Rows
                    Dim draft As Dictionary(Of String, Object) = QaidGridSnapshotStartedDraft(row)
                    If Not IsNothing(draft) Then
                        result.Add(draft)
                    End If
                Next
            End If

            Dim newItemDraft As DataRow = QaidGridCreateNewItemDraftSnapshot()
            ' The new-item row goes through the same checks for the saving draft key and IDNumber
            ' as the table rows.
            Dim newItemDraftSnapshot As Dictionary(Of String, Object) = QaidGridSnapshotStartedDraft(newItemDraft)
            If Not IsNothing(newItemDraftSnapshot) Then
                result.Add(newItemDraftSnapshot)
            End If
        Finally
            QaidGridDraftNavigationPosting = False
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Adds each captured draft to the newly bound table as a new row. A draft is skipped when its
    ''' key is already present, so merging the same list twice adds nothing.
    ''' </summary>
    Private Sub QaidGridMergeStartedDrafts(ByVal targetTable As DataTable,
                                           ByVal drafts As List(Of Dictionary(Of String, Object)))
        If IsNothing(targetTable) OrElse IsNothing(drafts) OrElse drafts.Count = 0 Then Return

        ' The draft key column is ensured first so each added row can keep its key.
        QaidGridEnsureDraftKeyColumn(targetTable)
        QaidGridInternalUpdate = True
        Try
            For Each values As Dictionary(Of String, Object) In drafts
                Dim draftKey As String = ""
                If values.ContainsKey(QaidGridDraftKeyFieldName) AndAlso
                   Not IsNothing(values(QaidGridDraftKeyFieldName)) AndAlso
                   Not IsDBNull(values(QaidGridDraftKeyFieldName)) Then
                    draftKey = values(QaidGridDraftKeyFieldName).ToString().Trim()
                End If

                If QaidGridDraftKeyExists(targetTable, draftKey) Then
                    Continue For
                End If

                Dim row As DataRow = targetTable.NewRow()
                For Each item As KeyValuePair(Of String, Object) In values
                    If targetTable.Columns.Contains(item.Key) Then
                        QaidGridSetField(row, item.Key, item.Value)
                    End If
                Next
                ' Defaults are applied after the snapshot values are copied, and
                ' QaidGridInternalUpdate stays True for all the additions, including when one of
                ' them throws.
                QaidGridApplyDefaultRow(row)
                targetTable.Rows.Add(row)
            Next
        Finally
            QaidGridInternalUpdate = False
        End Try
    End Sub
End Class
