' Routes one manufacturing-product action from the products panel. Revision,
' ApproveEffect/CancelEffect and CostEffect go straight to their own handlers. Every other action
' first passes edit, store and draft-header checks, then builds a deferred change function that
' takes an optional snapshot. That change runs through ExecuteApprovedManufacturingEditAsync when
' DocumentWait reads zero, and otherwise on a background thread against the snapshot read before
' the switch. ManufacturingBatchContextCurrent, given the captured read version, is checked before
' the save and around each refresh step, so results for a document no longer shown are dropped.
' Quantity edits are always acknowledged back to the panel as kept or reverted.
Imports System.Data.SqlClient
Imports System.Threading
Imports DevExpress.XtraEditors
Imports ZaldaTor.Core

Partial Public Class FrmFatora
    Inherits XtraForm

    ''' <summary>
    ''' The action string picks the branch, and the row, when present, is matched to a current
    ''' output by OutputLineID. Failures raised inside the main Try are shown in a message box
    ''' instead of being thrown to the caller.
    ''' </summary>
    Private Async Function ExecuteManufacturingProductActionAsync(ByVal e As VelratoManufacturingProductActionEventArgs) As Task
        ' These three actions return before ManufacturingBatchCanEdit, so this method runs them
        ' even when the batch is not editable.
        If e.Action = "Revision" Then
            Await OpenManufacturingRevisionAsync()
            Return
        ElseIf e.Action = "ApproveEffect" OrElse e.Action = "CancelEffect" Then
            Await ApplyManufacturingEffectAsync(e.Action = "ApproveEffect")
            Return
        ElseIf e.Action = "CostEffect" Then
            ShowManufacturingCostEffect()
            Return
        End If
        If Not ManufacturingBatchCanEdit() Then Return
        ' Except for Quantity, which is itself the pending edit, each action first commits any
        ' quantity edits still pending in the panel, and it stops if that commit reports failure.
        If e.Action <> "Quantity" AndAlso Not Await ApplyPendingManufacturingQuantitiesAsync(True) Then Return
        ' Add needs a positive raw-material store. A user whose row has ChangeStore equal to zero
        ' only gets an explanation. Anyone else (including when UserDr is Nothing) is shown the
        ' store picker.
        If e.Action = "Add" AndAlso OBJ.ToDec(Me.StoreID.Text, Nothing) <= 0 Then
            If UserDr IsNot Nothing AndAlso OBJ.ToDec(UserDr("ChangeStore"), Nothing) = 0 Then
                XtraMessageBox.Show(Me, "لا يوجد مخزن افتراضي لصرف الخامات وليست لديك صلاحية تغيير المخزن. حدد مخزنًا لدفتر التصنيع أو للمستخدم.", "منتجات التصنيع", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            XtraMessageBox.Show(Me, "اختر مخزن صرف الخامات أولًا.", "منتجات التصنيع", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' The store button handler is called directly, and the action continues only if it
            ' leaves a positive StoreID behind.
            StoreName_ButtonClick(Nothing, Nothing)
            If OBJ.ToDec(Me.StoreID.Text, Nothing) <= 0 Then Return
        End If
        If Not Await EnsureManufacturingBatchDraftHeaderAsync() Then Return
        ' With no snapshot loaded, one is read and awaited here with the flag False. The forced
        ' re-read after a failed refresh passes True instead.
        If Not ManufacturingBatchSnapshotReady Then
            Await RefreshManufacturingBatchReadAsync(OBJ.SQLconn.ConnectionString, CLng(OBJ.ToDec(FatoraID.Text, Nothing)), CLng(DocumentType_Sheet), False)
        End If
        ' Editability is checked again because the header creation or the read above may have
        ' changed it.
        If Not ManufacturingBatchCanEdit() Then Return
        Dim connectionString = OBJ.SQLconn.ConnectionString
        Dim outputId = CLng(OBJ.ToDec(FatoraID.Text, Nothing))
        Dim documentType = CLng(DocumentType_Sheet)
        ' The read version is the token given to every ManufacturingBatchContextCurrent call. If
        ' another read replaces the batch while this method awaits, those checks fail and the
        ' action ends quietly.
        Dim readVersion = _manufacturingBatchReadVersion
        Dim documentSnapshot = ManufacturingBatchSnapshot
        Dim currentRows = GetManufacturingBatchOutputs()
        ' The target is looked up in the freshly fetched rows rather than taken from the row
        ' passed in. That way the mutations below land in the same list that saveOutputs sends. It
        ' is Nothing when there is no row or no matching OutputLineID.
        Dim targetOutput As SilaManufacturingBatchOutput =
            If(e.Row Is Nothing, Nothing, currentRows.FirstOrDefault(Function(item) item.OutputLineID = e.Row.OutputLineID))
        Dim storeId = CLng(OBJ.ToDec(Me.StoreID.Text, Nothing))
        ' Actions that leave this Nothing, such as Replace or a cancelled dialog, are treated as
        ' having nothing to save.
        Dim changeMessage As Func(Of String, VelratoManufacturingBatchDocument) = Nothing
        ' Each change is a draft operation guarded by the snapshot read above, or by the one the
        ' approved-edit posting hands in; the mode and anchor are read here, on the form's thread.
        Dim allocationMode = ManufacturingBatchAllocationMode
        Dim anchorMovement = ManufacturingBatchAnchorMovementID
        ' Both change functions fall back to the snapshot captured above when handed Nothing.
        ' saveOutputs sends the whole currentRows list, while reloadOutput sends only the target
        ' output and the captured store.
        Dim saveOutputs As Func(Of String, VelratoManufacturingBatchDocument) = Function(snapshot) SilaManufacturingBatchService.SaveDraft(connectionString, outputId, documentType, currentRows, allocationMode, anchorMovement, If(snapshot, documentSnapshot))
        Dim reloadOutput As Func(Of String, VelratoManufacturingBatchDocument) = Function(snapshot) SilaManufacturingBatchService.ReloadOutputDraft(connectionString, outputId, documentType, targetOutput, storeId, If(snapshot, documentSnapshot))
        ' The outer catch reads this flag to decide whether a Quantity edit still needs rolling
        ' back in the panel.
        Dim changesApplied As Boolean = False
        Try
            Select Case e.Action
                Case "Add"
                    ' Add swaps in the picked product as the target. The context is checked again
                    ' because the picker awaits and the document could change meanwhile.
                    targetOutput = Await PickManufacturingProductAsync(connectionString, documentType, readVersion, outputId)
                    If targetOutput Is Nothing OrElse Not ManufacturingBatchContextCurrent(readVersion, connectionString, outputId, documentType) Then Return
                    If storeId <= 0 Then Throw New InvalidOperationException("اختر مخزن صرف الخامات أعلى الفاتورة أولًا.")
                    changeMessage = Function(snapshot) SilaManufacturingBatchService.AddOutputDraft(connectionString, outputId, documentType, targetOutput, storeId, True, If(snapshot, documentSnapshot))
                Case "Replace"
                    ' Replace never edits data here; it only shows a message and returns.
                    XtraMessageBox.Show(Me,
                                         "لتبديل المنتج احذف سطره ثم أضف المنتج المطلوب؛ تبقى المنتجات الأخرى وخاماتها محفوظة.",
                                         "تبديل المنتج")
                    Return
                Case "Delete"
                    If targetOutput Is Nothing Then Return
                    If XtraMessageBox.Show(Me, "حذف المنتج [" & targetOutput.ItemName & "] ومساهمته في الخامات؟", "حذف المنتج", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then Return
                    changeMessage = Function(snapshot) SilaManufacturingBatchService.DeleteOutputDraft(connectionString, outputId, documentType, targetOutput.OutputLineID, If(snapshot, documentSnapshot))
                ' Reload keeps the current quantity, while Quantity parses the new one from the
                ' row text.
                Case "Quantity", "Reload"
                    If targetOutput Is Nothing Then Return
                    Dim quantity = targetOutput.Quantity
                    If e.Action = "Quantity" Then
                        Dim calculationError As String = Nothing
                        ' The quantity text may be an expression evaluated by
                        ' SilaDecimalExpression.TryCalculate. A parse failure and a result of zero
                        ' or less both raise the same error, which the outer catch shows.
                        If Not SilaDecimalExpression.TryCalculate(e.Row.QuantityText, quantity, calculationError) OrElse quantity <= 0D Then
                            Throw New InvalidOperationException("أدخل كمية أو معادلة صحيحة أكبر من صفر.")
                        End If
                        ' Rounding to three places, away from zero, can push a tiny value to zero.
                        ' For example, 0.0004 becomes 0.000 and is rejected by the next check,
                        ' while 2.0005 becomes 2.001.
                        quantity = Decimal.Round(quantity, 3, MidpointRounding.AwayFromZero)
                        If quantity <= 0D Then Throw New InvalidOperationException("أقل كمية مسموحة هي 0.001.")
                        ' A value equal to the stored quantity after rounding is acknowledged
                        ' without any save.
                        If quantity = targetOutput.Quantity Then
                            RequestQuantityAcknowledgement(targetOutput.OutputLineID, True, True, False, outputId, documentType, connectionString)
                            Return
                        End If
                    End If
                    ' An output without a loaded recipe only needs its quantity saved. With a
                    ' recipe, it is reloaded, and only when DocumentWait is non-zero does the user
                    ' confirm the replacement of its contributions first.
                    If e.Action = "Quantity" AndAlso Not targetOutput.RecipeLoaded Then
                        targetOutput.Quantity = quantity
                        changeMessage = saveOutputs
                    ElseIf OBJ.ToDec(DocumentWait.Text, Nothing) = 0 Then
                        targetOutput.Quantity = quantity
                        changeMessage = reloadOutput
                    Else
                        Dim message = "المنتج: " & targetOutput.ItemName & Environment.NewLine &
                            "الكمية السابقة: " & targetOutput.Quantity.ToString("n3") &
                            " — الجديدة: " & quantity.ToString("n3") & Environment.NewLine &
                            "سيستبدل هذا المنتج مساهماته الحالية بخامات آخر قالب محفوظ. تبقى المنتجات الأخرى وإضافاتها اليدوية والمصاريف محفوظة."
                        If XtraMessageBox.Show(Me, message, "تأكيد إعادة قالب المنتج", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then
                            ' Declining reverts the panel's pending value and acknowledges the row
                            ' as not applied.
                            _manufacturingProductsUi.CancelPendingQuantity(e.Row)
                            RequestQuantityAcknowledgement(targetOutput.OutputLineID, False, False, True, outputId, documentType, connectionString)
                            Return
                        End If
                        targetOutput.Quantity = quantity
                        changeMessage = reloadOutput
                    End If
                Case "Price"
                    ' The permission failure is raised as an exception so the outer catch reports
                    ' it.
                    If Not ManufacturingBatchCanSeeCosts() Then Throw New UnauthorizedAccessException("ليس لديك صلاحية عرض أو تعديل توزيع تكلفة التصنيع.")
                    ' An estimated price is editable only for outputs that use relative-value
                    ' allocation.
                    If targetOutput Is Nothing OrElse Not targetOutput.UseRelativeValueAllocation Then Return
                    If Not EditManufacturingEstimatedPrice(targetOutput) Then Return
                    changeMessage = saveOutputs
                Case "Unit"
                    If targetOutput Is Nothing OrElse Not PickManufacturingUnit(targetOutput) Then Return
                    ' After a unit change the estimated price is re-read for the new unit off the
                    ' form thread. Item and unit are copied to locals first so the lambda reads
                    ' fixed values.
                    If targetOutput.UseRelativeValueAllocation Then
                        Dim resolvedItemId = targetOutput.ItemID
                        Dim resolvedUnitId = targetOutput.UnitID
                        targetOutput.EstimatedUnitPrice = Await Task.Run(Function() SilaManufacturingBatchService.ReadEstimatedUnitPrice(connectionString, resolvedItemId, resolvedUnitId))
                    End If
                    ' A recipe-backed output is reloaded for the new unit, and only a non-zero
                    ' DocumentWait asks for confirmation. Without a recipe, the row list is simply
                    ' saved.
                    If targetOutput.RecipeLoaded Then
                        If OBJ.ToDec(DocumentWait.Text, Nothing) <> 0 AndAlso Not XtraMessageBox.Show(Me, "تغيير الوحدة يعيد خامات آخر قالب لهذا المنتج فقط. تأكيد؟", "وحدة المنتج", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then Return
                        changeMessage = reloadOutput
                    Else
                        changeMessage = saveOutputs
                    End If
                Case "Store"
                    If targetOutput Is Nothing Then Return
                    ' This is the same ChangeStore rule as Add, but here it raises an error
                    ' instead of explaining.
                    If UserDr IsNot Nothing AndAlso OBJ.ToDec(UserDr("ChangeStore"), Nothing) = 0 Then Throw New InvalidOperationException("ليس لديك صلاحية تغيير مخزن الناتج.")
                    If Not PickManufacturingStore(targetOutput) Then Return
                    changeMessage = saveOutputs
                Case "Expiry"
                    If targetOutput Is Nothing Then Return
                    ' نافذة تاريخ الصلاحية — تاريخ أو فارغ / Expiration date dialog — date or blank
                    Using dateDialog As New XtraForm With {
                            .Text = "تاريخ صلاحية المنتج",
                            .Icon = Me.Icon,
                            .Size = New Size(370, 160),
                            .StartPosition = FormStartPosition.CenterParent,
                            .FormBorderStyle = FormBorderStyle.FixedDialog,
                            .MaximizeBox = False,
                            .MinimizeBox = False,
                            .RightToLeft = RightToLeft.Yes,
                            .RightToLeftLayout = True
                            }
                        ' The editor starts empty when the output has no expiry date.
                        Dim expiryDateEdit As New DateEdit With {
                                .Name = "ManufacturingOutputExpiryDate",
                                .Location = New Point(24, 18),
                                .Width = 305,
                                .EditValue = If(targetOutput.SlahiaDate.HasValue, CObj(targetOutput.SlahiaDate.Value), Nothing)
                            }
                        Dim confirmDateButton As New VelratoManufacturingDialogCommand("ConfirmDate") With {.Location = New Point(174, 66)}
                        Dim cancelDateButton As New VelratoManufacturingDialogCommand("Cancel") With {.Location = New Point(270, 66)}
                        dateDialog.Controls.Add(expiryDateEdit)
                        dateDialog.Controls.Add(confirmDateButton)
                        dateDialog.Controls.Add(cancelDateButton)
                        dateDialog.AcceptButton = confirmDateButton
                        dateDialog.CancelButton = cancelDateButton
                        ' Only an OK result from the dialog continues; any other close leaves the
                        ' date untouched.
                        If dateDialog.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Return
                        ' A blank or DBNull editor value clears the date, and a chosen date keeps
                        ' only its date part.
                        targetOutput.SlahiaDate = If(expiryDateEdit.EditValue Is Nothing OrElse expiryDateEdit.EditValue Is DBNull.Value, CType(Nothing, Date?), expiryDateEdit.DateTime.Date)
                    End Using
                    changeMessage = saveOutputs
                Case "Percent", "Amount"
                    If Not ManufacturingBatchCanSeeCosts() Then Throw New UnauthorizedAccessException("ليس لديك صلاحية عرض أو تعديل توزيع تكلفة التصنيع.")
                    If targetOutput Is Nothing Then Return
                    ' Manual percent or amount overhead applies only outside relative-value mode,
                    ' so in that mode the user is pointed to the manual option instead.
                    If _manufacturingProductsUi.RelativeValue Then
                        XtraMessageBox.Show(Me, "في التوزيع حسب القيمة النسبية تُحمَّل المصاريف بنسبة قيمة كل منتج. لتحميل مبلغ أو نسبة يدوية اختر «حسب النسب اليدوية».", "توزيع المصاريف", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return
                    End If
                    If Not EditManufacturingOverhead(targetOutput, e.Action = "Amount") Then Return
                    changeMessage = saveOutputs
                Case "Contributions"
                    ' Contributions are edited for the whole batch rather than for the target, and
                    ' a Nothing result means the dialog was cancelled.
                    Dim contributions = EditManufacturingContributions()
                    If contributions Is Nothing Then Return
                    changeMessage = Function(snapshot) SilaManufacturingBatchService.SaveContributionsDraft(connectionString, outputId, documentType, contributions, If(snapshot, documentSnapshot))
            End Select
            ' This is the last context check before anything is written, and the UI stays locked
            ' from here until the Finally blocks.
            If changeMessage Is Nothing OrElse Not ManufacturingBatchContextCurrent(readVersion, connectionString, outputId, documentType) Then Return
            _manufacturingBatchUiMutating = True
            ' قفل الواجهة لحظة الحفظ فقط / Lock the UI only during persistence
            ApplyManufacturingBatchUiState(False)
            Dim changedDocument As VelratoManufacturingBatchDocument = Nothing
            Try
                If OBJ.ToDec(DocumentWait.Text, Nothing) = 0 Then
                    ' The flag is always True for Add, Delete and Contributions. For Quantity,
                    ' Reload and Unit it is True only when the target has a loaded recipe. For
                    ' example, a Unit change on an output without a recipe passes False.
                    Dim changesPriceAndExpenses = New String() {"Add", "Delete", "Contributions"}.Contains(e.Action) OrElse
                        (targetOutput IsNot Nothing AndAlso targetOutput.RecipeLoaded AndAlso New String() {"Quantity", "Reload", "Unit"}.Contains(e.Action))
                    changedDocument = Await ExecuteApprovedManufacturingEditAsync(readVersion, connectionString, outputId, documentType, changeMessage, currentRows, changesPriceAndExpenses)
                    ' A Nothing result from the approved-edit path means nothing was applied, so a
                    ' Quantity edit is reverted and acknowledged as not applied.
                    If changedDocument Is Nothing Then
                        If e.Action = "Quantity" Then
                            _manufacturingProductsUi.CancelPendingQuantity(e.Row)
                            If targetOutput IsNot Nothing Then
                                RequestQuantityAcknowledgement(targetOutput.OutputLineID, False, False, True, outputId, documentType, connectionString)
                            End If
                        End If
                        Return
                    End If
                Else
                    ' On the draft path the change runs on the thread pool with a Nothing
                    ' snapshot, so it uses the one captured before the switch.
                    changedDocument = Await Task.Run(Function() changeMessage(Nothing))
                End If
                changesApplied = True
            Catch saveError As Exception
                ' Save errors for a batch that is no longer current are swallowed, so no message
                ' or rollback reaches a different document.
                If ManufacturingBatchContextCurrent(readVersion, connectionString, outputId, documentType) Then
                    If e.Action = "Quantity" Then
                        _manufacturingProductsUi.CancelPendingQuantity(e.Row)
                        RequestQuantityAcknowledgement(targetOutput.OutputLineID, False, False, True, outputId, documentType, connectionString)
                    End If
                    XtraMessageBox.Show(Me, saveError.GetBaseException().Message, "منتجات التصنيع", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                Return
            End Try
            ' A non-Nothing value here means the save succeeded but updating the display failed.
            ' It triggers a forced re-read once the UI is unlocked.
            Dim refreshMessage As String = Nothing
            Try
                Try
                    If Not ManufacturingBatchContextCurrent(readVersion, connectionString, outputId, documentType) Then Return
                    ' Output names are looked up off the form thread, with context checks before
                    ' and after so a stale result is never applied.
                    Dim lookups = Await Task.Run(Function() ReadManufacturingOutputNames(connectionString, changedDocument.Outputs))
                    If Not ManufacturingBatchContextCurrent(readVersion, connectionString, outputId, documentType) Then Return
                    ApplyManufacturingBatchDocument(changedDocument, connectionString, outputId, documentType, lookups.Item1, lookups.Item2)
                    ' Merge newly derived template expenses
                    If HasPendingInvoiceExpenseEdits AndAlso New String() {"Add", "Reload", "Quantity", "Unit"}.Contains(e.Action) Then
                        Await MergeNewManufacturingTemplateExpensesAsync(readVersion, connectionString, outputId, documentType)
                    End If
                    ' Only a draft stays dirty after this. The approved-edit path has already
                    ' written its change.
                    is_Dirty = OBJ.ToDec(DocumentWait.Text, Nothing) <> 0
                    ' The history entry separates approved edits from draft edits and falls back
                    ' to a fixed label when there is no target, as in Contributions.
                    SetUserHistory(documentType, outputId, If(OBJ.ToDec(DocumentWait.Text, Nothing) = 0, "تعديل مذكرة تصنيع معتمدة", "تعديل منتجات التصنيع"), "العملية: " & e.Action & "؛ المنتج: " & If(targetOutput Is Nothing, "تفصيل الخامات", targetOutput.ItemName))
                    RefreshManufacturingBatchRawGrid()
                    If e.Action = "Quantity" AndAlso targetOutput IsNot Nothing Then
                        RequestQuantityAcknowledgement(targetOutput.OutputLineID, True, False, False, outputId, documentType, connectionString)
                    End If
                Catch refreshError As Exception
                    If ManufacturingBatchContextCurrent(readVersion, connectionString, outputId, documentType) Then
                        refreshMessage = refreshError.GetBaseException().Message
                        _manufacturingProductsUi.SetStatus("تم الحفظ وتعذر تحديث العرض: " & refreshMessage & " — يجري طلب إعادة قراءة آمنة.", True, False)
                        XtraMessageBox.Show(Me, "تم حفظ التغيير في قاعدة البيانات وتعذر تحديث العرض بعد الحفظ:" & vbCrLf & refreshMessage & vbCrLf & "ستُعاد قراءة منتجات التصنيع من القاعدة؛ لا تعد إدخال التغيير نفسه قبل اكتمال القراءة.", "تحديث عرض منتجات التصنيع", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        If e.Action = "Quantity" AndAlso targetOutput IsNot Nothing Then
                            RequestQuantityAcknowledgement(targetOutput.OutputLineID, False, False, True, outputId, documentType, connectionString)
                        End If
                    End If
                End Try
            Finally
                ' The flag is cleared and the UI state re-applied before any forced re-read
                ' starts.
                _manufacturingBatchUiMutating = False
                ApplyManufacturingBatchUiState(False)
            End Try
            If refreshMessage IsNot Nothing Then
                ' The forced re-read passes True and runs after the lock is released.
                Await RefreshManufacturingBatchReadAsync(connectionString, outputId, documentType, True)
            End If
        Catch ex As Exception
            If ManufacturingBatchContextCurrent(readVersion, connectionString, outputId, documentType) Then
                ' A Quantity edit is rolled back only if its save never completed. Failures after
                ' the save are handled by the inner refresh catch instead.
                If e.Action = "Quantity" AndAlso Not changesApplied Then
                    _manufacturingProductsUi.CancelPendingQuantity(e.Row)
                    If targetOutput IsNot Nothing Then
                        RequestQuantityAcknowledgement(targetOutput.OutputLineID, False, False, True, outputId, documentType, connectionString)
                    End If
                End If
                XtraMessageBox.Show(Me, ex.GetBaseException().Message, "منتجات التصنيع", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Finally
            ' Every exit from the main Try, including the early Returns inside the Select, passes
            ' here, so the mutating flag is cleared and the UI state re-applied.
            _manufacturingBatchUiMutating = False
            ApplyManufacturingBatchUiState(False)
        End Try
    End Function

End Class
