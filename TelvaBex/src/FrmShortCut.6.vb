' Feeds queued shortcut clicks into invoice forms one at a time. A timer tick calls
' ProcessPendingShortcutClicksAsync, which defers by restarting the timer while a click is already
' being processed, shortcuts are loading, or (under a switch) the target invoice is busy entering
' an item. Otherwise ProcessNextShortcutClickAsync dequeues one request, drops it if its context
' is no longer current, enters the item and records the invoice ID. IsProcessingShortcutClicks and
' _processingShortcutContext are shared with CompletePendingEntriesForInvoiceAsync, so an invoice
' can flush its clicks without overlapping the timer path.
Imports DevExpress.XtraEditors

Partial Public Class FrmShortCut
    Inherits XtraForm

    Private Async Sub ShortcutClickTimer_Tick(sender As Object, e As EventArgs) Handles ShortcutClickTimer.Tick
        ' The timer is stopped before awaiting so no second tick starts mid-entry; it is restarted
        ' in the Finally block only if requests remain.
        ShortcutClickTimer.Stop()
        Await ProcessPendingShortcutClicksAsync()
    End Sub

    Private Async Function ProcessPendingShortcutClicksAsync() As Task
        ' Deferring leaves the queue untouched and just retries on a later tick.
        If IsProcessingShortcutClicks OrElse IsLoadingShortcuts Then
            RestartShortcutClickTimer()
            Return
        End If

        If PendingShortcutClicks.Count = 0 Then
            Return
        End If

        ' Peek rather than Dequeue, so a request for a busy invoice stays at the head for the next
        ' tick.
        Dim NextRequest = PendingShortcutClicks.Peek()
        If VelratoStartupPerformanceSwitches.EntryQueueAll AndAlso
           NextRequest.Context IsNot Nothing AndAlso
           NextRequest.Context.Invoice IsNot Nothing AndAlso
           Not NextRequest.Context.Invoice.IsDisposed AndAlso
           Not NextRequest.Context.Invoice.Disposing AndAlso
           NextRequest.Context.Invoice.IsItemEntryBusy Then
            RestartShortcutClickTimer()
            Return
        End If

        Await ProcessNextShortcutClickAsync(True)
    End Function

    ''' <summary>
    ''' Returns False when the request is stale or entry throws, True otherwise (including an empty
    ''' queue); the flush loop stops on False.
    ''' </summary>
    Private Async Function ProcessNextShortcutClickAsync(useAsyncEntry As Boolean) As Task(Of Boolean)
        If PendingShortcutClicks.Count = 0 Then
            Return True
        End If

        ' Set before the await so the timer path and the flush path both see processing in
        ' progress.
        IsProcessingShortcutClicks = True
        Dim ClickRequest = PendingShortcutClicks.Dequeue()
        _processingShortcutContext = ClickRequest.Context

        Try
            ' A stale request is already dequeued and is simply discarded; InvalidNoticeShown
            ' limits the warning to one per context, so a burst of stale clicks shows a single
            ' message.
            If Not IsShortcutContextCurrent(ClickRequest.Context) Then
                If ClickRequest.Context IsNot Nothing AndAlso Not ClickRequest.Context.InvalidNoticeShown Then
                    ClickRequest.Context.InvalidNoticeShown = True
                    XtraMessageBox.Show("لم تتم إضافة بعض الأصناف لأن الفاتورة أو الشركة تغيرت. راجع الفاتورة وأعد اختيار الأصناف المطلوبة.", "الاختصارات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If

                Return False
            End If

            Dim TargetItemID = ResolveShortcutItemID(ClickRequest)
            ' A zero ID consumes the request without entering anything.
            If TargetItemID <> 0 Then
                Await ExecuteShortcutItemClickAsync(useAsyncEntry, TargetItemID, ClickRequest.Context.Invoice)
            End If

            ' For a new invoice (ID 0), the ID now shown on the form is captured only while the
            ' invoice's document version still matches the context's.
            If ClickRequest.Context.InvoiceID = 0 AndAlso
               ClickRequest.Context.DocumentVersion = ClickRequest.Context.Invoice.ShortcutDocumentVersion Then
                ClickRequest.Context.InvoiceID = CLng(OBJ.ToDec(ClickRequest.Context.Invoice.FatoraID.Text, Nothing))
            End If

            Return True
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmShortCut.ProcessNextShortcutClickAsync", Me, ex.Message, MessageBoxIcon.Warning, "")
            Return False
        Finally
            ' Runs on every exit, so the flags never stay set after a stale request or an
            ' exception.
            _processingShortcutContext = Nothing
            IsProcessingShortcutClicks = False

            If PendingShortcutClicks.Count = 0 Then
                _lastShortcutContext = Nothing
            End If

            If PendingShortcutClicks.Count > 0 AndAlso Not IsDisposed Then
                RestartShortcutClickTimer()
            End If
        End Try
    End Function

    Friend Async Function CompletePendingEntriesForInvoiceAsync(invoice As FrmFatora) As Task(Of Boolean)
        ' Returns False for a missing invoice or one whose request is in progress, rather than
        ' re-entering it.
        If _processingShortcutContext IsNot Nothing Then
            If invoice Is Nothing OrElse ReferenceEquals(_processingShortcutContext.Invoice, invoice) Then
                Return False
            End If
        End If

        If Not HasPendingEntriesForInvoice(invoice) Then
            Return True
        End If

        If IsLoadingShortcuts OrElse IsProcessingShortcutClicks Then
            Return False
        End If

        ' Each iteration processes whatever request is at the head of the queue, so clicks for
        ' other invoices queued ahead are entered too.
        ShortcutClickTimer.Stop()

        While HasPendingEntriesForInvoice(invoice)
            Dim Processed = Await ProcessNextShortcutClickAsync(True)
            If Not Processed Then
                Return False
            End If
        End While

        Return True
    End Function

    Private Async Function ExecuteShortcutItemClickAsync(useAsyncEntry As Boolean, selectedItemID As Long, targetInvoice As FrmFatora) As Task
        If selectedItemID = 0 OrElse targetInvoice Is Nothing OrElse targetInvoice.IsDisposed Then
            Return
        End If

        ItemID = selectedItemID

        targetInvoice.ClearItemDetails(False)
        If useAsyncEntry Then
            Await targetInvoice.EnterUserSelectedItemAsync(selectedItemID)
        Else
            targetInvoice.BtnEnter_Click(Nothing, Nothing, selectedItemID, 0, 0)
        End If

        ' Form types 1, 3 or 5. For example, type 3 with ChFatoraBarcode 1, FatoraType index 0 and
        ' Sheet_ChFatoraLiveEnter 1 clears the details again after entry.
        Dim i As Boolean = targetInvoice.FormType_Number = 1 Or targetInvoice.FormType_Number = 3 Or targetInvoice.FormType_Number = 5

        Dim LiveOrBar As Boolean = ProgDr("ChFatoraBarcode") = 1 And targetInvoice.FatoraType.SelectedIndex <> 2

        If i Then

            If LiveOrBar Then
                If targetInvoice.Sheet_ChFatoraLiveEnter = 1 Then
                    targetInvoice.ClearItemDetails(False)
                End If

            End If

        End If
    End Function

    Private Async Sub FrmShortCut_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' When the buttons are not loaded for the current OpenType, they are rebuilt and the state
        ' refresh is skipped for this activation.
        If TabControl1.Tag <> ShortcutLoadedTag OrElse LastLoadedOpenType <> OpenType Then
            FillButton(TabControl1)
            Return
        End If

        If Not IsHomeAssistantConfigured() Then
            Return
        End If

        Await RefreshHomeAssistantStatesAsync(ShortcutLoadVersion)
    End Sub

End Class
