' Two handlers on the invoice form. The first applies a new production quantity typed into the
' header of a manufacturing document. It checks and rounds the input and skips any unchanged
' value. After the user confirms, it runs a database workflow on a background thread that replaces
' the raw materials, then updates the header, records the confirmed quantity and item, and reloads
' the document. The second opens a receipt or payment voucher dialog linked to the approved
' document, filled with its amount, note and currency, then reloads the document while keeping its
' approval label state. The flag _productionQuantityApplying blocks a second run while one is in
' progress, and _confirmedProductionQuantity is the baseline for change checks and rollback.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid

Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraPrinting.Caching
Imports DevExpress.DataAccess.Sql
Imports DevExpress.XtraEditors.Controls
Imports System.Threading.Tasks
Imports DevExpress.Utils
Imports DevExpress.XtraTreeList
Partial Public Class FrmFatora
    Private Async Function ApplyProductionQuantityOnEnterAsync() As Task
        ' Returns without effect when the batch UI is active, a run is already in progress, events
        ' are suppressed, the form type is not 14, or the draft cannot be edited.
        If IsManufacturingBatchUiActive OrElse _productionQuantityApplying OrElse SkipEvent OrElse FormType_Number <> 14 OrElse Not ManufacturingDraftEditable() Then
            Return
        End If

        Dim correctedExpression As String = Nothing
        Dim NewProductionQuantity As Decimal
        ' TryCalculate accepts a plain number or an expression. A parse failure or a value of zero
        ' or less is rejected, and the header field is selected again for retry.
        If Not SilaDecimalExpression.TryCalculate(EntajFatoraKmia.Text, NewProductionQuantity, correctedExpression) OrElse NewProductionQuantity <= 0 Then
            XtraMessageBox.Show("كمية الإنتاج يجب أن تكون رقمًا أو معادلة صحيحة أكبر من صفر.", "كمية الإنتاج", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            SelectHeaderQuantityForRetry()
            Return
        End If

        ' Rounds to three decimals away from zero: 2.0005 becomes 2.001, while 0.0004 becomes 0
        ' and is caught by the next check.
        NewProductionQuantity = Math.Round(NewProductionQuantity, 3, MidpointRounding.AwayFromZero)
        If NewProductionQuantity <= 0 Then
            XtraMessageBox.Show("كمية الإنتاج أقل من الدقة المسموحة؛ أدخل كمية لا تقل عن 0.001.", "كمية الإنتاج")
            SelectHeaderQuantityForRetry()
            Return
        End If

        ' An unchanged quantity only reformats the header fields, with EntajKmia derived as
        ' quantity times unit rate (5 × 12 gives 60.000). Nothing is written to the database.
        If NewProductionQuantity = _confirmedProductionQuantity Then
            Using BeginProgrammaticUpdate(False)
                EntajFatoraKmia.Text = NewProductionQuantity.ToString("0.000")
                EntajKmia.Text = (NewProductionQuantity * CDec(OBJ.ToDec(EntajUnitKmia.Text))).ToString("0.000")
            End Using
            _productionQuantityPending = False
            ItemBarcode.Focus()
            Return
        End If

        ' The workflow works on stored rows, so the document must already be saved and have a
        ' product chosen.
        If OBJ.ToDec(FatoraID.Text) <= 0 OrElse OBJ.ToDec(EntajItemID.Text) <= 0 Then
            XtraMessageBox.Show("اختر المنتج واحفظ مسودة المذكرة أولاً.", "كمية الإنتاج")
            SelectHeaderQuantityForRetry()
            Return
        End If
        ' Pending totals must be settled first. A False result stops here, leaving the header as
        ' typed.
        If Not EnsurePendingFatoraTotalsBeforeSave() Then Return

        ' For integrated expense documents, an empty snapshot means the document has not finished
        ' loading, so the change is refused and the typed text is left in place.
        Dim InvoiceSnapshot As String = GetInvoiceDocumentSnapshot(OBJ.SQLconn.ConnectionString, CLng(OBJ.ToDec(FatoraID.Text)), CLng(DocumentType_Sheet))
        If IsIntegratedExpenseDocument AndAlso String.IsNullOrWhiteSpace(InvoiceSnapshot) Then
            XtraMessageBox.Show("انتظر اكتمال قراءة المذكرة قبل تغيير كمية الإنتاج.", "كمية الإنتاج")
            Return
        End If

        ' The old confirmed value is kept so that declining the dialog puts it back in the header.
        Dim OldProductionQuantity As Decimal = _confirmedProductionQuantity
        If XtraMessageBox.Show("تغيير كمية الإنتاج من " & OldProductionQuantity.ToString("0.###") & " إلى " & NewProductionQuantity.ToString("0.###") & "؟" & Environment.NewLine & "ستُستبدل الخامات الحالية بخامات آخر قالب محفوظ للكمية الجديدة، بما فيها تعديلاتك وإضافاتك." & Environment.NewLine & "تبقى المصاريف والسندات بقيمها، ويمكنك تعديل الخامات يدويًا بعد ذلك.", "تأكيد كمية الإنتاج", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
            Using BeginProgrammaticUpdate(False)
                EntajFatoraKmia.Text = OldProductionQuantity.ToString("0.000")
            End Using
            _productionQuantityPending = False
            SelectHeaderQuantityForRetry()
            Return
        End If

        ' Control values are copied into locals before the await, so the workflow and the error
        ' handling use the values confirmed here, not controls the reload may change.
        Dim InvoiceID As Long = OBJ.ToDec(FatoraID.Text)
        Dim DocumentTypeValue As Long = DocumentType_Sheet
        Dim ItemID As Long = OBJ.ToDec(EntajItemID.Text)
        Dim UnitID As Long = OBJ.ToDec(EntajUnitID.Text)
        Dim UnitRate As Decimal = OBJ.ToDec(EntajUnitKmia.Text)
        Dim StoreIDValue As Long = OBJ.ToDec(StoreID.Text)
        Dim ConnectionString As String = OBJ.SQLconn.ConnectionString
        Dim UiUpdated As Boolean = False

        ' Set before the await and cleared in Finally, so the guard at the top refuses re-entry
        ' for the whole run, including after a failure.
        _productionQuantityApplying = True
        Try
            Await RunTrackedUserItemEntryAsync(
                Async Function()
                    ' The workflow runs on the thread pool. UiUpdated becomes True only after it
                    ' returns, which lets the Catch block tell a saved change from an unsaved one.
                    Await Task.Run(Sub() SilaExpenseBalancingService.ApplyProductionQuantityWorkflow(ConnectionString, InvoiceID, DocumentTypeValue, ItemID, UnitID, StoreIDValue, NewProductionQuantity, True))
                    UiUpdated = True

                    Using BeginProgrammaticUpdate(False)
                        EntajFatoraKmia.Text = NewProductionQuantity.ToString("0.000")
                        EntajKmia.Text = (NewProductionQuantity * UnitRate).ToString("0.000")

                    End Using
                    _confirmedProductionQuantity = NewProductionQuantity
                    _confirmedProductionItem = ItemID
                    _productionQuantityPending = False
                    ' Reloading shows the materials the workflow wrote for the new quantity.
                    If InvoiceID > 0 AndAlso DocumentTypeValue > 0 Then
                        LoadFatora(InvoiceID, "0", DocumentTypeValue)
                        ItemBarcode.Focus()
                    End If
                End Function)
        Catch ex As Exception
            ' The workflow succeeded but a later UI step failed. The new quantity is treated as
            ' confirmed, and the user is warned to reopen the document before entering anything
            ' else.
            If UiUpdated Then
                Using BeginProgrammaticUpdate(False)
                    EntajFatoraKmia.Text = NewProductionQuantity.ToString("0.000")
                    EntajKmia.Text = (NewProductionQuantity * UnitRate).ToString("0.000")
                End Using
                _confirmedProductionQuantity = NewProductionQuantity
                _confirmedProductionItem = ItemID
                _productionQuantityPending = False
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تم حفظ كمية الإنتاج وتعذر تحديث العرض بعد الحفظ.", ex, "FrmFatora.ApplyProductionQuantityOnEnterAsync", Me, "تم حفظ كمية الإنتاج وتعذر تحديث العرض بعد الحفظ:" & vbCrLf & ex.Message & vbCrLf & "أعد فتح المذكرة أو أعد قراءتها قبل أي إدخال آخر.", MessageBoxIcon.Warning, "")
            Else
                ' The workflow failed, so the header goes back to the old quantity.
                Using BeginProgrammaticUpdate(False)
                    EntajFatoraKmia.Text = OldProductionQuantity.ToString("0.000")
                End Using
                _productionQuantityPending = False
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmFatora.ApplyProductionQuantityOnEnterAsync", Me, ex.Message, MessageBoxIcon.Error, "")
                ' Retry selection happens only if the form still shows the same document, type and
                ' connection and is not being disposed.
                If CLng(OBJ.ToDec(FatoraID.Text)) = InvoiceID AndAlso CLng(DocumentType_Sheet) = DocumentTypeValue AndAlso String.Equals(OBJ.SQLconn.ConnectionString, ConnectionString, StringComparison.Ordinal) AndAlso Not IsDisposed AndAlso Not Disposing Then
                    SelectHeaderQuantityForRetry()
                End If
            End If
        Finally
            _productionQuantityApplying = False
        End Try
    End Function

    Private Async Sub BtnEsal_Click(sender As Object, e As EventArgs) Handles BtnEsal.Click
        ' In restaurant mode, returns silently when no account or no document is set.
        If Sheet_Fatora_Resturant = 1 AndAlso (OBJ.ToDec(TreeID.Text) = 0 Or OBJ.ToDec(FatoraID.Text) = 0) Then
            Return
        End If

        ' A voucher can only be linked to a saved document that is not waiting, not deleted and
        ' has no unsaved edits.
        If OBJ.ToDec(FatoraID.Text) <= 0 OrElse OBJ.ToDec(DocumentWait.Text) = 1 OrElse DeletedDocumentLable.Visible OrElse is_Dirty Then
            XtraMessageBox.Show("اعتمد المستند من زر «اعتماد المستند» أولاً قبل إنشاء إيصال مرتبط به.", "إيصال المستند", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' Continues only when waiting for pending posting returns True.
        If Await WaitPendingInvoicePostingAsync("تعذر فتح إيصال الفاتورة") Then
            ' Form types 1, 4, 5, 17, 14 and 15 open a receipt (type 8), and types 2, 3, 13, 18
            ' and 16 open a payment (type 9). Any other type opens no dialog but still reaches the
            ' reload below.
            If FormType_Number = 1 Or FormType_Number = 4 Or FormType_Number = 5 Or FormType_Number = 17 Or FormType_Number = 14 Or FormType_Number = 15 Then
                ' A zero in the permission column blocks the voucher. When UserDr is Nothing, no
                ' permission check is made.
                If Not IsNothing(UserDr) AndAlso UserDr("BarEsalQabd") = 0 Then
                    XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                End If
                Dim QabdForm As New FrmEsal
                QabdForm.Name = "إيـصـال قـبـض"
                QabdForm.Text = "إيـصـال قـبـض"
                QabdForm.FormType_Number = 8
                QabdForm.MinimizeBox = False
                QabdForm.TempTreeID = OBJ.ToDec(TreeID.Text)
                ' Uses the account balance when the net invoice covers a positive business
                ' balance. For example, net 500 with balance 300 proposes TreeMelsavel, and net
                ' 200 with balance 300 proposes the net amount.
                If OBJ.ToDec(CurrFatoraAlsafy.Text) >= InvoiceBusinessBalance() And InvoiceBusinessBalance() > 0 Then
                    QabdForm.TempAlqema = OBJ.ToDec(TreeMelsavel.Text, "n3")
                Else
                    QabdForm.TempAlqema = OBJ.ToDec(CurrFatoraAlsafy.Text, "n3")
                End If
                ' The note uses the document number when a number prefix is configured and a
                ' number is present, otherwise the internal id.
                QabdForm.TempNote = "استلام مبلغ من " & TreeName.Text & " عن " & LblTitel.Text & " رقم: " & If(Sheet_NumberPrefix <> "" AndAlso DocumentNo.Text.Trim() <> "", DocumentNo.Text.Trim(), FatoraID.Text)
                QabdForm.TempFatoraID = OBJ.ToDec(FatoraID.Text)
                QabdForm.TempFatoraType = OBJ.ToDec(DocumentType_Sheet)
                QabdForm.TempCurrID = OBJ.ToDec(CurrID.Text)
                QabdForm.TempCurrName = CurrName.Text
                QabdForm.TempCurrSarf = OBJ.ToDec(CurrSarf.Text)
                QabdForm.ShowDialog(Me)
                If (Sheet_Fatora_Resturant = 1 AndAlso OBJ.ToDec(FatoraID.Text) = 0) And OBJ.ToDec(TreeID.Text) Then
                    BtnNewFatore_Click(Nothing, Nothing)
                End If
                QabdForm.Dispose()
            ElseIf FormType_Number = 2 Or FormType_Number = 3 Or FormType_Number = 13 Or FormType_Number = 18 Or FormType_Number = 16 Then
                If Not IsNothing(UserDr) AndAlso UserDr("BarEsalSarf") = 0 Then
                    XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                End If
                Dim DafaForm As New FrmEsal
                DafaForm.Name = "إيـصـال دفـع"
                DafaForm.Text = "إيـصـال دفـع"
                DafaForm.FormType_Number = 9
                DafaForm.MinimizeBox = False
                DafaForm.TempTreeID = OBJ.ToDec(TreeID.Text)
                ' Mirror of the receipt rule for a negative balance. For example, net −80 with
                ' balance −50 proposes TreeMelsavel, and net 200 with balance −50 proposes the net
                ' amount.
                If OBJ.ToDec(CurrFatoraAlsafy.Text) < InvoiceBusinessBalance() And InvoiceBusinessBalance() < 0 Then
                    DafaForm.TempAlqema = OBJ.ToDec(TreeMelsavel.Text, "n3")
                Else
                    DafaForm.TempAlqema = OBJ.ToDec(CurrFatoraAlsafy.Text, "n3")
                End If
                DafaForm.TempNote = "دفع مبلغ إلى " & TreeName.Text & " عن " & LblTitel.Text & " رقم: " & If(Sheet_NumberPrefix <> "" AndAlso DocumentNo.Text.Trim() <> "", DocumentNo.Text.Trim(), FatoraID.Text)
                DafaForm.TempFatoraID = OBJ.ToDec(FatoraID.Text)
                DafaForm.TempFatoraType = OBJ.ToDec(DocumentType_Sheet)
                DafaForm.TempCurrID = OBJ.ToDec(CurrID.Text)
                DafaForm.TempCurrName = CurrName.Text
                DafaForm.TempCurrSarf = OBJ.ToDec(CurrSarf.Text)
                DafaForm.ShowDialog(Me)
                DafaForm.Dispose()
            End If

            ' Reloads through FatoraID_KeyDown to pick up the new voucher, then restores the
            ' approval label's earlier visibility. When it was hidden, the action buttons are
            ' re-enabled and SetFatoraBusy is called with 0 and False for the current id.
            If OBJ.ToDec(FatoraID.Text) <> 0 Then
                Dim WasDonVisible As Boolean = DonDocumentLable.Visible
                FatoraID_KeyDown(Nothing, Nothing)
                DonDocumentLable.Visible = WasDonVisible
                If Not WasDonVisible Then
                    BtnFatoraDon.Enabled = True
                    BtnDocumentWait.Enabled = True
                    BtnDelete.Enabled = True
                    DonDocumentLable.Visible = False
                    Dim CurrentFatoraID As Object = OBJ.ToDec(FatoraID.Text)
                    SetFatoraBusy(CurrentFatoraID, 0, False)
                End If
            End If
        End If
    End Sub
End Class
