' Posts manufacturing memos (form type 14) inside a caller's open transaction, and edits an
' already approved memo as three chained saves: unapprove, save the draft, then reapprove.
' SaveApprovedManufacturingEdit opens a serializable transaction and calls SaveManufacturingWithin
' three times. Each step's DocumentSnapshot becomes the next step's expected snapshot, so a change
' by another session aborts and rolls back the whole edit. Both entry points set the session
' context info before working and reset it in Finally. The helpers copy requests, detect an edit
' that changes nothing, block journals used as cost sources elsewhere, clear withdrawn output
' cost, write optional audit rows and record accountant reviews.
Partial Public NotInheritable Class SilaInvoiceDocumentPostingService
    ''' <summary>
    ''' The case is chosen from the stored state (ExpectedDocumentWait) and the target state
    ''' (DocumentWait), where 0 means approved and 1 means draft. A 1→0 save may stop at a cost
    ''' review. A 0→0 save recomputes the approved memo in place. Every other pair, including 0→1
    ''' and 1→1, goes through SaveOrdinaryWithin.
    ''' </summary>
    Friend Shared Function SaveManufacturingWithin(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, request As SilaInvoicePostingRequest) As VelratoInvoicePostingResult
        ' Requiring transaction.Connection to be this same connection object keeps every read and
        ' write below inside the caller's single unit of work.
        If connection Is Nothing OrElse transaction Is Nothing OrElse transaction.Connection IsNot connection Then Throw New InvalidOperationException("يلزم اتصال ومعاملة المستند المفتوحة نفسها.")
        ' An empty ManufacturingOutputs list is accepted; only Nothing is rejected. Memos carrying
        ' a correction sheet are refused.
        If request Is Nothing OrElse request.FatoraID <= 0 OrElse request.SheetID <= 0 OrElse request.FormType <> 14 OrElse request.ManufacturingOutputs Is Nothing OrElse request.EffectiveCorrectionSheetID > 0 Then Throw New ArgumentException("بيانات مذكرة التصنيع غير صحيحة.")
        ' The writer obtained from EnterBatchWriter is kept in this variable so Finally disposes
        ' it on every exit, including the early review return.
        Dim result As New VelratoInvoicePostingResult() : Dim manufacturingWriter As IDisposable = Nothing
        Try
            ' Context info is set before the first read and cleared in Finally. The clearing call
            ' has its own Try so a failure there cannot hide the original exception.
            Execute(connection, transaction, "SET CONTEXT_INFO 0x53494C415F494E564F4943455F504F5354")
            Dim header As DataRow = ReadHeader(connection, transaction, request.FatoraID, request.SheetID, request.FormType, False, True)
            AssertManufacturingSourceRevisionRequired(connection, transaction, request.FatoraID, request.SheetID)
            ' Optimistic state check against what the caller loaded. A caller that saw a draft (1)
            ' fails here if another session has since approved the memo (0).
            If Number(header, "DocumentWait") <> CDec(request.ExpectedDocumentWait) Then Throw New InvalidOperationException("تغيرت حالة المستند؛ أعد تحميله قبل الحفظ.")
            AssertSnapshot(connection, transaction, request.FatoraID, request.SheetID, request.FormType, request.ExpectedDocumentSnapshot)
            manufacturingWriter = SilaManufacturingBatchService.EnterBatchWriter(connection, transaction)
            ' The preview token is checked whenever either side is approved (1→0, 0→1, 0→0). Only
            ' draft-to-draft saves skip it.
            If request.DocumentWait = 0 OrElse request.ExpectedDocumentWait = 0 Then SilaInventoryValuationReplayService.ValidatePreview(connection, transaction, request.FatoraID, request.SheetID, request.RevaluationPreviewToken)
            If request.DocumentWait = 0 AndAlso request.ExpectedDocumentWait = 1 Then
                ' For a draft becoming approved, the valuation replay is previewed first to learn
                ' whether its cost sources need an accountant's review.
                Dim draftPreview As VelratoInventoryValuationPreview = SilaInventoryValuationReplayService.PreviewDecisionWithin(connection, transaction, request.FatoraID, request.SheetID, True, request.CostAsLastPurchase)
                If draftPreview.NeedsSourceReview Then
                    ' The memo is not approved here. The returned result has NeedsReview and
                    ' BecameDraft set, and callers must check these flags.
                    Return RecordSavedManufacturingReviewWithin(connection, transaction, header, request, draftPreview, Nothing)
                End If
            End If
            ' Any save that ends in the approved state must match the stored approved batch,
            ' except for what the recomputation itself changes.
            If request.DocumentWait = 0 Then AssertApprovedBatchUnchanged(connection, transaction, header, request)
            ' Approved-to-approved path: reserved sources are validated, the valuation replay is
            ' applied under the current user, and the token decides whether locked journals may be
            ' rewritten. The header is then reread because Apply can change totals and the
            ' journal.
            If request.ExpectedDocumentWait = 0 AndAlso request.DocumentWait = 0 Then VelratoManufacturingDemandService.ValidateReservedSources(connection, transaction, request.FatoraID, request.SheetID, False) : SilaInventoryValuationReplayService.Apply(connection, transaction, request.FatoraID, request.SheetID, True, request.CostAsLastPurchase, VelratoWorkspaceAuthorizationService.CurrentUserNumber(), SilaInventoryValuationReplayService.TokenAllowsLockedRewrite(request.RevaluationPreviewToken)) : header = Query(connection, transaction, "SELECT * FROM dbo.TblFatora WHERE FatoraID=@invoice AND DocumentType=@sheet", "@invoice", request.FatoraID, "@sheet", request.SheetID).Rows(0)
            ' The result is built from the reloaded batch and the fresh header.
            ' OutputCurrencyTotal is the base total divided by CurrSarf and then rounded by Money,
            ' so a base total of 1500 at a rate of 3.75 gives 400. The after-snapshot is captured
            ' and audited against the caller's snapshot.
            If request.ExpectedDocumentWait = 0 AndAlso request.DocumentWait = 0 Then Dim batch = SilaManufacturingBatchService.Load(connection, transaction, request.FatoraID, request.SheetID, True) : result.ManufacturingOutputs = batch.Outputs : result.QaidID = CLng(Number(header, "QaidID")) : result.PreservedApprovedState = True : result.OutputBaseTotal = batch.Outputs.Sum(Function(o) o.InventoryCostTotal) : result.ExpenseBaseTotal = batch.Outputs.Sum(Function(o) o.ExpenseAllocated) : result.OutputCurrencyTotal = Money(result.OutputBaseTotal / Number(header, "CurrSarf")) : result.BaseTotal = Number(header, "FatoraTotal") : result.BaseDiscount = Number(header, "FatoraAlkhasm") : result.BaseNet = Number(header, "FatoraAlsafy") : result.AccountID = CLng(Number(header, "TreeID")) : result.AccountCurrencyID = CLng(Number(header, "CurrID")) : result.AccountBalance = SilaInventoryAtomicOperations.ReadAccountBalance(result.AccountID, result.AccountCurrencyID, request.BaseCurrencyID, connection, transaction) : result.DocumentSnapshot = CaptureSnapshot(connection, transaction, request.FatoraID, request.SheetID, 14, True) : RecordManufacturingOperation(connection, transaction, request.FatoraID, request.SheetID, "إعادة احتساب التصنيع", request.ExpectedDocumentSnapshot, result.DocumentSnapshot) : Return result
            ' Every other state pair reaches the ordinary save with the manufacturing flag set,
            ' and the same result object is filled there.
            SaveOrdinaryWithin(connection, transaction, request, header, True, result, Nothing) : Return result
        Finally
            ' Dispose runs before the context reset, so the batch writer is released even when the
            ' reset fails.
            If manufacturingWriter IsNot Nothing Then manufacturingWriter.Dispose()
            Try : Execute(connection, transaction, "SET CONTEXT_INFO 0x00") : Catch : End Try
        End Try
    End Function
    ''' <summary>
    ''' Edits an approved memo in its own transaction. The optional draftEdit callback receives the
    ''' connection, the transaction and the snapshot taken after unapproval, and returns the edited
    ''' batch document. Without a callback, the request's own outputs and allocation mode are saved.
    ''' </summary>
    Public Shared Function SaveApprovedManufacturingEdit(connectionString As String, request As SilaInvoicePostingRequest, draftEdit As Func(Of SqlClient.SqlConnection, SqlClient.SqlTransaction, String, VelratoManufacturingBatchDocument)) As VelratoInvoicePostingResult
        ' Only approved-to-approved requests with journals enabled can enter. The three internal
        ' saves then set their own states.
        If request Is Nothing OrElse request.FatoraID <= 0 OrElse request.SheetID <= 0 OrElse request.FormType <> 14 OrElse request.ManufacturingOutputs Is Nothing OrElse request.EffectiveCorrectionSheetID > 0 OrElse request.DocumentWait <> 0 OrElse request.ExpectedDocumentWait <> 0 OrElse request.SuppressJournal Then Throw New ArgumentException("بيانات تعديل مذكرة التصنيع المعتمدة غير صحيحة.")
        If String.IsNullOrWhiteSpace(request.ExpectedDocumentSnapshot) Then Throw New ArgumentException("يلزم اكتمال قراءة المذكرة المعتمدة قبل تعديلها.")
        If String.IsNullOrWhiteSpace(request.RevaluationPreviewToken) Then Throw New InvalidOperationException("اعرض معاينة أثر التصنيع على تكلفة الحركات قبل التعديل.")
        Using connection As New SqlClient.SqlConnection(connectionString)
            connection.Open()
            ' Serializable isolation keeps the memo rows locked and stable across the three saves
            ' until commit or rollback.
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Try
                    Execute(connection, transaction, "SET CONTEXT_INFO 0x53494C415F494E564F4943455F504F5354")
                    Dim header = ReadHeader(connection, transaction, request.FatoraID, request.SheetID, request.FormType, False, True)
                    If Number(header, "DocumentWait") <> 0D Then Throw New InvalidOperationException("المذكرة لم تعد معتمدة؛ أعد تحميلها قبل التعديل.")
                    AssertManufacturingSourceRevisionRequired(connection, transaction, request.FatoraID, request.SheetID)
                    AssertSnapshot(connection, transaction, request.FatoraID, request.SheetID, request.FormType, request.ExpectedDocumentSnapshot)
                    ' Without a callback, a request that matches the stored memo is refused. The
                    ' round trip would otherwise reapprove an unchanged memo.
                    If draftEdit Is Nothing AndAlso ApprovedEditRequestUnchanged(connection, transaction, header, request) Then
                        Throw New InvalidOperationException("لم تُجرَ أي تغييرات على المذكرة المعتمدة؛ حفظها بلا تغيير لا يعيد اعتمادها.")
                    End If
                    Dim approvedBatch = SilaManufacturingBatchService.Load(connection, transaction, request.FatoraID, request.SheetID, True)
                    ' The unapprove step reuses the stored outputs, allocation mode, discount and
                    ' loading rather than the requested ones. It keeps the caller's token because
                    ' a 0→1 save validates the preview.
                    Dim unapproveRequest = CopyApprovedEditRequest(request, approvedBatch.Outputs, approvedBatch.AllocationMode, approvedBatch.DiscountPercent, approvedBatch.WorkOrderLoading, request.RevaluationPreviewToken)
                    unapproveRequest.DocumentWait = 1
                    ' A recursive call with target state 1 and expected state 0 takes the ordinary
                    ' save path and returns the draft snapshot needed next.
                    Dim approvedState = SaveManufacturingWithin(connection, transaction, unapproveRequest)
                    If approvedState.NeedsReview Then Throw New InvalidOperationException("تعذر إلغاء اعتماد المذكرة؛ لم يتغير شيء في المذكرة المعتمدة.")
                    ' The draft batch is either reloaded as stored, or produced by the callback
                    ' inside this transaction from the unapproved snapshot.
                    Dim draftBatch = If(draftEdit Is Nothing,
                        SilaManufacturingBatchService.Load(connection, transaction, request.FatoraID, request.SheetID, True),
                        SilaManufacturingBatchService.InCallerTransaction(connection, transaction, Function() draftEdit(connection, transaction, approvedState.DocumentSnapshot)))
                    Dim draftExpenses = request.Expenses
                    Dim draftExpected = request.ExpectedExpenses
                    If request.Expenses IsNot Nothing AndAlso request.ExpectedExpenses IsNot Nothing Then
                        Dim allocatedIDs = New HashSet(Of Long)(request.ExpectedExpenses.Where(Function(line) line.ExpenseID > 0).Select(Function(line) line.ExpenseID))
                        Dim allExpenses = VelratoInvoiceExpenseService.LoadLines(connection, transaction, request.FatoraID, request.SheetID)
                        Dim missingAllocations = allExpenses.Where(Function(line) line.ExpenseID > 0 AndAlso Not allocatedIDs.Contains(line.ExpenseID)).ToList()
                        If missingAllocations.Count > 0 Then
                            draftExpenses = request.Expenses.Concat(missingAllocations).ToList()
                            draftExpected = allExpenses
                        End If
                    End If
                    ' The draft save uses the requested discount and loading but no token, and
                    ' without an edit callback the requested outputs and allocation mode too.
                    ' Draft-to-draft saves do not validate a preview.
                    Dim draftRequest = CopyApprovedEditRequest(request, If(draftEdit Is Nothing, request.ManufacturingOutputs, draftBatch.Outputs), If(draftEdit Is Nothing, request.AllocationMode, draftBatch.AllocationMode), request.ManufacturingDiscountPercent, request.WorkOrderLoading, Nothing)
                    ' A draft-to-draft save needs no preview token. It is checked against the
                    ' draft batch's snapshot.
                    draftRequest.DocumentWait = 1
                    draftRequest.ExpectedDocumentWait = 1
                    draftRequest.ExpectedDocumentSnapshot = draftBatch.Snapshot
                    draftRequest.Expenses = draftExpenses
                    draftRequest.ExpectedExpenses = draftExpected
                    Dim draftState = SaveManufacturingWithin(connection, transaction, draftRequest)
                    If draftState.NeedsReview Then Throw New InvalidOperationException("تعذر حفظ تعديلات المذكرة؛ لم يتغير شيء في المذكرة المعتمدة.")
                    ' The locked-rewrite permission in the caller's token is carried into the new
                    ' token as a suffix marker.
                    Dim rewriteMarker = If(SilaInventoryValuationReplayService.TokenAllowsLockedRewrite(request.RevaluationPreviewToken), "|VelratoLockedJournalRewrite", "")
                    ' The reapproval token is a fresh source snapshot taken after the draft save,
                    ' plus any marker. The outputs and mode are exactly those just saved as the
                    ' draft.
                    Dim reapproveRequest = CopyApprovedEditRequest(request, draftRequest.ManufacturingOutputs, draftRequest.AllocationMode, request.ManufacturingDiscountPercent, request.WorkOrderLoading, SilaInventoryValuationReplayService.CaptureSourceSnapshot(connection, transaction, request.FatoraID, request.SheetID) & rewriteMarker)
                    Dim currentHeader = Query(connection, transaction, "SELECT * FROM dbo.TblFatora WHERE FatoraID=@invoice AND DocumentType=@sheet", "@invoice", request.FatoraID, "@sheet", request.SheetID).Rows(0)
                    ' The header values for the reapproval are overwritten from the row the draft
                    ' save left behind. Columns absent from the table are skipped, and null values
                    ' are passed as DBNull.
                    For Each key In {"DocumentDate", "CurrID", "CurrSarf", "StoreID", "TreeID", "TreeCostID", "GarmetraAmalID", "GarmetraAmalHarakaType", "CurrFatoraAlkhasm"}
                        If currentHeader.Table.Columns.Contains(key) Then reapproveRequest.HeaderValues(key) = If(currentHeader.IsNull(key), DBNull.Value, currentHeader(key))
                    Next
                    ' The expected state is draft (1), chained to the snapshot the draft save
                    ' returned. DocumentWait stays 0, copied from the request, so this is the
                    ' approval path.
                    reapproveRequest.ExpectedDocumentWait = 1
                    reapproveRequest.ExpectedDocumentSnapshot = draftState.DocumentSnapshot
                    reapproveRequest.Expenses = draftExpenses
                    reapproveRequest.ExpectedExpenses = draftExpected
                    Dim reapproved = SaveManufacturingWithin(connection, transaction, reapproveRequest)
                    ' A review result here throws, which rolls back all three saves and leaves the
                    ' approved memo as it was.
                    If reapproved.NeedsReview Then Throw New InvalidOperationException("تعذر إعادة اعتماد المذكرة لأن بيانات كلفتها تحتاج مراجعة محاسب؛ لم يتغير شيء في المذكرة المعتمدة. ألغِ اعتمادها يدويًا ثم أكمل المسودة واطلب المراجعة.")
                    ' Commit happens only after unapproval, draft save and reapproval have all
                    ' succeeded.
                    transaction.Commit()
                    Return reapproved
                Catch
                    ' A failed rollback is swallowed so the original exception is rethrown.
                    Try : transaction.Rollback() : Catch : End Try
                    Throw
                Finally
                    ' No transaction is passed because by this point it has been committed or
                    ' rolled back.
                    Try : Execute(connection, Nothing, "SET CONTEXT_INFO 0x00") : Catch : End Try
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Scalar fields are copied from source. Outputs are deep-copied row by row through Copy, so
    ''' edits to the copy leave the caller's list unchanged. HeaderValues are copied entry by entry.
    ''' Expenses and ExpectedExpenses are left unset for the caller to assign.
    ''' </summary>
    Private Shared Function CopyApprovedEditRequest(source As SilaInvoicePostingRequest, outputs As IEnumerable(Of SilaManufacturingBatchOutput), mode As SilaInvoiceExpenseAllocationMode, discount As Decimal?, workOrderLoading As Decimal, token As String) As SilaInvoicePostingRequest
        Dim copy As New SilaInvoicePostingRequest With {.FatoraID = source.FatoraID, .SheetID = source.SheetID, .FormType = source.FormType, .DocumentWait = source.DocumentWait, .ExpectedDocumentWait = source.ExpectedDocumentWait, .ExpectedDocumentSnapshot = source.ExpectedDocumentSnapshot, .BaseCurrencyID = source.BaseCurrencyID, .CostAsLastPurchase = source.CostAsLastPurchase, .AllocationMode = mode, .WorkOrderLoading = workOrderLoading, .ManufacturingDiscountPercent = discount, .RevaluationPreviewToken = token, .ReviewRecipientUserNo = source.ReviewRecipientUserNo}
        copy.ManufacturingOutputs = outputs.Select(Function(row) row.Copy()).ToList()
        For Each item In source.HeaderValues : copy.HeaderValues(item.Key) = item.Value : Next
        Return copy
    End Function
    Private Shared Function ApprovedEditRequestUnchanged(con As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, header As DataRow, request As SilaInvoicePostingRequest) As Boolean
        ' Any exception from the batch comparison counts as "changed".
        Try : AssertApprovedBatchUnchanged(con, tx, header, request) : Catch : Return False : End Try
        ' Expenses set to Nothing means the expense lines are not part of the edit, so the request
        ' counts as unchanged.
        If request.Expenses Is Nothing Then Return True
        Dim existing = VelratoInvoiceExpenseService.LoadLines(con, tx, request.FatoraID, request.SheetID), incoming = request.Expenses.ToList()
        If incoming.Count <> existing.Count Then Return False
        For Each line In incoming
            ' Lines are matched by ExpenseID. SingleOrDefault throws if two stored lines share an
            ' ID.
            Dim ref = line : Dim row = existing.SingleOrDefault(Function(e) e.ExpenseID = ref.ExpenseID)
            ' TemplateExpenseID is compared with Object.Equals so that two empty values count as
            ' equal, and a Nothing Note is treated as an empty string.
            If row Is Nothing OrElse row.TreeID <> ref.TreeID OrElse row.CurrID <> ref.CurrID OrElse row.CurrSarf <> ref.CurrSarf OrElse row.CurrCredit <> ref.CurrCredit OrElse row.SortOrder <> ref.SortOrder OrElse row.SourceProductID <> ref.SourceProductID OrElse Not Object.Equals(row.TemplateExpenseID, ref.TemplateExpenseID) OrElse If(row.Note, "") <> If(ref.Note, "") Then Return False
        Next
        Return True
    End Function
    Public Shared Sub AssertNoConsumedJournalSource(con As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, invoice As Long, sheet As Long, qaid As Long)
        ' A journal number of zero or less means there is no journal to protect.
        If qaid <= 0 Then Return
        ' Looks for another live, approved memo that uses this journal as a cost source of any
        ' kind other than 'L'. The memo being checked is excluded.
        Dim source = Query(con, tx, "SELECT TOP(1) c.FatoraID,c.DocumentType FROM dbo.TblFatoraCostSource c JOIN dbo.TblFatora f ON f.FatoraID=c.FatoraID AND f.DocumentType=c.DocumentType WHERE c.Del=0 AND f.Del=0 AND f.DocumentWait=0 AND c.SourceKind<>'L' AND c.SourceQaidID=@qaid AND NOT(c.FatoraID=@invoice AND c.DocumentType=@sheet)", "@qaid", qaid, "@invoice", invoice, "@sheet", sheet)
        If source.Rows.Count > 0 Then Throw New InvalidOperationException("أحد أطراف قيد التصنيع مستخدم كمصدر مصروف للمذكرة " & Number(source.Rows(0), "DocumentType").ToString() & "-" & Number(source.Rows(0), "FatoraID").ToString() & "؛ ألغِ تحميل ذلك المصدر أولًا.")
    End Sub
    Public Shared Sub ClearWithdrawnManufacturingCost(con As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, invoice As Long, sheet As Long, item As Long)
        ' ItemCost is zeroed only when the item appears as an IsEntajRow line on this memo;
        ' otherwise the update matches no row.
        Execute(con, tx, "UPDATE i SET ItemCost=0 FROM dbo.TblItem i WHERE i.ItemID=@item AND EXISTS(SELECT 1 FROM dbo.TblFatoraHaraka h WHERE h.FatoraID=@invoice AND h.DocumentType=@sheet AND h.ItemID=i.ItemID AND h.IsEntajRow=1)", "@item", item, "@invoice", invoice, "@sheet", sheet)
    End Sub
    Public Shared Sub RecordManufacturingOperation(con As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, invoice As Long, sheet As Long, operation As String, beforeSnapshot As String, afterSnapshot As String)
        ' If the audit table does not exist, nothing is recorded and no error is raised.
        If Convert.ToInt32(Scalar(con, tx, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblManufacturingOperationAudit',N'U') IS NULL THEN 0 ELSE 1 END")) = 0 Then Return
        ' The after-snapshot must be exactly 64 characters.
        If String.IsNullOrWhiteSpace(afterSnapshot) OrElse afterSnapshot.Length <> 64 Then Throw New InvalidOperationException("بصمة تدقيق التصنيع غير صحيحة.")
        ' A blank before-snapshot is stored as NULL. The timestamp comes from the server's UTC
        ' clock.
        Execute(con, tx, "INSERT dbo.TblManufacturingOperationAudit(FatoraID,DocumentType,Operation,BeforeSnapshot,AfterSnapshot,UserID,OccurredAt) VALUES(@invoice,@sheet,@operation,@before,@after,@user,SYSUTCDATETIME())", "@invoice", invoice, "@sheet", sheet, "@operation", operation, "@before", If(Not String.IsNullOrWhiteSpace(beforeSnapshot), CObj(beforeSnapshot), DBNull.Value), "@after", afterSnapshot, "@user", VelratoWorkspaceAuthorizationService.CurrentUserNumber())
    End Sub
    Private Shared Function RecordSavedManufacturingReviewWithin(con As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, header As DataRow, request As SilaInvoicePostingRequest, preview As VelratoInventoryValuationPreview, beforeCommit As Action) As VelratoInvoicePostingResult
        ' The draft must already be saved before a review is recorded against it.
        AssertReviewDraftSaved(con, tx, header, request)
        ' The actor is captured before the optional callback runs, so verification uses the user
        ' who recorded the review.
        Dim actor As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        Dim source As SilaManufacturingReviewSource = SilaManufacturingReviewService.RecordWithin(con, tx, request.FatoraID, request.SheetID, preview, request.ReviewRecipientUserNo)
        Dim result As VelratoInvoicePostingResult = New VelratoInvoicePostingResult() With {
            .NeedsReview = True,
            .BecameDraft = True,
            .ReviewOccurrenceID = source.OccurrenceID,
            .ReviewReminderID = source.ReminderID,
            .QaidID = CLng(Number(header, "QaidID")),
            .DocumentSnapshot = CaptureSnapshot(con, tx, request.FatoraID, request.SheetID, 14, True)
        }
        If beforeCommit IsNot Nothing Then beforeCommit()
        ' After recording and the optional callback, the memo must still match the caller's
        ' snapshot and the preview token must still be valid.
        AssertSnapshot(con, tx, request.FatoraID, request.SheetID, 14, request.ExpectedDocumentSnapshot)
        SilaInventoryValuationReplayService.ValidatePreview(con, tx, request.FatoraID, request.SheetID, request.RevaluationPreviewToken)
        SilaManufacturingReviewService.VerifyRecordedWithin(con, tx, source, actor)
        Return result
    End Function

    Private Shared Sub AssertEffectivePlanOwnerCoverage(plan As VelratoInventoryValuationPreview, invoice As Long, sheet As Long)
        ' A movement counts as covered when it is in EffectiveChanges, or when AutoCorrect is on
        ' and it is one of the in-place value IDs.
        Dim coveredMovements As New HashSet(Of Long)(plan.EffectiveChanges.Rows.Cast(Of DataRow)().Select(Function(row) CLng(row("MovementID"))))
        If plan.AutoCorrect Then coveredMovements.UnionWith(plan.InPlaceValueIds)
        For Each row As DataRow In plan.Changes.Rows
            If coveredMovements.Contains(CLng(row("MovementID"))) Then Continue For
            ' An uncovered movement fails only when its cost total or unit cost actually changes.
            ' A row going from 100 to 100 at the same unit cost passes.
            If Number(row, "OldCostTotal") <> Number(row, "NewCostTotal") OrElse Number(row, "OldUnitCost") <> Number(row, "NewUnitCost") Then Throw New InvalidOperationException("يلزم إكمال مالك إعادة تكلفة الحركات اللاحقة قبل تنفيذ هذا المقترح؛ بقيت المسودة كاملة ولم يُنشأ تصحيح جزئي.")
        Next
        For Each journal In plan.Journals
            ' In VB, AndAlso binds tighter than OrElse. A journal is covered if it belongs to this
            ' memo, or to any memo listed in EffectiveChanges.
            Dim ownerCovered = journal.Invoice = invoice AndAlso journal.Sheet = sheet OrElse plan.EffectiveChanges.Rows.Cast(Of DataRow)().Any(Function(row) journal.Sheet = CInt(Number(row, "DocumentType")) AndAlso journal.Invoice = CInt(Number(row, "FatoraID")))
            ' Uncovered journals whose cost changes are tolerated only under AutoCorrect.
            If Not ownerCovered AndAlso Not plan.AutoCorrect AndAlso journal.OldCost <> journal.NewCost Then Throw New InvalidOperationException("قيد حركة لاحقة يحتاج مالكه المالي الأصلي داخل المعاملة؛ لم يُنفذ جزء من المقترح.")
        Next
    End Sub
End Class
