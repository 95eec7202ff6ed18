' Approves and prints the invoice shown on the form. The approve button handler and
' ApproveThenPrintAsync follow the same path: check for a save still running for the same invoice,
' capture the displayed invoice identity, reset the grid view, save through FatoraDonAsync, then
' either start posting without waiting or wait for it under a busy indicator. After each await the
' captured identity is checked again, so a form that has moved to another invoice is not printed
' or reset. Print clicks and receipt retries all go through PrintInvoiceSnapshotAsync.
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports DevExpress.XtraEditors

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' A Nothing e marks a call from code rather than a click. It skips the redirects, queueing,
    ''' approval and printing, so only the grid reset, the identity check and the
    ''' new-invoice-or-note step run.
    ''' </summary>
    Private Async Sub BtnNewAndDon_Click(sender As Object, e As EventArgs) Handles BtnFatoraDon.Click
        If SilaBranchMode.IsBranchDatabase AndAlso
           SilaBranchMode.RefuseSeededDocument(Me, SilaBranchHeader.Invoice, OBJ.ToDec(FatoraID.Text, Nothing), DocumentType_Sheet) Then
            Exit Sub
        End If
        If SilaBranchMode.IsBranchDatabase AndAlso
           SilaBranchMode.RefuseAnsweredDocument(Me, SilaBranchHeader.Invoice, OBJ.ToDec(FatoraID.Text, Nothing), DocumentType_Sheet) Then
            Exit Sub
        End If

        Try
            ' If a save for the same invoice and sheet type is still running, the handler returns
            ' silently instead of approving alongside it.
            Dim pendingInvoiceSave = GetPendingSaveQaidTask(OBJ.ToDec(FatoraID.Text, Nothing), DocumentType_Sheet)
            If pendingInvoiceSave IsNot Nothing AndAlso Not pendingInvoiceSave.IsCompleted Then
                Exit Sub
            End If

            ' Clicks on a saved invoice with Del = 1 or DocumentWait = 0 are handed to the
            ' deleted-document and wait handlers and do not approve.
            If e IsNot Nothing AndAlso OBJ.ToDec(FatoraID.Text, Nothing) > 0 Then
                If OBJ.ToDec(Del.Text, Nothing) = 1 Then
                    DonDocumentLable_Click(sender, EventArgs.Empty)
                    Exit Sub
                End If
                If OBJ.ToDec(DocumentWait.Text, Nothing) = 0 Then
                    BtnDocumentWait_Click(sender, EventArgs.Empty)
                    Exit Sub
                End If
            End If

            ' While item entry is busy and command queueing is switched on, approval is deferred
            ' as a queued cashier command.
            If e IsNot Nothing AndAlso VelratoStartupPerformanceSwitches.EntryQueueCommands AndAlso IsItemEntryBusy Then
                DeferCashierCommand(CashierQueueCommand.Approve)
                Exit Sub
            End If

            ' The identity is taken before any await, so later checks compare against the invoice
            ' that was actually approved.
            Dim invoiceIdentity = CaptureFatoraJournalContext()
            GridView1.ClearColumnsFilter() : GridView1.ClearFindFilter() : GridView1.ClearGrouping() : GridView1.ClearSorting()
            If Not IsNothing(e) Then
                ' The timestamp is taken before the save and passed on with the print flag and
                ' identity.
                Dim approveSaveStartedAt As Long = Diagnostics.Stopwatch.GetTimestamp()
                Dim approved = Await FatoraDonAsync(True, False)
                If Not approved Then Exit Sub
                ' When no-wait posting starts, the form is reset here and the handler returns, so
                ' the print and new-invoice steps below do not run in this handler.
                If TryBeginApproveNoWaitPosting(Sheet_PrintAfterSave = 1, approveSaveStartedAt, invoiceIdentity) Then
                    BtnWaithigFatoraMesg.Visible = False : DeletedDocumentLable.Visible = False : is_Dirty = False
                    If Sheet_NewAfterSave = 1 Then
                        OpenNewInvoiceLeavingLedgeredPosting()
                    Else
                        SetFatoraGridNote()
                    End If
                    Exit Sub
                End If
                ' The token is disposed in Finally, so the indicator closes even if waiting
                ' throws.
                Dim busyToken = SilaBusyIndicator.Begin(Me, "جارٍ الاعتماد…", 400)
                Dim approvalCompleted As Boolean
                Try
                    approvalCompleted = Await WaitPendingInvoicePostingAsync("تعذر اعتماد الفاتورة")
                Finally
                    busyToken?.Dispose()
                End Try
                ' Failed or unfinished posting stops here, leaving the dirty flag and the labels
                ' unchanged.
                If Not approvalCompleted Then Exit Sub
                BtnWaithigFatoraMesg.Visible = False : DeletedDocumentLable.Visible = False : is_Dirty = False
            End If

            If Not IsInvoiceDisplayIdentityCurrent(invoiceIdentity) Then Exit Sub
            If Not IsNothing(e) AndAlso Sheet_PrintAfterSave = 1 Then
                Await PrintInvoiceSnapshotAsync(Nothing, Nothing, False)
                If Not IsInvoiceDisplayIdentityCurrent(invoiceIdentity) Then Exit Sub
            End If
            ' Short-circuiting means TakeCashierReceiptFailure is called only when a print after
            ' approval was attempted.
            Dim receiptFailed As Boolean = Not IsNothing(e) AndAlso
                Sheet_PrintAfterSave = 1 AndAlso TakeCashierReceiptFailure()
            If Sheet_NewAfterSave = 1 OrElse receiptFailed Then
                ' A failed receipt also leads to a new invoice, after the current one is marked
                ' not busy.
                SetFatoraBusy(OBJ.ToDec(FatoraID.Text, Nothing), 0, False)
                BtnNewFatore_Click(Nothing, Nothing)
            Else
                SetFatoraGridNote()
            End If
        Catch ex As Exception When VelratoStartupPerformanceSwitches.CashierPrintRecovery
            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال اعتماد الفاتورة. راجع حالة المستند ثم أعد المحاولة.", ex, "Invoice.Approve", Me, "", "")
        End Try
    End Sub

    Private Async Function ApproveThenPrintAsync() As Task
        Try
            If OBJ.ToDec(FatoraID.Text, Nothing) <= 0 Then Exit Function
            ' If the invoice is not in the waiting state, is deleted, or the approve button is
            ' hidden or disabled, it is only printed.
            If Not OBJ.ToDec(DocumentWait.Text, Nothing) = 1 OrElse OBJ.ToDec(Del.Text, Nothing) = 1 OrElse
               Not BtnFatoraDon.Visible OrElse Not BtnFatoraDon.Enabled Then
                Await PrintInvoiceSnapshotAsync(Nothing, Nothing, False)
                Exit Function
            End If
            Dim pendingInvoiceSave = GetPendingSaveQaidTask(OBJ.ToDec(FatoraID.Text, Nothing), DocumentType_Sheet)
            If pendingInvoiceSave IsNot Nothing AndAlso Not pendingInvoiceSave.IsCompleted Then Exit Function
            Dim invoiceIdentity = CaptureFatoraJournalContext()
            GridView1.ClearColumnsFilter() : GridView1.ClearFindFilter() : GridView1.ClearGrouping() : GridView1.ClearSorting()
            Dim posted = Await FatoraDonAsync(True, False)
            If Not posted Then Exit Function
            ' True is passed as the print flag here regardless of Sheet_PrintAfterSave.
            If TryBeginApproveNoWaitPosting(True, Diagnostics.Stopwatch.GetTimestamp(), invoiceIdentity) Then
                BtnWaithigFatoraMesg.Visible = False : DeletedDocumentLable.Visible = False : is_Dirty = False
                If Sheet_NewAfterSave = 1 Then OpenNewInvoiceLeavingLedgeredPosting() Else SetFatoraGridNote()
                Exit Function
            End If
            Dim busyToken = SilaBusyIndicator.Begin(Me, "جارٍ الاعتماد…", 400)
            Dim approvalCompleted As Boolean
            Try
                approvalCompleted = Await WaitPendingInvoicePostingAsync("تعذر اعتماد الفاتورة")
            Finally
                busyToken?.Dispose()
            End Try
            If Not approvalCompleted Then Exit Function
            BtnWaithigFatoraMesg.Visible = False : DeletedDocumentLable.Visible = False : is_Dirty = False
            If Not IsInvoiceDisplayIdentityCurrent(invoiceIdentity) Then Exit Function
            ' Printing goes ahead only once approval has cleared DocumentWait to 0.
            If OBJ.ToDec(DocumentWait.Text, Nothing) <> 0 Then Exit Function
            ' The explicit print action must run after approval even when the
            ' global print-after-save sheet option is disabled.
            Await PrintInvoiceSnapshotAsync(Nothing, Nothing, False)
            If Not IsInvoiceDisplayIdentityCurrent(invoiceIdentity) Then Exit Function
            Dim receiptFailed As Boolean = TakeCashierReceiptFailure()
            If Sheet_NewAfterSave = 1 OrElse receiptFailed Then
                SetFatoraBusy(OBJ.ToDec(FatoraID.Text, Nothing), 0, False) : BtnNewFatore_Click(Nothing, Nothing)
            Else
                SetFatoraGridNote()
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر اعتماد الفاتورة وطباعتها.", ex, "FrmFatora.ApproveThenPrint", Me, "", "")
        End Try
    End Function

    ''' <summary>
    ''' One handler serves three buttons, and sender tells PrintInvoiceSnapshotAsync which one was
    ''' pressed. When raised as an event, IsPrintTaslem keeps its default of False.
    ''' </summary>
    Private Async Sub BtnPrint_MouseDown(sender As Object, e As MouseEventArgs, Optional IsPrintTaslem As Boolean = False) Handles BtnPrint.MouseDown, BtnPrintTaslem.MouseDown, BtnPrint_Recipt.MouseDown
        Try
            Await PrintInvoiceSnapshotAsync(sender, e, IsPrintTaslem)
        Catch ex As Exception
            If VelratoStartupPerformanceSwitches.CashierPrintRecovery Then
                FrmVelratoErrorDetails.ShowFailure("تعذر طباعة الفاتورة. راجع المستند والطابعة ثم أعد المحاولة.", ex, "Invoice.Print", Me, "", "")
            Else
                XtraMessageBox.Show(ex.GetBaseException().Message, "تعذر إعداد النسخة المحفوظة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End Try
    End Sub

    Friend Async Function RetryCashierReceiptAsync(invoice As Long, sheet As Long, source As String) As Task(Of Boolean)
        ' Returns False without printing if a print is running, the form is unavailable, the
        ' connection is missing or different, or the form shows another invoice or sheet. For
        ' example, a request for invoice 15 while the form shows 16 returns False.
        If _isFatoraPrintRunning OrElse IsFatoraFormUnavailableForPrint() OrElse
           OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing OrElse
           OBJ.SQLconn.ConnectionString <> source OrElse
           CLng(OBJ.ToDec(FatoraID.Text, Nothing)) <> invoice OrElse CLng(DocumentType_Sheet) <> sheet Then Return False

        _cashierReceiptRetry = True
        ' The success flag is reset so the result reflects only this print. The retry flag is
        ' cleared in Finally even if printing throws.
        _cashierReceiptRetrySucceeded = False
        Try
            Await PrintInvoiceSnapshotAsync(BtnPrint_Recipt, Nothing, False)
            Return _cashierReceiptRetrySucceeded
        Finally
            _cashierReceiptRetry = False
        End Try
    End Function
End Class
