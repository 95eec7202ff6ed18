' Commits, posts, prints and deletes a journal voucher whose lines are edited in a DevExpress
' grid. Before posting in quick-entry mode, QaidGridPrepareDraftsForPosting commits the started
' new-item row, then keeps finding the next unsaved or modified line with
' QaidGridFindPendingPersistenceRow and committing it until none remain.
' QaidGridVerifyPersistedPostingState compares the grid rows with the rows read back from the
' database and recomputes the totals from the stored rows. BtnQaidDon_Click picks restore, post,
' adjustment delete or unpost from the Del and DocumentWait fields. ApproveThenPrintQaid calls it
' with no event args, so posting runs without its confirmation prompt before the print.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns

Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Returns True when there is nothing to commit: the focused row is not the new-item row, or
    ''' that row has no draft snapshot. Otherwise the focused row must be resolved to a readable
    ''' lookup row, or the method fails with errorText set. errorText is also set when posting the
    ''' active editor fails.
    ''' </summary>
    Private Function QaidGridMaterializeStartedNewItemForPosting(ByRef errorText As String) As Boolean
        errorText = ""
        If Not QaidGridPostEditorForCommit(errorText) Then Return False
        If GridView1.FocusedRowHandle <> GridControl.NewItemRowHandle Then Return True

        If IsNothing(QaidGridCreateNewItemDraftSnapshot()) Then Return True

        Dim openedFromGrid As Boolean = False
        If QaidGridRowCanRead(QaidGridGetOrCreateFocusedLookupRow(openedFromGrid)) Then
            Return True
        End If

        errorText = "تعذر تثبيت آخر بند داخل الجريد قبل الترحيل"
        Return False
    End Function

    ''' <summary>
    ''' Scans the visible rows in view order and returns at the first started, readable row whose
    ''' IDNumber is 0, which has never been saved. Modified rows that already have an ID are only a
    ''' fallback, and just the first of them is kept, so unsaved drafts always win. Returns False
    ''' with pendingRow Nothing and handle -1 when no row qualifies.
    ''' </summary>
    Private Function QaidGridFindPendingPersistenceRow(ByRef pendingRow As DataRow, ByRef pendingRowHandle As Integer, ByRef pendingColumn As GridColumn) As Boolean
        pendingRow = Nothing
        pendingRowHandle = -1
        pendingColumn = QaidGridFirstEntryColumn()

        Dim fallbackRow As DataRow = Nothing
        Dim fallbackRowHandle As Integer = -1

        For rowHandle As Integer = 0 To GridView1.RowCount - 1
            Dim row As DataRow = QaidGridGetDataRow(rowHandle)
            If Not QaidGridRowCanRead(row) Then Continue For
            If Not QaidGridRowHasStarted(row) Then Continue For

            Dim rowIDNumber As Long = QaidGridLong(row, "IDNumber")
            If rowIDNumber = 0 Then
                pendingRow = row
                pendingRowHandle = rowHandle
                pendingColumn = QaidGridDraftFocusColumn(row)
                Return True
            End If

            If row.RowState = DataRowState.Modified AndAlso IsNothing(fallbackRow) Then
                fallbackRow = row
                fallbackRowHandle = rowHandle
            End If
        Next

        If Not IsNothing(fallbackRow) Then
            pendingRow = fallbackRow
            pendingRowHandle = fallbackRowHandle
            ' The fallback keeps the user's current column only when that row is focused and the
            ' column is editable. Otherwise the caret goes to colNote.
            pendingColumn = If(GridView1.FocusedRowHandle = fallbackRowHandle AndAlso QaidGridCanEditColumn(GridView1.FocusedColumn), GridView1.FocusedColumn, colNote)
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' A positive issue ID is looked up as a saved row and focused on colNote. If the ID is 0, or
    ''' the row cannot be resolved, focus moves to the first started draft instead, if there is one.
    ''' </summary>
    Private Sub QaidGridFocusPersistedPostingIssue(issueIDNumber As Long)
        If issueIDNumber > 0 Then
            Dim rowToken As New QaidGridRowToken()
            rowToken.IDNumber = issueIDNumber
            Dim persistedRow As DataRow = QaidGridResolveRowToken(rowToken, Nothing)
            If Not IsNothing(persistedRow) Then
                QaidGridFocusCellDeferred(persistedRow, colNote, True)
                Return
            End If
        End If

        Dim draftRow As DataRow = Nothing
        Dim rowHandle As Integer = -1
        Dim column As GridColumn = Nothing
        If QaidGridFindStartedDraft(draftRow, rowHandle, column) Then
            QaidGridFocusDraftDeferred(draftRow, rowHandle, column)
        End If
    End Sub

    ''' <summary>
    ''' Fails when the voucher has no positive ID or the grid is not bound to a DataTable, before
    ''' touching the database. A failed read or a mismatch between grid and stored rows stops
    ''' posting. A mismatch also moves focus to the offending row.
    ''' </summary>
    Private Function QaidGridVerifyPersistedPostingState(ByRef errorText As String) As Boolean
        errorText = ""

        Dim parentIDNumber As Long = OBJ.ToDec(QaidID.Text, Nothing)
        Dim gridRows As DataTable = TryCast(GridControl1.DataSource, DataTable)
        If parentIDNumber <= 0 OrElse IsNothing(gridRows) Then
            errorText = "لا توجد بنود قيد محفوظة يمكن ترحيلها"
            Return False
        End If

        Dim persistedRows As DataTable = QaidGridReadPersistedRows(parentIDNumber)
        If IsNothing(persistedRows) Then
            errorText = "تعذر قراءة بنود القيد من قاعدة البيانات قبل الترحيل"
            Return False
        End If

        Dim issueIDNumber As Long = 0
        If Not QaidGridValidatePersistedRowSet(gridRows, persistedRows, issueIDNumber) Then
            errorText = "لم يتم تثبيت جميع بنود القيد في قاعدة البيانات، تم إيقاف الترحيل"
            QaidGridFocusPersistedPostingIssue(issueIDNumber)
            Return False
        End If

        ' Totals come from the stored rows, not the grid, so the displayed sums match what will be
        ' posted. For example, stored rows with ma 100 and 50 and da 150 give SumMa 150.000 and
        ' SumDa 150.000 with the n3 format.
        Dim totalCredit As Decimal = 0D
        Dim totalDebit As Decimal = 0D
        For Each row As DataRow In persistedRows.Rows
            totalCredit += QaidGridSharedDecimal(row, "ma")
            totalDebit += QaidGridSharedDecimal(row, "da")
        Next

        CaptureQaidOutputTotals(totalCredit, totalDebit)
        SumMa.Text = OBJ.ToDec(totalCredit, "n3")
        SumDa.Text = OBJ.ToDec(totalDebit, "n3")
        Return True
    End Function

    ''' <summary>
    ''' Runs only in quick-entry mode (hidden group row) on a waiting voucher that is not deleted.
    ''' Every other state returns True at once, so posting goes ahead without a commit pass.
    ''' </summary>
    Private Function QaidGridPrepareDraftsForPosting() As Boolean
        If Not QaidGridGroupQaidRowIsHiddenForQuickEntry() Then Return True
        If OBJ.ToDec(DocumentWait.Text, Nothing) <> 1 OrElse OBJ.ToDec(Del.Text, Nothing) = 1 Then Return True

        Dim postPrepareError As String = ""
        If Not QaidGridMaterializeStartedNewItemForPosting(postPrepareError) Then
            If postPrepareError.Trim <> "" Then XtraMessageBox.Show(postPrepareError, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        ' The pass limit keeps the loop from running forever if a commit reports Saved but the row
        ' still looks pending. For example, 3 data rows give max(3*2+4, 6) = 10 passes, and an
        ' empty grid still gets 6.
        Dim maxPasses As Integer = Math.Max((GridView1.DataRowCount * 2) + 4, 6)
        For pass As Integer = 1 To maxPasses
            Dim pendingRow As DataRow = Nothing
            Dim pendingRowHandle As Integer = -1
            Dim pendingColumn As GridColumn = Nothing
            If Not QaidGridFindPendingPersistenceRow(pendingRow, pendingRowHandle, pendingColumn) Then
                Return True
            End If

            ' Each pass focuses the pending cell before committing it. A successful save moves on
            ' to find the next pending row. Any other result shows the error text, if any,
            ' refocuses the issue row and column, and aborts posting.
            QaidGridFocusCell(pendingRowHandle, pendingColumn, False)
            Dim commitRow As DataRow = pendingRow
            Dim commitError As String = ""
            Dim issueColumn As GridColumn = pendingColumn
            Dim issueIDNumber As Long = 0
            Select Case QaidGridCommitDraftRow(pendingRow, pendingRowHandle, commitRow, issueIDNumber, commitError, issueColumn)
                Case QaidGridCommitResult.Saved
                    Continue For
                Case Else
                    If commitError.Trim <> "" Then XtraMessageBox.Show(commitError, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    QaidGridFocusCommitIssue(commitRow, pendingRowHandle, issueColumn)
                    Return False
            End Select
        Next

        ' Reached only when every pass saved a row but pending rows still remained.
        XtraMessageBox.Show("تعذر إنهاء حفظ بنود القيد، الرجاء مراجعة البنود", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Return False
    End Function

    ''' <summary>
    ''' The lambdas are evaluated when the history panel asks for them, so they read the voucher
    ''' number and title current at that moment, not at Shown.
    ''' </summary>
    Private Sub AttachDocumentHistory(sender As Object, e As EventArgs) Handles Me.Shown
        VelratoDocumentHistory.Attach(Me, PanelControl1,
            Function() CLng(DocumentType_Sheet),
            Function() CLng(OBJ.ToDec(QaidMalyID.Text, Nothing)),
            Function() LblTitel.Text,
            SilaDocumentHistoryStamps.Journal,
            QaidMalyID)
    End Sub

    Private Sub ApproveThenPrintQaid()
        ' Approve-then-print: when an unposted voucher is being printed, run the
        ' Don (approve/post) routine first.  The standard print proceeds only if
        ' approval succeeds (DocumentWait becomes 0).
        Dim canApproveBeforePrint As Boolean =
            OBJ.ToDec(QaidID.Text, Nothing) > 0 _
            AndAlso OBJ.ToDec(DocumentWait.Text, Nothing) = 1 _
            AndAlso OBJ.ToDec(Del.Text, Nothing) <> 1 _
            AndAlso BtnQaidDon.Visible _
            AndAlso BtnQaidDon.Enabled _
            AndAlso Not DonDocumentLable.Visible _
            AndAlso Not QaidIsSourceLinkedDocument() _
            AndAlso SilaPermissionEvaluator.CanExecuteResource("accounting.journal", "Approve", True)
        If canApproveBeforePrint Then
            BtnQaidDon_Click(BtnQaidDon, Nothing)
            ' Passing Nothing as the event args skips the posting confirmation in
            ' BtnQaidDon_Click. If DocumentWait is still nonzero afterwards, posting did not
            ' complete and the jump skips printing.
            If OBJ.ToDec(DocumentWait.Text, Nothing) <> 0 Then GoTo contin
        End If
        ' When InterceptPrint returns True, the standard BtnPrint_Click path is not run.
        If VelratoDocumentKeys.InterceptPrint(Me) Then Exit Sub
        BtnPrint_Click(Nothing, Nothing)
contin:
    End Sub

    Private Sub BtnQaidDon_Click(sender As Object, e As EventArgs) Handles BtnQaidDon.Click


        If QaidIsSourceLinkedDocument() Then
            Exit Sub
        End If

        ClassificationEditor.FlushPending()
        ' Auto-posting applies only to a waiting, non-deleted, non-adjustment voucher with quick
        ' grid entry on. In that mode the header entry fields are not turned into a row below.
        Dim autoPostFromInsertRow As Boolean = QaidQuickGridEnabled AndAlso OBJ.ToDec(DocumentWait.Text, Nothing) = 1 AndAlso OBJ.ToDec(Del.Text, Nothing) <> 1 AndAlso Not BarQaidTaswya
        Dim postPrepareError As String = ""

        If QaidQuickGridEnabled AndAlso autoPostFromInsertRow AndAlso Not QaidQuickPrepareForPosting(postPrepareError) Then
            If postPrepareError.Trim <> "" Then
                XtraMessageBox.Show(postPrepareError, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            Exit Sub
        End If

        ' And binds tighter than Or here, so the test is: both amounts zero, or (both amounts
        ' nonzero and currency amounts both zero or both nonzero). If that fails, the pending
        ' entry is first added as a row. For example, ma 100 and da 0 fails every branch, so a row
        ' is added before posting.
        If Not autoPostFromInsertRow AndAlso Not ((OBJ.ToDec(ma.Text, Nothing) = 0 And OBJ.ToDec(da.Text, Nothing) = 0) Or (OBJ.ToDec(ma.Text, Nothing) <> 0 And OBJ.ToDec(da.Text, Nothing) <> 0) And ((OBJ.ToDec(Currma.Text, Nothing) = 0 And OBJ.ToDec(Currda.Text, Nothing) = 0) Or (OBJ.ToDec(Currma.Text, Nothing) <> 0 And OBJ.ToDec(Currda.Text, Nothing) <> 0))) Then
            BtnAddQaidRow_Click(Nothing, Nothing)
            If BarQaidTaswya = True Then Exit Sub
        End If

        If DonDocumentLable.Visible = True Then
            QaidShowLockedEditHint()
            Exit Sub
        End If

        If PrepareShiftForSave() = False Then Exit Sub

        ' Filters, find text, grouping and sorting are cleared so the view lists every row,
        ' ungrouped and in data order, before any status change.
        GridView1.ClearColumnsFilter() 'Remove Any Conditions
        GridView1.ClearFindFilter() 'Remove Any Conditions
        GridView1.ClearGrouping()
        GridView1.ClearSorting()

        ' A voucher with no saved ID gets no status change at all.
        If OBJ.ToDec(QaidID.Text, Nothing) <> 0 Then
            If OBJ.ToDec(Del.Text, Nothing) = 1 Then 'Recore Qaid
                If XtraMessageBox.Show("هـل تريد تأكيد إسترجاع القيـد ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then Exit Sub
                Tarhel(2, False)
            ElseIf OBJ.ToDec(DocumentWait.Text, Nothing) = 1 Then 'Tarhel Qaid
                ' A nonzero AlfarqAlmaly means the voucher is unbalanced, and posting is refused.
                If OBJ.ToDec(AlfarqAlmaly.Text, Nothing) <> 0 Then
                    XtraMessageBox.Show("القـيـد غير متوازن, لايـمكن تريحيـله", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                ' The confirmation is asked only for a real click. Calls with Nothing args, such
                ' as from ApproveThenPrintQaid, post directly.
                If Not IsNothing(e) AndAlso XtraMessageBox.Show("هـل تريد تأكيد ترحيل القيـد ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then Exit Sub
                If autoPostFromInsertRow Then
                    postPrepareError = ""
                    ' Preparation runs again after the prompt. An empty error text aborts
                    ' silently.
                    If Not QaidQuickPrepareForPosting(postPrepareError) Then
                        If postPrepareError.Trim = "" Then
                            Exit Sub
                        Else
                            XtraMessageBox.Show(postPrepareError, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If
                    End If
                End If
                Tarhel(0, False)
            ElseIf BarQaidTaswya = True Then
                If XtraMessageBox.Show("لايـمكن إلغـاء ترحيل قيد التسوية, هل تريد حذفـه ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then Exit Sub
                BtnDelete_Click(Nothing, Nothing)
            Else
                If XtraMessageBox.Show("هـل تريد تأكيد إلغاء ترحيل القيـد ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then Exit Sub
                Tarhel(1, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks run in order: source-linked document, branch seeding, branch answer, unsaved voucher
    ''' (ID 0), delete permission, then a confirmation that is shown only for a real click.
    ''' </summary>
    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click


        If QaidIsSourceLinkedDocument() Then
            Exit Sub
        End If

        If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseSeededDocument(Me, SilaBranchHeader.Journal, OBJ.ToDec(QaidID.Text, Nothing), 0, True) Then Exit Sub
        If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseAnsweredDocument(Me, SilaBranchHeader.Journal, OBJ.ToDec(QaidID.Text, Nothing), 0, True) Then Exit Sub

        'Delete Qaid
        If OBJ.ToDec(QaidID.Text, Nothing) = 0 Then Exit Sub
        If Not SilaPermissionEvaluator.CanExecuteResource("accounting.journal", "Delete", True) Then
            XtraMessageBox.Show("عذرًا... ليست لديك صلاحية حذف القيد المالي.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        If Not IsNothing(e) Then If XtraMessageBox.Show("سيتم حذف القيـد بالكـامل, هل تريد الإستمرار ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then Exit Sub

        ' Any exception while building the service or soft-deleting is reported as
        ' DELETE_SERVICE_INIT_FAILED. Without this, the failure would escape the click handler.
        Dim deleteErrorCode As String = ""
        Dim deleteApplied As Boolean
        Try
            Dim commandService As New SilaQaidDocumentCommandService(VelratoFinancialStatementsSchemaService.ResolveConnectionString(Nothing))
            deleteApplied = commandService.TrySoftDelete(OBJ.ToDec(QaidID.Text, Nothing), deleteErrorCode)
        Catch
            deleteErrorCode = "DELETE_SERVICE_INIT_FAILED"
            deleteApplied = False
        End Try

        If Not deleteApplied Then
            QaidShowDeleteFailure(deleteErrorCode)
            Exit Sub
        End If

        ' Balances are recalculated for this entry unless the SkipSetItemOrHesabMelsavel setting is
        ' nonzero.
        If ProgDr("SkipSetItemOrHesabMelsavel") = 0 Then SetTreeMelsavelByQaid(OBJ.ToDec(QaidID.Text, Nothing))
        ' The log text records the note and the sequence number shown in QaidMalyID, not the
        ' internal QaidID.
        Dim str As String = "حذف القيد المالي [ " + QaidNote.Text.Trim + " ]  رقم تسلسل: [ " & OBJ.ToDec(QaidMalyID.Text, Nothing) & " ]  عند الساعة:  " & Now & "  "
        SetUserHistory(DocumentType_Sheet, OBJ.ToDec(QaidMalyID.Text, Nothing), "حذف قيد", str)
        XtraMessageBox.Show("تم حذف القيد رقم تسلسل: [ " & OBJ.ToDec(QaidMalyID.Text, Nothing) & " ], الرجاء الإنتباه", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        QaidID_KeyDown(Nothing, Nothing, False)

    End Sub


End Class
