Imports System.ComponentModel
Imports System.IO
Imports System.Drawing.Printing
Imports System.Threading.Tasks
Imports System.Web.UI.WebControls
Imports DevExpress.XtraEditors
Imports System.Printing
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports System.Data.SqlClient
Imports DevExpress.PivotGrid.OLAP
Imports Bunifu.UI.WinForms
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports System.Security.Cryptography
Imports CalbeRo
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports DevExpress.XtraRichEdit.Import.Html
Imports PrivaFen
Imports DevExpress.Office
Imports DevExpress.DataProcessing
Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Sub DrainTypeAheadAsync()
        '=======================================================
        '  Shortcut & barcode queue (cashier-first UX layer)
        '=======================================================
        ' Three kinds of queued commands share the same FIFO:
        '   - barcode text    : replayed by typing it into ItemBarcode.
        '   - search marker   : reopens the item-search dialog.
        '   - item marker:<id>: shortcut item entered by its id.
        If Me._typeAheadDraining OrElse Me.IsDisposed OrElse Me.Disposing Then Exit Sub
        ' Async Sub re-enters at each Await, so this flag keeps a second call from draining the
        ' same queue while the first is suspended.
        Me._typeAheadDraining = True
        Try
            Do While Me._typeAheadBarcodes.Count > 0 AndAlso Not Me.IsDisposed AndAlso Not Me.Disposing
                ' Draining stops without discarding while an item entry is in flight or the
                ' invoice is still loading; the remaining entries stay queued.
                If Me.HasPendingItemEntry() OrElse Me.InvoiceInitialLoadPending Then Exit Do
                Me.RepairCashierBarcodeReadOnly()
                ' بدلاً من ترك المنتظرين داخل
                ' الطابور في انتظار حقل باركود نشط (قد لا يصله حدث
                ' أبداً بسبب قيود الحالة)، نُلغي العناصر المنتظرة
                ' لتفادي حشرها دون عرض واضح للكاشير.
                If Me._invoiceEntryRequiresReopen OrElse Not Me.ItemBarcode.Enabled OrElse Me.ItemBarcode.ReadOnly Then
                    ' The whole queue is dropped here rather than left waiting on a blocked field,
                    ' which may never become usable.
                    Me.DiscardTypeAhead(If(Me._invoiceEntryRequiresReopen, "reopen-required", "entry-field-unavailable"))
                    If VelratoStartupPerformanceSwitches.ShortcutQueueNoSilentDrop Then
                        Me.CashierEntryHint(If(Me._invoiceEntryRequiresReopen,
                                               "راجع الفاتورة قبل إعادة اختيار الأصناف المنتظرة.",
                                               "أكمل إدخال الصنف الحالي ثم أعد اختيار الأصناف المنتظرة."),
                                            True, False)
                        ' A postponed command is cancelled too, so it is not replayed against the
                        ' line that blocked entry.
                        Me.CancelCashierCommand("أُلغي الطلب المؤجل. راجع الصنف الحالي أولًا.", True)
                    End If
                    Exit Do
                End If
                ' The entry is dequeued before it is processed, so one that fails is not retried
                ' on the next pass.
                Dim nextValue As String = Me._typeAheadBarcodes.Dequeue()
                Me.UpdateEntryQueueIndicator()

                If String.Equals(nextValue, TypeAheadSearchMarker, StringComparison.Ordinal) Then
                    ' The typed buffer is read before DiscardTypeAhead runs, so the cashier's text
                    ' still reaches the search dialog.
                    Dim searchText = Me._typeAheadBuffer.ToString().Trim()
                    Me.DiscardTypeAhead("discarded")
                    ' The search opens only when no item is in progress, with ItemID zero and the
                    ' barcode empty; otherwise the marker is dropped.
                    If OBJ.ToDec(Me.ItemID.Text, Nothing) = 0 AndAlso Me.ItemBarcode.Text.Trim().Length = 0 Then
                        If searchText.Length > 0 Then Me.TempFrmSearchItem.PendingSearchText = searchText
                        Await Me.BtnSearchItemCoreAsync(True).ConfigureAwait(True)
                        ' Reset after the dialog closes, so a later search does not start with
                        ' this text.
                        Me.TempFrmSearchItem.PendingSearchText = Nothing
                    End If
                    Continue Do
                End If

                If nextValue.StartsWith(TypeAheadItemMarker, StringComparison.Ordinal) Then
                    Dim itemID As Long
                    ' A marker with an id that will not parse, or is zero or negative, is skipped
                    ' without a hint.
                    If Long.TryParse(nextValue.Substring(TypeAheadItemMarker.Length), itemID) AndAlso itemID > 0 Then
                        ' The item was queued against an earlier document; entering it now would
                        ' add it to an invoice the cashier did not pick.
                        If Not Me.TypeAheadItemIdentityCurrent() Then
                            Me.TraceShortcutEnqueue(itemID, "refused:document-changed")
                            If VelratoStartupPerformanceSwitches.ShortcutQueueNoSilentDrop Then
                                Me.CashierEntryHint("تغيرت الفاتورة. أعد اختيار الصنف إذا أردت إضافته.", True, False)
                            End If
                        Else
                            Await Me.EnterShortcutItemCoreAsync(itemID).ConfigureAwait(True)
                        End If
                    End If
                    Continue Do
                End If

                ' A plain barcode is replayed through the ordinary barcode commit path, as if
                ' typed and confirmed.
                Me.ItemBarcode.Text = nextValue
                Await Me.RunTrackedUserItemEntryAsync(Function() Me.EnterItemCoreAsync(True)).ConfigureAwait(True)
            Loop
        Catch ex As Exception
            ' On any error the remaining queue is discarded, so the same entry cannot fail
            ' repeatedly.
            Me.DiscardTypeAhead("discarded")
            VelratoFailureDiagnostics.Capture(ex, "FrmFatora.TypeAheadBarcodes", "", Nothing)
        Finally
            ' The flag is cleared before the command dispatch below, so a drain started from that
            ' dispatch is not refused.
            Me._typeAheadDraining = False
            Me.EndDrainBridge()
        End Try
        ' Issue a cashier command that was queued while we were busy.
        Me.DispatchCashierCommand()
        If Not Me.IsDisposed AndAlso Not Me.Disposing AndAlso _
           Me._typeAheadBarcodes.Count = 0 AndAlso Me._typeAheadBuffer.Length > 0 AndAlso _
           Not Me.HasPendingItemEntry() AndAlso _
           Me.ItemBarcode.Enabled AndAlso Not Me.ItemBarcode.ReadOnly AndAlso _
           Me.ItemBarcode.Text.Length = 0 Then
            ' انتقال حي من التراكم إلى الحقل عند زوال العائق أثناء السحب.
            Me.ItemBarcode.Text = Me._typeAheadBuffer.ToString()
            Me._typeAheadBuffer.Clear()
            ' The caret goes to the end, so further typing appends to the restored text.
            Me.ItemBarcode.SelectionStart = Me.ItemBarcode.Text.Length
        ElseIf Not Me.IsDisposed AndAlso Not Me.Disposing AndAlso _
               Me._typeAheadBarcodes.Count = 0 AndAlso Me._typeAheadBuffer.Length > 0 AndAlso _
               Not Me.HasPendingItemEntry() Then
            ' The field is not usable, so the buffered keystrokes are dropped rather than held.
            Me._typeAheadBuffer.Clear()
        End If
    End Sub

    Private Async Sub OpenCashierDraftForShortcut(ByVal itemId As Long)
        '===================================================
        ' Silent fast path from the item-shortcut dialog: open a clean invoice,
        ' then enter the selected item through the ordinary single-commit path.
        '===================================================
        Me._cashierShortcutOpeningNew = True
        ' Issue the "new invoice" command first; the actual header creation
        ' is asynchronous. Chaining the item entry onto the same serialized
        ' cashier loop keeps ordering deterministic without a sleep guess.
        Try
            ' Captured before the await, because opening the new invoice changes these values.
            Dim capturedVersion = Me._shortcutDocumentVersion
            Dim capturedConnection = OBJ.SQLconn.ConnectionString
            Dim capturedSheet = Me.DocumentType_Sheet
            Await Me.StartNewInvoiceForUserAsync(Me.BtnNewFatore, EventArgs.Empty)
            If Me.IsDisposed OrElse Me.Disposing Then Exit Sub
            ' Versioned chain: if the new invoice did not actually open
            ' (user cancel / business-rule refusal / different draft id),
            ' the item is NOT silently pushed into a document the cashier
            ' did not ask for - the shortcut is refused.
            If capturedVersion = Me._shortcutDocumentVersion OrElse
               OBJ.ToDec(Me.FatoraID.Text, Nothing) <> 0 OrElse
               OBJ.ToDec(Me.DocumentWait.Text, Nothing) <> 1 OrElse
               capturedSheet <> Me.DocumentType_Sheet OrElse
               capturedConnection <> OBJ.SQLconn.ConnectionString Then
                ' Refused when the version did not move (nothing new opened), the invoice has an
                ' id, DocumentWait is not 1, or the sheet or company changed.
                Me.RefuseShortcut(itemId, "new-draft-unavailable", "تعذر فتح فاتورة جديدة. افتحها ثم اختر الصنف.")
                Exit Sub
            End If
            Me._cashierShortcutOpeningNew = False
            Me.CashierEntryHint("فُتحت فاتورة جديدة لإضافة الصنف.", False, True)
            ' Queued rather than entered directly, so the item goes through the drain loop in
            ' order behind any earlier entries.
            Me.EnqueueUserSelectedItem(itemId)
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "FrmFatora.OpenCashierDraftForShortcut", "", Nothing)
            Me.RefuseShortcut(itemId, "new-draft-error", "تعذر فتح فاتورة جديدة. افتحها ثم اختر الصنف.")
        Finally
            Me._cashierShortcutOpeningNew = False
        End Try
    End Sub

    Private Async Function EnterShortcutItemCoreAsync(ByVal itemId As Long) As Task
        ' A shortcut call is one explicit cashier command. Clear leftovers
        ' before resolving the item so its identity cannot inherit editor
        ' text, and otherwise preserve user-entered price/quantity/discount.
        Dim preserveEnteredFields As Boolean = VelratoStartupPerformanceSwitches.InvoiceEntrySkipRedundantClear AndAlso
            CType(Me.FormType_Number = 1, Boolean) AndAlso
            (Me.Sheet_Fatora_POS = 1 OrElse Me.Sheet_Fatora_Resturant = 1)
        ' The clear is skipped only when the preserve switch applies and the editors are already
        ' empty; leftover text is always cleared.
        If (Not preserveEnteredFields OrElse Not Me.CashierEntryEditorsAreClear()) Then
            Me.ClearItemDetails(False)
        End If
        ' These flags are reset before each entry so that a result from an earlier shortcut is not
        ' read as this one's.
        Me._cashierShortcutEntryActive = True
        Me._cashierShortcutEntryRefused = False
        Me._cashierShortcutEntryCommitted = False
        ' If this counter has not grown after the entry, no line was saved.
        Dim entryEpoch = Me._completedNativeItemSaves
        Try
            Await Me.RunTrackedUserItemEntryAsync(Function() Me.EnterItemCoreAsync(True, itemId))
            ' The entry completed without ever entering its commit phase: the
            ' item was refused (policy/permission/business rule). Such a
            ' refusal surfaces no modal form, so a pending cashier command
            ' would otherwise wait for the cashier's next action.
            ' No completed save counter growth → nothing was added, so the
            ' pending command is cancelled.
            If Me._cashierShortcutEntryRefused Then
                Me.TraceShortcutEnqueue(itemId, "refused:business-rule")
                Me.CancelCashierCommand("أُلغي الطلب المؤجل بسبب تعذر إدخال صنف.", True)
            ElseIf VelratoStartupPerformanceSwitches.ShortcutQueueNoSilentDrop AndAlso
                   entryEpoch = Me._completedNativeItemSaves AndAlso
                   Not Me._cashierShortcutEntryCommitted AndAlso
                   Me._cashierQueueCommand <> CashierQueueCommand.None Then
                ' A command is cancelled only when one is pending.
                Me.CancelCashierCommand("أُلغي الطلب المؤجل. تحقق من الصنف قبل المتابعة.", True)
            End If
        Finally
            Me._cashierShortcutEntryActive = False
        End Try
        Dim cleanDraft As Boolean = CType(Me.FormType_Number = 1, Boolean) OrElse
            CType(Me.FormType_Number = 3, Boolean) OrElse
            CType(Me.FormType_Number = 5, Boolean)
        Dim fastEnterEnabled As Boolean = CType(ProgDr("ChFatoraBarcode") = 1, Boolean) AndAlso
            Me.FatoraType.SelectedIndex <> 2
        ' In live-enter mode on form types 1, 3 or 5, the editors are cleared again after the
        ' entry so the next scan starts empty.
        If cleanDraft AndAlso fastEnterEnabled AndAlso Me.Sheet_ChFatoraLiveEnter = 1 AndAlso
           (Not preserveEnteredFields OrElse Not Me.CashierEntryEditorsAreClear()) Then
            Me.ClearItemDetails(False)
        End If
        ' Dispatched only after the entry finished, so a queued command runs after this line
        ' commits.
        Me.DispatchCashierCommand()
    End Function

    Private Async Sub DispatchCashierCommand()
        '===================================================
        ' One queued cashier command at a time, executed after the current
        ' item line commits.
        '===================================================
        While Not Me._cashierQueueCommand = CashierQueueCommand.None AndAlso Not Me.IsItemEntryBusy AndAlso
            Not Me.IsDisposed AndAlso Not Me.Disposing
            ' The command is discarded when the document identity, company, or
            ' target invoice changed while it waited.
            If Me._cashierCommandDocumentVersion <> Me._shortcutDocumentVersion OrElse
               Me._cashierCommandCompany <> OBJ.SQLconn.ConnectionString OrElse
               Me._cashierCommandSheet <> Me.DocumentType_Sheet OrElse
               (Me._cashierCommandInvoiceId > 0 AndAlso
                Me._cashierCommandInvoiceId <> CType(OBJ.ToDec(Me.FatoraID.Text, Nothing), Long)) Then
                ' A stored invoice id of zero matches any current invoice; only a positive id must
                ' equal FatoraID.
                Me.CancelCashierCommand("أُلغي الطلب المؤجل لأن الفاتورة تغيرت.", True)
                Exit While
            End If
            If Me._invoiceEntryRequiresReopen OrElse
               (Me.ItemBarcode.ReadOnly AndAlso OBJ.ToDec(Me.ItemID.Text, Nothing) > 0) Then
                ' Keep the original intent visible, but never replay a pending
                ' approval into a rejected current line or a read-only bridge.
                Me.CancelCashierCommand("أُلغي الطلب المؤجل. راجع الصنف الحالي أولًا.", True)
                Exit While
            End If
            ' The command is copied and cleared before it runs, so a failure or a re-entrant
            ' dispatch cannot run it twice.
            Dim pendingCommand = Me._cashierQueueCommand
            Me.CancelCashierCommand("", False)
            Try
                Select Case pendingCommand
                    Case CashierQueueCommand.NewInvoice
                        Await Me.StartNewInvoiceForUserAsync(Me.BtnNewFatore, EventArgs.Empty)
                    Case CashierQueueCommand.Approve, CashierQueueCommand.ShiftApprove
                        If pendingCommand = CashierQueueCommand.ShiftApprove AndAlso
                           OBJ.ToDec(Me.DocumentWait.Text, Nothing) = 1 Then
                            ' ShiftApprove on a draft (DocumentWait = 1) ticks ChShowSadadForm
                            ' before the approve click.
                            Me.ChShowSadadForm.Checked = True
                        End If
                        Me.BtnFatoraDon.PerformClick()
                    Case CashierQueueCommand.ApproveAndPrint
                        Await Me.ApproveThenPrintAsync()
                End Select
            Catch ex As Exception
                ' The queue indicator and audible hint must not depend on the
                ' command dispatch surviving every error.
                VelratoFailureDiagnostics.Capture(ex, "FrmFatora.DispatchCashierCommand", "", Nothing)
                Me.CashierEntryHint("تعذر تنفيذ الطلب المؤجل. راجع الفاتورة ثم أعد المحاولة.", True, True)
            End Try
            ' At most one command runs per call; the loop only supplies the guard checks.
            Exit While
        End While
    End Sub


End Class
