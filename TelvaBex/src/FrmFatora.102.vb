' Lets the user change the price of one invoice grid line and moves a line to another store. The
' price change writes a batch of row updates, refreshes manufacturing cost snapshots, logs
' history, reloads the line and recalculates the document. The store change is handed off through
' the tracked item-entry runner.
Imports DevExpress.XtraEditors

Partial Public Class FrmFatora
    Inherits XtraForm

    ''' <summary>
    ''' Does nothing for marble service lines, when DonDocumentLable is shown, or for a saved
    ''' document whose DocumentWait is not 1.
    ''' </summary>
    Private Async Function UpdateGridLinePriceFromUserAsync(ByVal useAsyncIO As Boolean, ByVal TempIDNumber As Long, ByVal NewCurrSar As Decimal, ByVal TempUnitKmia As Decimal, Optional ByVal offerSameItemPrice As Boolean = False) As Task
        If IsMarbleServiceLine(TempIDNumber) OrElse DonDocumentLable.Visible OrElse (OBJ.ToDec(FatoraID.Text) > 0 AndAlso OBJ.ToDec(DocumentWait.Text) <> 1) Then Return
        If Not IsNothing(UserDr) AndAlso UserDr!ChangeSarPay = 0 Then XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return
        ' A zero unit quantity becomes 1 so the ItemCost division below cannot divide by zero.
        If TempUnitKmia = 0 Then TempUnitKmia = 1
        ' The old values are read before the batch runs so the history text keeps the previous
        ' line price.
        Dim oldCurrSar = OBJ.ToDec(CurrSarf.Text)
        Dim doc_Number = FormType_Number
        Dim itemOnPay = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemOnPay))
        Dim oldCurrencyPrice = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colCurrSar), "0.000")
        Dim itemID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID))
        Dim itemName = GridView1.GetFocusedRowCellDisplayText(colItemName)
        Dim currentFatoraID = OBJ.ToDec(FatoraID.Text)
        Dim docType = DocumentType_Sheet
        Dim dovcTitel = LblTitel.Text
        ' Sar is the new price times CurrSarf. For example, 10 × 3.75 gives 37.5.
        Dim updateCommand As Object = "UPDATE TblFatoraHaraka SET CurrSar=" & NewCurrSar & ", Sar=" & NewCurrSar * oldCurrSar & ", Sum=FatoraKmia*" & NewCurrSar & " WHERE IDNumber=" & TempIDNumber
        Dim sqlBatch As New List(Of String)
        sqlBatch.Add(updateCommand)
        sqlBatch.Add("UPDATE TblFatoraHaraka SET ItemAledafat=NULL WHERE IDNumber=" & TempIDNumber)
        If itemOnPay = 1 OrElse doc_Number = 2 OrElse doc_Number = 6 OrElse doc_Number = 13 OrElse doc_Number = 18 OrElse doc_Number = 16 Then
            ' Unit cost is the price divided by the unit quantity, times CurrSarf. For example,
            ' (10 / 2) × 3.75 gives 18.75.
            sqlBatch.Add("UPDATE TblFatoraHaraka SET ItemCost=" & ((NewCurrSar / TempUnitKmia) * oldCurrSar) & " WHERE IDNumber=" & TempIDNumber)
        End If
        Dim updateResult As String = Await RunItemEntrySqlBatchAsync(useAsyncIO, sqlBatch)
        ' A failed batch shows a refusal but does not stop the method. Only history logging and
        ' the same-item offer wait for success.
        If updateResult.Trim <> "" Then
            ShowWriterRefusal("FrmFatora.UpdateGridLinePriceFromUserAsync", updateResult, "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.")
        End If
        ' If the snapshot refresh fails, the method stops before the grid is reloaded and the
        ' totals are recalculated.
        If Not Await RefreshManufacturingRawCostSnapshotsAsync(useAsyncIO) Then Return
        Dim HisU = "تعديل سعر الصنف: [ " & itemID & " - " & itemName & " ]  في [ " & dovcTitel & " ] رقم: [ " & currentFatoraID & " ]  من: [ " & oldCurrencyPrice & " ] إلى: [ " & NewCurrSar & " ]  عند الساعة: " & Now & " "
        If updateResult.Trim = "" Then SetUserHistory(docType, currentFatoraID, "تعديل سعر الصنف", HisU)
        ClearItemDetails(False)
        FillGrid("", TempIDNumber, False, FatoraGridRefreshMode.SingleRow)
        Await EditTblFatoraCoreAsync(useAsyncIO, 1, True)
        Await ApplyItemNisbaToFatoraAsync(useAsyncIO, 0, "")
        If offerSameItemPrice AndAlso updateResult.Trim = "" Then
            OfferApplyPriceToSameItemLines(TempIDNumber, NewCurrSar, False)
        End If
    End Function

    Private Async Sub DispatchGridLineStoreUpdate(ByVal lineID As Long, ByVal newStoreID As Long, ByVal oldStoreID As Long, ByVal itemID As Long, ByVal itemName As String, ByVal oldStoreName As String, ByVal newStoreName As String)
        ' Always passes True for async I/O.
        Await RunTrackedUserItemEntryAsync(Function() UpdateGridLineStoreFromUserAsync(True, lineID, newStoreID, oldStoreID, itemID, itemName, oldStoreName, newStoreName))
    End Sub

End Class
