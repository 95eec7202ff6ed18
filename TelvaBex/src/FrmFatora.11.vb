' Saves or approves the document shown on the form by sending one posting request to
' SilaInvoiceDocumentPostingService on a worker thread. CommitInvoiceDocumentAtomic first runs a
' chain of guards. For manufacturing batch documents it may also save a draft, fill in missing
' estimated prices and get a valuation preview token. It then builds the request from the captured
' header values and the form fields, runs it through RunPostingOffUiThread and writes the result
' back into the controls. _integratedDocumentSaving blocks a second save while one is running, and
' the Finally block clears it and reports the save status.
Imports DevExpress.XtraEditors
Imports System.Globalization
Imports System.Threading

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Any form type other than 14, or an unsaved document (FatoraID 0), is always editable. A
    ''' saved type-14 document is editable only when it is not deleted, DonDocumentLable is hidden,
    ''' the Edit permission for document 14 is granted and DocumentWait is 1. A deleted document and
    ''' a document whose DocumentWait is not 1 each show a message before returning False.
    ''' </summary>
    Private Function ManufacturingDraftEditable() As Boolean
        If FormType_Number <> 14 OrElse OBJ.ToDec(FatoraID.Text) = 0 Then Return True
        If OBJ.ToDec(Del.Text) = 1 Then
            XtraMessageBox.Show(Me, DeletedDocumentReadOnlyMessage, "تعديل التصنيع", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        ' This refusal returns False without showing any message.
        If DonDocumentLable.Visible OrElse Not SilaPermissionEvaluator.CanExecuteDocument(14, "Edit", True) Then Return False
        If OBJ.ToDec(DocumentWait.Text) <> 1 Then
            XtraMessageBox.Show("ألغِ اعتماد مذكرة التصنيع أولاً، ثم عدّلها وأعد اعتمادها.", "تعديل التصنيع", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Does nothing when the form is disposed or disposing, or the quantity control is missing or
    ''' hidden. Otherwise it focuses the control and selects all of its text, so new typing replaces
    ''' the old value.
    ''' </summary>
    Private Sub SelectHeaderQuantityForRetry()
        If IsDisposed OrElse Disposing OrElse EntajFatoraKmia Is Nothing OrElse Not EntajFatoraKmia.Visible Then Return
        EntajFatoraKmia.Select()
        EntajFatoraKmia.SelectAll()
    End Sub

    ''' <summary>
    ''' A waitState of 0 is the approval path and 1 keeps the document pending, as the busy and
    ''' status captions show. Returns True only for a completed post that needs no review, or when
    ''' an exception occurs after the post has already been committed without review.
    ''' </summary>
    Private Function CommitInvoiceDocumentAtomic(ByVal waitState As Integer,
                                                 Optional ByVal deferBatchPresentationReads As Boolean = False,
                                                 Optional ByVal purchaseItemValues As String = Nothing,
                                                 Optional ByVal purchaseItemFields As IEnumerable(Of KeyValuePair(Of String, Object)) = Nothing) As Boolean
        ' _integratedSaveStage is set before each guard, so after an early return its value names
        ' the step that stopped the save.
        _integratedSaveStage = "saving_guard"
        ' The nested call below runs before this flag is set further down, so that call is not
        ' blocked by this check.
        If _integratedDocumentSaving Then Return False
        _manufacturingValuationHint = ""

        _integratedSaveStage = "document_guard"
        ' Only integrated expense documents that already have a positive FatoraID are handled
        ' here; any other document returns False.
        If Not IsIntegratedExpenseDocument OrElse OBJ.ToDec(FatoraID.Text) <= 0 Then Return False
        _integratedSaveStage = "quantity_guard"
        If Not ConfirmedProductionQuantityReady() Then Return False
        _integratedSaveStage = "totals_guard"
        If Not EnsurePendingFatoraTotalsBeforeSave() Then Return False

        ' Approving a pending batch document that already has effective history, with
        ' auto-correction enabled, is never posted here. If it has a net effect, an information
        ' message is shown; otherwise an auto-correction is queued. Either way the method returns
        ' False.
        If IsManufacturingBatchUiActive AndAlso waitState = 0 AndAlso Not deferBatchPresentationReads AndAlso
           OBJ.ToDec(DocumentWait.Text) = 1 AndAlso ManufacturingBatchSnapshotReady AndAlso
           _manufacturingBatchDocument.HasEffectiveHistory AndAlso SilaManufacturingAutoCorrection.Enabled() Then
            If _manufacturingBatchDocument.HasEffectiveNetEffect Then
                XtraMessageBox.Show(Me, "هذه المذكرة معتمدة بتصحيح مرتبط محفوظ، ولا تحتاج اعتمادًا جديدًا. لسحب أثرها استخدم «إلغاء التصحيح».", "التصنيع", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                QueueManufacturingAutoCorrection()
            End If
            Return False
        End If

        Dim previewToken As String = Nothing
        ' Approving, or saving an approved document (DocumentWait 0) back to pending, both need a
        ' preview token. A draft save of a document that is already pending skips this block.
        If IsManufacturingBatchUiActive Then
            If waitState = 0 OrElse OBJ.ToDec(DocumentWait.Text) = 0 Then

                ' Approving a pending document first persists its current state through a nested
                ' call with waitState 1 and deferBatchPresentationReads True. That call skips the
                ' preview block, the expense notification and the grid refill. If that save fails
                ' or the reload throws, the draft stays saved but is not approved.
                If waitState = 0 AndAlso OBJ.ToDec(DocumentWait.Text) = 1 Then
                    If Not CommitInvoiceDocumentAtomic(1, True) Then Return False
                    Try
                        ' Reload the freshly persisted draft state before the preview.
                        ReloadManufacturingApprovalDraftState()
                    Catch ex As Exception
                        XtraMessageBox.Show(Me, "حُفظت المسودة ولم تُعتمد. تعذر إكمال قراءة بياناتها قبل المعاينة: " & ex.GetBaseException.Message,
                                        "لم يتم الاعتماد", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return False
                    End Try
                End If

                ' The first attempt fills missing prices from stored estimates; the same condition
                ' is checked again below, after this call may have filled some of them.
                If waitState = 0 AndAlso ManufacturingBatchSnapshotReady AndAlso
                   _manufacturingBatchDocument.UseRelativeValueAllocation AndAlso
                   Not SilaManufacturingBatchService.JointPricesComplete(_manufacturingBatchDocument.Outputs) Then
                    SeedTemplateEstimatedPrices()
                End If

                ' توزيع القيمة النسبية: منتجات المذكرة غير المسعَّرة بأي سعر
                ' تقديري تُستكمَل تلقائيًا بأسعار متساوية.
                If waitState = 0 AndAlso ManufacturingBatchSnapshotReady AndAlso
                   _manufacturingBatchDocument.UseRelativeValueAllocation AndAlso
                   Not SilaManufacturingBatchService.JointPricesComplete(_manufacturingBatchDocument.Outputs) Then
                    ' Every relative-value output still without a price, or with a negative one,
                    ' gets 1. For example, two unpriced outputs both become 1 and so compare 1:1.
                    Dim seeded As New List(Of String)
                    Dim seedBaseOutputs = GetManufacturingBatchOutputs()
                    For Each o In seedBaseOutputs
                        If o.UseRelativeValueAllocation AndAlso
                           (Not o.EstimatedUnitPrice.HasValue OrElse o.EstimatedUnitPrice.Value < 0D) Then
                            o.EstimatedUnitPrice = 1D
                            seeded.Add(o.ItemName)
                        End If
                    Next
                    If seeded.Count > 0 Then
                        ' تُحفَظ الأسعار المُستكمَلة في المسودة؛ إن تعذّر الحفظ يُسجَّل الخطأ فقط.
                        Try
                            Dim sCs As String = TelvaBexModule.OBJ.SQLconn.ConnectionString
                            Dim sPerson As Long = CLng(OBJ.ToDec(FatoraID.Text))
                            Dim sSheet As Long = CLng(DocumentType_Sheet)
                            Dim seededDoc = SilaManufacturingBatchService.SaveDraft(sCs, sPerson, sSheet, seedBaseOutputs, ManufacturingBatchAllocationMode, ManufacturingBatchAnchorMovementID, ManufacturingBatchSnapshot)
                            ApplyManufacturingBatchDocument(seededDoc, sCs, sPerson, sSheet, Nothing, Nothing)
                        Catch exSeed As Exception
                            VelratoFailureDiagnostics.Capture(exSeed, "FrmFatora.SeedEqualEstimatedPrices", "", Nothing)
                        End Try
                        XtraMessageBox.Show(Me, "استُكمِل السعر التقديري تلقائيًا للمنتجات: " & String.Join("، ", seeded.ToArray()) & " (توزيع متساوٍ).",
                                            "توزيع القيمة النسبية", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If

                Try
                    ' A blank token means the preview did not confirm, so the method stops. If an
                    ' auto-correction was requested during the preview, the flag is cleared and
                    ' the correction is queued. The token is later sent as
                    ' RevaluationPreviewToken.
                    previewToken = ConfirmManufacturingValuationPreview(waitState = 0, False)
                    If String.IsNullOrWhiteSpace(previewToken) Then
                        If _manufacturingAutoCorrectionRequested Then
                            _manufacturingAutoCorrectionRequested = False
                            QueueManufacturingAutoCorrection()
                        End If
                        Return False
                    End If
                Catch ex As Exception
                    XtraMessageBox.Show(Me, ex.GetBaseException.Message, "معاينة تكلفة التصنيع", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End Try
            End If
        End If

        _integratedSaveStage = "snapshot_guard"
        ' This is the stored document state read before saving, sent as ExpectedDocumentSnapshot.
        ' A blank value means the document is not fully loaded, so the save stops.
        Dim expectedDocumentSnapshot As String = GetInvoiceDocumentSnapshot(TelvaBexModule.OBJ.SQLconn.ConnectionString, CLng(OBJ.ToDec(FatoraID.Text)), CLng(DocumentType_Sheet))
        If String.IsNullOrWhiteSpace(expectedDocumentSnapshot) Then
            XtraMessageBox.Show("انتظر اكتمال قراءة المستند أو أعد تحميله قبل الحفظ.", "حفظ المستند", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If

        ' Expenses are included when the expense UI applies and any of these hold: the save is an
        ' approval, there are pending expense edits, or the expense snapshot is ready. This flag
        ' decides Expenses, ExpectedExpenses, the allocation mode source and AllocationInputs.
        Dim hasExpenses As Boolean = InvoiceExpenseUiApplies() AndAlso
            (waitState = 0 OrElse HasPendingInvoiceExpenseEdits OrElse InvoiceExpenseSnapshotReady)
        _integratedSaveStage = "expense_guard"
        If hasExpenses AndAlso Not ValidateInvoiceExpenseInputs(waitState = 0) Then Return False

        ' While an item entry is still pending, approval returns False without a message here.
        If waitState = 0 AndAlso HasPendingItemEntry() Then
            Return False
        End If

        _integratedSaveStage = "journal_pending_guard"
        ' A journal task from an earlier save that has not finished blocks this save.
        If PendingSaveQaidTask IsNot Nothing AndAlso Not PendingSaveQaidTask.IsCompleted Then Return False
        _integratedSaveStage = "shift_guard"
        If Not PrepareShiftForSave() Then Return False

        ' These three fields are normalised to numeric text before the header capture below reads
        ' them, for example blank text becomes 0.
        Using BeginProgrammaticUpdate(False)
            TalabyaID.Text = OBJ.ToDec(TalabyaID.Text)
            TreeID_Card.Text = OBJ.ToDec(TreeID_Card.Text)
            TreeID_Khazena.Text = OBJ.ToDec(TreeID_Khazena.Text)
        End Using

        ' The wait state and QaidID are kept so a failure before commit can restore them. The
        ' journal context is compared against the posting result after the save.
        Dim expectedWaitState As Integer = CInt(OBJ.ToDec(DocumentWait.Text))
        Dim currentQaidAtStart As String = QaidID.Text
        Dim journalContext = CaptureFatoraJournalContext()
        Dim committed As Boolean = False
        Dim needsReview As Boolean = False
        Dim saveStatusOperation = SaveStatus.BeginOperation()
        Dim saveStatusLoading = SaveStatus.BeginLoading()
        ' The flag is set immediately before Try, so the Finally block always clears it once it
        ' has been set.
        _integratedDocumentSaving = True

        Try
            Dim fatoraIDNumber As Long = CLng(OBJ.ToDec(FatoraID.Text))
            Dim headerValues = TelvaBexModule.OBJ.CaptureInvoiceHeaderValues(Me, fatoraIDNumber, CLng(DocumentType_Sheet))
            ' These values override the captured header: the target wait state, Del 0 and
            ' FatoraBusy 1. The store defaults to TempUser_Khazena when the form has none, and
            ' DocumentDate defaults to today when it is missing or DBNull.
            headerValues("DocumentWait") = waitState
            headerValues("Del") = 0
            headerValues("FatoraBusy") = 1
            If OBJ.ToDec(TreeID_Khazena.Text) <= 0 AndAlso TempUser_Khazena > 0 Then
                headerValues("TreeID_Khazena") = TempUser_Khazena
            End If
            If Not headerValues.ContainsKey("DocumentDate") OrElse headerValues("DocumentDate") Is DBNull.Value Then
                headerValues("DocumentDate") = DateTime.Today
            End If

            ' AllocationMode uses the batch mode when the batch UI is active. Otherwise it uses
            ' the draft expense mode when expenses apply, and otherwise it loads the stored mode.
            ' PurchaseDebitAccountOverride is TreeID_2 only when Sheet_Fatora_Masrof is 1, and 0
            ' in every other case.
            Dim postingRequest As New SilaInvoicePostingRequest With {
                .FatoraID = fatoraIDNumber,
                .SheetID = CLng(DocumentType_Sheet),
                .FormType = CInt(FormType_Number),
                .ExpectedDocumentSnapshot = expectedDocumentSnapshot,
                .DocumentWait = waitState,
                .ExpectedDocumentWait = expectedWaitState,
                .BaseCurrencyID = CLng(TelvaBexModule.SysCurrID),
                .HeaderValues = headerValues,
                .Expenses = If(hasExpenses, InvoiceExpenseDraftLines, Nothing),
                .ExpectedExpenses = If(hasExpenses, InvoiceExpenseExpectedLines, Nothing),
                .AllocationMode = If(IsManufacturingBatchUiActive, ManufacturingBatchAllocationMode, If(hasExpenses, InvoiceExpenseDraftAllocationMode,
                    VelratoInvoiceExpenseService.LoadAllocationMode(TelvaBexModule.OBJ.SQLconn.ConnectionString,
                        fatoraIDNumber, CLng(DocumentType_Sheet)))),
                .AllocationInputs = If(hasExpenses AndAlso FormType_Number <> 14, GetInvoiceAllocationInputs(), Nothing),
                .CostAsLastPurchase = OBJ.ToDec(ProgDr("CostAsSarShra")) <> 0,
                .OutputItemID = CLng(OBJ.ToDec(EntajItemID.Text)),
                .OutputUnitID = CLng(OBJ.ToDec(EntajUnitID.Text)),
                .OutputUnitFactor = CDec(OBJ.ToDec(EntajUnitKmia.Text)),
                .OutputQuantity = CDec(OBJ.ToDec(EntajFatoraKmia.Text)),
                .OutputStoreID = CLng(OBJ.ToDec(EntajStoreID.Text)),
                .OutputName = EntajItemName.Text,
                .WorkOrderLoading = CDec(OBJ.ToDec(AltahmelQema.Text)),
                .SuppressJournal = Sheet_StopFatoraQaid = 1,
                .PurchaseDebitAccountOverride = If(Sheet_Fatora_Masrof = 1, CLng(OBJ.ToDec(TreeID_2.Text)), 0L)
            }
            ' _pendingLineStoreMove is sent only for form types other than 14, but it is reset to
            ' 0 for every type, even if the save later fails.
            If FormType_Number <> 14 AndAlso _pendingLineStoreMove <> 0 Then
                postingRequest.LineStoreMove = _pendingLineStoreMove
            End If
            _pendingLineStoreMove = 0

            Dim postingResult As VelratoInvoicePostingResult
            ' A batch document sends its products as ManufacturingOutputs, so the single-output
            ' fields are zeroed. A snapshot that is not ready throws, which the Catch turns into a
            ' restore and an error message.
            If IsManufacturingBatchUiActive Then
                If Not ManufacturingBatchSnapshotReady Then
                    Throw New InvalidOperationException("انتظر اكتمال قراءة منتجات التصنيع قبل الحفظ.")
                End If
                postingRequest.ManufacturingOutputs = GetManufacturingBatchOutputs()
                Dim manufacturingDisc As Object = OBJ.ToDec(CurrAlkhasmNisba.Tag)
                ' Only a discount above zero is sent; zero or a negative value becomes Nothing.
                postingRequest.ManufacturingDiscountPercent =
                    If(manufacturingDisc > 0, CType(manufacturingDisc, Decimal?), CType(Nothing, Decimal?))
                postingRequest.RevaluationPreviewToken = previewToken
                postingRequest.ReviewRecipientUserNo =
                    _manufacturingReviewRecipient
                postingRequest.OutputItemID = 0L
                postingRequest.OutputUnitID = 0L
                postingRequest.OutputUnitFactor = 0D
                postingRequest.OutputQuantity = 0D
                postingRequest.OutputStoreID = 0L
                postingRequest.OutputName = ""
            End If

            Dim targetExpectedWaitState As Integer = expectedWaitState
            ' The header carries the final allocation mode as an integer, matching the mode chosen
            ' above.
            postingRequest.HeaderValues("ExpenseAllocationMode") = CInt(postingRequest.AllocationMode)
            postingRequest.PurchaseItemValues = purchaseItemValues
            ' Immutable at this request boundary: the posting works on a snapshot
            ' of the field values, not on the caller's collection.
            postingRequest.PurchaseItemFields =
                If(purchaseItemFields Is Nothing, Nothing, PrivaFen.MainLibalary.EvnolorLibalary.SnapshotFieldValues(purchaseItemFields))
            ' The purchase discount comes from the same tag as the manufacturing discount, but it
            ' is always sent, even when it is zero.
            postingRequest.PurchaseItemDiscountPercent = CDec(OBJ.ToDec(CurrAlkhasmNisba.Tag))
            _integratedSaveStage = "native_save_owner"
            ' The connection string is read on the UI thread into a local, so the worker lambda
            ' reads no control or module state.
            Dim approvalOwnerConnectionString As String = TelvaBexModule.OBJ.SQLconn.ConnectionString
            ' The caption reflects the transition. waitState 0 shows the approving text. A pending
            ' save of a document that was approved (expected state 0) shows the un-approval text.
            ' Anything else shows the saving text.
            postingResult = RunPostingOffUiThread(Function() SilaInvoiceDocumentPostingService.Save(approvalOwnerConnectionString, postingRequest),
                                                 If(waitState = 0, "جارٍ الاعتماد…",
                                                    If(targetExpectedWaitState = 0, "جارٍ إلغاء الاعتماد…", "جارٍ الحفظ…")))
            ' From this point the post is committed, so any later exception is treated in the
            ' Catch as saved but not fully displayed.
            needsReview = postingResult.NeedsReview
            committed = True
            RememberInvoiceSaveStatusIdentity()

            ' A document needing review was saved as a draft but not approved. The form shows
            ' DocumentWait 1 and the returned QaidID, the expense commit state is not accepted,
            ' and the method returns False.
            If postingResult.NeedsReview Then
                UpdateInvoiceDocumentSnapshot(postingResult.DocumentSnapshot,
                                              TelvaBexModule.OBJ.SQLconn.ConnectionString, fatoraIDNumber, CLng(DocumentType_Sheet))
                Using BeginProgrammaticUpdate(False)
                    DocumentWait.Text = "1"
                    QaidID.Text = postingResult.QaidID.ToString(CultureInfo.InvariantCulture)
                End Using
                RefreshManufacturingEditState()
                XtraMessageBox.Show(Me, "المسودة المحفوظة لم تُعتمد. سُجّل طلب مراجعة واحد للمحاسب المختار في مركز التنبيهات. تسجيل الطلب لا يعني أنه قرأه أو اكتملت مراجعته.",
                                    "مسودة تحتاج مراجعة", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If

            _integratedSaveStage = "known_commit_publication"
            ' The expense state is accepted and the snapshot refreshed, so the next save's
            ' expected snapshot matches what was just stored.
            AcceptInvoiceExpenseCommitState()

            UpdateInvoiceDocumentSnapshot(postingResult.DocumentSnapshot,
                                          TelvaBexModule.OBJ.SQLconn.ConnectionString, fatoraIDNumber, CLng(DocumentType_Sheet))
            Using BeginProgrammaticUpdate(False)
                DocumentWait.Text = waitState.ToString(CultureInfo.InvariantCulture)
                QaidID.Text = postingResult.QaidID.ToString(CultureInfo.InvariantCulture)
                ' Totals are written with three decimals, for example 12.5 becomes "12.500". A
                ' document that became a draft also has its paid and remaining fields zeroed.
                FatoraTotal.Text = postingResult.BaseTotal.ToString("0.000")
                FatoraAlkhasm.Text = postingResult.BaseDiscount.ToString("0.000")
                FatoraAlsafy.Text = postingResult.BaseNet.ToString("0.000")

                If postingResult.BecameDraft Then
                    CurrFatoraAlmadfo.Text = "0.000"
                    CurrFatoraAlmadfoCard.Text = "0.000"
                    CurrFatoraAlbaqy.Text = "0.000"
                    FatoraAlmadfo.Text = "0.000"
                    FatoraAlmadfoCard.Text = "0.000"
                    FatoraAlbaqy.Text = "0.000"
                End If

                ' The balance is refreshed only when the journal context captured at the start is
                ' still current and the posted account and currency match it. Otherwise the label
                ' is left unchanged.
                If IsFatoraJournalContextCurrent(journalContext) AndAlso
                   postingResult.AccountID = journalContext.TreeID AndAlso
                   postingResult.AccountCurrencyID = journalContext.CurrID Then
                    TreeMelsavel.Text = InvoiceBranchBalanceText()
                End If

                ' A type-14 document without the batch UI has one output, whose line ID, total and
                ' unit price (six decimals, for example 2.5 becomes "2.500000") come back from the
                ' post.
                If FormType_Number = 14 AndAlso Not IsManufacturingBatchUiActive Then
                    EntajIDNumber.Text = postingResult.OutputLineID.ToString(CultureInfo.InvariantCulture)
                    EntajSum.Text = postingResult.OutputCurrencyTotal.ToString("0.000")
                    EntajCurrSar.Text = postingResult.OutputUnitPrice.ToString("0.000000")
                End If
            End Using
            RefreshManufacturingEditState()

            ' The waiting button shows only after a pending save, and the approval button is reset
            ' to its default text and tag.
            BtnWaithigFatoraMesg.Visible = (waitState = 1)
            If waitState = 1 Then BtnWaithigFatoraMesg.BringToFront()
            DeletedDocumentLable.Visible = False
            BtnFatoraDon.Text = "إعـتماد الفاتورة"
            BtnFatoraDon.Tag = "BtnDon"
            If Not deferBatchPresentationReads Then NotifyInvoiceExpenseSaved()
            CaptureConfirmedProductionQuantity()
            ' The form stays dirty only when the post turned the document into a draft.
            is_Dirty = postingResult.BecameDraft
            _integratedSaveStage = "completed"
            ' The grid is refilled only for a non-deferred save, and only when the movement
            ' context changed or the batch UI is active.
            If Not deferBatchPresentationReads AndAlso
               (postingResult.MovementContextChanged OrElse IsManufacturingBatchUiActive) Then FillGrid("", -1, False, FatoraGridRefreshMode.Full)
            Return True
        Catch ex As Exception
            ' The post is already stored, so this path does not restore the controls. The form is
            ' marked clean unless review is needed, the user is told to reload, and the method
            ' returns True only when no review is pending.
            If committed Then
                If Not needsReview Then is_Dirty = False
                FrmVelratoErrorDetails.ShowFailureWithSeverity(If(needsReview,
                                                               "المسودة لم تُعتمد. سُجل طلب المراجعة؛ أعد القراءة لتحديث العرض.",
                                                               "تم حفظ المستند. أعد تحميله لتحديث العرض."),
                                                            ex, "FrmFatora.CommitInvoiceDocumentAtomic", Me,
                                                            If(needsReview,
                                                               "المسودة لم تُعتمد. سُجل طلب المراجعة؛ أعد القراءة لتحديث العرض.",
                                                               "تم حفظ المستند. أعد تحميله لتحديث العرض.") & vbCrLf & ex.Message,
                                                            MessageBoxIcon.Warning, "")
                Return Not needsReview
            End If

            ' An unknown review commit is reported as such and leaves the controls unchanged,
            ' since the stored state is not known.
            If TypeOf ex Is SilaManufacturingReviewCommitUnknownException Then
                SaveStatus.ReportSaveUnknown(saveStatusOperation)
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                                                            ex, "FrmFatora.CommitInvoiceDocumentAtomic", Me, ex.Message,
                                                            MessageBoxIcon.Warning, "")
                Return False
            End If

            ' A failure before the commit restores the wait state and QaidID captured at the
            ' start. Only the four listed exception types pass their base message to
            ' CustomerMessage; every other type passes Nothing along with the generic text.
            Using BeginProgrammaticUpdate(False)
                DocumentWait.Text = expectedWaitState.ToString(CultureInfo.InvariantCulture)
                QaidID.Text = currentQaidAtStart
            End Using
            Dim failure As Exception = ex.GetBaseException()
            FrmVelratoErrorDetails.ShowFailureWithSeverity(VelratoFailureDiagnostics.CustomerMessage(
                If(TypeOf failure Is InvalidOperationException OrElse
                   TypeOf failure Is ArgumentException OrElse
                   TypeOf failure Is UnauthorizedAccessException OrElse
                   TypeOf failure Is DBConcurrencyException,
                   failure.Message, Nothing), "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة."),
                ex, "FrmFatora.CommitInvoiceDocumentAtomic", Me, ex.Message,
                MessageBoxIcon.Error, "")
            Return False
        Finally
            ' The flag and busy loading state are always released. The saved status and the
            ' valuation hint appear only for committed saves, and the hint is shown only when no
            ' review is needed.
            _integratedDocumentSaving = False
            saveStatusLoading.Dispose()
            If committed Then SaveStatus.ReportSaved(saveStatusOperation, If(needsReview, "تم حفظ المسودة للمراجعة", If(waitState = 1, "تم حفظ التعليق", "تم اعتماد الفاتورة")))
            If committed AndAlso Not needsReview Then ShowManufacturingValuationHint()
            SaveStatus.RefreshStatus()
        End Try
    End Function


    ''' <summary>
    ''' Shows SilaBusyIndicator with the caption for as long as the work runs, and returns the
    ''' work's result or rethrows its exception.
    ''' </summary>
    Private Function RunPostingOffUiThread(Of T)(ByVal work As Func(Of T),
                                                Optional ByVal caption As String = "جارٍ الحفظ…") As T
        Using SilaBusyIndicator.Begin(Me, caption, 400)
            Return RunPostingOffUiThreadCore(work)
        End Using
    End Function

    ''' <summary>
    ''' The caller's culture and UI culture are copied onto the worker, so any formatting or parsing
    ''' inside the work matches the UI thread. The UI thread polls the task every 15 ms and
    ''' processes messages while it waits.
    ''' </summary>
    Private Function RunPostingOffUiThreadCore(Of T)(ByVal work As Func(Of T)) As T
        Dim callerCulture = Thread.CurrentThread.CurrentCulture
        Dim callerUICulture = Thread.CurrentThread.CurrentUICulture
        Dim relay As New ValuationProgressRelay(Me, Nothing)
        Dim boundedWork As Func(Of T) = Function()
                                            Thread.CurrentThread.CurrentCulture = callerCulture
                                            Thread.CurrentThread.CurrentUICulture = callerUICulture
                                            Return work()
                                        End Function
        Dim workTask = Task.Run(boundedWork)
        Try
            Using New InvoiceInputBlock(Me)
                ' Application.DoEvents keeps the form responsive, relay.Pump forwards progress,
                ' and the InvoiceInputBlock scope stays open until the task finishes.
                While Not DirectCast(workTask, IAsyncResult).AsyncWaitHandle.WaitOne(15)
                    Application.DoEvents()
                    relay.Pump()
                End While
            End Using
        Finally
            relay.Dispose()
        End Try
        ' GetAwaiter().GetResult rethrows the work's own exception rather than an
        ' AggregateException, so the caller's Catch sees the posting failure directly.
        Return workTask.GetAwaiter().GetResult()
    End Function

    ''' <summary>
    ''' Fills in the missing estimated unit prices of relative-value outputs
    ''' and saves the draft when any price was found.
    ''' </summary>
    Private Sub SeedTemplateEstimatedPrices()
        Try
            Dim cs As String = TelvaBexModule.OBJ.SQLconn.ConnectionString
            Dim doc = GetManufacturingBatchOutputs()
            Dim dirty As Boolean = False
            For Each output In doc
                ' Only outputs with no price at all are looked up here; a negative price is left
                ' for the equal seeding in the caller.
                If output.UseRelativeValueAllocation AndAlso
                   Not output.EstimatedUnitPrice.HasValue Then
                    Dim est = SilaManufacturingBatchService.ReadEstimatedUnitPrice(cs, output.ItemID, output.UnitID)
                    If est.HasValue Then
                        output.EstimatedUnitPrice = est
                        dirty = True
                    End If
                End If
            Next
            ' When no stored estimate was found, nothing is saved.
            If Not dirty Then Exit Sub
            Dim person As Long = CLng(OBJ.ToDec(FatoraID.Text))
            Dim sheet As Long = CLng(DocumentType_Sheet)
            Dim ok = SilaManufacturingBatchService.SaveDraft(cs, person, sheet, doc,
                                                             ManufacturingBatchAllocationMode,
                                                             ManufacturingBatchAnchorMovementID,
                                                             ManufacturingBatchSnapshot)
            ApplyManufacturingBatchDocument(ok, cs, person, sheet, Nothing, Nothing)
        Catch ex As Exception
            ' Failures here are only logged, so the caller continues to the equal-price seeding.
            VelratoFailureDiagnostics.Capture(ex, "FrmFatora.SeedTemplateEstimatedPrices", "", Nothing)
        End Try
    End Sub

End Class
