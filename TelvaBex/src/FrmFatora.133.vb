' Handles the store picker button on the invoice form. A delete-glyph click is rerouted to the
' Delete-key path, and locked or disallowed edits stop early; otherwise a search dialog picks a
' new store. For a saved document the change is then persisted in one of two ways: a direct header
' UPDATE for an awaiting manufacturing sheet with no products, or a full save preceded by an
' optional choice of how lines move, held in _pendingLineStoreMove and
' _pendingLineStoreMoveAllSql. A successful change on a saved document is logged to user history
' with the old and new store names.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Partial Public Class FrmFatora
    Inherits XtraForm

    Private Async Sub StoreName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles StoreName.ButtonClick
        ' The delete glyph is marked on the sender and then handled exactly like a Delete key
        ' press on the editor.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            StoreName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        ' A read-only or disabled editor, or a visible DonDocumentLable, blocks the change and
        ' only reports the locked edit.
        If StoreName.ReadOnly OrElse Not StoreName.Enabled OrElse DonDocumentLable.Visible Then
            NotifyLockedEditAttempt()
            Exit Sub
        End If

        If UserDr IsNot Nothing Then
            ' A user row whose ChangeStore converts to 0 forbids store changes; with no UserDr
            ' this check is skipped.
            If OBJ.ToDec(UserDr.Item("ChangeStore"), Nothing) = 0 Then Exit Sub
        End If

        ' The extra gates apply only to a saved document: a non-zero Del, a missing Edit
        ' permission, an approved integrated expense document, pending item entry, a failed totals
        ' check or an unfinished PendingSaveQaidTask each end the handler.
        If OBJ.ToDec(FatoraID.Text, Nothing) > 0 Then
            If OBJ.ToDec(Del.Text, Nothing) <> 0 Then Exit Sub
            If Not SilaPermissionEvaluator.CanExecuteDocument(FormType_Number, "Edit", True) Then Exit Sub
            If IsIntegratedExpenseDocument AndAlso OBJ.ToDec(DocumentWait.Text, Nothing) <> 1 Then
                XtraMessageBox.Show("ألغِ اعتماد الفاتورة أولاً، ثم غيّر مخزنها وأعد اعتمادها.", "تغيير المخزن", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            If HasPendingItemEntry() OrElse Not EnsurePendingFatoraTotalsBeforeSave() Then Exit Sub
            If PendingSaveQaidTask IsNot Nothing AndAlso Not PendingSaveQaidTask.IsCompleted Then Exit Sub
        End If

        ' Column filters, find filter, grouping and sorting on the grid are all cleared before the
        ' store changes.
        GridView1.ClearColumnsFilter()
        GridView1.ClearFindFilter()
        GridView1.ClearGrouping()
        GridView1.ClearSorting()

        ' The old ID and name are kept so that every rollback below can put them back.
        Dim OldStID = OBJ.ToDec(StoreID.Text, Nothing)
        Dim OldStoreName = StoreName.Text.Trim
        Dim StSrch As New FrmSearch()
        ' DocumentStoreCondition is appended after WHERE 1=1, so its text joins the query as
        ' further conditions.
        StSrch.Query = "SELECT StoreID AS i, StoreID AS no, StoreName AS name FROM TblStore WHERE 1=1" & DocumentStoreCondition() & " "
        StSrch.GridView1.Columns.ColumnByName("colName").Caption = "اسم المخـزن"
        Using StSrch
            StSrch.ShowDialog()
            ' A ReturnedNo of 0 means nothing was picked, and the store fields stay as they were.
            If StSrch.ReturnedNo = 0 Then Exit Sub
            StoreID.Text = StSrch.ReturnedNo
            StoreName.Text = StSrch.ReturnedName
        End Using

        ItemBarcode.Text = ""
        ItemBarcode.Select()

        Dim newStoreText = StoreName.Text.Trim
        Dim pendingLineMoveLogSuffix As String = ""

        ' Manufacturing sheets that are still awaiting (DocumentWait = 1) with no products only
        ' update the header StoreID. No lines are moved and no full save runs. The WHERE also
        ' requires DocumentWait=1 on the row.
        If IsManufacturingBatchUiActive AndAlso ManufacturingBatchSnapshotReady AndAlso Not HasManufacturingBatchProducts _
           AndAlso OBJ.ToDec(DocumentWait.Text, Nothing) = 1 _
           AndAlso OBJ.ToDec(FatoraID.Text, Nothing) > 0 Then
            ' Numbers are written as Int64 with invariant culture, so a StoreID of 7.0 becomes "7"
            ' in the SQL.
            Dim updateSql As String = "UPDATE dbo.TblFatora SET StoreID=" & CLng(OBJ.ToDec(StoreID.Text, Nothing)).ToString(System.Globalization.CultureInfo.InvariantCulture) &
                                      " WHERE FatoraID=" & CLng(OBJ.ToDec(FatoraID.Text, Nothing)).ToString(System.Globalization.CultureInfo.InvariantCulture) &
                                      " AND DocumentType=" & CLng(DocumentType_Sheet).ToString(System.Globalization.CultureInfo.InvariantCulture) & " AND DocumentWait=1"
            ' The batch result is waited on synchronously, and an empty string means success.
            Dim err As String = OBJ.InvoiceMutationBatchAsync(CLng(OBJ.ToDec(FatoraID.Text, Nothing)), CLng(DocumentType_Sheet), New String() {updateSql}).GetAwaiter().GetResult()
            If err = "" Then
            Else
                XtraMessageBox.Show(err, "تغيير المخزن", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' Each rollback restores the old ID and name inside
                ' BeginProgrammaticUpdate(False).
                Using BeginProgrammaticUpdate(False)
                    StoreID.Text = CLng(OldStID).ToString(System.Globalization.CultureInfo.InvariantCulture)
                    StoreName.Text = OldStoreName
                End Using
                Exit Sub
            End If
        ElseIf OBJ.ToDec(FatoraID.Text, Nothing) > 0 Then
            Select Case FormType_Number
                ' The line-store check runs only for these form types. Other saved documents go
                ' straight to the save below.
                Case 1, 2, 3, 4, 6, 15, 16
                    Dim ItemsTotal As Decimal = 0 : Dim ItemsWithOldStore As Decimal = 0 : Dim DT4 As DataTable
                    Try
                        ' Counts visible, non-IsEntajRow lines and how many of them have no store
                        ' or the old store. With 5 lines, 3 in the old store, 1 with none and 1
                        ' elsewhere, Total = 5 and Matching = 4, so the prompt appears.
                        DT4 = Await GetItemEntryDataTableAsync(True,
                            "SELECT COUNT(*) AS Total, SUM(CASE WHEN ISNULL(StoreID,0) IN (0," & CLng(OldStID) & ") THEN 1 ELSE 0 END) AS Matching " &
                            "FROM TblFatoraHaraka WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text, Nothing) & " AND DocumentType=" & DocumentType_Sheet & " AND ISNULL(HideRow,0)=0 AND ISNULL(IsEntajRow,0)<>1", Nothing)
                    Catch ex As Exception
                        FrmVelratoErrorDetails.ShowFailure("تعذر التحقق من مخازن أصناف الفاتورة قبل تغيير مخزنها.",
                                    ex,
                                    "FrmFatora.StoreName_ButtonClick",
                                    Me, "", "")
                        Using BeginProgrammaticUpdate(False)
                            StoreID.Text = CLng(OldStID).ToString(System.Globalization.CultureInfo.InvariantCulture)
                            StoreName.Text = OldStoreName
                        End Using
                        Exit Sub
                    End Try
                    ' A missing table or an empty result leaves both counts at 0, which skips the
                    ' prompt and resets the pending move.
                    If Not IsNothing(DT4) Then
                        If DT4.Rows.Count > 0 Then
                            ItemsTotal = OBJ.ToDec(DT4.Rows(0)("Total"), Nothing)
                            ItemsWithOldStore = OBJ.ToDec(DT4.Rows(0)("Matching"), Nothing)
                        End If
                    End If

                    If ItemsTotal > ItemsWithOldStore Then
                        Dim StoreChangeChoice = XtraMessageBox.Show("بعض الأصناف في هذه الفاتورة في مخزن مختلف عن مخزن الفاتورة." & vbCrLf & _
                                                                    "نعم: نقل كل الأصناف إلى المخزن الجديد." & vbCrLf & _
                                                                    "لا: نقل الأصناف التي في المخزن القديم فقط.", _
                                                                    "تغيير المخزن", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

                        ' Yes stores SQL that moves every non-IsEntajRow line not already in the
                        ' new store. No sets mode 1 with no SQL, so only lines in the old store
                        ' are meant to follow.
                        If StoreChangeChoice = DialogResult.Yes Then
                            ' all lines: move every line of this document to the new store
                            _pendingLineStoreMove = 0
                            _pendingLineStoreMoveAllSql = "UPDATE TblFatoraHaraka SET StoreID=" & CLng(OBJ.ToDec(StoreID.Text, Nothing)) & " WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text, Nothing) & " AND DocumentType=" & DocumentType_Sheet & " AND ISNULL(IsEntajRow,0)<>1 AND ISNULL(StoreID,0)<>" & CLng(OBJ.ToDec(StoreID.Text, Nothing))
                            pendingLineMoveLogSuffix = " (نقل كل الأصناف)"
                        ElseIf StoreChangeChoice = DialogResult.No Then
                            ' only lines that were in old store: no blanket store UPDATE
                            _pendingLineStoreMove = 1
                            _pendingLineStoreMoveAllSql = Nothing
                            pendingLineMoveLogSuffix = " (نقل المطابقة للمخزن القديم فقط)"
                        Else
                            ' Cancel restores the old store and stops without saving.
                            Using BeginProgrammaticUpdate(False)
                                StoreID.Text = CLng(OldStID).ToString(System.Globalization.CultureInfo.InvariantCulture)
                                StoreName.Text = OldStoreName
                            End Using
                            Exit Sub
                        End If
                    Else
                        ' When every line already has the old store or none, mode 0 with no extra
                        ' SQL is used.
                        _pendingLineStoreMove = 0
                        _pendingLineStoreMoveAllSql = Nothing
                    End If
            End Select

            ' Integrated expense documents commit atomically with their current DocumentWait, and
            ' others save through FatoraDon(False, True). On a False result the pending move state
            ' is cleared so it cannot carry into a later save, and the old store is restored.
            If Not If(IsIntegratedExpenseDocument,
                      CommitInvoiceDocumentAtomic(OBJ.ToDec(DocumentWait.Text, Nothing), False, Nothing, Nothing),
                      FatoraDon(False, True)) Then
                _pendingLineStoreMove = 0
                _pendingLineStoreMoveAllSql = Nothing
                Using BeginProgrammaticUpdate(False)
                    StoreID.Text = CLng(OldStID).ToString(System.Globalization.CultureInfo.InvariantCulture)
                    StoreName.Text = OldStoreName
                End Using
                Exit Sub
            End If

            ' After a successful save, non-expense documents other than form types 1 and 3 call
            ' SetItemMelsavel with the old store ID.
            If Not IsIntegratedExpenseDocument AndAlso FormType_Number <> 1 AndAlso FormType_Number <> 3 Then SetItemMelsavel(0, OldStID, False)
        End If

        ' History is written for any non-zero document ID and records the title, ID, old and new
        ' names, the time, and the move suffix. The suffix is empty when no prompt was shown.
        If OBJ.ToDec(FatoraID.Text, Nothing) <> 0 Then
            Dim UserHistoryStr = "تعديل المخزن في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text, Nothing) & " ] "
            UserHistoryStr &= " من: [ " & OldStoreName & " ] إلى: [ " & newStoreText & " ] " & " عند الساعة: " & Now & " " & pendingLineMoveLogSuffix
            SetUserHistory(DocumentType_Sheet,
                           OBJ.ToDec(FatoraID.Text, Nothing), "تعديل مخزن", UserHistoryStr)
        End If
    End Sub

End Class
