' Applies a sale price the user edits in the invoice grid to the item tables, then logs the change
' and redraws the edited row. Each Dispatch Sub hands a Task-returning function to
' RunTrackedUserItemEntryAsync, and ShouldUseAsyncItemEntryIo chooses the I/O mode that the
' matching Update function passes to every SQL helper. The Update functions write the item price
' and the default unit price in one batch and keep errors in the shared ERR field. After each
' await they check IsCurrentGridPriceOperation and stop if it fails, so history and grid refresh
' run only while that check passes.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Async Sub so grid event code can start it without awaiting. The work is wrapped in a lambda,
    ''' so ShouldUseAsyncItemEntryIo is read only when RunTrackedUserItemEntryAsync invokes that
    ''' lambda.
    ''' </summary>
    Private Async Sub DispatchGridFirstSalePriceUpdate(ByVal TempIDNumber As Long,
                                                       ByVal TempItemID As Long,
                                                       ByVal TempItemName As String,
                                                       ByVal OldItemSarPay As Decimal,
                                                       ByVal NewItemSarPay As Decimal)
        Await RunTrackedUserItemEntryAsync(Function()
                                               Return UpdateGridFirstSalePriceFromUserAsync(ShouldUseAsyncItemEntryIo(),
                                                                                            TempIDNumber,
                                                                                            TempItemID,
                                                                                            TempItemName,
                                                                                            OldItemSarPay,
                                                                                            NewItemSarPay)
                                           End Function)
    End Sub

    ''' <summary>
    ''' Sets the first sale price, optionally lets the user reprice each extra unit of the item,
    ''' then records history and refreshes one grid row.
    ''' </summary>
    Private Async Function UpdateGridFirstSalePriceFromUserAsync(ByVal useAsyncIO As Boolean,
                                                                 ByVal TempIDNumber As Long,
                                                                 ByVal TempItemID As Long,
                                                                 ByVal TempItemName As String,
                                                                 ByVal OldItemSarPay As Decimal,
                                                                 ByVal NewItemSarPay As Decimal) As Task

        ' The bill number and type are captured before the first await so that later checks
        ' compare against the document open when the edit began.
        Dim BillID = OBJ.ToDec(FatoraID.Text)
        Dim BillType = DocumentType_Sheet

        ' The statements run in this order because the second one copies ItemSar from TblItem into
        ' the default unit row, so it must see the value the first has just written. ERR is
        ' overwritten here, which clears any earlier text.
        ERR = Await RunItemEntrySqlBatchAsync(useAsyncIO, {
                                                "UPDATE TblItem SET ItemSar=" & NewItemSarPay & " WHERE ItemID=" & TempItemID,
                                                "UPDATE TblUnity SET UnitSar=(SELECT TOP(1) ItemSar FROM TblItem WHERE ItemID=TblUnity.ItemID) WHERE UnitDefult=1 AND ItemID=" & TempItemID
                                            })

        ' A failed batch is reported, but execution continues to the currency check below.
        If Not ERR.Trim = "" Then ShowWriterRefusal("FrmFatora.UpdateGridFirstSalePriceFromUserAsync", ERR, "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.")
        ' While the batch was awaited the user may have moved to another bill or item; if the
        ' check fails, nothing else runs.
        If Not IsCurrentGridPriceOperation(BillID, BillType, TempItemID) Then Exit Function

        ' Only the non-default units are loaded; the default unit was already synced by the batch
        ' above.
        Dim ItemUnitTable = Await GetItemEntryDataTableAsync(useAsyncIO,
                                                            "SELECT ItemID, UnitName, UnitID, UnitKmia, UnitSar FROM TblUnity WHERE UnitDefult<>1 AND ItemID=" & TempItemID,
                                                            Nothing)

        ' Checked again because the unit query is another await.
        If Not IsCurrentGridPriceOperation(BillID, BillType, TempItemID) Then Exit Function

        ' The prompt appears only when extra units exist and the current user row has ShowSarPay
        ' equal to 1; otherwise the flow goes straight to history logging.
        If Not IsNothing(ItemUnitTable) AndAlso ItemUnitTable.Rows.Count > 0 AndAlso Not IsNothing(UserDr) AndAlso UserDr("ShowSarPay") = 1 Then
            If XtraMessageBox.Show("هـل تريد تحديث أسـعـار الوحدات الإضافية للصنف ؟", "رسـالة",
                                   MessageBoxButtons.YesNo,
                                   MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Yes Then
                ' Each extra unit gets its own input box, one after another.
                For i = 0 To ItemUnitTable.Rows.Count - 1
                    ' A NULL price becomes 0 in the in-memory row, so ToDec and the input box's
                    ' default both show 0.
                    If IsDBNull(ItemUnitTable.Rows(i).Item("UnitSar")) Then ItemUnitTable.Rows(i).Item("UnitSar") = 0.0

                    Dim FromTilte = ItemUnitTable.Rows(i).Item("UnitName")
                    Dim FromValue = OBJ.ToDec(ItemUnitTable.Rows(i).Item("UnitSar"))
                    ' The box opens prefilled with the unit's current price.
                    Dim FROMQema = XtraInputBox.Show("الـرجـاء إدخـال سعر [ " & FromTilte & " ] ...", "تغيير سعر [ " & FromTilte & " ] ", FromValue)

                    ' A cancelled or blank entry leaves that unit unchanged and moves to the next
                    ' one.
                    If Not IsNothing(FROMQema) AndAlso Not FROMQema.ToString.Trim = "" Then
                        Dim FromQemaT = CalcQema(FROMQema)
                        Dim RunSqlFrom = "UPDATE TblUnity SET UnitSar=" & FromQemaT & " WHERE ItemID=" & ItemUnitTable.Rows(i).Item("ItemID") & " AND UnitID=" & OBJ.ToDec(ItemUnitTable.Rows(i).Item("UnitID")) & ""
                        ' This statement rewrites the default unit to the new price on every
                        ' iteration in which a price is entered.
                        Dim DefRunSql = "UPDATE TblUnity SET UnitSar=" & NewItemSarPay & " WHERE ItemID=" & ItemUnitTable.Rows(i).Item("ItemID") & " AND UnitDefult=1"

                        ' Results are joined with line breaks. If every batch succeeds, ERR holds
                        ' only vbCrLf characters, which Trim removes; for example, two clean units
                        ' give vbCrLf & vbCrLf, and that trims to an empty string, so no refusal
                        ' is shown.
                        ERR = ERR & vbCrLf & Await RunItemEntrySqlBatchAsync(useAsyncIO, {RunSqlFrom, DefRunSql})
                    End If
                Next

                If Not ERR.Trim = "" Then ShowWriterRefusal("FrmFatora.UpdateGridFirstSalePriceFromUserAsync", ERR, "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.")
                ' Checked once more after the per-unit prompts and writes.
                If Not IsCurrentGridPriceOperation(BillID, BillType, TempItemID) Then Exit Function
            End If
        End If

        ' Builds the history text from the form title, the bill number, the old and new prices and
        ' the current time.
        Dim temEditor = "تعديل سعر البيع الأول للصنف: [ " & TempItemID & " - " & TempItemName & " ]  في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ]  من: [ " & OldItemSarPay & " ] إلى: [ " & NewItemSarPay & " ]  عند الساعة: " & Now & " "
        ' FatoraID.Text is read again here instead of using the captured BillID.
        SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "تعديل سعر بيع صنف", temEditor)

        ' Only the row identified by TempIDNumber is redrawn, not the whole grid.
        FillGrid("", TempIDNumber, False, FatoraGridRefreshMode.SingleRow)
    End Function

    ''' <summary>
    ''' Same dispatch pattern as the first price, for the second sale price.
    ''' </summary>
    Private Async Sub DispatchGridSecondSalePriceUpdate(ByVal TempIDNumber As Long,
                                                        ByVal TempItemID As Long,
                                                        ByVal TempItemName As String,
                                                        ByVal OldItemSarPay As Decimal,
                                                        ByVal NewItemSarPay As Decimal)
        Await RunTrackedUserItemEntryAsync(Function()
                                               Return UpdateGridSecondSalePriceFromUserAsync(ShouldUseAsyncItemEntryIo(),
                                                                                             TempIDNumber,
                                                                                             TempItemID,
                                                                                             TempItemName,
                                                                                             OldItemSarPay,
                                                                                             NewItemSarPay)
                                           End Function)
    End Sub

    ''' <summary>
    ''' Writes ItemSarJ and logs the change; this path has no per-unit prompts.
    ''' </summary>
    Private Async Function UpdateGridSecondSalePriceFromUserAsync(ByVal useAsyncIO As Boolean,
                                                                  ByVal TempIDNumber As Long,
                                                                  ByVal TempItemID As Long,
                                                                  ByVal TempItemName As String,
                                                                  ByVal OldItemSarPay As Decimal,
                                                                  ByVal NewItemSarPay As Decimal) As Task

        Dim BillID = OBJ.ToDec(FatoraID.Text)
        Dim BillType = DocumentType_Sheet
        ' The connection string is captured so the method can stop if OBJ.SQLconn points elsewhere
        ' once the batch returns.
        Dim expectedConnectionString = OBJ.SQLconn.ConnectionString

        ' The second statement is the same default-unit sync as in the first-price path and still
        ' copies ItemSar.
        ERR = Await RunItemEntrySqlBatchAsync(useAsyncIO, {
                                                "UPDATE TblItem SET ItemSarJ=" & NewItemSarPay & " WHERE ItemID=" & TempItemID,
                                                "UPDATE TblUnity SET UnitSar=(SELECT TOP(1) ItemSar FROM TblItem WHERE ItemID=TblUnity.ItemID) WHERE UnitDefult=1 AND ItemID=" & TempItemID
                                            })

        If Not ERR.Trim = "" Then ShowWriterRefusal("FrmFatora.UpdateGridSecondSalePriceFromUserAsync", ERR, "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.")
        ' An ordinal comparison, so any change in the string's characters, including case, counts
        ' as a different connection and ends the method.
        If Not String.Equals(expectedConnectionString, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) Then Exit Function
        If Not IsCurrentGridPriceOperation(BillID, BillType, TempItemID) Then Exit Function

        ' Unlike the first-price path, this uses the captured BillID and BillType for both the
        ' message and the history record.
        Dim temEditor = "تعديل سعر البيع الثاني للصنف: [ " & TempItemID & " - " & TempItemName & " ]  في [ " & LblTitel.Text & " ] رقم: [ " & BillID & " ]  من: [ " & OldItemSarPay & " ] إلى: [ " & NewItemSarPay & " ]  عند الساعة: " & Now & " "
        SetUserHistory(BillType, BillID, "تعديل سعر بيع صنف", temEditor)

        FillGrid("", TempIDNumber, False, FatoraGridRefreshMode.SingleRow)
    End Function

    ''' <summary>
    ''' Same dispatch pattern again, routed to the third sale price update.
    ''' </summary>
    Private Async Sub DispatchGridThirdSalePriceUpdate(ByVal TempIDNumber As Long,
                                                       ByVal TempItemID As Long,
                                                       ByVal TempItemName As String,
                                                       ByVal OldItemSarPay As Decimal,
                                                       ByVal NewItemSarPay As Decimal)
        Await RunTrackedUserItemEntryAsync(Function()
                                               Return UpdateGridThirdSalePriceFromUserAsync(ShouldUseAsyncItemEntryIo(),
                                                                                            TempIDNumber,
                                                                                            TempItemID,
                                                                                            TempItemName,
                                                                                            OldItemSarPay,
                                                                                            NewItemSarPay)
                                           End Function)
    End Sub

End Class
