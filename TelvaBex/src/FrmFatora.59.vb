' Provides event handlers for the document form. They open the expenses dialog for the current
' record and then fold the summed expense vouchers back into the note, keep the due-date and
' due-day fields in step, restore a deleted document as a draft or switch its review lock, and
' open item movement reports from the grid's context menu. Most handlers first check the record
' state (DonDocumentLable visibility, DocumentWait, Del) and the per-user flags in UserDr. After a
' dialog or a database write they call FatoraID_KeyDown(Nothing, Nothing) to reload the displayed
' record. The lock-state write goes through ApplyDocumentReviewStateLock inside a single
' transaction.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors

Partial Public Class FrmFatora
    Inherits XtraForm

    Private Sub BtnFatoraMasrof_Click(sender As Object, e As EventArgs) Handles BtnFatoraMasrof.Click, BtnFatoraMasrof2.Click

        ' Only the second button can take this branch, and only for form types 14 or 4 when
        ' InvoiceExpenseUiApplies agrees; the in-form expenses tab then opens instead of the
        ' separate dialog.
        If Object.ReferenceEquals(sender, BtnFatoraMasrof2) AndAlso
           (FormType_Number = 14 OrElse FormType_Number = 4) AndAlso
           InvoiceExpenseUiApplies() Then
            OpenInvoiceExpensesTab(sender, e)
            Exit Sub
        End If

        ' منع إضافة سندات الصرف إذا كانت الفاتورة مغلقة ولا يمكن تعديلها
        If DonDocumentLable.Visible OrElse (OBJ.ToDec(FatoraID.Text) > 0 AndAlso OBJ.ToDec(DocumentWait.Text) <> 1) Then
            NotifyLockedEditAttempt()
            Exit Sub
        End If
        ' With no UserDr row the permission check is skipped entirely; a BarEsalSarf value of 0
        ' denies access.
        If Not IsNothing(UserDr) Then
            If UserDr("BarEsalSarf") = 0 Then
                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
        End If
        Dim TempFatoraMasrofID As Long = OBJ.ToDec(FatoraID.Text)

        Dim FrmFatoraMasrof As New FrmFatoraMasrof
        FrmFatoraMasrof.TempFatoraMasrofID = TempFatoraMasrofID
        FrmFatoraMasrof.FormType_Number = FormType_Number
        FrmFatoraMasrof.FatroaType_Sheet = DocumentType_Sheet
        FrmFatoraMasrof.LblTitel = LblTitel.Text

        ' StoreTreeID stays 0 unless ProgDr's TreeJardType is 1, in which case it comes from the
        ' TblStore row of the current StoreID.
        Dim StoreTreeID As Integer = 0
        If OBJ.ToDec(ProgDr("TreeJardType")) = 1 Then 'ترميز متدرج
            Dim Str1 As String = "SELECT StoreTreeID FROM TblStore WHERE StoreID=" & OBJ.ToDec(StoreID.Text)
            StoreTreeID = OBJ.ToDec(OBJ.GetValue(Str1, "StoreTreeID"))
        End If

        FrmFatoraMasrof.StoreTreeID = StoreTreeID

        ' The dialog is shown only when FatoraTotal is nonzero; with a zero total nothing further
        ' happens after the form is prepared.
        If OBJ.ToDec(FatoraTotal.Text) <> 0 Then

            Dim Str As String = "SELECT FatoraID FROM TblFatora WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text) & _
                    "  AND DocumentType=" & DocumentType_Sheet & " AND Del<>1 "
            ' The record must exist with the same DocumentType and must not be deleted before its
            ' expenses can be edited.
            Dim CheckExsist As Boolean = OBJ.CheckRecordExsist(Str)

            If CheckExsist = False Then
                XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الـفـاتـورة", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            ' Non-integrated documents always allow changes in the dialog; integrated ones allow
            ' them only while DocumentWait is 1 (draft).
            FrmFatoraMasrof.AllowInvoiceExpenseMutation = Not IsIntegratedExpenseDocument OrElse OBJ.ToDec(DocumentWait.Text) = 1
            FrmFatoraMasrof.ShowDialog()
            FrmFatoraMasrof.Dispose()

            ' Integrated documents skip the voucher-total and note logic below. Their sources are
            ' refreshed, and the grid is marked dirty and fully refilled only while the record is
            ' still a draft.
            If IsIntegratedExpenseDocument Then
                RefreshInvoiceLegacyExpenseSources()
                If OBJ.ToDec(DocumentWait.Text) = 1 Then
                    [is_Dirty] = True
                    FillGrid("", -1, False, FatoraGridRefreshMode.Full)
                End If
                Exit Sub
            End If

            ' Sums EsalAlQema over non-deleted TblEsal rows that are linked back by FatoraMasrofID
            ' and FatoraType; the sum is shown with three decimals.
            Dim str2 As String = "SELECT SUM(EsalAlQema) AS EsalAlQema FROM TblEsal a WHERE Del<>1 AND FatoraMasrofID=" & OBJ.ToDec(FatoraID.Text) & _
                " AND FatoraType=" & DocumentType_Sheet & " AND Del<>1"

            FatoraTotalMasrof.Text = OBJ.ToDec(OBJ.GetValue(str2, "EsalAlQema"), "n3")

            Dim FatoraTotalMasrof2 = OBJ.ToDec(FatoraTotalMasrof.Text)

            ' Rebuilds the note so that at most one total header line sits on top. Example: note
            ' "header 150 ...", blank line, "user text" with a new total of 200 gives "header 200
            ' ...", a blank line, "user text". A new total of 0 drops the header and leaves "user
            ' text". A note without the header gets one prepended.
            Dim NewNote As String = FatoraNote.Text.Trim()
            ' The header is detected only when it starts the untrimmed text; the first split line
            ' (the old header) is then discarded and the remaining lines are rejoined.
            If FatoraNote.Text.StartsWith("إجمالي مصاريف الفاتورة :") Then
                Dim Lines() As String = FatoraNote.Text.Trim().Split(New String() {Environment.NewLine}, StringSplitOptions.None)
                NewNote = String.Join(Environment.NewLine, Lines.Skip(1)).Trim()
            End If
            If FatoraTotalMasrof2 <> 0 Then
                FatoraNote.Text = "إجمالي مصاريف الفاتورة : " & FatoraTotalMasrof2 & " " & SysCurrName & vbNewLine & vbNewLine & NewNote
            ElseIf FatoraNote.Text.StartsWith("إجمالي مصاريف الفاتورة :") Then
                FatoraNote.Text = NewNote
            End If

            ClearItemDetails(False)

            ' Only these form types with a nonzero total get a full grid refill followed by
            ' EditTblFatora(1, False), so the recalculated expense total is written back to the
            ' record.
            If OBJ.ToDec(FatoraTotal.Text) <> 0 AndAlso (FormType_Number = 2 Or FormType_Number = 4 Or FormType_Number = 6 Or FormType_Number = 13 Or FormType_Number = 18 Or FormType_Number = 16) Then 'ليست عام او خدمات
                FillGrid("", -1, False, FatoraGridRefreshMode.Full)
                EditTblFatora(1, False)
            End If
        End If

    End Sub

    Private Sub EstehqaqDate_EditValueChanged(sender As Object, e As EventArgs) Handles EstehqaqDate.EditValueChanged
        Try
            ' EstehqaqDay holds the signed day count from today to the due date. Due the 25th when
            ' today is the 10th gives 15, and a past due date gives a negative number. The week
            ' arguments do not affect a Day interval. A value that cannot be converted is
            ' swallowed and leaves the field unchanged.
            If EstehqaqDate.EditValue <> Nothing Then
                EstehqaqDay.Text = DateDiff(DateInterval.Day, Now.Date, CDate(EstehqaqDate.EditValue), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
            Else
                EstehqaqDay.Text = ""
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub EstehqaqDay_DoubleClick(sender As Object, e As EventArgs) Handles EstehqaqDay.DoubleClick
        ' Saved records (FatoraID > 0) can change their due date only as undeleted, unlocked
        ' drafts; an unsaved record skips this check.
        If OBJ.ToDec(FatoraID.Text) > 0 Then
            If OBJ.ToDec(DocumentWait.Text) <> 1 OrElse DonDocumentLable.Visible OrElse DeletedDocumentLable.Visible Then
                NotifyLockedEditAttempt()
                Exit Sub
            End If
        End If

        Try
            Dim MyDay = XtraInputBox.Show("الـرجـاء إدخـال عدد أيام الإستحقاق...", "عدد أيام الإستحقاق", "")
            If IsNothing(MyDay) OrElse MyDay.ToString.Trim = "" Then Exit Sub
            ' The due date is DocumentDate plus the entered days. Setting it fires
            ' EstehqaqDate_EditValueChanged, which recounts from today, not from the document
            ' date: a document dated 10 days ago with input 30 shows 20 days.
            EstehqaqDate.EditValue = CDate(DocumentDate.EditValue).AddDays(OBJ.ToDec(MyDay))
        Catch ex As Exception

        End Try

    End Sub

    Private Sub BtnNewAndDon_MouseDown(sender As Object, e As MouseEventArgs) Handles BtnFatoraDon.MouseDown
        ' A right-click on a deleted record calls DonDocumentLable_Click with e = Nothing, which
        ' that handler reads as the programmatic call rather than a label click.
        If e.Button = Windows.Forms.MouseButtons.Right AndAlso OBJ.ToDec(Del.Text) = 1 Then
            DonDocumentLable_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' A restore branch for deleted integrated documents and form types 1 and 3 comes first.
    ''' Otherwise e decides the action: Nothing requests review-and-lock (state 1) and a real click
    ''' requests unlock (state 0).
    ''' </summary>
    Private Sub DonDocumentLable_Click(sender As Object, e As EventArgs) Handles DonDocumentLable.Click

        If IsIntegratedExpenseDocument OrElse FormType_Number = 1 OrElse FormType_Number = 3 Then
            If OBJ.ToDec(Del.Text) = 1 Then
                If Not SilaPermissionEvaluator.CanExecuteDocument(FormType_Number, "Edit", True) Then
                    Exit Sub
                End If

                ' A restore is refused while a background save task for this record and sheet is
                ' still running, so that the two writes do not overlap.
                Dim savingTask As Task(Of String) = GetPendingSaveQaidTask(OBJ.ToDec(FatoraID.Text), DocumentType_Sheet)
                If savingTask IsNot Nothing AndAlso Not savingTask.IsCompleted Then
                    XtraMessageBox.Show("انتظر اكتمال حفظ الفاتورة قبل استرجاعها.", "حفظ الفاتورة", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                If Not ConfirmRestoreOfSupersededInvoice() Then Exit Sub
                If XtraMessageBox.Show("استرجاع المستند كمسودة للمراجعة وإعادة الاعتماد؟",
                                       "استرجاع المستند", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then
                    Exit Sub
                End If

                Try
                    ' The accepted baseline snapshot is taken before RestoreAsDraft changes
                    ' anything; the integrated-document path and the posting service produce it in
                    ' different ways.
                    Dim acceptedBaseline As String = If(IsIntegratedExpenseDocument,
                        GetInvoiceDocumentSnapshot(OBJ.SQLconn.ConnectionString, OBJ.ToDec(FatoraID.Text), DocumentType_Sheet),
                        SilaInvoiceDocumentPostingService.CaptureSnapshot(OBJ.SQLconn.ConnectionString, OBJ.ToDec(FatoraID.Text), DocumentType_Sheet, FormType_Number))
                    VelratoInvoiceDocumentLifecycleService.RestoreAsDraft(
                        OBJ.SQLconn.ConnectionString,
                        OBJ.ToDec(FatoraID.Text),
                        DocumentType_Sheet,
                        TelvaBexModule.User,
                        Nothing,
                        Nothing,
                        acceptedBaseline)

                    ' The on-screen state is set to undeleted draft (Del 0, DocumentWait 1) before
                    ' the history entry and the full reload through FatoraID_KeyDown.
                    Del.Text = "0"
                    DocumentWait.Text = "1"
                    TelvaBexModule.SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "استرجاع المستند", "استرجاع كمسودة مع تحرير مصادر التكلفة للمراجعة")
                    FatoraID_KeyDown(Nothing, Nothing)
                Catch ex As Exception
                    FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", ex, "FrmFatora.DonDocumentLable_Click", Me, "", "")
                End Try
                Exit Sub
            End If
        End If

        ' The no-edit-permission notice applies only to real label clicks; it states that the
        ' document itself is not locked.
        If Not IsNothing(e) Then
            If _documentLabelForNoEdit Then
                XtraMessageBox.Show("ليست لديك صلاحية تعديل هذا النوع من المستندات. المستند نفسه غير مقفل.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
        End If
        If Not IsNothing(UserDr) Then
            ' LockActionFor receives 1 for a label click (unlock) and 0 for the programmatic lock,
            ' and the warning text names the matching action.
            If Not DocumentLockAllowed(VelratoDocumentStateAction.LockActionFor(If(Not IsNothing(e), 1, 0))) Then
                XtraMessageBox.Show("عذرًا... لا تملك صلاحية «" & If(IsNothing(e), "قفل وفتح", "فتح القفل") & "» هذا النوع من المستندات.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
        End If

        Dim QaidDon As Object = OBJ.ToDec(OBJ.GetValue("SELECT QaidDon FROM TblQaidNo WHERE QaidID=" & OBJ.ToDec(QaidID.Text), "QaidDon"))
        Dim FatoraBusy As Object
        Dim Str As String = "SELECT FatoraBusy FROM TblFatora WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text) & _
                " AND DocumentType=" & DocumentType_Sheet & " "

        FatoraBusy = OBJ.ToDec(OBJ.GetValue(Str, "FatoraBusy"))

        Dim Txt As String = ""
        Dim QaidDon2 As Integer = 0

        If IsNothing(e) Then
            Txt = "مـراجـعـة وقفل الحركة"
            QaidDon2 = 1
        Else
            Txt = "إلغـاء مـراجـعـة الحركة"
            QaidDon2 = 0
        End If

        Dim Q As String = "رسـالة"
        Dim DR As DialogResult = XtraMessageBox.Show("هـل تريد تأكيد " & Txt & " للمستند المعروض ؟", Q, MessageBoxButtons.YesNo, MessageBoxIcon.Question)

        ' Answering No does nothing; Yes runs the lock change, busy reset, history entry and
        ' reload.
        If DR = DialogResult.No Then

        Else
            Try
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm()
            Catch ex As Exception
            End Try
            Dim MyQaidID As Object = OBJ.ToDec(QaidID.Text)
            ' A failure is captured in ERR instead of propagating, so the busy reset, history
            ' entry and reload below still run after an error is shown.
            Try
                ApplyDocumentReviewStateLock(CLng(MyQaidID), OBJ.ToDec(FatoraID.Text), DocumentType_Sheet, QaidDon2)
                ERR = ""
            Catch ex As Exception
                ERR = ex.Message
            End Try
            If ERR.Trim <> "" Then
                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", New InvalidOperationException(ERR), "FrmFatora.DonDocumentLable_Click", Me, ERR, "")
            End If
            Dim MyQaidID2 As Object = OBJ.ToDec(FatoraID.Text)
            ' The busy flag for this record is set to 0 after every attempt, whether or not the
            ' lock write succeeded.
            SetFatoraBusy(MyQaidID2, 0, True)
            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), Txt, Txt & " [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ]   عند الساعة: " & Now & " ")
            FatoraID_KeyDown(Nothing, Nothing)
            Try
                DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm()
            Catch ex As Exception
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Writes the lock state inside its own transaction. If the manufacturing batch schema exists
    ''' and the record's ManufacturingBatchVersion is above 0, a batch writer scope is held around
    ''' the update. A missing row yields Nothing from ExecuteScalar, so no scope is entered. An
    ''' exception skips Commit, and disposing the transaction rolls the update back.
    ''' </summary>
    Private Sub ApplyDocumentReviewStateLock(qaidID As Long, fatoraID As Long, sheetID As Long, lockState As Integer)
        Using sqlConn2 As New SqlConnection(OBJ.SQLconn.ConnectionString)
            sqlConn2.Open()
            Using tran As SqlTransaction = sqlConn2.BeginTransaction()
                Dim enteredBatchWrite As IDisposable = Nothing
                Try
                    If SilaManufacturingBatchService.SchemaAvailable(sqlConn2, tran) Then
                        Using cmd As New SqlCommand("SELECT TOP(1) ISNULL(ManufacturingBatchVersion,0) FROM dbo.TblFatora WHERE FatoraID=@f AND DocumentType=@s", sqlConn2, tran)
                            cmd.Parameters.AddWithValue("@f", fatoraID)
                            cmd.Parameters.AddWithValue("@s", sheetID)
                            Dim versionValue = cmd.ExecuteScalar()
                            If versionValue IsNot Nothing AndAlso Convert.ToInt64(versionValue, System.Globalization.CultureInfo.InvariantCulture) > 0 Then
                                enteredBatchWrite = SilaManufacturingBatchService.EnterBatchWriter(sqlConn2, tran)
                            End If
                        End Using
                    End If

                    Using cmd2 As New SqlCommand("UPDATE dbo.TblQaidNo SET QaidDon=@state WHERE QaidID=@qaid", sqlConn2, tran)
                        cmd2.Parameters.AddWithValue("@state", lockState)
                        cmd2.Parameters.AddWithValue("@qaid", qaidID)
                        cmd2.ExecuteNonQuery()
                    End Using
                Finally
                    ' The batch writer scope is released before Commit, whether the update
                    ' succeeded or threw.
                    If enteredBatchWrite IsNot Nothing Then enteredBatchWrite.Dispose()
                End Try
                tran.Commit()
            End Using
        End Using
    End Sub

    Private Sub gridView1_PopupMenuShowing(sender As Object, e As DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs) Handles GridView1.PopupMenuShowing
        ' InvoiceExpensePopupMenuShowing takes over the menu when it returns True. The new-item
        ' row gets the entry-row menu, and clicks outside any row show nothing.
        If InvoiceExpensePopupMenuShowing(e) Then Return
        If e.HitInfo.RowHandle = DevExpress.XtraGrid.GridControl.NewItemRowHandle Then
            PopupMenuEntryRow.ShowPopup(MousePosition)
        Else
            If Not e.HitInfo.InRow Then Return
            ' The clicked row is focused first, so the marble and line-order commands reflect that
            ' row before the menu opens.
            GridView1.FocusedRowHandle = e.HitInfo.RowHandle
            UpdateMarbleMenuState()
            UpdateInvoiceLineOrderCommands()
            ' show the popup menu
            PopupMenu1.ShowPopup(MousePosition)
        End If
    End Sub

    Private Sub BarMakhzonHaraka_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarMakhzonHaraka.ItemClick
        Try
            If Not IsNothing(UserDr) Then
                If UserDr("BarMakhzonHaraka") = 0 Then
                    XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            End If

            ' The item ID is read from the focused row's display text; a zero ID ends the handler
            ' without opening the report.
            Dim ItemID As Object = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID))
            Dim ItemName As String = GridView1.GetFocusedRowCellDisplayText(colItemName)

            If ItemID = 0 Then
                Exit Sub
            End If
            Dim FrmMakhzonHaraka As New FrmMakhzonHaraka
            FrmMakhzonHaraka.SelectedItemID = ItemID
            FrmMakhzonHaraka.SelectedItemName = ItemName

            ' The report is narrowed to a tree only when TreeID is nonzero; otherwise it opens
            ' with just the item selected.
            Dim StoreTreeID As Object = OBJ.ToDec(TreeID.Text)
            If StoreTreeID <> 0 Then
                FrmMakhzonHaraka.SelectedTreeID = StoreTreeID
                FrmMakhzonHaraka.SelectedTreeName = TreeName.Text.Trim()
            End If
            FrmMakhzonHaraka.MinimizeBox = False
            FrmMakhzonHaraka.ShowDialog()
            FrmMakhzonHaraka.Dispose()
            ' The record is reloaded after the report closes, so changes made from there are
            ' shown.
            FatoraID_KeyDown(Nothing, Nothing)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", ex, "FrmFatora.BarMakhzonHaraka_ItemClick", Me, "", "")
        End Try
    End Sub

    Private Sub BarItemHaraka_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarItemHaraka.ItemClick
        Try
            If Not IsNothing(UserDr) Then
                If UserDr("BarItemHaraka") = 0 Then
                    XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            End If
            Dim ItemID As Object = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID))
            Dim ItemName As String = GridView1.GetFocusedRowCellDisplayText(colItemName)
            ' As in the stock movement handler, a zero item ID ends the handler; this report opens
            ' without a tree filter and reloads the record afterwards.
            If ItemID = 0 Then
                Exit Sub
            End If
            Dim FrmItemHaraka As New FrmItemHaraka
            FrmItemHaraka.SelectedItemID = ItemID
            FrmItemHaraka.SelectedItemName = ItemName
            FrmItemHaraka.MinimizeBox = False
            FrmItemHaraka.ShowDialog()
            FrmItemHaraka.Dispose()
            FatoraID_KeyDown(Nothing, Nothing)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", ex, "FrmFatora.BarItemHaraka_ItemClick", Me, "", "")
        End Try
    End Sub

End Class
