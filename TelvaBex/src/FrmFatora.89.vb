' Covers part of the invoice form: deleting the focused grid line, caching an item's default
' barcode, clearing marble lines off the UI thread, finishing background approvals, and refreshing
' the branch balance display. Each async method checks the form's disposal and its identity or
' version fields again after its await, so a late result does not overwrite newer screen state.
' The shared state is _entryBarcodeReadId with _entryBarcodeMemo, _approveNoWaitDisplays guarded
' by ApproveNoWaitDisplayLock, and the _branchBalance* and _shortcutDocumentVersion counters.
Imports System.IO.Ports
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography
Imports System.Threading.Tasks
Imports DevExpress.PivotGrid
Imports System.Runtime.InteropServices
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Views.Grid
Imports System.Drawing.Printing
Imports Bunifu
Imports System.Windows.Forms
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraExport
Imports DevExpress.XtraExport.Implementation
Imports System.Text.Json
Imports TwainDotNet.Win32
Imports DevExpress.XtraEditors
Imports DevExpress.XtraRichEdit.Model
Imports System.Runtime.CompilerServices
Imports System.Drawing

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Sub BarDeleteInvoiceLine_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarDeleteInvoiceLine.ItemClick
        Dim focusedHandle As Integer = Me.GridView1.FocusedRowHandle
        ' Negative handles (the new-item row and group rows) and handles past the data rows are
        ' ignored, so only a real data line can be deleted.
        If focusedHandle < 0 OrElse focusedHandle >= Me.GridView1.DataRowCount Then Return

        If EntryCanDeleteLines() Then
            ' Clearing and then selecting narrows the selection to the focused row before the
            ' delete call runs.
            Me.GridView1.ClearSelection()
            Me.GridView1.SelectRow(focusedHandle)
            Await DeleteItemsFromUserAsync(False)
        End If
    End Sub

#Region "EntryEditorsAttachedToGrid Files"

    Private Async Sub EntryReadBarcodeAsync(forItemNo As Long)
        ' A repeat request for the item already being read returns at once; the id is set before
        ' the await, so an overlapping call for the same item also returns.
        If _entryBarcodeReadId = forItemNo Then Return
        _entryBarcodeReadId = forItemNo
        Try
            Dim bcObj As Object = Await VelratoReadOnlyDataLoader.ExecuteScalarAsync(
                "SELECT DefultItemBarcode FROM TblItem WHERE ItemID=" & forItemNo.ToString(Globalization.CultureInfo.InvariantCulture), 15, Nothing)
            If Me.IsDisposed OrElse Me.Disposing Then Return
            ' A null or DBNull barcode is stored as an empty string, and the value is trimmed.
            _entryBarcodeMemo(forItemNo) = If(bcObj Is Nothing OrElse bcObj Is DBNull.Value, "", Convert.ToString(bcObj, Globalization.CultureInfo.InvariantCulture).Trim())
            ' Only the new-item row is repainted, and only while the entry editor still shows the
            ' item that was read.
            If TelvaBexModule.OBJ.ToDec(ItemID.Text, Nothing) = forItemNo Then GridView1.InvalidateRow(DevExpress.XtraGrid.GridControl.NewItemRowHandle)
        Catch
            ' Resetting the id lets a later call for the same item try the read again.
            _entryBarcodeReadId = 0
        End Try
    End Sub

    ' Runs the marble clear on the thread pool so the UI does not freeze,
    ' then clears HasMarbleDetails.
    Private Async Function ClearMarbleLinesAsync(invoice As Long, sheet As Long) As Task(Of String)
        ' The connection string and user number are read on the UI thread before the work moves to
        ' the thread pool.
        Dim connectionString As String = TelvaBexModule.OBJ.SQLconn.ConnectionString
        Dim userNumber As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        Dim service As New SilaMarbleFactoryService(connectionString, userNumber, MarbleCompanyGuard(connectionString, userNumber, VelratoWorkspaceAuthorizationService.CurrentScopeIdentity()))
        Try
            Await Task.Run(Sub() service.ClearInvoiceLines(invoice, sheet))
            ' The header flag and HasMarbleDetails change only if the form still shows the same
            ' invoice and sheet.
            If invoice = CLng(TelvaBexModule.OBJ.ToDec(FatoraID.Text, Nothing)) AndAlso sheet = CLng(DocumentType_Sheet) Then
                AcceptOwnMarbleHeaderFlag(False)
                HasMarbleDetails.Text = "0"
            End If
            ' An empty string means success; on failure the exception message is returned instead.
            Return String.Empty
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    Private Async Sub OnApproveNoWaitPostingCompleted(entry As SilaInvoiceApprovalEntry, completed As Task(Of String))
        Try
            Dim display As FatoraJournalContext = Nothing
            ' The display context is taken and removed under the lock, so each entry's context is
            ' consumed at most once.
            SyncLock ApproveNoWaitDisplayLock
                If _approveNoWaitDisplays.ContainsKey(entry.Id) Then
                    display = _approveNoWaitDisplays(entry.Id)
                    _approveNoWaitDisplays.Remove(entry.Id)
                End If
            End SyncLock

            ' An empty outcome text marks success; the ledger records the outcome whether it
            ' succeeded or failed.
            Dim outcomeText = ApproveNoWaitOutcomeText(completed)
            VelratoInvoiceApprovalLedger.Complete(entry, outcomeText)
            Dim elapsedMs = ApproveNoWaitElapsedMs(entry.QueuedStamp)
            If outcomeText.Length = 0 Then
                SilaWorkspacePerformanceTrace.Write("invoice.approve.commit", "FrmFatora", "outcome=success;ms=" & elapsedMs.ToString(CultureInfo.InvariantCulture) & ";invoice=" & entry.FatoraID.ToString(CultureInfo.InvariantCulture))
                ClearLedgeredInvoiceBusy(entry, display)
                ' Printing happens only after a successful commit, and only when the entry asked
                ' for it.
                If entry.PrintRequested Then Await PrintLedgeredInvoiceAsync(entry, display)
            Else
                SilaWorkspacePerformanceTrace.Write("invoice.approve.commit", "FrmFatora", "outcome=failed;ms=" & elapsedMs.ToString(CultureInfo.InvariantCulture) & ";invoice=" & entry.FatoraID.ToString(CultureInfo.InvariantCulture))
                FrmApprovalAlert.ShowFailureAlert()
            End If
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "FrmFatora.OnApproveNoWaitPostingCompleted", "", Nothing)
            FrmApprovalAlert.ShowFailureAlert()
        End Try
    End Sub

    Private Async Function PrintLedgeredInvoiceAsync(entry As SilaInvoiceApprovalEntry, display As FatoraJournalContext) As Task
        Dim printStamp = System.Diagnostics.Stopwatch.GetTimestamp()
        ' Print only while this exact invoice remains visible; never rebind
        ' the screen in the background to a newly queued row.
        If display Is Nothing OrElse Me.IsDisposed OrElse Me.Disposing OrElse Not IsInvoiceDisplayIdentityCurrent(display) Then
            ' The skipped print is traced with ms=0, and the failure report uses the invoice id
            ' when the document number is blank.
            SilaWorkspacePerformanceTrace.Write("invoice.approve.print", "FrmFatora", "ms=0;outcome=screenLeft;invoice=" & entry.FatoraID.ToString(CultureInfo.InvariantCulture))
            FrmApprovalAlert.ReportPrintFailure(entry.FatoraID, entry.Sheet, entry.BookType, If(entry.DocumentNo.Trim() = "", entry.FatoraID.ToString(CultureInfo.InvariantCulture), entry.DocumentNo), entry.ScreenTitle)
            Return
        End If

        Await PrintInvoiceSnapshotAsync(Nothing, Nothing, False)
        ' After a cashier receipt failure, the invoice's busy flag is released and the form moves
        ' to a new invoice.
        If TakeCashierReceiptFailure() Then
            SetFatoraBusy(CLng(TelvaBexModule.OBJ.ToDec(FatoraID.Text, Nothing)), 0, False)
            BtnNewFatore_Click(Nothing, Nothing)
        End If
        ' The elapsed time is measured from printStamp, so it covers the screen check and the
        ' print.
        SilaWorkspacePerformanceTrace.Write("invoice.approve.print", "FrmFatora", "ms=" & ApproveNoWaitElapsedMs(printStamp).ToString(CultureInfo.InvariantCulture) & ";invoice=" & entry.FatoraID.ToString(CultureInfo.InvariantCulture))
    End Function

    Private Async Function RefreshInvoiceBranchBalanceAsync() As Task
        Dim refreshVersion As Long
        Dim documentVersion As Long
        Dim branchTreeID As Long
        Dim currencyID As Long
        ' Each call bumps the version, and any earlier call still awaiting then discards its
        ' result at the check after the read.
        _branchBalanceRefreshVersion += 1
        refreshVersion = _branchBalanceRefreshVersion
        documentVersion = _shortcutDocumentVersion
        branchTreeID = CLng(TelvaBexModule.OBJ.ToDec(TreeID.Text, Nothing))
        currencyID = CLng(TelvaBexModule.OBJ.ToDec(CurrID.Text, Nothing))
        ' A missing or non-positive currency falls back to the system currency.
        If currencyID <= 0 Then currencyID = CLng(SysCurrID)

        ' For example, if the last read was tree 5 at document version 3 and this one is too, the
        ' old figure stays visible while it is read again; tree 7 clears it and shows the loading
        ' prompt.
        Dim sameBranch = branchTreeID > 0 AndAlso branchTreeID = _branchBalanceTree AndAlso documentVersion = _branchBalanceDocumentVersion
        _branchBalanceTree = branchTreeID
        _branchBalanceDocumentVersion = documentVersion

        If Not sameBranch Then
            TreeMelsavel.Text = ""
            TreeMelsavel.Properties.NullValuePrompt = "جاري قراءة الرصيد"
            _branchAccountBalance = Nothing
        End If
        ' Without a branch no read is made; only the scope label is cleared.
        If branchTreeID <= 0 Then
            InvoiceBalanceScopeLabel.Text = ""
            Return
        End If

        Try
            Dim result = Await SilaScopedAccountBalance.ReadCurrentAsync(
                TelvaBexModule.OBJ.SQLconn.ConnectionString,
                branchTreeID,
                currencyID,
                CLng(SysCurrID))
            ' The result is dropped if the form closed, a newer refresh started, the document
            ' changed, the tree or effective currency changed, or the result is not locally
            ' current.
            If Me.IsDisposed OrElse
               refreshVersion <> _branchBalanceRefreshVersion OrElse
               documentVersion <> _shortcutDocumentVersion OrElse
               branchTreeID <> CLng(TelvaBexModule.OBJ.ToDec(TreeID.Text, Nothing)) OrElse
               currencyID <> If(CLng(TelvaBexModule.OBJ.ToDec(CurrID.Text, Nothing)) > 0, CLng(TelvaBexModule.OBJ.ToDec(CurrID.Text, Nothing)), CLng(SysCurrID)) OrElse
               Not SilaScopedAccountBalance.IsLocallyCurrent(result) Then Return

            _branchAccountBalance = result
            ' The control edits are made inside the scope from BeginProgrammaticUpdate, which is
            ' disposed at End Using.
            Using BeginProgrammaticUpdate(False)
                TreeMelsavel.ToolTip = result.ScopeLabel
                TreeMelsavel.AccessibleDescription = result.ScopeLabel
                If InvoiceBalanceScopeLabel.Text <> result.ScopeLabel Then
                    InvoiceBalanceScopeLabel.Text = result.ScopeLabel
                End If
                TreeMelsavel.Properties.NullValuePrompt = If(result.IsComplete, "", "الرصيد غير متاح")
                ' A complete amount is shown with three decimals under the current culture, for
                ' example 1234.5 as 1,234.500 in en-US; an incomplete one leaves the text empty
                ' under the unavailable prompt.
                TreeMelsavel.Text = If(result.IsComplete, result.Amount.Value.ToString("n3"), "")
            End Using
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "Invoice.BranchBalanceDisplay", "", Nothing)
            ' On failure the unavailable prompt is set only if no newer refresh has started.
            If Not Me.IsDisposed AndAlso refreshVersion = _branchBalanceRefreshVersion Then
                TreeMelsavel.Properties.NullValuePrompt = "الرصيد غير متاح"
            End If
        End Try
    End Function

#End Region

End Class
