' Re-saves a manufacturing note that is already approved, so that it is re-approved and its cost
' journal is updated. ExecuteApprovedManufacturingEditAsync checks eligibility, confirms with the
' user, previews the inventory revaluation, builds a posting request from the form's header values
' and saves it. Both the preview and the save run on the thread pool; the method then refreshes
' the totals and reloads the batch. TryCommitApprovedManufacturingExpenseEditsAsync drives that
' path for pending expense edits while input is blocked and _manufacturingBatchUiMutating is set.
' Every refusal or failure shows a message and returns Nothing instead of throwing.
Imports System.Data.SqlClient
Imports System.Globalization
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Partial Public Class FrmFatora
    Inherits XtraForm

    ''' <summary>
    ''' Returns Nothing whenever the edit is not saved. After a successful save it returns the
    ''' reloaded document, or a minimal one if the reload fails. When given, operation receives the
    ''' revaluation token and runs inside the posting.
    ''' </summary>
    Private Async Function ExecuteApprovedManufacturingEditAsync( _
        version As Integer, _
        connection As String, _
        invoice As Long, _
        sheet As Long, _
        operation As Func(Of String, VelratoManufacturingBatchDocument), _
        currentOutputs As List(Of SilaManufacturingBatchOutput), _
        inherentChange As Boolean) As Task(Of VelratoManufacturingBatchDocument)

        Dim operationConnection As String = connection
        Dim operationInvoice As Long = invoice
        Dim operationSheet As Long = sheet
        ' The version check rejects the call if the form has moved on to another read of the batch
        ' since the caller captured it.
        If Not ManufacturingApprovedEditEligible() OrElse
           Not ManufacturingBatchContextCurrent(version, operationConnection, operationInvoice, operationSheet) Then Return Nothing

        If currentOutputs Is Nothing Then currentOutputs = GetManufacturingBatchOutputs()
        ' inherentChange lets a caller skip the no-changes test when its own operation is the
        ' change. Otherwise an unchanged note is refused, because saving it would not re-approve
        ' it.
        If Not inherentChange AndAlso Not ManufacturingApprovedEditHasChanges(currentOutputs) Then
            XtraMessageBox.Show(Me, "لم تُجرَ أي تغييرات على المذكرة؛ حفظ المذكرة المعتمدة بلا تغييرات لا يعيد اعتمادها.",
                                "تعديل مذكرة معتمدة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return Nothing
        End If

        If XtraMessageBox.Show(Me, "المذكرة معتمدة؛ سيُعاد اعتمادها بعد الحفظ ويُحدَّث قيد التكلفة. متابعة؟",
                               "تعديل مذكرة معتمدة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
            Return Nothing
        End If

        Dim cpr As VelratoInventoryValuationPreview = Nothing
        ' A nonzero CostAsSarShra setting gives True, which is passed to the preview and to the
        ' request.
        Dim costAsLastPurchase As Object = OBJ.ToDec(ProgDr("CostAsSarShra"), Nothing) <> 0
        Try
            cpr = Await Task.Run(Function() _
                SilaInventoryValuationReplayService.Preview(
                    operationConnection,
                    operationInvoice,
                    operationSheet,
                    True,
                    CBool(costAsLastPurchase)))
        Catch ex As Exception
            XtraMessageBox.Show(Me, ex.GetBaseException().Message, "لم تكتمل العملية على مذكرة التصنيع",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return Nothing
        End Try
        ' Each blocker appears on its own line of the warning.
        If Not cpr.CanApply Then
            XtraMessageBox.Show(Me, String.Join(Environment.NewLine, cpr.Blockers), "لم تكتمل العملية على مذكرة التصنيع",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return Nothing
        End If
        Dim snap As String = cpr.Snapshot
        ' With, for example, 3 locked later documents, the user is asked to confirm. Only after a
        ' Yes does the token get the "|VelratoLockedJournalRewrite" suffix.
        If cpr.LockedLaterDocumentCount > 0 AndAlso
           XtraMessageBox.Show(Me,
               "سيُحدَّث قيد التكلفة في " & cpr.LockedLaterDocumentCount.ToString(CultureInfo.InvariantCulture) &
               " مستند مقفل. متابعة؟", "قيود مقفلة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return Nothing
        If cpr.LockedLaterDocumentCount > 0 Then snap &= "|VelratoLockedJournalRewrite"
        ' The hint is stored now and is shown only after a successful save.
        Me._manufacturingValuationHint = ManufacturingValuationHint(cpr, False)
        ' Expenses are included only when the expense UI applies and there are pending edits or a
        ' ready snapshot. Their inputs are validated first.
        Dim saveExpenses = InvoiceExpenseUiApplies() AndAlso (HasPendingInvoiceExpenseEdits OrElse InvoiceExpenseSnapshotReady)
        If saveExpenses AndAlso Not ValidateInvoiceExpenseInputs(False) Then Return Nothing

        ' The captured header is forced to not waiting, not deleted and busy. A missing or DBNull
        ' DocumentDate becomes today.
        Dim fatoraDataValues = OBJ.CaptureInvoiceHeaderValues(Me, operationInvoice, CLng(DocumentType_Sheet))
        fatoraDataValues("DocumentWait") = 0
        fatoraDataValues("Del") = 0
        fatoraDataValues("FatoraBusy") = 1
        If Not fatoraDataValues.ContainsKey("DocumentDate") OrElse
           fatoraDataValues("DocumentDate") Is DBNull.Value Then
            fatoraDataValues("DocumentDate") = Date.Today
        End If
        Dim disc As Object = OBJ.ToDec(CurrAlkhasmNisba.Tag, Nothing)

        ' ExpectedDocumentSnapshot and ExpectedExpenses carry what the form last read. A discount
        ' of zero or below is sent as Nothing, not as 0.
        Dim request As New SilaInvoicePostingRequest With {
            .FatoraID = operationInvoice,
            .SheetID = operationSheet,
            .FormType = 14,
            .ExpectedDocumentSnapshot = ManufacturingBatchSnapshot,
            .DocumentWait = 0,
            .ExpectedDocumentWait = 0,
            .BaseCurrencyID = CLng(SysCurrID),
            .HeaderValues = fatoraDataValues,
            .Expenses = If(saveExpenses, InvoiceExpenseDraftLines, Nothing),
            .ExpectedExpenses = If(saveExpenses, InvoiceExpenseExpectedLines, Nothing),
            .AllocationMode = ManufacturingBatchAllocationMode,
            .CostAsLastPurchase = (OBJ.ToDec(ProgDr("CostAsSarShra"), Nothing) <> 0),
            .WorkOrderLoading = CDec(OBJ.ToDec(AltahmelQema.Text, Nothing)),
            .ManufacturingOutputs = currentOutputs.Select(Function(o) o.Copy()).ToList(),
            .ManufacturingDiscountPercent = If(disc > 0, CType(disc, Decimal?), Nothing),
            .RevaluationPreviewToken = snap
        }
        ' The service expects a connection-and-transaction callback, so the token-only operation
        ' is wrapped and cn and tx are ignored.
        Dim postingOperation As Func(Of SqlConnection, SqlTransaction, String, VelratoManufacturingBatchDocument) = Nothing
        If operation IsNot Nothing Then
            postingOperation = Function(cn, tx, token) operation(token)
        End If
        Dim saveResult As VelratoInvoicePostingResult
        Try
            saveResult = Await Task.Run(Function()
                                            If postingOperation Is Nothing Then
                                                Return SilaInvoiceDocumentPostingService.SaveApprovedManufacturingEdit(operationConnection, request, Nothing)
                                            End If
                                            Return SilaInvoiceDocumentPostingService.SaveApprovedManufacturingEdit(operationConnection, request, postingOperation)
                                        End Function)
        Catch ex As Exception
            XtraMessageBox.Show(Me, ex.GetBaseException().Message, "لم تكتمل العملية على مذكرة التصنيع",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return Nothing
        End Try

        ' Totals come from the save result, formatted to three decimals; for example, 1234.5
        ' becomes "1234.500".
        Using Me.BeginProgrammaticUpdate(False)
            Me.DocumentWait.Text = "0" : Me.QaidID.Text = saveResult.QaidID.ToString(CultureInfo.InvariantCulture)
            Me.FatoraTotal.Text = saveResult.BaseTotal.ToString("0.000")
            Me.FatoraAlkhasm.Text = saveResult.BaseDiscount.ToString("0.000")
            Me.FatoraAlsafy.Text = saveResult.BaseNet.ToString("0.000")
        End Using
        ' Once the save has succeeded, the expense state is accepted, the form is marked clean and
        ' the stored hint is shown.
        AcceptInvoiceExpenseCommitState()
        RefreshManufacturingEditState()
        Me.BtnWaithigFatoraMesg.Visible = False : Me.is_Dirty = False
        ShowManufacturingValuationHint()
        Try
            ' The save has already been committed at this point. A failed reload therefore returns
            ' a stub document with DocumentWait 0 rather than Nothing, and the status line asks
            ' the user to reopen the note.
            Return Await Task.Run(Function() _
                SilaManufacturingBatchService.Load(operationConnection, operationInvoice, operationSheet))
        Catch ex As Exception
            Me._manufacturingProductsUi.SetStatus(
                "تم الحفظ وإعادة الاعتماد وتعذر تحديث العرض: " & ex.GetBaseException().Message & " — أعد فتح المذكرة.",
                True, False)
            Return New VelratoManufacturingBatchDocument With {
                .FatoraID = operationInvoice, .DocumentType = operationSheet, .DocumentWait = 0}
        End Try
    End Function

    ''' <summary>
    ''' False means there is nothing for this path to do. True means it was handled, including
    ''' deferral while item entry is pending or the quantity is not ready, a cancellation or a
    ''' failure.
    ''' </summary>
    Friend Async Function TryCommitApprovedManufacturingExpenseEditsAsync() As Task(Of Boolean)
        If Not ManufacturingApprovedEditEligible() OrElse
           Not ManufacturingBatchCanInteract() OrElse
           Not HasPendingInvoiceExpenseEdits Then Return False
        If HasPendingItemEntry() OrElse Not ManufacturingBatchQuantityReady() Then Return True
        Dim connection = OBJ.SQLconn.ConnectionString
        Dim invoice = CLng(OBJ.ToDec(FatoraID.Text, Nothing))
        Dim sheet = CLng(DocumentType_Sheet)
        ' The version, connection, invoice and sheet are captured before any await, so that the
        ' context can be compared again afterwards.
        Dim version = _manufacturingBatchReadVersion
        Dim input = New InvoiceInputBlock(Me)
        Try
            ' The mutating flag is set before the UI state is applied. The Finally block clears
            ' it, releases the input block and reapplies the state on every exit.
            _manufacturingBatchUiMutating = True
            ApplyManufacturingBatchUiState(False)
            Dim document = Await ExecuteApprovedManufacturingEditAsync(version, connection, invoice, sheet, Nothing, Nothing, inherentChange:=False)
            ' The form may have switched documents during the awaits, so the result is applied
            ' only if the same context is still current.
            If document Is Nothing OrElse Not ManufacturingBatchContextCurrent(version, connection, invoice, sheet) Then Return True
            ApplyManufacturingBatchDocument(document, connection, invoice, sheet, Nothing, Nothing)
            SetUserHistory(sheet, invoice, "تعديل مذكرة تصنيع معتمدة", "حفظ تعديلات المصاريف وإعادة الاعتماد في معاملة واحدة")
            ' A full grid refresh brings in the re-approved note.
            FillGrid("", -1, False, FatoraGridRefreshMode.Full)
        Finally
            _manufacturingBatchUiMutating = False
            input.Dispose()
            ApplyManufacturingBatchUiState(False)
        End Try
        Return True
    End Function
End Class
