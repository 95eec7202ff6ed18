Partial Public Class FrmFatora

    ''' <summary>
    ''' Builds the journal posting run from the values SaveTblQaid_FireAndForget took on the UI
    ''' thread. Each field gets the value its use in PostJournal names: DocumentId/DocumentType/QaidId the document and its
    ''' QaidID, CashTree/CashAmount and CardTree/CardAmount the cash and card debits, NetAmount the net, InvoiceTotal/DiscountAmount the total and
    ''' discount, SalesTree/AllowedDiscountTree the sheet's sales and allowed-discount accounts, TotalCost/CostSaleTree/StopCostSale/StoreId the cost,
    ''' its account, the stop-cost flag and the store, MandobExpenseTree/MandobPayRule/FatoraType/CurrNet the commission account, its
    ''' pay rule, the invoice kind and the percent base, FromStoreId/ToStoreId/EntajStoreId/InvoiceAlsafy the store moves. The
    ''' arguments that repeat a value already mapped (repeatedTotal1, repeatedTotal2 and invoiceTotal
    ''' repeat invoiceTotalPay, invoiceDiscount repeats invoiceAlkhasm) and baseNet (already in base
    ''' currency, while InvoiceAlsafy is multiplied by the rate) have no field of their own.
    ''' Returns Nothing when there is no document or no journal header to post to, the same values
    ''' CommitInvoiceJournalBatch refuses.
    ''' </summary>
    Private Function CaptureFatoraQaidPostingJob(repeatedTotal1 As Decimal, repeatedTotal2 As Decimal, cardTree As String,
                                                 qaidId As String, fatoraId As Object, documentType As Object,
                                                 cashAmount As Decimal, cardAmount As Decimal, netAmount As Decimal, invoiceTotal As Decimal, invoiceDiscount As Decimal,
                                                 cashTree As String, secondTree As Object, treeCostId As Object, projectId As Object, branchId As Object, projectItemId As Object,
                                                 entajStoreId As Object, fromStoreId As Object, toStoreId As Object,
                                                 workOrderId As Object, workOrderMoveType As Object, currSarf As Object, currId As Object, del As Object, fatoraNote As String, documentWait As Object,
                                                 invoiceTotalPay As Decimal, invoiceAlkhasm As Decimal, invoiceAlsafy As Decimal,
                                                 salesTree As String, allowedDiscountTree As String, costSaleTree As String, stopCostSale As Integer,
                                                 storeId As Object, mandobExpenseTree As String, currNet As Object, title As String, fatoraType As Integer,
                                                 treeJardType As Object, mandobPayRule As Object, totalCost As Object, baseNet As Object,
                                                 oldTrees As DataTable) As JournalPostingRun
        Dim invoice = CLng(OBJ.ToDec(fatoraId, Nothing))
        Dim sheet = CLng(OBJ.ToDec(documentType, Nothing))
        Dim qaid = CLng(OBJ.ToDec(qaidId, Nothing))
        ' A staged sales posting allocates its own QaidID inside the commit.
        If invoice <= 0 OrElse sheet <= 0 OrElse (qaid <= 0 AndAlso _stagedSalesPosting Is Nothing) Then Return Nothing

        ' Each request gets its own version, so a failed run does not suspend a document that a
        ' newer request has since taken over.
        JournalSaveRequestVersion += 1
        Dim connection = OBJ.SQLconn.ConnectionString
        Dim writer As New SilaDataAccess
        writer.SQLconn.ConnectionString = connection
        Dim job As New JournalPostingRun With {
            .JournalContext = CaptureFatoraJournalContext(), .DocumentId = invoice, .DocumentType = sheet, .FormType = FormType_Number, .QaidId = qaid,
            .NumberCulture = Threading.Thread.CurrentThread.CurrentCulture, .UiCulture = Threading.Thread.CurrentThread.CurrentUICulture,
            .StagedSalesPosting = _stagedSalesPosting, .CommitAsBatch = (FormType_Number = 1 OrElse FormType_Number = 3 OrElse _stagedSalesPosting IsNot Nothing), .Writer = writer,
            .CardTree = OBJ.ToDec(cardTree, Nothing), .CardAmount = cardAmount, .CashTree = OBJ.ToDec(cashTree, Nothing), .CashAmount = cashAmount, .NetAmount = netAmount,
            .TreeCostId = treeCostId, .WorkOrderId = workOrderId, .WorkOrderMoveType = workOrderMoveType, .ExchangeRate = currSarf, .DocumentWait = documentWait,
            .Note = fatoraNote, .CurrencyId = currId, .Del = del, .DimensionFragment = SilaDimensionTags.QaidFragment(projectId, branchId, projectItemId),
            .SheetFatoraMasrof = Sheet_Fatora_Masrof, .SecondTree = secondTree,
            .SalesTree = salesTree, .MardodPayTree = Sheet_TreeID_MardodPay, .TotalShraTree = Sheet_TreeID_TotalShra, .MardodShraTree = Sheet_TreeID_MardodShra,
            .InvoiceTotal = invoiceTotalPay, .DiscountAmount = invoiceAlkhasm, .AllowedDiscountTree = allowedDiscountTree, .AlKhasmAlMoktasabTree = Sheet_TreeID_AlKhasmAlMoktasab, .AlKhasmAlMoktasabTree1 = Sheet_TreeID_AlKhasmAlMoktasab1,
            .Title = title, .TotalCost = totalCost, .TreeJardType = treeJardType, .StopCostSale = stopCostSale, .StoreId = storeId, .CostSaleTree = costSaleTree,
            .MandobExpenseTree = mandobExpenseTree, .MandobPayRule = mandobPayRule, .FatoraType = fatoraType, .CurrNet = currNet,
            .FromStoreId = fromStoreId, .ToStoreId = toStoreId, .EntajStoreId = entajStoreId, .InvoiceAlsafy = invoiceAlsafy,
            .SkipSetItemOrHesabMelsavel = Sheet_SkipSetItemOrHesabMelsavel, .CostAsSarShra = OBJ.ToDec(ProgDr("CostAsSarShra")) <> 0, .OldTrees = oldTrees,
            .UserId = OBJ.ToDec(User, Nothing), .SysCurrId = SysCurrID, .PreviousApprovedSnapshot = _legacyPreviousApprovedSnapshot, .FatoraForm = Me}
        ' The staged sales posting is consumed by this run.
        _stagedSalesPosting = Nothing
        If job.CommitAsBatch Then
            ' Sales and sales returns, and any staged posting, stage their legs and commit them in
            ' one transaction (which also refreshes the balances and stock), checked against the
            ' invoice as it stands now and with the marble postings run inside it. Other forms
            ' write their legs directly and their callers refresh the stock. A staged posting's
            ' Prepare writes the header first and checks its own opening stamp, so its run takes no
            ' snapshot (one taken now would not match the header Prepare wrote).
            writer.BeginInvoiceJournalBatch()
            Dim snapshot As New InvoiceSnapshotClosure With {.ConnectionString = connection, .InvoiceID = invoice, .SheetID = sheet, .FormTypeNumber = FormType_Number}
            job.SnapshotTask = If(job.StagedSalesPosting Is Nothing, Task.Run(New Func(Of String)(AddressOf snapshot.CaptureSnapshot)), Task.FromResult(Of String)(Nothing))
            job.MarblePostingAction = CaptureMarblePostingAction(invoice, sheet, CDec(OBJ.ToDec(documentWait, Nothing)), CLng(OBJ.ToDec(SysCurrID, Nothing)), CLng(OBJ.ToDec(User, Nothing)), connection)
        Else
            job.SnapshotTask = Task.FromResult(Of String)(Nothing)
        End If
        Return job
    End Function

    ''' <summary>
    ''' Queues the run behind the form's earlier journal writes; with nothing queued yet it starts at
    ''' once. The task's message is the run's refusal text, or the saved entry's check.
    ''' </summary>
    Private Sub RunQaidPostingJobNowOrQueue(job As JournalPostingRun)
        SyncLock PendingSaveQaidLock
            If JournalSaveTail Is Nothing Then JournalSaveTail = Task.CompletedTask
        End SyncLock
        Dim context = job.JournalContext
        Dim waitState = CDec(OBJ.ToDec(job.DocumentWait, Nothing))
        QueueInvoiceJournalWrite(
            AddressOf job.PostJournal,
            Function()
                If Not String.IsNullOrWhiteSpace(job.RefusalText) Then Return job.RefusalText
                If job.StagedSalesPosting IsNot Nothing AndAlso job.StagedSalesPosting.SuppressJournal Then Return ""
                Return ValidateSavedQaidForPrint(CLng(OBJ.ToDec(job.QaidId, Nothing)), context.FatoraID, context.DocumentType, waitState, context.ConnectionString)
            End Function,
            Sub()
                If job.OldTrees IsNot Nothing Then job.OldTrees.Dispose()
            End Sub,
            context.FatoraID, context.DocumentType, context.ConnectionString, context.RequestVersion)
    End Sub

    ' The inventory screens are told about a balance in the company and data scope the invoice was
    ' posted under.
    Partial Friend Class FatoraJournalContext
        Friend Function ToScopedInventoryContext() As VelratoInventoryScreenInvalidation.ScopedContext
            Return New VelratoInventoryScreenInvalidation.ScopedContext With {
                .ConnectionString = ConnectionString, .ScopeIdentity = VelratoWorkspaceAuthorizationService.CurrentScopeIdentity(),
                .FatoraID = FatoraID, .DocumentType = DocumentType}
        End Function
    End Class

End Class
