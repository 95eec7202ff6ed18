' Deletes the invoice lines selected in GridView1, one row handle at a time, after checking
' document state, permissions and manufacturing readiness. Each row may first have its serial
' numbers removed, then its database rows deleted, with item, car and barcode flags reset and a
' user-history entry written. A marble draft is prepared once, before the first deletion, when
' saved marble details exist. The grid and the invoice are refreshed only after the loop, and only
' if something was actually attempted.
Imports DevExpress.XtraEditors

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Function DeleteSelectedInvoiceItemsAsync(useAsyncIO As Boolean, selectedRowHandles As Integer(), Optional askPlainConfirmation As Boolean = True) As Task
        ' Branch databases refuse edits to seeded documents before any other check runs.
        If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseSeededDocument(Me, SilaBranchHeader.Invoice, OBJ.ToDec(FatoraID.Text), Me.DocumentType_Sheet) Then Return
        ' Editing is allowed only when DocumentWait is 1, Del is 0 and DonDocumentLable is hidden;
        ' anything else is reported as a locked edit.
        If OBJ.ToDec(DocumentWait.Text) <> 1 OrElse OBJ.ToDec(Del.Text) <> 0 OrElse DonDocumentLable.Visible Then
            NotifyLockedEditAttempt()
            Return
        End If
        ' A missing or empty selection ends the call here, as does a failed permission or
        ' manufacturing check.
        If Not SilaPermissionEvaluator.CanExecuteLegacyField("ChRemoveFatoraItem", True) OrElse Not ManufacturingDraftEditable() OrElse Not ConfirmedProductionQuantityReady() OrElse selectedRowHandles Is Nothing OrElse selectedRowHandles.Length = 0 Then Return
        Dim hasMarbleDetail = HasSavedMarbleDetails()
        Dim marbleDraftPrepared As Boolean = False

        For Each rowHandle In selectedRowHandles
            ' Negative handles, such as grid group rows, carry no invoice line.
            If rowHandle < 0 Then Continue For
            Dim IDNumber As Object = OBJ.ToDec(GridView1.GetRowCellDisplayText(rowHandle, colIDNumber))
            Dim itmID As Object = OBJ.ToDec(GridView1.GetRowCellDisplayText(rowHandle, colItemID))
            Dim itmName As String = GridView1.GetRowCellDisplayText(rowHandle, colItemName)

            ' A row whose IDNumber text converts to 0 has no stored line to delete.
            If IDNumber = 0 Then Continue For

            Dim serialKmia As Integer = 0
            Dim txtEror As Boolean = GlobalVariables.FormAccess("الأرقام التسلسلية", False)

            ' Serial numbers are counted only when the serial-number form access is granted, the
            ' form type is one of the listed values and the row's serial flag is 1.
            If txtEror AndAlso (FormType_Number = 1 Or FormType_Number = 2 Or FormType_Number = 3 Or FormType_Number = 4 Or
                                FormType_Number = 6 Or FormType_Number = 10 Or FormType_Number = 15 Or FormType_Number = 16) AndAlso
               OBJ.ToDec(GridView1.GetRowCellDisplayText(rowHandle, colItemHasSerialNumber)) = 1 Then
                serialKmia = OBJ.ToDec(Await GetItemEntryValueAsync(useAsyncIO, "SELECT COUNT(SerialID) AS SerialKmia FROM TblSerialNumber WHERE ItemIDNumber=" & IDNumber, "SerialKmia"))
                If serialKmia > 0 Then
                    ' Answering No skips the whole row, not just its serials.
                    If XtraMessageBox.Show("هـل تريد تأكيد إزالة البند [ " & itmName & " ] مع عدد [ " & serialKmia & " ] أرقام تسلسلية مرتبطـة به ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then Continue For
                    ' The marble draft must exist before the first delete, so it is prepared here,
                    ' ahead of the serial delete, at most once per call.
                    If hasMarbleDetail AndAlso Not marbleDraftPrepared Then
                        If Not Await PrepareMarbleDraftAsync() Then Return
                        marbleDraftPrepared = True
                    End If
                    ERR = Await RunItemEntrySqlCommandAsync(useAsyncIO, "DELETE FROM TblSerialNumber WHERE ItemIDNumber=" & IDNumber)
                End If
            End If

            ' The plain prompt appears only when no serial prompt was shown. For example, a row
            ' with 3 serials gets only the serial prompt, while a row with 0 serials gets this
            ' one.
            If askPlainConfirmation AndAlso (Not txtEror OrElse serialKmia <= 0) AndAlso
               XtraMessageBox.Show("هـل تريد تأكيد إزالة البند [ " & itmName & " ] من الفاتورة ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then
                Continue For
            End If

            If hasMarbleDetail AndAlso Not marbleDraftPrepared Then
                If Not Await PrepareMarbleDraftAsync() Then Return
                marbleDraftPrepared = True
            End If

            Dim deleteCommands As New List(Of String)
            ' Gift lines linked through GiftOfIDNumber are deleted before their parent line, but
            ' only when that column is available.
            Dim giftColumnReady = Await GiftLinkColumnReadyAsync(useAsyncIO)
            If giftColumnReady Then
                deleteCommands.Add("DELETE FROM TblFatoraHaraka WHERE GiftOfIDNumber=" & IDNumber)
            End If
            deleteCommands.Add("DELETE FROM TblFatoraHaraka WHERE IDNumber=" & IDNumber)
            ' For form type 10, the line with the next IDNumber is removed as well.
            If FormType_Number = 10 Then
                deleteCommands.Add("DELETE FROM TblFatoraHaraka WHERE IDNumber=" & IDNumber + 1)
            End If

            ' Marble lines use their own delete routine, so the gift and form-type-10 commands
            ' above are not run for them.
            If IsMarbleLine(IDNumber) Then
                ERR = Await DeleteMarbleLineAsync(OBJ.ToDec(FatoraID.Text), Me.DocumentType_Sheet, IDNumber)
            Else
                ERR = Await RunItemEntrySqlBatchAsync(useAsyncIO, deleteCommands)
            End If

            ' A failed delete is shown to the user, and the loop moves on without resetting flags
            ' or writing history for that row.
            If ERR.Trim <> "" Then
                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال الحذف. أعد فتح المستند للتحقق من حالته وصلاحيتك قبل تكرار العملية.", New InvalidOperationException(ERR), "FrmFatora.DeleteSelectedInvoiceItemsAsync", Me, ERR)
                Continue For
            End If

            SetItemMelsavel(itmID, 0)
            If FormType_Number = 1 AndAlso OBJ.ToDec(FatoraID.Text) <> 0 Then
                Await ApplyItemNisbaToFatoraAsync(useAsyncIO, itmID, itmName)
            End If

            If ProgDr("SystemEdit_Car") = 1 AndAlso GridView1.GetRowCellDisplayText(rowHandle, colCarIDNo).ToString.Trim <> "" AndAlso (
               FormType_Number = 1 Or FormType_Number = 3 Or FormType_Number = 5 Or FormType_Number = 17 Or
               FormType_Number = 13 Or FormType_Number = 18 Or FormType_Number = 14 Or FormType_Number = 15) Then
                Await RunItemEntrySqlBatchAsync(useAsyncIO, {
                    "UPDATE TblItem SET CarSale=0, CarSaleName=NULL, CarSaleDate=NULL WHERE ItemID=" & itmID,
                    "UPDATE TblItem SET CarHajez=0, CarHajezName=NULL, CarHajezDate=NULL WHERE ItemID=" & itmID,
                    "UPDATE TblItem SET CarStore=0, CarStoreName=NULL, CarStoreDate=NULL WHERE ItemID=" & itmID
                    })
            End If

            If Sheet_ShowCysarex = 1 Then
                Dim CysarexBarcode As String = GridView1.GetRowCellDisplayText(rowHandle, colCysarexBarcodeID).ToString
                ' Although several form types pass this check, the barcode sale flag is cleared
                ' only for form type 1.
                If OBJ.ToDec(CysarexBarcode) <> 0 AndAlso (FormType_Number = 1 Or FormType_Number = 3 Or FormType_Number = 5 Or FormType_Number = 17 Or FormType_Number = 14 Or FormType_Number = 13 Or FormType_Number = 18 Or FormType_Number = 15) Then
                    If FormType_Number = 1 Then
                        Await RunItemEntrySqlCommandAsync(useAsyncIO, "UPDATE TblBarcode SET BarcodeSale=0 WHERE BarcodeID=" & OBJ.ToDec(CysarexBarcode))
                    End If
                End If
            End If

            Dim codluReportText As Object = "إزالة الصنف: [ " & itmID & " - " & itmName & " ]  من [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ]  عند الساعة:  " & Now() & "  "
            SetUserHistory(Me.DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "إزالة صنف", codluReportText)
        Next

        ' If marble details exist and the draft was never prepared, no row reached a delete, so
        ' the refresh is skipped.
        If hasMarbleDetail AndAlso Not marbleDraftPrepared Then Return

        ' The grid and the invoice header are refreshed once after all rows, not per row.
        ClearItemDetails(False)
        FillGrid()
        Await EditTblFatoraCoreAsync(useAsyncIO, 1)
    End Function

End Class
