' Handles the invoice form's delete button. It stops early in these cases: a branch database with
' a seeded or answered document, a saved document that is not in the waiting state, a journal save
' still running, or a missing Delete permission. Once the user confirms, it either calls the
' invoice lifecycle service with a snapshot taken beforehand (integrated expense documents and
' form types 1 and 3) or soft-deletes the invoice and its journal rows with direct SQL and then
' syncs linked order documents. Both paths then release car and barcode flags on the grid's items
' and write a user-history entry. In restaurant mode they also print "order deleted" slips to each
' distinct order and bar printer. The form is finally refreshed through FatoraID_KeyDown.
Imports DevExpress.Utils
Imports TelvaBex.SilaTalabyaPrintPlanner

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        ' Both branch checks run only in a branch database and receive the invoice header, the
        ' FatoraID as a Long and the sheet's document type; a True result from either ends the
        ' handler before any other check.
        If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseSeededDocument(Me, SilaBranchHeader.Invoice, CType(OBJ.ToDec(FatoraID.Text), Long), DocumentType_Sheet, True) Then Return
        If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseAnsweredDocument(Me, SilaBranchHeader.Invoice, CType(OBJ.ToDec(FatoraID.Text), Long), DocumentType_Sheet, True) Then Return
        ' Only a real click (non-Nothing sender) on a saved, undeleted document outside the
        ' waiting state gets this message. A call with a Nothing sender skips it but still has to
        ' pass the DocumentWait=1 test below. The text says the document is locked when
        ' DonDocumentLable is visible, and approved otherwise.
        If OBJ.ToDec(FatoraID.Text) > 0 AndAlso OBJ.ToDec(Del.Text) = 0 AndAlso OBJ.ToDec(DocumentWait.Text) <> 1 AndAlso sender IsNot Nothing Then
            DevExpress.XtraEditors.XtraMessageBox.Show(Me,
                If(DonDocumentLable.Visible,
                "المستند مقفل؛ افتح قفله ثم علّقه قبل حذفه.",
                "المستند معتمد؛ علّقه أولًا بزر «تعليق المستند» ثم احذفه."),
                "حذف المستند",
                MessageBoxButtons.OK,
                MessageBoxIcon.Information)
            Return
        End If
        ' Deletion needs a waiting, undeleted document with DonDocumentLable hidden and a nonzero
        ' ID. Because AndAlso short-circuits, HandleStoreDelete is called only after the first
        ' three tests pass, and a True result from it skips the rest of this handler.
        If OBJ.ToDec(DocumentWait.Text) = 1 AndAlso OBJ.ToDec(Del.Text) = 0 AndAlso Not DonDocumentLable.Visible AndAlso Not HandleStoreDelete() AndAlso OBJ.ToDec(FatoraID.Text) <> 0 Then
            ' A journal save still running for this invoice and document type blocks the delete;
            ' no task, or a completed one, lets it continue. After a service delete this entry is
            ' replaced by a completed task, so the check passes on later calls.
            Dim pendingSaveQaid = GetPendingSaveQaidTask(CType(OBJ.ToDec(FatoraID.Text), Long), DocumentType_Sheet)
            If pendingSaveQaid IsNot Nothing AndAlso Not pendingSaveQaid.IsCompleted Then
                DevExpress.XtraEditors.XtraMessageBox.Show("انتظر اكتمال حفظ الفاتورة قبل حذفها.", "حفظ الفاتورة", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            ' The Delete right is checked against the form type number, so the same invoice ID can
            ' be deletable under one form type and refused under another.
            If Not SilaPermissionEvaluator.CanExecuteDocument(CLng(FormType_Number), "Delete", True) Then
                DevExpress.XtraEditors.XtraMessageBox.Show("عذرًا... ليست لديك صلاحية حذف هذا المستند.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            Dim Table As String = "TblEsal"
            Dim MasterTable As String = ""
            ' MasterTable is the form type handed to FrmEsal for the linked receipt: types 1, 4,
            ' 5, 17, 14 and 15 give "8", types 2, 3, 13, 18 and 16 give "9", and any other type
            ' leaves it empty.
            If FormType_Number = 1 Or FormType_Number = 4 Or FormType_Number = 5 Or FormType_Number = 17 Or FormType_Number = 14 Or FormType_Number = 15 Then

                MasterTable = "8"
            ElseIf FormType_Number = 2 Or FormType_Number = 3 Or FormType_Number = 13 Or FormType_Number = 18 Or FormType_Number = 16 Then
                MasterTable = "9"
            End If
            Dim EsalDT
            ' Every invoice type looks the receipt up in TblEsal, where its receipts are saved.
            ' Del<>1 skips receipts that were already deleted.
            EsalDT = "SELECT EsalID FROM " & If(IsIntegratedExpenseDocument OrElse FormType_Number = 1 OrElse FormType_Number = 3, "TblEsal", Table) & " WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text) & " AND FatoraType=" & DocumentType_Sheet & " AND Del<>1"
            ' A zero EsalID skips the receipt step entirely.
            Dim EsalID = OBJ.ToDec(OBJ.GetValue(EsalDT, "EsalID"))
            If EsalID <> 0 Then
                ' Answering Yes opens the receipt form modally on that receipt. Either way the
                ' invoice delete continues once the dialog is closed, and the form is disposed
                ' right after.
                If DevExpress.XtraEditors.XtraMessageBox.Show("يـوجد إيصال مالي مرتبط بالفاتورة, هل تريد حذفـه أيضـاً ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Yes Then
                    Dim FrmEsalObj As New FrmEsal
                    FrmEsalObj.FormType_Number = MasterTable
                    FrmEsalObj.SelectedEsalID = EsalID
                    FrmEsalObj.MinimizeBox = False
                    FrmEsalObj.ShowDialog(Me)
                    FrmEsalObj.Dispose()
                End If
            End If
            ' LinkedExpenseReceiptsCleared must return True for this invoice before the final
            ' confirmation is shown; otherwise the handler ends with nothing deleted.
            If LinkedExpenseReceiptsCleared(OBJ.ToDec(FatoraID.Text)) Then
                ' Any answer other than No continues with the delete.
                If DevExpress.XtraEditors.XtraMessageBox.Show("سيتم حذف الـفـاتـورة بالكـامل, هل تريد الإستمرار ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> Windows.Forms.DialogResult.No Then
                    If IsIntegratedExpenseDocument OrElse FormType_Number = 1 OrElse FormType_Number = 3 Then
                        Try
                            ' The snapshot is taken before Delete and passed into it. Integrated
                            ' expense documents use GetInvoiceDocumentSnapshot, and other types
                            ' use the posting service's CaptureSnapshot, which also receives the
                            ' form type.
                            Dim deleteSnapshot =
                                If(IsIntegratedExpenseDocument,
                                   GetInvoiceDocumentSnapshot(OBJ.SQLconn.ConnectionString, CType(OBJ.ToDec(FatoraID.Text), Long), DocumentType_Sheet),
                                   SilaInvoiceDocumentPostingService.CaptureSnapshot(OBJ.SQLconn.ConnectionString, CType(OBJ.ToDec(FatoraID.Text), Long), DocumentType_Sheet, CInt(FormType_Number)))
                            Dim deleteValuationNote As String = Nothing
                            ' With the manufacturing batch UI active, and the document either not
                            ' waiting or having accepted correction links, the user must confirm a
                            ' valuation preview. A null or blank note from it means cancel, and
                            ' the handler returns before anything is deleted.
                            If IsManufacturingBatchUiActive AndAlso (
                               OBJ.ToDec(DocumentWait.Text) <> 1 OrElse HasAcceptedManufacturingCorrectionLinks()) Then
                                deleteValuationNote = ConfirmManufacturingValuationPreview(False, False)
                                If String.IsNullOrWhiteSpace(deleteValuationNote) Then Return
                            End If
                            ' Delete receives the connection string, document ID and type, the
                            ' current user, two Nothing arguments, the snapshot, and the valuation
                            ' note (Nothing when no preview was required).
                            VelratoInvoiceDocumentLifecycleService.Delete(
                                OBJ.SQLconn.ConnectionString,
                                CType(OBJ.ToDec(FatoraID.Text), Long),
                                DocumentType_Sheet,
                                CType(User, Long),
                                Nothing,
                                Nothing,
                                deleteSnapshot,
                                deleteValuationNote)
                        Catch ex As Exception
                            Dim overflow As Exception = ex
                            ' Walks the InnerException chain; overflow ends non-Nothing only if
                            ' some level is an OutOfMemoryException. For example, a wrapper around
                            ' a wrapper around an OutOfMemoryException stops at the third level
                            ' and takes the diagnostics branch with the "too many movements"
                            ' message.
                            While overflow IsNot Nothing AndAlso Not TypeOf overflow Is OutOfMemoryException
                                overflow = overflow.InnerException
                            End While

                            If overflow IsNot Nothing Then
                                VelratoFailureDiagnostics.Capture(ex, "FrmFatora.BtnDelete_Click", "", Nothing)
                                DevExpress.XtraEditors.XtraMessageBox.Show(Me,
                                    "حركات هذا المستند وأصنافه كثيرة جدًا فلم تكتمل معاينة أثر التكلفة، والحذف لم يتم. أعد المحاولة، وإن تكرر فاطلب من الدعم تقليص نطاق الحركات القديمة.",
                                    "تنبيــه",
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Warning)
                            Else
                                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال الحذف. أعد فتح المستند للتحقق من حالته وصلاحيتك قبل تكرار العملية.", ex, "FrmFatora.BtnDelete_Click", Me, "", "")
                            End If
                            ' Both failure branches return here, so Del, is_Dirty and the journal
                            ' maps keep their pre-delete values, and no history, flag reset or
                            ' printing happens.
                            Return
                        End Try
                        ' Del becomes 1 only after the service call succeeded, and the assignment
                        ' is made inside a BeginProgrammaticUpdate scope that is disposed straight
                        ' after.
                        Using silaSilent = BeginProgrammaticUpdate(False)
                            Del.Text = "1"
                        End Using
                        ' Clearing the pending production quantity and the dirty flag, then
                        ' discarding pending expense edits, leaves the form holding no unsaved
                        ' changes for the deleted invoice.
                        _productionQuantityPending = False
                        is_Dirty = False
                        DiscardPendingInvoiceExpenseEditsAfterDelete()
                        If FormType_Number = 1 OrElse FormType_Number = 3 Then
                            ' The three journal maps and the pending task change together under
                            ' pendingSaveQaidLock, using the key InvoiceJournalTaskKey builds from
                            ' ID, document type and connection string. The pending task becomes an
                            ' already-completed Task.FromResult(""), which the wait check at the
                            ' top of this handler treats as done.
                            SyncLock pendingSaveQaidLock
                                Dim deletedTaskKey = InvoiceJournalTaskKey(CType(OBJ.ToDec(FatoraID.Text), Long), DocumentType_Sheet, OBJ.SQLconn.ConnectionString)
                                JournalSavesByDocument.Remove(deletedTaskKey)
                                JournalRequestByDocument.Remove(deletedTaskKey)
                                JournalCommittedSnapshots.Remove(deletedTaskKey)
                                SetPendingSaveQaidTask(Task.FromResult(""), CType(OBJ.ToDec(FatoraID.Text), Long), DocumentType_Sheet, OBJ.SQLconn.ConnectionString)
                            End SyncLock
                            ' The balance text is refreshed after the delete has been committed,
                            ' so a failure here only reports that the invoice was deleted and asks
                            ' the user to reopen it.
                            Try
                                Using silaSilent = BeginProgrammaticUpdate(False)
                                    TreeMelsavel.Text = InvoiceBranchBalanceText()
                                End Using
                            Catch ex As Exception
                                FrmVelratoErrorDetails.ShowFailure("تم حذف الفاتورة. أعد فتحها لتحديث العرض.", ex, "FrmFatora.BtnDelete_Click", Me, "", "")
                            End Try
                        End If
                    Else
                        ' Soft delete: the TblFatora row stays, marked Del=1 with the deleting
                        ' user, plus a date (yyyy-MM-dd) and time (HH:mm:ss) both taken from Now
                        ' while the SQL text is built.
                        Dim SqlTxt As String
                        SqlTxt = "UPDATE TblFatora SET Del=1, DeleteUser=" & User & ", DeleteDate='" & Format(Now, "yyyy-MM-dd") & "', DeleteTime='" & Format(Now, "HH:mm:ss") & "' WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text) & "  AND DocumentType=" & DocumentType_Sheet & ""
                        ' OBJ.SqlCommand returns error text; any non-blank result is treated as
                        ' failure and ends the handler.
                        ERR = OBJ.SqlCommand(SqlTxt, False)
                        If Not ERR.Trim = "" Then
                            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال الحذف. أعد فتح المستند للتحقق من حالته وصلاحيتك قبل تكرار العملية.", New InvalidOperationException(ERR), "FrmFatora.BtnDelete_Click", Me, ERR, "")
                            Exit Sub
                        End If
                        ERR = OBJ.SqlCommand("UPDATE TblQaid SET Del=1 WHERE QaidID=" & OBJ.ToDec(QaidID.Text), False)
                        ' The error texts of the TblQaid and TblQaidNo updates are concatenated,
                        ' so a failure in either one stops the handler and shows the combined
                        ' text.
                        ERR = ERR & OBJ.SqlCommand("UPDATE TblQaidNo SET Del=1 WHERE QaidID=" & OBJ.ToDec(QaidID.Text), False)
                        If Not ERR.Trim = "" Then
                            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال الحذف. أعد فتح المستند للتحقق من حالته وصلاحيتك قبل تكرار العملية.", New InvalidOperationException(ERR), "FrmFatora.BtnDelete_Click", Me, ERR, "")
                            Exit Sub
                        End If
                        ' The account balance tree is refreshed from the journal only when
                        ' Sheet_SkipSetItemOrHesabMelsavel is 0, while SetItemMelsavel(0, 0,
                        ' False) runs in both cases.
                        If Sheet_SkipSetItemOrHesabMelsavel = 0 Then
                            SetTreeMelsavelByQaid(OBJ.ToDec(QaidID.Text))
                        End If
                        SetItemMelsavel(0, 0, False)
                        Try
                            ' Linked order documents are updated on a separate connection inside
                            ' one ReadCommitted transaction, and only when SchemaReady returns
                            ' True. A failure here goes to CustomerFailureMessage and neither
                            ' undoes the soft delete nor stops the handler.
                            Using silaOrderSqlConnection = New SqlClient.SqlConnection(OBJ.SQLconn.ConnectionString)
                                silaOrderSqlConnection.Open()
                                Using silaOrderTransaction = silaOrderSqlConnection.BeginTransaction(IsolationLevel.ReadCommitted)
                                    If SilaDocumentLinkService.SchemaReady(silaOrderSqlConnection, silaOrderTransaction) Then
                                        VelratoOrderDocumentFactory.AfterTargetStateChanged(silaOrderSqlConnection, silaOrderTransaction, DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), User)
                                    End If
                                    silaOrderTransaction.Commit()
                                End Using
                            End Using
                        Catch e2 As Exception
                            VelratoFailureDiagnostics.CustomerFailureMessage(e2, "FrmFatora.OrderWorkflowDeleteSync", e2.Message)
                        End Try
                    End If

                    ' In the car system, each grid row with a car ID number gets its sale,
                    ' reservation and store flags, names and dates cleared on TblItem. This
                    ' applies to form types 1, 3, 5, 17, 14, 13, 18 and 15, and the ItemID is read
                    ' from the grid's display text.
                    If ProgDr("SystemEdit_Car") = 1 Then
                        For ActionRow = 0 To GridView1.RowCount - 1
                            Dim ID = OBJ.ToDec(GridView1.GetRowCellDisplayText(ActionRow, colItemID))
                            If Not GridView1.GetRowCellDisplayText(ActionRow, colCarIDNo).ToString.Trim = "" Then
                                'تم تحويل الفاتورة من فاتورة الى معمل ولاكن اثناء الفاتورة تم بيعها 
                                If FormType_Number = 1 Or FormType_Number = 3 Or FormType_Number = 5 Or FormType_Number = 17 Or FormType_Number = 14 Or FormType_Number = 13 Or FormType_Number = 18 Or FormType_Number = 15 Then
                                    OBJ.SqlCommand("UPDATE TblItem SET CarSale=0, CarSaleName=NULL, CarSaleDate=NULL WHERE ItemID=" & ID, False)
                                    OBJ.SqlCommand("UPDATE TblItem SET CarHajez=0, CarHajezName=NULL, CarHajezDate=NULL WHERE ItemID=" & ID, False)
                                    OBJ.SqlCommand("UPDATE TblItem SET CarStore=0, CarStoreName=NULL, CarStoreDate=NULL WHERE ItemID=" & ID, False)
                                End If
                            End If
                        Next
                    End If
                    ' Rows with a nonzero Cysarex barcode ID are visited for the listed form
                    ' types, but only form type 1 reaches the update that sets BarcodeSale=0.
                    If Sheet_ShowCysarex = 1 Then
                        Dim ID As String
                        Dim BarcodeID As String
                        Dim Barcode As String
                        For ActionRow = 0 To GridView1.RowCount - 1
                            ID = OBJ.ToDec(GridView1.GetRowCellDisplayText(ActionRow, colItemID))
                            BarcodeID = GridView1.GetRowCellDisplayText(ActionRow, colCysarexBarcodeID).ToString
                            Barcode = GridView1.GetRowCellDisplayText(ActionRow, colCysarexBarcode).ToString
                            If OBJ.ToDec(BarcodeID) <> 0 Then

                                'ضبط قيمة الباركود لكي يصبح متاح للتداول
                                If FormType_Number = 1 Or FormType_Number = 3 Or FormType_Number = 5 Or FormType_Number = 17 Or FormType_Number = 14 Or FormType_Number = 13 Or FormType_Number = 18 Or FormType_Number = 15 Then
                                    If FormType_Number = 1 Then
                                        OBJ.SqlCommand("UPDATE TblBarcode SET BarcodeSale=0 WHERE BarcodeID=" & CLng(OBJ.ToDec(BarcodeID)), False)
                                    End If
                                End If
                            End If
                        Next
                    End If
                    Dim str = "حذف [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ]  عند الساعة:  " & Now & "  "

                    ' The history entry records the form title, the invoice number and the current
                    ' time under the "invoice deleted" action.
                    SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "حذف فاتورة", str)

                    ' PrintFatora starts at 1. In restaurant mode with a nonzero user it ends
                    ' holding UserDr("AllowPrintTalabya"), because that value is assigned after
                    ' AllowPrintFatora and replaces it.
                    Dim PrintFatora As Integer = 1
                    If Sheet_Fatora_Resturant = 1 Then
                        If OBJ.ToDec(User) <> 0 Then
                            PrintFatora = UserDr("AllowPrintFatora")
                            PrintFatora = UserDr("AllowPrintTalabya")
                        End If
                    End If
                    If Sheet_Fatora_Resturant = 1 AndAlso PrintFatora = 1 Then
                        Dim SqlTxt = "SELECT TOP(1) FatoraPrinted FROM TblFatora WHERE  FatoraID=" & OBJ.ToDec(FatoraID.Text) & " AND DocumentType=" & DocumentType_Sheet & ""
                        Dim FatoraPrinted = Val(OBJ.GetValue(SqlTxt, "FatoraPrinted"))
                        ' Deletion slips are printed only when FatoraPrinted is 1, so an order
                        ' that was never sent to the printers produces none.
                        If FatoraPrinted = 1 Then
                            ' Lines are read in IDNumber order, with inner joins to TblItem and
                            ' TblUnity, so only lines with a matching item and unit take part in
                            ' choosing printers.
                            SqlTxt = "SELECT ISNULL(b.ItemName, c.ItemName) AS ItemName, *, (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID) AS TreeName, (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID) AS TreeCostName, (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.FromTreeCostID) AS FromTreeCostName, (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.ToTreeCostID) AS ToTreeCostName FROM TblFatora a JOIN TblFatoraHaraka b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType ) JOIN TblItem c ON b.ItemID=c.ItemID JOIN TblUnity d ON b.UnitID=d.UnitID   WHERE  a.FatoraID=" & OBJ.ToDec(FatoraID.Text) & " AND a.DocumentType=" & DocumentType_Sheet & " ORDER BY b.IDNumber ASC"
                            TempFatroaDT = OBJ.GetDataTable(SqlTxt)

                            Dim CurrentTalabyaPrint = "", CurrentGroupPrint = "", CurrentBarPrint = ""
                            Dim GroupCurrentPrint = ""
                            Dim ItemIdList As New List(Of Long)
                            For Each Dr As DataRow In TempFatroaDT.Rows
                                ItemIdList.Add(CLng(OBJ.ToDec(Dr("ItemID"))))
                            Next
                            ' All item IDs are collected first so the printer map is fetched once.
                            ' TalabyaPrinterOf and BarPrinterOf then look up each line's printer
                            ' in that map.
                            Dim EffectivePrinters = FetchEffectivePrinterMap(OBJ.SQLconn, ItemIdList)
                            For TalabyaRow = 0 To TempFatroaDT.Rows.Count - 1
                                CurrentTalabyaPrint = TalabyaPrinterOf(EffectivePrinters,
                                    CLng(OBJ.ToDec(TempFatroaDT.Rows(TalabyaRow)("ItemID"))))
                                ' Row 0 prints first and registers its printer, so the check below
                                ' finds that printer already listed and does not print it a second
                                ' time.
                                If TalabyaRow = 0 AndAlso ShouldPrintTicket(CurrentTalabyaPrint) Then
                                    'طباعة فواتير للطابعات الاعتيادية فقط
                                    Dim TFatoraR As New RptMessage
                                    TFatoraR.DataSource = Nothing
                                    TFatoraR.PrinterName = CurrentTalabyaPrint
                                    TFatoraR.Parameters("TalabyaNo").Value = OBJ.ToDec(TalabyaID.Text)
                                    TFatoraR.Parameters("Message").Value = "تم حـذف الطلبية"
                                    VelratoDocumentStateMark.ApplyToReport(TFatoraR, Me)
                                    TFatoraR.CreateDocument()
                                    TFatoraR.PrintingSystem.ShowMarginsWarning = True
                                    VelratoDocumentStateMark.ApplyToReport(TFatoraR, Me)
                                    TFatoraR.Print("")
                                    'بعد ما يتم تحديد الاصناف المشتركة نقوم الان بتنفيذ الطلبية وليس الباركود
                                    CurrentGroupPrint += "|" & CurrentTalabyaPrint
                                End If

                                ' CurrentGroupPrint is a pipe-separated list, and wrapping both
                                ' sides in pipes forces a whole-name match. For example, with
                                ' "|Kitchen" already recorded, "Kitchen" tests "|Kitchen|" against
                                ' "|Kitchen|" and is skipped, while "Kit" tests "|Kit|", is not
                                ' found, and prints. Each distinct printer that passes
                                ' ShouldPrintTicket gets exactly one slip.
                                If Not (CurrentGroupPrint & "|").Contains("|" & CurrentTalabyaPrint & "|") AndAlso ShouldPrintTicket(CurrentTalabyaPrint) Then

                                    Dim TFatoraR2 As New RptMessage
                                    TFatoraR2.DataSource = Nothing
                                    TFatoraR2.PrinterName = CurrentTalabyaPrint
                                    TFatoraR2.Parameters("TalabyaNo").Value = OBJ.ToDec(TalabyaID.Text)
                                    TFatoraR2.Parameters("Message").Value = "تم حـذف الطلبية"
                                    VelratoDocumentStateMark.ApplyToReport(TFatoraR2, Me)
                                    TFatoraR2.CreateDocument()
                                    TFatoraR2.PrintingSystem.ShowMarginsWarning = True
                                    VelratoDocumentStateMark.ApplyToReport(TFatoraR2, Me)
                                    TFatoraR2.Print("")
                                    CurrentGroupPrint += "|" & CurrentTalabyaPrint
                                End If
                            Next
                            'طباعة الباركود بعد ذلك
                            OBJ.SqlCommand("UPDATE  TblFatora SET FatoraPrinted=0 WHERE Del<>1 AND FatoraID=" & OBJ.ToDec(FatoraID.Text) & " AND DocumentType=" & DocumentType_Sheet & "", False)
                            ' FatoraPrinted was reset to 0 just above, before any bar slip prints.
                            ' This loop repeats the same per-printer dedupe with its own list,
                            ' GroupCurrentPrint, and bar printers from BarPrinterOf.
                            For BarRow = 0 To TempFatroaDT.Rows.Count - 1
                                CurrentBarPrint = BarPrinterOf(EffectivePrinters,
                                    CLng(OBJ.ToDec(TempFatroaDT.Rows(BarRow)("ItemID"))))
                                If BarRow = 0 AndAlso ShouldPrintTicket(CurrentBarPrint) Then
                                    'طباعة بركود للطابعات الاعتيادية فقط
                                    Dim Tbar As New RptMessage
                                    ' Bar slips hide the order label, show the bar label and carry
                                    ' the collected-order title; otherwise they carry the same
                                    ' order number and deletion message as the order slips.
                                    Tbar.XrLabelTalabya.Visible = False
                                    Tbar.XrLabelBar.Visible = True
                                    Tbar.Parameters("ReportTitel").Value = " طـلبيـة مجمعة "
                                    Tbar.DataSource = Nothing
                                    Tbar.PrinterName = CurrentBarPrint
                                    Tbar.Parameters("TalabyaNo").Value = OBJ.ToDec(TalabyaID.Text)
                                    Tbar.Parameters("Message").Value = "تم حـذف الطلبية"
                                    VelratoDocumentStateMark.ApplyToReport(Tbar, Me)
                                    Tbar.CreateDocument()
                                    Tbar.PrintingSystem.ShowMarginsWarning = True
                                    VelratoDocumentStateMark.ApplyToReport(Tbar, Me)
                                    Tbar.Print("")
                                    GroupCurrentPrint += "|" & CurrentBarPrint
                                End If
                                If Not (GroupCurrentPrint & "|").Contains("|" & CurrentBarPrint & "|") AndAlso ShouldPrintTicket(CurrentBarPrint) Then
                                    Dim Tbar As New RptMessage
                                    Tbar.XrLabelTalabya.Visible = False
                                    Tbar.XrLabelBar.Visible = True
                                    Tbar.Parameters("ReportTitel").Value = " طـلبيـة مجمعة "
                                    Tbar.DataSource = Nothing
                                    Tbar.PrinterName = CurrentBarPrint
                                    Tbar.Parameters("TalabyaNo").Value = OBJ.ToDec(TalabyaID.Text)
                                    Tbar.Parameters("Message").Value = "تم حـذف الطلبية"
                                    VelratoDocumentStateMark.ApplyToReport(Tbar, Me)
                                    Tbar.CreateDocument()
                                    Tbar.PrintingSystem.ShowMarginsWarning = True
                                    VelratoDocumentStateMark.ApplyToReport(Tbar, Me)
                                    Tbar.Print("")

                                    GroupCurrentPrint += "|" & CurrentBarPrint
                                End If
                            Next
                        End If
                    End If

                    ' Both delete paths reach this point once the delete itself has succeeded and
                    ' the flag, history and printing steps above have run.
                    DevExpress.XtraEditors.XtraMessageBox.Show("تم حذف الفاتورة رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ], الرجاء الإنتباه", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    SetFatoraBusy(OBJ.ToDec(FatoraID.Text), 0, False)
                    is_Dirty = 0
                    FatoraID_KeyDown(Nothing, Nothing)
                End If
            End If
        End If
    End Sub

End Class
