' Lets the user set a percentage markup on sale prices and, after confirmation and a permission
' check, reprices every eligible invoice line by that ratio. The double-click handler collects and
' logs the ratio. The dispatcher then snapshots grid rows and form values on the UI thread and
' passes them to a tracked async operation. The worker writes one SQL batch per line, then reloads
' the grid and recalculates the invoice, taking its row data only from those snapshots.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSplashScreen

Partial Public Class FrmFatora
    Inherits XtraForm

    Private Async Sub AddSarNisba_DoubleClick(sender As Object, e As EventArgs) Handles AddSarNisba.DoubleClick
        Dim AddSar As String = AddSarNisba.Text
        Dim SarNisba = OBJ.ToDec(XtraInputBox.Show("الـرجـاء إدخـال نسـبـة الزيـادة عـلى سـعر البيع [" & FatoraSarType.Text & "] ...", "نسبة زيادة السعر", AddSar))
        ' A value between -1 and 1 is read as a fraction, so 0.15 becomes 15.
        If Math.Abs(SarNisba) < 1 Then SarNisba *= 100
        ' Tag holds the numeric ratio that the dispatcher later reads, while Text is only the
        ' display form with a percent sign.
        AddSarNisba.Tag = SarNisba : AddSarNisba.Text = SarNisba & " %"
        ' The ratio change is logged for a saved invoice before any confirmation, so it is
        ' recorded even when prices are left unchanged.
        If OBJ.ToDec(FatoraID.Text) <> 0 Then
            Dim sarText = "تغيير نسبة السعر في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ]  إلى: [ " & AddSarNisba.Text & " ]  عند الساعة: " & Now & " "
            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "تغيير نسبة سعر", sarText)
        End If
        ' Form types 2, 4 and 6, an empty grid, no selected price type, or a declined prompt all
        ' exit here, yet the new ratio stays on the label.
        If FormType_Number = 2 OrElse FormType_Number = 4 OrElse FormType_Number = 6 OrElse GridView1.RowCount = 0 OrElse IsNothing(FatoraSarType.SelectedIndex) OrElse FatoraSarType.SelectedIndex < 0 OrElse XtraMessageBox.Show("هـل تريد تغيير اسعار البيع في الفاتورة بنسبـة: [ " & AddSarNisba.Text & " ] ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Information) <> DialogResult.Yes Then Exit Sub
        ' The permission check runs only after confirmation, and it is skipped entirely when
        ' UserDr is Nothing.
        If Not IsNothing(UserDr) AndAlso UserDr("ChangeSarPay") = 0 Then XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub
        Await DispatchInvoicePriceRatioUpdateAsync()
    End Sub


    Private Async Function DispatchInvoicePriceRatioUpdateAsync() As Task
        ' A zero or empty exchange rate is forced to 1 so that the stored Sar, which is CurrSar
        ' times the rate, does not become zero.
        If OBJ.ToDec(CurrSarf.Text) = 0 Then CurrSarf.Text = 1
        Dim rows As New List(Of InvoicePriceRatioRowSnapshot)()
        For i = 0 To GridView1.RowCount - 1
            If IsMarbleServiceLine(OBJ.ToDec(GridView1.GetRowCellValue(i, "IDNumber"))) Then Continue For
            Dim oldSar = OBJ.ToDec(GridView1.GetRowCellValue(i, colCurrSar))
            ' Example: oldSar 20 with ratio 15 gives 20 + round(0.15 × 20, 3) = 23.000, and a
            ' ratio of -10 gives 18.000.
            Dim newSar = OBJ.ToDec(oldSar + Math.Round((OBJ.ToDec(AddSarNisba.Tag) / 100) * oldSar, 3), "n3")
            ' When the program setting AllowTaqreep is 1, the marked-up price is further passed
            ' through Taqreep.
            If OBJ.ToDec(ProgDr("AllowTaqreep")) = 1 Then newSar = OBJ.ToDec(Taqreep(newSar), "n3")
            rows.Add(New InvoicePriceRatioRowSnapshot With {
                .IDNumber = OBJ.ToDec(GridView1.GetRowCellDisplayText(i, colIDNumber)),
                .NewCurrSar = newSar,
                .UnitFactor = OBJ.ToDec(GridView1.GetRowCellValue(i, colUnitKmia)),
                .ItemOnPay = (OBJ.ToDec(GridView1.GetRowCellDisplayText(i, colItemOnPay)) = 1),
                .ItemID = OBJ.ToDec(GridView1.GetRowCellDisplayText(i, colItemID)),
                .ItemName = GridView1.GetRowCellDisplayText(i, colItemName),
                .OldSar = OBJ.ToDec(oldSar, "0.000")})
        Next
        ' The focused row's IDNumber is captured so FillGrid can restore the focus after the grid
        ' reloads.
        Dim focusedRowID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colIDNumber))
        Dim operationCurrSarf = OBJ.ToDec(CurrSarf.Text)
        Dim operationFormType As Object = FormType_Number
        ' A document counts as locked when User is nonzero and the done-document label is visible;
        ' the worker then skips every write but still refreshes the grid.
        Dim isDocumentLocked As Object = (OBJ.ToDec(User) <> 0 AndAlso DonDocumentLable.Visible)
        Dim focusedItemOnPay = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemOnPay))
        Dim operationFatoraID = OBJ.ToDec(FatoraID.Text)
        Dim operationDocumentType As Object = DocumentType_Sheet
        Dim operationTitle As String = LblTitel.Text
        Dim SarTypeText As String = FatoraSarType.Text
        ' The summary history entry below runs only after the wrapped operation has been awaited.
        Await RunTrackedUserItemEntryAsync(
            Async Function()
                Await UpdateInvoicePricesByRatioAsync(
                    ShouldUseAsyncItemEntryIo(),
                    rows,
                    focusedRowID,
                    operationCurrSarf,
                    operationFormType,
                    isDocumentLocked,
                    focusedItemOnPay,
                    operationFatoraID,
                    operationDocumentType,
                    operationTitle)
            End Function)
        Dim changeTxt = "تغيير الأسعار في [ " & operationTitle & " ] رقم: [ " & operationFatoraID & " ]  إلى: [ " & SarTypeText & " ]  عند الساعة: " & Now & " "
        SetUserHistory(operationDocumentType, operationFatoraID, "تغيير أسعار الفاتورة", changeTxt)
    End Function

    Private Async Function UpdateInvoicePricesByRatioAsync(useAsyncIO As Boolean, rows As List(Of InvoicePriceRatioRowSnapshot), focusedRowID As Long, operationCurrSarf As Decimal, operationFormType As Integer, isDocumentLocked As Boolean, focusedItemOnPay As Decimal, operationFatoraID As Long, operationDocumentType As Integer, operationTitle As String) As Task
        Try
            Try
                SplashScreenManager.ShowDefaultWaitForm()
            Catch
            End Try
            If Not isDocumentLocked Then
                For Each row As InvoicePriceRatioRowSnapshot In rows
                    Try
                        ' Lines with IDNumber 0 have no stored record to update, so they are
                        ' skipped along with marble service lines.
                        If row.IDNumber = 0 OrElse IsMarbleServiceLine(row.IDNumber) Then Continue For
                        ' Sar is the foreign price times the rate and Sum is quantity times the
                        ' new price. For example, NewCurrSar 23 at rate 1.5 stores Sar 34.5.
                        ' ItemAledafat is also cleared for the line.
                        Dim batchSqL As New List(Of String) From {
                            "UPDATE TblFatoraHaraka SET CurrSar=" & row.NewCurrSar & ", Sar=" & row.NewCurrSar * operationCurrSarf & ", Sum=FatoraKmia*" & row.NewCurrSar & " WHERE IDNumber=" & row.IDNumber,
                            "UPDATE TblFatoraHaraka SET ItemAledafat=NULL WHERE IDNumber=" & row.IDNumber}
                        ' Item cost is rewritten, converted to the base unit, only for ItemOnPay
                        ' lines or form types 2, 6, 13, 16 and 18.
                        If row.ItemOnPay OrElse operationFormType = 2 OrElse operationFormType = 6 OrElse operationFormType = 13 OrElse operationFormType = 18 OrElse (operationFormType = 16) Then
                            batchSqL.Add("UPDATE TblFatoraHaraka SET ItemCost=" & SilaItemCostService.ConvertToBaseUnitCost(row.NewCurrSar, operationCurrSarf, row.UnitFactor) & " WHERE IDNumber=" & row.IDNumber)
                        End If
                        Dim result As String = Await RunItemEntrySqlBatchAsync(useAsyncIO, batchSqL)
                        ' A failed batch is reported but does not stop the loop; the history
                        ' entry below is written only for a line whose batch succeeded.
                        If result.Trim <> "" Then FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(result), "FrmFatora.UpdateInvoicePricesByRatioAsync", Me, result, "")
                        Dim sarText = "تعديل سعر الصنف: [ " & row.ItemID & " - " & row.ItemName & " ]  في [ " & operationTitle & " ] رقم: [ " & operationFatoraID & " ]  من: [ " & row.OldSar & " ] إلى: [ " & row.NewCurrSar & " ]  عند الساعة: " & Now & " "
                        If result.Trim = "" Then SetUserHistory(operationDocumentType, operationFatoraID, "تعديل سعر الصنف", sarText)
                    Catch ex As Exception
                        FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", ex, "FrmFatora.UpdateInvoicePricesByRatioAsync", Me, "", "")
                    End Try
                Next
            End If
            ' The reload and recalculation run even for a locked document, so the grid reflects
            ' whatever the database now holds.
            ClearItemDetails(False) : FillGrid("", focusedRowID, False, FatoraGridRefreshMode.Full)
            Await EditTblFatoraCoreAsync(useAsyncIO, 1, True)
            Await ApplyItemNisbaToFatoraAsync(useAsyncIO, 0, "")
        Finally
            ' The wait form is closed in Finally even when an update throws, and any failure to
            ' show or close it is ignored.
            Try
                SplashScreenManager.CloseDefaultWaitForm()
            Catch
            End Try
        End Try
    End Function

End Class
