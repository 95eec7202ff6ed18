' Suspends an invoice from the form. A chain of guard checks runs first. The document is then
' saved in waiting state, either through EditTblFatora, SaveTblQaid and SetItemMelsavel or, for
' integrated expense documents, through CommitInvoiceDocumentAtomic. The handler reads and writes
' shared form state such as FatoraID, DocumentWait, TreeID, UserDr and the payment fields.
' Permission and lock checks always come before any save, and kitchen and bar notices are printed
' only after the save and the history entry. A CashierPrintBatch, made only when print recovery is
' on for restaurant sheets, collects print failures that the Finally block reports.
Imports DevExpress.XtraEditors
Imports ZaldaTor.Core
Imports DevExpress.XtraLayout
Imports Npgsql

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm


#Region "إضافة أصناف"
#Region "تعليق الفاتورة"
    ''' <summary>
    ''' As an Async Sub, any exception not taken by the filtered Catch leaves the handler uncaught.
    ''' Every Exit Sub inside the Try still runs the Finally block, so batch failures are reported
    ''' on early exits too.
    ''' </summary>
    Private Async Sub BtnDocumentWait_Click(sender As Object, e As EventArgs) Handles BtnDocumentWait.Click
        SyncClassificationFromStore()
        Dim printBatch As CashierPrintBatch = Nothing
        Try
            ' BR-INV-06/07: Refuse while a seeded suspend row locks this invoice.
            If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseSeededSuspend(Me, SilaBranchHeader.Invoice,
                OBJ.ToDec(FatoraID.Text), DocumentType_Sheet) Then Exit Sub
            ' Stays Nothing unless the recovery switch is on and the sheet is a restaurant sheet;
            ' the later checks on printBatch treat Nothing as recovery being off.
            printBatch = If(VelratoStartupPerformanceSwitches.CashierPrintRecovery AndAlso Sheet_Fatora_Resturant = 1, New CashierPrintBatch(), Nothing)
            ' A proforma whose Del value is 2 only gets the converted note and is not suspended.
            If IsProformaBook() AndAlso OBJ.ToDec(Del.Text) = 2 Then
                ShowProformaConvertedNote()
                Exit Sub
            End If
            ' While the lock label is visible, the attempt is reported and nothing is saved.
            If DonDocumentLable.Visible Then NotifyLockedEditAttempt() : Exit Sub
            ' Suspending an existing saved document requires the order workflow
            ' to allow it and the Cancel permission.
            If OBJ.ToDec(FatoraID.Text) > 0 AndAlso OBJ.ToDec(DocumentWait.Text) = 0 AndAlso Not OrderWorkflowAllowsSuspend() Then Exit Sub

            ' A saved document (positive ID) that is not yet waiting takes this cancel-approval
            ' path. It always ends with Exit Sub, so it skips the history entry, the printing and
            ' the new-document step below.
            If OBJ.ToDec(FatoraID.Text) > 0 AndAlso OBJ.ToDec(DocumentWait.Text) = 0 Then
                If Not SilaPermissionEvaluator.CanExecuteDocument(FormType_Number, "Cancel", False) Then
                    XtraMessageBox.Show(Me, "لا تتوفر صلاحية تعليق هذا المستند.", "الصلاحيات",
                                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                ' For form type 14, the async manufacturing commit is tried first, and a True
                ' result ends the handler. Otherwise the atomic commit with 1 runs, and
                ' FatoraID_KeyDown is re-run as if the ID had just been entered.
                If IsIntegratedExpenseDocument Then
                    Dim legacyApproveAsync As Boolean = FormType_Number = 14
                    If legacyApproveAsync AndAlso Await TryCommitApprovedManufacturingExpenseEditsAsync() Then
                        Exit Sub
                    End If
                    If Not CommitInvoiceDocumentAtomic(1, False, Nothing, Nothing) Then Exit Sub
                    ' Cleared only after a successful commit, so a failed commit leaves the dirty
                    ' flag set.
                    is_Dirty = False
                    Call FatoraID_KeyDown(Nothing, Nothing)
                    Exit Sub
                End If

                ' Unlock-before-suspend: if the document is locked, the suspend itself
                ' is the unlock + suspend action.
                Dim suspendReopenLocked As Boolean = False
                ' Any nonzero QaidDon on the TblQaidNo row for QaidID counts as locked. To go on,
                ' the user needs a UserDr and the Unlock lock right, and must then answer Yes; any
                ' other answer stops before saving.
                If OBJ.ToDec(QaidID.Text) > 0 AndAlso
                   OBJ.ToDec(OBJ.GetValue("SELECT QaidDon FROM TblQaidNo WHERE QaidID=" & OBJ.ToDec(QaidID.Text), "QaidDon")) <> 0 Then
                    If IsNothing(TelvaBexModule.UserDr) OrElse Not DocumentLockAllowed("Unlock") Then
                        XtraMessageBox.Show(Me, "المستند مقفل. يفتحه من لديه حق فتح القفل ثم يمكن تعليقه.", "رسـالة",
                                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                    If XtraMessageBox.Show(Me, "المستند مقفل (أُقفل مع إغلاق الوردية أو المراجعة). فتح القفل ثم تعليقه؟",
                                           "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
                    suspendReopenLocked = True
                End If
                ' Cancel-approval transition: busy shield while the tracked
                ' completion path runs.
                Using BusyIndicator = SilaBusyIndicator.Begin(Me, "جارٍ إلغاء الاعتماد…", 400)
                    ' The save is awaited inside the Using block, so the busy indicator is
                    ' disposed only after the whole tracked save has finished.
                    Await RunTrackedUserItemEntryAsync(
                        Async Function()
                            Call EditTblFatora(1, True)
                            ' AndAlso binds tighter than OrElse, so SaveTblQaid runs for any form
                            ' type other than 1 and 3. For types 1 and 3 it runs only when
                            ' DocumentWait reads 1 after EditTblFatora has run. Example: type 1
                            ' with DocumentWait 0 skips it, while type 2 always saves it.
                            If FormType_Number <> 1 AndAlso FormType_Number <> 3 OrElse
                               OBJ.ToDec(DocumentWait.Text) = 1 Then
                                Call SaveTblQaid()
                            End If

                            If FormType_Number <> 1 AndAlso FormType_Number <> 3 Then
                                Call SetItemMelsavel(0, 0, False)
                            End If
                        End Function)
                End Using
                Exit Sub
            End If

            ' This is reached for a negative ID, or for a saved document that is already waiting.
            ' An ID of 0 skips straight to the new-document step.
            If OBJ.ToDec(FatoraID.Text) <> 0 Then
                ' The non-short-circuit And on Booleans evaluates every comparison. The result is
                ' True only for form types outside 5, 6, 10, 13, 14, 17 and 18.
                Dim AccountFormType = FormType_Number <> 5 And FormType_Number <> 17 And FormType_Number <> 6 And
                    FormType_Number <> 10 And FormType_Number <> 13 And FormType_Number <> 18 And FormType_Number <> 14
                Dim NotSystemType5 = OBJ.ToDec(ProgDr("SystemType")) <> 5
                Dim NoTreeAccount = OBJ.ToDec(TreeID.Text) = 0
                ' An account is demanded only when all three hold. Example: form type 1,
                ' SystemType 3 and TreeID 0.
                If AccountFormType And NotSystemType5 And NoTreeAccount Then
                    ' OrElse stops before UserDr is indexed when it is Nothing. If the picker
                    ' leaves TreeID at 0 and approval is allowed, the suspend stops. With no
                    ' UserDr at all, it continues without an account.
                    If IsNothing(UserDr) OrElse OBJ.ToDec(UserDr("AllowFatoraNaqdy")) = 0 OrElse UserDr("KhazenaID") = 0 Then
                        Call TreeName_ButtonClick(Nothing, Nothing)
                        Dim approveAllowed As Boolean = InvoiceApproveAllowed()
                        If Not IsNothing(UserDr) Then
                            If approveAllowed AndAlso OBJ.ToDec(TreeID.Text) = 0 Then
                                ShowAccountRequiredReason()
                                Exit Sub
                            End If
                        End If
                    End If
                End If

                ' The paid, card and remaining fields are set to 0 before the save below runs.
                CurrFatoraAlmadfo.Text = 0
                CurrFatoraAlmadfoCard.Text = 0
                CurrFatoraAlbaqy.Text = 0

                If IsIntegratedExpenseDocument Then
                    ' Needs Edit permission and a successful atomic commit. Unlike the earlier
                    ' expense branch, this one goes on to the history entry and printing.
                    If Not SilaPermissionEvaluator.CanExecuteDocument(FormType_Number, "Edit", True) OrElse
                       Not CommitInvoiceDocumentAtomic(1, False, Nothing, Nothing) Then Exit Sub
                Else
                    ' Captured before EditTblFatora, so the busy text and the SaveTblQaid test
                    ' both use the value from entry. A value of 0 shows the cancel-approval text.
                    Dim documentWaitValue = OBJ.ToDec(DocumentWait.Text)
                    ' Suspend / cancel-approval save under a busy shield.
                    Using BusyIndicator = SilaBusyIndicator.Begin(Me, If(documentWaitValue = 0, "جارٍ إلغاء الاعتماد…", "جارٍ الحفظ…"), 400)
                        Call EditTblFatora(1, True)
                        If FormType_Number <> 1 AndAlso FormType_Number <> 3 OrElse
                           documentWaitValue = 1 Then
                            Call SaveTblQaid()
                        End If

                        If FormType_Number <> 1 AndAlso FormType_Number <> 3 Then
                            Call SetItemMelsavel(0, 0, False)
                        End If
                    End Using
                End If

                ' The history text combines the form title, the document ID and the current time.
                Dim StatusStr = "تعليق [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ]  عند الساعة:  " & Now & "  "
                Call SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "تعليق فاتورة", StatusStr)

                BtnWaithigFatoraMesg.Visible = True
                ' Defaults to 1, so non-restaurant sheets and user 0 count as authorized. For a
                ' restaurant sheet with a user, AllowPrintTalabya decides. With recovery on, a
                ' missing UserDr gives 0 instead of indexing Nothing.
                Dim printerAuthorized As Integer = 1
                If Sheet_Fatora_Resturant = 1 AndAlso OBJ.ToDec(User) <> 0 Then
                    If printBatch IsNot Nothing AndAlso UserDr Is Nothing Then
                        printerAuthorized = 0
                    Else
                        Dim PrintFatora As Integer = UserDr("AllowPrintFatora")
                        printerAuthorized = UserDr("AllowPrintTalabya")
                    End If
                End If

                If Sheet_Fatora_Resturant = 1 AndAlso printerAuthorized = 1 Then
                    Dim str As Object
                    str = "SELECT TOP(1) FatoraPrinted FROM TblFatora WHERE " &
                               " FatoraID=" & OBJ.ToDec(FatoraID.Text) & " AND DocumentType=" & DocumentType_Sheet & ""
                    ' Notices are sent only when FatoraPrinted is 1 for this document. Answering
                    ' No exits before the new-document step.
                    If Val(OBJ.GetValue(str, "FatoraPrinted")) = 1 Then

                        If XtraMessageBox.Show("هـل تريد طبـاعة رسالة التعليق للمطـبخ ؟", "رسـالة",
                                                   MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.No Then Exit Sub
                        Dim Tempstr As Object
                        ' Of the joined rows, only ItemID is used below, to route each line to its
                        ' printers.
                        Dim SelectClass As String = "SELECT ISNULL(b.ItemName, c.ItemName) AS ItemName, *, " &
                   "(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID) AS TreeName, " &
                   "(SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID) AS TreeCostName, " &
                   "(SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.FromTreeCostID) AS FromTreeCostName, " &
                   "(SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.ToTreeCostID) AS ToTreeCostName "
                        Dim FromClass As String = "FROM TblFatora a JOIN TblFatoraHaraka b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType ) JOIN TblItem c ON b.ItemID=c.ItemID JOIN TblUnity d ON b.UnitID=d.UnitID   "
                        Dim WhereClass As Object = "WHERE  a.FatoraID=" & OBJ.ToDec(FatoraID.Text) & " AND a.DocumentType=" & DocumentType_Sheet
                        Dim OrderByClass As String = " ORDER BY b.IDNumber ASC"
                        Tempstr = SelectClass & FromClass & WhereClass & OrderByClass
                        TempFatroaDT = OBJ.GetDataTable(Tempstr)
                        ' With recovery on, a null table is logged as a ticket failure and
                        ' replaced by an empty one, so both printer loops run zero times.
                        If printBatch IsNot Nothing AndAlso TempFatroaDT Is Nothing Then
                            printBatch.AddTicketFailure("رسالة تعليق الطلبية", "")
                            TempFatroaDT = New DataTable()
                        End If

                        Dim printerName As String = ""
                        Dim ClassID As String = ""
                        Dim ticketPrinterName As String = ""
                        Dim ClassTicketID As String = ""
                        Dim itemIds As New List(Of Long)
                        For Each printRow As DataRow In TempFatroaDT.Rows
                            itemIds.Add(OBJ.ToDec(printRow("ItemID")))
                        Next
                        ' One lookup for all items builds the printer map that both the kitchen
                        ' loop and the bar loop read.
                        Dim effectivePrinters = SilaTalabyaPrintPlanner.FetchEffectivePrinterMap(OBJ.SQLconn, itemIds)

                        ' Each distinct kitchen printer gets one notice. ClassID holds a
                        ' space-separated list of printers already used. The first row's printer
                        ' is appended as soon as it prints, so the check after it skips that
                        ' printer. Example: items on K1, K1, K2 print once on K1, then once on K2.
                        For i = 0 To TempFatroaDT.Rows.Count - 1
                            ' Preserve the legacy kitchen-ticket behavior while sourcing
                            ' one effective printer decision from the database.
                            printerName = SilaTalabyaPrintPlanner.TalabyaPrinterOf(effectivePrinters, OBJ.ToDec(TempFatroaDT.Rows(i)("ItemID")))

                            If i = 0 AndAlso SilaTalabyaPrintPlanner.ShouldPrintTicket(printerName) Then

                                Dim RptFatora As New RptMessage()
                                RptFatora.DataSource = Nothing
                                RptFatora.PrinterName = printerName
                                RptFatora.Parameters("TalabyaNo").Value = OBJ.ToDec(TalabyaID.Text)
                                RptFatora.Parameters("Message").Value = "تم تـعليق الـطلبـيـة"
                                ' A failed print ends the handler, skipping the remaining printers
                                ' and the new-document step; the Finally block still reports batch
                                ' failures.
                                If Not PrintCashierTicket(RptFatora, Nothing,
                                                   printBatch, "رسالة تعليق المطبخ",
                                                   "Invoice.KitchenSuspendNotice") Then Exit Sub
                                ClassID = ClassID & " " & printerName

                            End If

                            If Not ClassID.Contains(printerName) AndAlso SilaTalabyaPrintPlanner.ShouldPrintTicket(printerName) Then


                                Dim RptFatora As New RptMessage()
                                RptFatora.DataSource = Nothing
                                RptFatora.PrinterName = printerName
                                RptFatora.Parameters("TalabyaNo").Value = OBJ.ToDec(TalabyaID.Text)
                                RptFatora.Parameters("Message").Value = "تم تـعليق الـطلبـيـة"
                                If Not PrintCashierTicket(RptFatora, Nothing,
                                                   printBatch, "رسالة تعليق المطبخ",
                                                   "Invoice.KitchenSuspendNotice") Then Exit Sub
                                ClassID = ClassID & " " & printerName

                            End If

                        Next

                        ' Bar notices follow the same one-per-printer scheme, tracked in
                        ' ClassTicketID. The report hides the order label and shows the bar label
                        ' with the combined-order title.
                        For i = 0 To TempFatroaDT.Rows.Count - 1
                            ticketPrinterName = SilaTalabyaPrintPlanner.BarPrinterOf(effectivePrinters, OBJ.ToDec(TempFatroaDT.Rows(i)("ItemID")))

                            If i = 0 AndAlso SilaTalabyaPrintPlanner.ShouldPrintTicket(ticketPrinterName) Then
                                Dim RptFatora As New RptMessage()
                                RptFatora.XrLabelTalabya.Visible = False
                                RptFatora.XrLabelBar.Visible = True
                                RptFatora.Parameters("ReportTitel").Value = " طـلبيـة مجمعة "
                                RptFatora.DataSource = Nothing
                                RptFatora.PrinterName = ticketPrinterName
                                RptFatora.Parameters("TalabyaNo").Value = OBJ.ToDec(TalabyaID.Text)
                                RptFatora.Parameters("Message").Value = "تم تـعليق الـطلبـيـة"
                                If Not PrintCashierTicket(RptFatora, Nothing,
                                                   printBatch, "رسالة تعليق البار",
                                                   "Invoice.BarSuspendNotice") Then Exit Sub
                                ClassTicketID = ClassTicketID & " " & ticketPrinterName
                            End If

                            If Not ClassTicketID.Contains(ticketPrinterName) AndAlso SilaTalabyaPrintPlanner.ShouldPrintTicket(ticketPrinterName) Then

                                Dim RptFatora As New RptMessage()
                                RptFatora.XrLabelTalabya.Visible = False
                                RptFatora.XrLabelBar.Visible = True
                                RptFatora.Parameters("ReportTitel").Value = " طـلبيـة مجمعة "
                                RptFatora.DataSource = Nothing
                                RptFatora.PrinterName = ticketPrinterName
                                RptFatora.Parameters("TalabyaNo").Value = OBJ.ToDec(TalabyaID.Text)
                                RptFatora.Parameters("Message").Value = "تم تـعليق الـطلبـيـة"
                                If Not PrintCashierTicket(RptFatora, Nothing,
                                                   printBatch, "رسالة تعليق البار",
                                                   "Invoice.BarSuspendNotice") Then Exit Sub
                                ClassTicketID = ClassTicketID & " " & ticketPrinterName

                            End If

                        Next
                    End If
                End If
            End If

            ' Every path that reaches here, including ID 0, calls SetFatoraBusy with 0 for the
            ' current ID before BtnNewFatore_Click opens a new invoice.
            If Sheet_NewAfterSave = 1 Then
                Call SetFatoraBusy(OBJ.ToDec(FatoraID.Text), 0, False)

                Call BtnNewFatore_Click(Nothing, Nothing)
            End If

        Catch ex As Exception When VelratoStartupPerformanceSwitches.CashierPrintRecovery
            ' The When filter catches and shows errors only while print recovery is on.
            FrmVelratoErrorDetails.ShowFailure(
                "تعذر إكمال تعليق الفاتورة. راجع حالة المستند ثم أعد المحاولة.",
                ex, "Invoice.Suspend", Me, "", "")
        Finally
            ' Runs on every exit from the Try, so failures that were not ticket prints are shown
            ' once as a hint.
            If printBatch IsNot Nothing AndAlso printBatch.OtherFailure <> "" Then SaveStatus.ShowHint(printBatch.OtherFailure)
        End Try

    End Sub
#End Region

#End Region


End Class
