' Drives the order workflow from the invoice form: it creates an invoice from an order, opens the
' work order linked to the current document, and gates approval of a document that is the target
' of an order link. Each path captures the connection string and form values on the UI thread and
' runs the database work inside Task.Run. Dialogs are shown only after the awaited task returns.
' Invoice creation reads the source order, may ask for a billing basis, finds eligible target
' books, then creates or fetches the bill, and it can open pricing and retry once. Approval
' returns Proceed, Hold or Cancel, and leaves any accepted variance reason in
' _orderWfVarianceReason for the caller.
Imports DevExpress.XtraEditors
Imports ZaldaTor

Partial Public Class FrmFatora
    Inherits XtraForm

    ''' <summary>ينشئ فاتورة من الأمر داخل دورة الأوامر في الدفتر الهدف ثم يفتحها. يعيد True إن أُنشئت الفاتورة،
    ''' ويعيد False لو أُلغي الاختيار أو تعذّر الإنشاء.</summary>
    Friend Shared Async Function OrderWfCreateInvoiceAsync(owner As IWin32Window, sheetId As Long, fatoraId As Long,
                                                           Optional retryAfterPricing As Boolean = True) As Task(Of Boolean)
        ' Both ids must be positive; zero or negative values return False before any database
        ' access or message.
        Dim sourceType As Long = sheetId
        Dim sourceFatoraId As Long = fatoraId
        If sourceType <= 0 OrElse sourceFatoraId <= 0 Then Return False

        ' The current user's id, converted through OBJ.ToDec, is passed to target-book discovery
        ' and to creation.
        Dim ownerId As Long = CLng(OBJ.ToDec(User, Nothing))
        ' Captured here so the background lambdas receive only a string and never touch
        ' OBJ.SQLconn themselves.
        Dim connString = OBJ.SQLconn.ConnectionString
        Dim branchScopeCondition = VelratoBranchScope.BookCondition("BranchID")
        ' This default is always overwritten by the read below; if the read throws, the method
        ' returns before using it.
        Dim currentBillingPolicy = VelratoOrderBillingPolicy.FromFulfilled
        Dim sourceDocType As Integer
        Dim currentLinkStopStockAccounting As Boolean
        Dim targetDocType As Integer
        Dim usesStopStock As Boolean

        Try
            ' The lambda writes into the outer locals, and the Await guarantees they are set
            ' before the type check on the next statements.
            Await Task.Run(Sub()
                               Dim source = VelratoOrderDocumentFactory.ReadSourceOrder(connString, sourceType, sourceFatoraId)
                               sourceDocType = source.SourceDocType
                               currentBillingPolicy = source.BillingPolicy
                               currentLinkStopStockAccounting = source.LinkStopStockAccounting
                           End Sub)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر قراءة دفتر الأمر؛ لم يُحفظ شيء.", ex,
                "FrmFatora.OrderWfCreateInvoice", TryCast(owner, Control), "", "")
            Return False
        End Try
        ' A source whose document type is not an order type exits with False and shows no message.
        If Not VelratoOrderWorkflowChain.IsOrderType(sourceDocType) Then Return False

        ' The basis stays Auto unless the order's policy is Both, and only then is the picker
        ' shown. Any response other than Btn1 or Btn2, including closing the dialog, cancels the
        ' whole operation.
        Dim basis = SilaOrderBillBasis.Auto
        If currentBillingPolicy = VelratoOrderBillingPolicy.Both Then
            Using picker As New FrmMessageList()
                picker.Text = "إنشاء فاتورة"
                picker.lbl_text.Text = "على أي أساس تُنشأ الفاتورة؟"
                picker.Btn1.Text = "فوترة المستلَم"
                picker.Btn2.Text = "فوترة المطلوب"
                picker.Btn3.Text = "إلغاء"
                picker.ShowDialog(owner)
                If picker.ResponseButton = "Btn1" Then
                    basis = SilaOrderBillBasis.Received
                ElseIf picker.ResponseButton = "Btn2" Then
                    basis = SilaOrderBillBasis.Ordered
                Else
                    Return False
                End If
            End Using
        End If

        targetDocType = VelratoOrderDocumentFactory.TargetBookType(sourceDocType, SilaDocumentLinkKind.Bill)
        ' This flag depends on the basis, the policy and the link setting. It decides how sources
        ' are read, which books qualify as targets, and which wording the no-book message uses.
        usesStopStock = VelratoOrderDocumentFactory.BillBookNeedsStopStock(basis, currentBillingPolicy,
                                                                        currentLinkStopStockAccounting)

        Try
            Cursor.Current = Cursors.WaitCursor
            ' Assigned inside the lambda and read after the Await. A Nothing result skips the Book
            ' check and continues to target discovery.
            Dim sources As SilaOrderBillSources = Nothing
            Dim targets = Await Task.Run(Function()
                                             sources = VelratoOrderDocumentFactory.ReadSourcesForBill(connString, sourceType, sourceFatoraId,
                                                                                                   sourceDocType, usesStopStock)
                                             Return VelratoOrderDocumentFactory.DiscoverTargetBooks(connString, targetDocType, ownerId, usesStopStock, branchScopeCondition)
                                         End Function)
            Cursor.Current = Cursors.Default
            ' A sources object without a Book means the order cannot be billed, and its Problem
            ' text is shown as the reason.
            If sources IsNot Nothing AndAlso sources.Book Is Nothing Then
                XtraMessageBox.Show(owner, sources.Problem,
                                    "دورة الأوامر", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If
            If targets.Count = 0 Then
                Dim gate = If(usesStopStock, " ومفعّل فيه «إيـقـاف التأثير المخزني للفاتورة» (أذون المخزن تحرك المخزون)",
                                             " ولا يوقف حركة المخزون (فوترة المطلوب)")
                XtraMessageBox.Show(owner, "لا يوجد دفتر «" & OrderWfTypeName(targetDocType) & "» داخل دورة الأوامر" & gate & "." &
                    Environment.NewLine & "فعّل «داخل دورة الأوامر» على الدفتر المناسب من شاشة «الدفـاتر المالية».",
                    "دورة الأوامر", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If
            ' A single eligible book is used directly. With two or more, the user picks one, and a
            ' Nothing pick cancels.
            Dim target = targets(0)
            If targets.Count > 1 Then
                target = PickOrderWfBook(owner, targets)
                If target Is Nothing Then Return False
            End If

            Cursor.Current = Cursors.WaitCursor
            Dim request = New VelratoOrderCreateRequest With {
                .SourceDocType = sourceType,
                .SourceFatoraID = sourceFatoraId,
                .Kind = SilaDocumentLinkKind.Bill,
                .Basis = basis,
                .TargetSheetID = target.SheetID
            }
            ' Only a result with Created set opens the new document. Every other result shows its
            ' Message and returns False.
            Dim result = Await Task.Run(Function() VelratoOrderDocumentFactory.CreateOrFetch(connString, sourceType, sourceFatoraId, request, ownerId, branchScopeCondition))
            Cursor.Current = Cursors.Default
            If result.Created Then
                OpenOrderWorkflowDocument(owner, target.BookType, target.SheetName,
                                          result.TargetSheetID, result.TargetFatoraID)
                Return True
            End If

            ' Retries at most once. The recursive call passes False, so if that second attempt
            ' still needs pricing, it shows the warning below instead of reopening pricing. For
            ' example, the first call opens pricing, the user saves, and the retry then creates
            ' the invoice.
            If result.NeedsPricing AndAlso retryAfterPricing Then
                Dim pricingKey = SilaOrderWorkflowHost.PermissionKey(17, "price")
                ' An empty permission key or a missing permission falls through to the warning
                ' that names who may price.
                If pricingKey <> String.Empty AndAlso SilaOrderWorkflowHost.CanExecute(pricingKey) Then
                    Using pricing As New FrmOrderPricing(sourceType, sourceFatoraId)
                        VelratoFormPlacement.CenterOnOwner(pricing, TryCast(owner, Form), False)
                        ' The retry runs only when the dialog returns OK and Priced is set.
                        ' Otherwise the method returns False silently.
                        If pricing.ShowDialog(owner) = DialogResult.OK AndAlso pricing.Priced Then
                            Return Await OrderWfCreateInvoiceAsync(owner, sourceType, sourceFatoraId, False)
                        End If
                        Return False
                    End Using
                End If
                XtraMessageBox.Show(owner, result.Message & Environment.NewLine &
                    "يلزم من يملك صلاحية «تسعير أمر البيع».",
                    "دورة الأوامر", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

            XtraMessageBox.Show(owner, result.Message, "دورة الأوامر", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        Catch ex As Exception
            ' The exception may skip the resets after each Await, so the cursor is restored here
            ' before the error dialog.
            Cursor.Current = Cursors.Default
            FrmVelratoErrorDetails.ShowFailure("تعذر إنشاء الفاتورة من الأمر؛ لم يُحفظ شيء.", ex,
                "FrmFatora.OrderWfCreateInvoice", TryCast(owner, Control), "", "")
            Return False
        End Try
    End Function

    Private Async Sub BtnOrderWfWorkOrder_Click(sender As Object, e As EventArgs) Handles BtnOrderWfWorkOrder.Click
        ' Does nothing unless a snapshot exists, it is active, and a positive document id is
        ' loaded.
        If _orderWfSnapshot Is Nothing OrElse Not _orderWfSnapshot.Active OrElse OrderWfDocument <= 0 Then Exit Sub
        Dim connString = OBJ.SQLconn.ConnectionString
        Dim sheetName = OrderWfSheet
        Dim docId = OrderWfDocument
        Dim actor = OrderWfActor
        Dim workOrderId As Long
        Try
            ' The Finally clears the wait cursor on success, on failure and on the early Exit Sub.
            UseWaitCursor = True
            workOrderId = Await Task.Run(Function() SilaOrderWorkflowLinkService.GetWorkOrderIdForDoc(connString, sheetName, docId, actor))
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر فتح أمر العمل المرتبط بهذا الأمر.", ex,
                "FrmFatora.BtnOrderWfWorkOrder", Me, "", "")
            Exit Sub
        Finally
            UseWaitCursor = False
        End Try

        ' An id of zero or below means no work order is linked and none can be created, so only an
        ' information message is shown.
        If workOrderId <= 0 Then
            XtraMessageBox.Show(Me, "لا يوجد أمر عمل مرتبط بهذا الأمر ولا أصناف إنتاج يُنشأ لها أمر.",
                                "دورة الأوامر", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim frm = New FrmGarmetraAmal() With {.SelectedGarmetraAmal = workOrderId}
        VelratoFormPlacement.CenterOnOwner(frm, Me, False)
        frm.ShowDialog(Me)
        frm.Dispose()
        ' Queued after the dialog closes so the workflow strip reflects whatever the work order
        ' form changed.
        QueueOrderWorkflowRefresh()
    End Sub

    Private Async Function OrderWorkflowBeforeApproveAsync() As Task(Of OrderWfApproveGate)
        ' Cleared on every call so a reason from an earlier approval is never carried into this
        ' one.
        _orderWfVarianceReason = ""
        ' الفرق خارج التفاوت لا يُلغي الاعتماد بصمت: يُعرض للمعتمد ليقبله بسبب، أو يُعلَّق المستند، أو يُلغى الاعتماد.
        If Not OrderWfActive() OrElse OrderWfDocument <= 0 OrElse
           _orderWfSnapshot.Role <> VelratoOrderStripRole.Target Then Return OrderWfApproveGate.Proceed
        ' Reached only when the workflow is active, the document id is positive and the snapshot's
        ' role is Target. Every other case returns Proceed without checking anything.
        Dim connString = OBJ.SQLconn.ConnectionString
        Dim sheetName = OrderWfSheet
        Dim documentId = OrderWfDocument
        Dim actor = OrderWfActor
        ' Book type 2 is treated as purchase, and only then are the on-screen lines collected.
        ' Otherwise Nothing is passed to the evaluation.
        Dim isPurchase = OrderWfBookType = 2
        Dim screenLines = If(isPurchase, OrderWfScreenLines(), Nothing)
        Dim link As SilaDocumentLinkInfo = Nothing
        Dim evaluation As VelratoPurchaseMatchResult = Nothing
        Dim planCanRaiseReceived As Boolean
        Dim hasExceed As Boolean
        Try
            ' Any exception from Enforce, the link read or the evaluation reaches the Catch and
            ' cancels approval.
            Await Task.Run(Sub()
                               SilaOrderWorkflowApprovalGate.Enforce(connString, sheetName, documentId, actor)
                               link = SilaDocumentLink.ReadLinkInfo(sheetName, documentId)
                               Dim documentCanAccept = SilaOrderWorkflowHost.CanExecute(
                                   SilaOrderWorkflowHost.PermissionKey(2, "varianceaccept"))
                               evaluation = VelratoPurchaseMatchService.EvaluateOnApprove(
                                   link, isPurchase, documentCanAccept, screenLines)
                               If evaluation IsNot Nothing Then
                                   planCanRaiseReceived = evaluation.PlanCanRaiseReceived
                                   hasExceed = evaluation.HasExceed
                               End If
                           End Sub)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر مطابقة المستند مع أمره؛ لم يُعتمد.", ex,
                "FrmFatora.OrderWorkflowBeforeApprove", Me, "", "")
            Return OrderWfApproveGate.Cancel
        End Try

        ' A Refused link cancels approval and shows the link's message, with a refresh queued so
        ' the strip updates.
        If link IsNot Nothing AndAlso link.Outcome = SilaDocumentLinkOutcome.Refused Then
            XtraMessageBox.Show(Me, "لم يُعتمد المستند:" & Environment.NewLine & link.Message,
                                "دورة الأوامر", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            QueueOrderWorkflowRefresh()
            Return OrderWfApproveGate.Cancel
        End If

        ' When there is no evaluation, or it needs no acceptance, approval proceeds without the
        ' variance dialog.
        If evaluation Is Nothing OrElse Not evaluation.NeedsAcceptance Then Return OrderWfApproveGate.Proceed

        Dim canAcceptVariance = SilaOrderWorkflowHost.CanExecute(
            SilaOrderWorkflowHost.PermissionKey(2, "varianceaccept"))
        ' A user with the accept permission gets Accept mode. Without it, an exceeded tolerance
        ' gives Override and any other variance gives Hold.
        Dim acceptMode = If(canAcceptVariance, FrmPurchaseVarianceAccept.Mode.Accept,
                            If(hasExceed, FrmPurchaseVarianceAccept.Mode.Override,
                               FrmPurchaseVarianceAccept.Mode.Hold))
        Using acceptForm = New FrmPurchaseVarianceAccept(
                VelratoPurchaseMatchService.VarianceLines(evaluation), evaluation.TolerancePercent, acceptMode,
                planCanRaiseReceived)
            VelratoFormPlacement.CenterOnOwner(acceptForm, Me, False)
            ' Closing the variance dialog without OK cancels approval and queues a refresh.
            If acceptForm.ShowDialog(Me) <> DialogResult.OK Then
                QueueOrderWorkflowRefresh()
                Return OrderWfApproveGate.Cancel
            End If
            ' Decide combines the evaluation, the typed reason and the permission. Only Accept
            ' keeps the reason and proceeds.
            Select Case VelratoPurchaseMatchService.Decide(evaluation, acceptForm.Reason, canAcceptVariance)
                Case VelratoPurchaseVarianceDecision.Accept
                    _orderWfVarianceReason = acceptForm.Reason
                    Return OrderWfApproveGate.Proceed
                Case VelratoPurchaseVarianceDecision.Deny
                    ' A denial without an exceed cancels. With an exceed, the reason is kept and
                    ' the document is held rather than approved.
                    If Not hasExceed Then Return OrderWfApproveGate.Cancel
                    _orderWfVarianceReason = acceptForm.Reason
                    Return OrderWfApproveGate.Hold
                ' Any other decision cancels approval.
                Case Else
                    Return OrderWfApproveGate.Cancel
            End Select
        End Using
    End Function

End Class
