' Decides which editors and buttons of the loaded journal entry accept input, and loads its line
' grid from the database without blocking the form. QaidApplyLoadedDocumentAccessState reads the
' header's ID, delete and wait fields, asks the workflow for an access mode, and lets a branch
' note force that mode to read-only before toggling controls. FillGrid reloads every line together
' with the ma and da sums, and merges started drafts. QaidGridStartSavedRowRefresh reloads one
' line after a save. Both async loads compare the shared QaidGridLoadVersion counter after each
' await, so a result that a newer load has overtaken is dropped.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Threading
Partial Public Class FrmQaidMaly
    Inherits XtraForm

    ''' <summary>
    ''' Identifies a grid row by its stored IDNumber or, for a row that has not been saved, by its
    ''' DraftKey, so rows and grid handles can be found again after the table is rebound.
    ''' </summary>
    Private Structure QaidGridRowToken
        Public IDNumber As Long
        Public DraftKey As String
        Public ReadOnly Property IsEmpty As Boolean
            Get
                ' Empty only when both parts are unset: IDNumber 0 with a blank DraftKey is empty,
                ' while IDNumber 0 with any draft key is not.
                Return IDNumber <= 0 AndAlso String.IsNullOrWhiteSpace(DraftKey)
            End Get
        End Property
    End Structure
    ''' <summary>
    ''' Stores the result in _qaidLoadedAccessMode, which QaidGridRefreshEditState reads at the end
    ''' to set grid editing.
    ''' </summary>
    Private Sub QaidApplyLoadedDocumentAccessState()
        ' Re-apply the canonical loaded-document identity before workflow gates.
        QaidApplyHeaderIdentityToDisplay()
        ' A QaidID of 0 or less means the header has no saved document behind it.
        Dim hasLoadedDocument As Boolean = TelvaBexModule.OBJ.ToDec(QaidID.Text, Nothing) > 0
        Dim isDeletedDocument As Boolean = TelvaBexModule.OBJ.ToDec(Del.Text, Nothing) = 1
        Dim isTransferredDocument As Boolean = TelvaBexModule.OBJ.ToDec(DocumentWait.Text, Nothing) = 0
        ' AndAlso skips the done-flag lookup entirely for an unsaved header, so a new entry is
        ' never treated as closed.
        Dim isClosedDocument As Boolean = hasLoadedDocument AndAlso QaidDoneFlagForCurrentHeader()

        _qaidLoadedAccessMode = VelratoQaidDocumentWorkflow.ResolveAccessMode(
            TelvaBexModule.OBJ.ToDec(DocumentType_Sheet, Nothing),
            QaidLoadedDocumentType(),
            TelvaBexModule.OBJ.ToDec(DocumentWait.Text, Nothing),
            isDeletedDocument,
            isClosedDocument,
            QaidUserCanEditMovement())
        ' Only on a branch database can a non-empty seeded note for this journal ID appear, and it
        ' overrides whatever mode the workflow returned.
        Dim branchCalmNote As String =
            If(SilaBranchMode.IsBranchDatabase,
               SilaBranchMode.SeededNote(SilaBranchHeader.Journal, TelvaBexModule.OBJ.ToDec(QaidID.Text, Nothing), 0),
               String.Empty)

        If branchCalmNote.Length > 0 Then
            _qaidLoadedAccessMode = VelratoQaidDocumentAccessMode.AutomaticReadOnly
        End If

        ' Assigned even when empty, so the note of a previously shown document does not linger.
        SaveStatus.CalmNote = branchCalmNote

        ' Only ManualEditable unlocks the editors; every other mode, including the branch
        ' override, locks them.
        Dim isEditableDocument As Boolean = _qaidLoadedAccessMode = VelratoQaidDocumentAccessMode.ManualEditable
        Dim canManageManualState As Boolean =
            VelratoQaidDocumentWorkflow.CanManageManualDocumentState(TelvaBexModule.OBJ.ToDec(QaidID.Text, Nothing),
                                                                  TelvaBexModule.OBJ.ToDec(DocumentType_Sheet, Nothing),
                                                                  QaidLoadedDocumentType(),
                                                                  QaidUserCanEditMovement(),
                                                                  isClosedDocument)

        BtnNew.Enabled = True
        ' Delete additionally requires QaidCanOfferDelete, while the post button needs only the
        ' manual-state permission.
        BtnDelete.Enabled = canManageManualState AndAlso QaidCanOfferDelete()
        BtnQaidDon.Enabled = canManageManualState

        GroupQaidRow.Enabled = isEditableDocument
        KhazenaMelsavelAlbaky.Enabled = isEditableDocument
        DocumentDate.ReadOnly = Not isEditableDocument
        QaidNote.ReadOnly = Not isEditableDocument
        ' The document number stays locked when numbering has fixed it, even on an editable
        ' document.
        DocumentNo.ReadOnly = Not isEditableDocument OrElse VelratoDocumentNumbering.IsNumberLocked(DocumentNo)

        ReminderDate.ReadOnly = Not isEditableDocument
        ReminderTime.ReadOnly = Not isEditableDocument
        ReminderNote.ReadOnly = Not isEditableDocument

        BtnPrev.Enabled = True
        BtnNext.Enabled = True
        DonDocumentLable.Visible = isClosedDocument

        ' Deleted is checked first, so Del 1 with DocumentWait 0 shows the restore caption rather
        ' than the unpost caption.
        If isDeletedDocument Then
            BtnQaidDon.Text = "إسترجاع القـيد"
        ElseIf isTransferredDocument Then
            BtnQaidDon.Text = "إلغاء تـرحيـل القـيد"
        Else
            BtnQaidDon.Text = "تـرحيـل القـيد"
        End If

        ' Runs last so the grid follows the access mode settled above.
        QaidGridRefreshEditState()
    End Sub
    ''' <summary>
    ''' Reloads a single saved line after it is written, without rebinding the whole grid.
    ''' </summary>
    Private Async Sub QaidGridStartSavedRowRefresh(savedIDNumber As Long, draftKey As String)
        Dim quickMaID As Long = TelvaBexModule.OBJ.ToDec(QaidID.Text, Nothing)
        If quickMaID <= 0 Then Exit Sub
        ' The result is applied only if no later refresh call and no full FillGrid load started
        ' while this query was running.
        Dim requestVersion As Integer = Interlocked.Increment(QaidGridSavedRowRefreshRequestVersion)
        Dim loadVersion As Integer = QaidGridLoadVersion
        Const sumQuery As String = "SELECT SUM(ma) AS SumMa FROM TblQaid WITH (NOLOCK) WHERE QaidID="
        Const sumDaQuery As String = "SELECT SUM(da) AS SumDa FROM TblQaid WITH (NOLOCK) WHERE QaidID="
        Try
            ' The row query is filtered to savedIDNumber, and only its first table is applied to
            ' the bound rows below.
            Dim quickDataSet As DataSet = Await VelratoReadOnlyDataLoader.ExecuteBusinessDataSetAsync(New String() {
                QaidGridBuildRowsSql(quickMaID, savedIDNumber),
                sumQuery & quickMaID,
                sumDaQuery & quickMaID}, 30, CancellationToken.None)
            ' After the await the form may be closed, another document may be shown, or the row
            ' may no longer exist; in each case the result is discarded.
            If IsDisposed OrElse Disposing OrElse
                requestVersion <> QaidGridSavedRowRefreshRequestVersion OrElse
                loadVersion <> QaidGridLoadVersion OrElse
                CLng(TelvaBexModule.OBJ.ToDec(QaidID.Text, Nothing)) <> quickMaID OrElse
                IsNothing(quickDataSet) OrElse
                quickDataSet.Tables.Count = 0 OrElse
                quickDataSet.Tables(0).Rows.Count = 0 Then
                Exit Sub
            End If

            Dim tempQUICK As DataTable = TryCast(GridControl1.DataSource, DataTable)
            If IsNothing(tempQUICK) Then Exit Sub

            QaidGridEnsureDraftKeyColumn(tempQUICK)
            Dim rowToken As New QaidGridRowToken With {.IDNumber = savedIDNumber}
            Dim currentRow As DataRow = QaidGridResolveRowToken(rowToken, tempQUICK)
            ' A row edited again after the save holds newer values than this query, so it is left
            ' unchanged and stays pending.
            Dim hasPendingModification As Boolean = Not IsNothing(currentRow) AndAlso
                                                    currentRow.RowState = DataRowState.Modified
            ' Set around the table changes so grid event handlers can tell programmatic updates
            ' apart; the Finally resets it even on an exception.
            QaidGridInternalUpdate = True
            Try
                If hasPendingModification Then
                    ' A pending modification is newer than this result:
                    ' leave it in the bound table and do not accept it.
                Else
                    QaidRememberLegacyLoadedRows(quickDataSet.Tables(0), False)
                    currentRow = QaidGridApplySingleRowToTable(tempQUICK,
                                                                quickDataSet.Tables(0).Rows(0),
                                                                savedIDNumber,
                                                                draftKey)
                    If Not IsNothing(currentRow) Then
                        QaidGridEnsureSavedRowGridIndex(currentRow, tempQUICK)
                        Try
                            ' Marks the freshly applied row as unchanged so it is not treated as a
                            ' pending edit; an exception here is ignored.
                            currentRow.AcceptChanges()
                        Catch
                        End Try
                    End If
                End If
                QaidGridBoundQaidID = quickMaID
                QaidGridHideDraftKeyColumn()
                Dim currentHandle As Integer = QaidGridFindRowHandle(rowToken)
                If currentHandle >= 0 Then
                    GridView1.RefreshRow(currentHandle)
                End If
                QaidGridRefreshTotalsFromRows()
                ' Recomputed from the bound rows: with system currency 1 and readable rows in
                ' currencies 1, 1, 2 it becomes True; if every row is 1, or no row is readable, it
                ' stays False.
                HasCurr = False
                For Each row As DataRow In tempQUICK.Rows
                    If Not QaidGridRowCanRead(row) Then Continue For
                    If QaidGridLong(row, "CurrID") <> CLng(TelvaBexModule.OBJ.ToDec(TelvaBexModule.SysCurrID, Nothing)) Then
                        HasCurr = True
                        Exit For
                    End If
                Next
            Finally
                QaidGridInternalUpdate = False
            End Try
            ' Pending focus is applied after the internal-update flag is cleared, once immediately
            ' and once deferred.
            QaidGridApplyPendingFocus()
            QaidGridApplyPendingFocusDeferred()
        Catch ex As Exception
        End Try
    End Sub
    Public Async Sub FillGrid(Optional focusedRowIDNumber As Integer = -1, Optional ensureFocusedRowVisible As Boolean = False)
        ' The quick-grid path replaces this whole routine.
        If QaidQuickGridEnabled() Then
            Await QaidQuickFillGridAsync(focusedRowIDNumber, ensureFocusedRowVisible)
            Exit Sub
        End If

        ' While a commit or a lookup is open, the request is queued with the same arguments
        ' instead of replacing the data source underneath it.
        If QaidGridCommitInProgress Then
            QaidGridQueueFillAfterCommit(focusedRowIDNumber, ensureFocusedRowVisible)
            Exit Sub
        End If
        If QaidGridLookupOpening Then
            QaidGridQueueFillAfterLookup(focusedRowIDNumber, ensureFocusedRowVisible)
            Exit Sub
        End If

        Dim parentMaID As Long = TelvaBexModule.OBJ.ToDec(QaidID.Text, Nothing)
        Dim activeCurrID As Long = CLng(TelvaBexModule.SysCurrID)
        ' Each call bumps the version, so any older load still waiting on the database exits after
        ' its await, and any saved-row refresh started earlier is invalidated.
        Dim loadVersion As Integer = Interlocked.Increment(QaidGridLoadVersion)
        Dim rowsSql As String = QaidGridBuildRowsSql(parentMaID, 0)
        Const sumQuery = "SELECT SUM(ma) AS SumMa FROM TblQaid WITH (NOLOCK)  WHERE QaidID="
        Const sumDaQuery = "SELECT SUM(da) AS SumDa FROM TblQaid WITH (NOLOCK)  WHERE QaidID="
        Try
            ' Queries, in order: the lines, the ma sum, the da sum, and lines whose currency
            ' differs from the active one.
            Dim sqlArr() As String = {rowsSql, sumQuery & parentMaID, sumDaQuery & parentMaID, "SELECT CurrID FROM TblQaid WHERE QaidID=" & parentMaID & " AND CurrID<>" & activeCurrID}
            Dim SqlDs As DataSet = Nothing
            Dim RetryCount As Integer = 1

' Retry target used when the row the caller asked to show is missing from the result.
Dta:
            SqlDs = Await VelratoReadOnlyDataLoader.ExecuteBusinessDataSetAsync(sqlArr, 30, CancellationToken.None)
            ' Checked again after every await, including retries.
            If IsDisposed OrElse Disposing OrElse loadVersion <> QaidGridLoadVersion Then Exit Sub
            If QaidGridCommitInProgress Then
                QaidGridQueueFillAfterCommit(focusedRowIDNumber, ensureFocusedRowVisible)
                Exit Sub
            End If
            If QaidGridLookupOpening Then
                QaidGridQueueFillAfterLookup(focusedRowIDNumber, ensureFocusedRowVisible)
                Exit Sub
            End If

            ' RetryCount starts at 1, so the first miss raises it to 2 and re-queries; a second
            ' miss raises it to 3 and falls through.
            If ensureFocusedRowVisible AndAlso
               focusedRowIDNumber > 0 AndAlso
               (SqlDs.Tables.Count = 0 OrElse Not QaidGridTableContainsIDNumber(SqlDs.Tables(0), focusedRowIDNumber)) Then
                RetryCount += 1
                If RetryCount <= 2 Then
                    GoTo Dta
                End If
            End If
            If IsNothing(SqlDs) Then Exit Sub
            Dim rowsTable As DataTable = If(SqlDs.Tables.Count > 0, SqlDs.Tables(0), New DataTable())
            QaidRememberLegacyLoadedRows(rowsTable, True)
            QaidGridEnsureDraftKeyColumn(rowsTable)
            ' Drafts already started for this parent are carried into the new table, so unsaved
            ' lines survive a reload.
            Dim startedDrafts As List(Of Dictionary(Of String, Object)) = QaidGridCaptureStartedDrafts(parentMaID)
            QaidGridMergeStartedDrafts(rowsTable, startedDrafts)
            Dim sumOfOutputAmount = If(SqlDs.Tables.Count > 1 AndAlso SqlDs.Tables(1).Rows.Count > 0, SqlDs.Tables(1).Rows(0)("SumMa"), Nothing)
            Dim sumOfInputAmount = If(SqlDs.Tables.Count > 2 AndAlso SqlDs.Tables(2).Rows.Count > 0, SqlDs.Tables(2).Rows(0)("SumDa"), Nothing)
            Dim hasOtherCurrency As Boolean = SqlDs.Tables.Count > 3 AndAlso SqlDs.Tables(3).Rows.Count > 0
            QaidGridEnsureDefaultCurrency(rowsTable)
            ' When a CurrID column exists, the flag from the fourth query is replaced by a scan of
            ' the merged rows, which includes drafts after default currencies are filled.
            If rowsTable.Columns.Contains("CurrID") Then
                hasOtherCurrency = False
                For Each row As DataRow In rowsTable.Rows
                    If TelvaBexModule.OBJ.ToDec(row("CurrID"), Nothing) <> activeCurrID Then
                        hasOtherCurrency = True
                        Exit For
                    End If
                Next
            End If

            ' If the requested row is still missing after the retry, the grid is not rebound; the
            ' load is only marked complete and pending focus applied.
            If ensureFocusedRowVisible AndAlso
               focusedRowIDNumber > 0 AndAlso
               Not QaidGridTableContainsIDNumber(rowsTable, focusedRowIDNumber) Then
                QaidGridCompletedLoadVersion = loadVersion
                QaidGridApplyPendingFocus()
                QaidGridApplyPendingFocusDeferred()
                Exit Sub
            End If

            ' Binding and focus happen inside one data update; EndDataUpdate runs in the Finally
            ' even if binding throws.
            GridView1.BeginDataUpdate()
            Try
                GridControl1.DataSource = rowsTable
                QaidGridHideDraftKeyColumn()
                QaidGridBoundQaidID = parentMaID
                ' A sum over no lines comes back as DBNull and is captured as 0.
                CaptureQaidOutputTotals(If(IsDBNull(sumOfOutputAmount), 0D, CDec(sumOfOutputAmount)), If(IsDBNull(sumOfInputAmount), 0D, CDec(sumOfInputAmount)))
                SumMa.Text = TelvaBexModule.OBJ.ToDec(sumOfOutputAmount, "n3")
                SumDa.Text = TelvaBexModule.OBJ.ToDec(sumOfInputAmount, "n3")
                HasCurr = hasOtherCurrency
                ' Database sums exclude unsaved drafts, so totals are recomputed from the rows
                ' whenever drafts were merged.
                If startedDrafts.Count > 0 Then
                    QaidGridRefreshTotalsFromRows()
                End If
                Dim focusedHandle As Integer = QaidGridFindRowHandle(New QaidGridRowToken With {.IDNumber = focusedRowIDNumber})
                If focusedHandle >= 0 Then
                    GridView1.RefreshRow(focusedHandle)
                End If
                FocusRowByID(focusedRowIDNumber)
            Finally
                GridView1.EndDataUpdate()
            End Try
            ' The completed version is recorded only after a successful bind, before copy
            ' publication is acknowledged.
            QaidGridCompletedLoadVersion = loadVersion
            QaidAcknowledgeCopyPublication()
            QaidGridApplyPendingFocus()
            QaidGridApplyPendingFocusDeferred()

        Catch ex As Exception
            ' A failure is logged with a fixed diagnostic code, and the user is told unless the
            ' form has already been disposed.
            VelratoQaidWorkflowDiagnostics.Write("LINES_LOAD_FAILED", TelvaBexModule.OBJ.ToDec(QaidID.Text, Nothing), "GRID_LOAD_EXCEPTION")
            If Not IsDisposed Then TelvaBexModule.ShowMessage("تعذر تحميل بنود القيد الآن. الرجاء إعادة المحاولة.", "خطأ في تحميل القيود")
        End Try
    End Sub
End Class
