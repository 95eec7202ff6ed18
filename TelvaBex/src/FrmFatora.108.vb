' Prepares a saved invoice for printing and reads print-only values (the account balance and
' manufacturing details) under a captured print context. EnsureInvoiceReadyForPrintAsync checks
' readiness and print permission, waits for any pending posting, saves a dirty waiting draft, and
' confirms the saved print batch can be read. Only then does it store the context in
' _invoicePrintReadContext, which later readers fall back to. Every read that awaits checks the
' context or the form's document identity both before and after the await, and throws or returns
' False if the document changed meanwhile.
Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm


    Private Async Function EnsureInvoiceReadyForPrintAsync() As Task(Of Boolean)
        If Not InvoiceLineOrderReadyForPrint() Then Return False
        ' The previous context is cleared first, so any early False return leaves no stale context
        ' for later print reads.
        _invoicePrintReadContext = Nothing

        ' Journal, user, scope, branch and form type are captured once, so later checks compare
        ' against the state from when printing started.
        Dim capturedContext As New InvoicePrintReadContext With {
            .Journal = CaptureFatoraJournalContext(),
            .Actor = CLng(OBJ.ToDec(User)),
            .ScopeIdentity = VelratoWorkspaceAuthorizationService.CurrentScopeIdentity(),
            .WorkBranchID = CurrentBranchID,
            .BaseType = CLng(FormType_Number)
        }
        capturedContext.SalePricesAllowed = SilaPermissionEvaluator.CanExecuteLegacyField("ShowSarPay", True)
        Dim printContext = capturedContext
        ' An unsaved invoice (no id) or a missing document type cannot be printed from stored
        ' data.
        If printContext.Journal.FatoraID <= 0 OrElse printContext.Journal.DocumentType <= 0 Then Return False
        If Not SilaPermissionEvaluator.CanExecuteDocument(printContext.BaseType, "Print", False) Then
            DevExpress.XtraEditors.XtraMessageBox.Show("ليست لديك صلاحية طباعة هذا المستند.", "الصلاحيات", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
            Return False
        End If

        ' The user can switch or reload the invoice while the await runs, so the context is
        ' re-checked before any further work.
        If Not Await WaitPendingSaveQaidForCurrentPrintAsync() Then Return False
        If Not IsInvoicePrintReadContextCurrent(printContext) Then
            Return False
        End If

        ' A draft is saved only when it has an id, is still marked waiting (DocumentWait = 1), has
        ' unsaved edits, and is neither done nor deleted.
        If OBJ.ToDec(FatoraID.Text) > 0 AndAlso OBJ.ToDec(DocumentWait.Text) = 1 AndAlso is_Dirty AndAlso Not DonDocumentLable.Visible AndAlso Not DeletedDocumentLable.Visible Then
            Try
                If Not SaveInvoiceDraftWithoutPosting() Then Return False
            Catch ex As Exception
                FrmVelratoErrorDetails.ShowFailure("تعذر حفظ تعديلات الفاتورة قبل الطباعة: " & ex.Message, ex, "Invoice.PrintDraftSave", Me, ex.Message, "")
                Return False
            End Try
        End If

        ' This read only proves the saved batch can be loaded. The dataset is disposed straight
        ' away, and Nothing aborts the print.
        Using ds = Await ReadSavedInvoicePrintBatchAsync(printContext)
            If ds Is Nothing Then Return False
        End Using
        ' Number formats are read from the captured connection, not the current one, so they match
        ' the printed data.
        printContext.NumberFormats = VelratoNumberFormat.Capture(printContext.Journal.ConnectionString)
        _invoicePrintReadContext = printContext
        Return True
    End Function

    Private Async Function WaitPendingSaveQaidForCurrentPrintAsync() As Task(Of Boolean)
        If Not Await WaitPendingInvoicePostingAsync("تعذر طباعة الفاتورة") Then Return False
        Return True
    End Function

    Private Async Function WaitPendingInvoicePostingAsync(caption As String) As Task(Of Boolean)
        Dim capturedContext = CaptureFatoraJournalContext()
        ' The lookup is keyed by invoice id and document type. Nothing means no posting is in
        ' flight, so printing may go on.
        Dim pendingPostingTask = GetPendingSaveQaidTask(CLng(OBJ.ToDec(FatoraID.Text)), CLng(OBJ.ToDec(DocumentType_Sheet)))
        If pendingPostingTask Is Nothing Then Return True

        ' The awaited result is an error text. An empty or whitespace result counts as success.
        Dim pendingPostingError = Await pendingPostingTask
        If Not IsFatoraJournalContextCurrent(capturedContext) Then Return False
        If Not String.IsNullOrWhiteSpace(pendingPostingError) Then
            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال ترحيل الفاتورة: " & pendingPostingError.Trim() & vbCrLf & "أعد فتح الفاتورة للتحقق من حالتها قبل المحاولة مرة أخرى.", New InvalidOperationException(pendingPostingError), "Invoice.PendingPosting", Me, pendingPostingError, "")
            Return False
        End If

        Return True
    End Function

    Private Async Function GetPrintableTreeMelsavelAsync(treeId As Long, currId As Long, Optional printContext As InvoicePrintReadContext = Nothing) As Task(Of Decimal)
        ' A tree id of 0 means there is no account to read. The balance is reported as 0 and
        ' flagged as omitted rather than shown as a real zero.
        If treeId = 0 Then
            If printContext IsNot Nothing Then printContext.BalanceOmitted = True
            Return 0D
        End If
        If printContext IsNot Nothing AndAlso Not IsSavedInvoicePrintOutputAllowed(printContext, False) Then
            Throw New InvalidOperationException("تغير المستند أو صلاحيات الطباعة.")
        End If

        Dim connectionString = If(printContext Is Nothing, OBJ.SQLconn.ConnectionString, printContext.Journal.ConnectionString)
        Dim settingsCurrencyId = CLng(OBJ.ToDec(SysCurrID))
        ' A currency of 0 falls back to the system currency. For example, currId 0 with SysCurrID
        ' 1 reads the balance in currency 1.
        Dim effectiveCurrencyId = If(currId = 0, settingsCurrencyId, currId)
        Dim balanceResult = Await SilaScopedAccountBalance.ReadCurrentAsync(connectionString, treeId, effectiveCurrencyId, settingsCurrencyId)
        ' Checking again after the await stops a balance for another document from being attached
        ' to this print.
        If printContext IsNot Nothing AndAlso Not IsSavedInvoicePrintOutputAllowed(printContext, False) Then
            Throw New InvalidOperationException("تغير المستند أثناء قراءة رصيد الطباعة.")
        End If
        If printContext IsNot Nothing Then printContext.BalanceResult = balanceResult
        ' An incomplete or outdated balance prints as 0 and sets BalanceOmitted, so the report can
        ' tell it apart from a true zero.
        If Not balanceResult.IsComplete OrElse Not SilaScopedAccountBalance.IsCurrent(balanceResult) Then
            If printContext IsNot Nothing Then printContext.BalanceOmitted = True
            Return 0D
        End If
        Return balanceResult.Amount.Value
    End Function

    Private Async Function ReadManufacturingPrintInfoAsync(includeCost As Boolean, Optional printContext As InvoicePrintReadContext = Nothing) As Task(Of String)
        Dim capturedFatoraId = CLng(OBJ.ToDec(FatoraID.Text))
        Dim capturedDocumentType = CLng(DocumentType_Sheet)
        Dim connectionString = OBJ.SQLconn.ConnectionString
        ' Without an explicit context, this falls back to the one stored by
        ' EnsureInvoiceReadyForPrintAsync.
        Dim ownerContext = If(printContext, _invoicePrintReadContext)
        If Not IsSavedInvoicePrintOutputAllowed(ownerContext, False) Then Throw New InvalidOperationException("Print context changed.")
        Dim manufacturingTable = Await ReadSavedInvoicePrintRowsAsync(BuildFatoraPrintQuery("", capturedFatoraId, capturedDocumentType, "", True), ownerContext)
        ' Id, type and connection were captured before the await. Any difference afterward means
        ' the form moved to another document, so the rows are discarded.
        If IsFatoraFormUnavailableForPrint() OrElse
            capturedFatoraId <> OBJ.ToDec(FatoraID.Text) OrElse capturedDocumentType <> DocumentType_Sheet OrElse
            Not String.Equals(connectionString, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) Then
            Throw New InvalidOperationException("تغير المستند أثناء إعداد طباعة منتجات التصنيع. أعد فتح معاينة الطباعة.")
        End If
        ' Only the first returned row feeds the manufacturing text. No rows gives an empty string.
        If manufacturingTable Is Nothing OrElse manufacturingTable.Rows.Count = 0 Then Return ""
        Return BuildEntajPrintInfo(manufacturingTable.Rows(0), includeCost)
    End Function

End Class
