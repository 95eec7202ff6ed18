' Handles three interactions on the invoice form: changing the finished-production store through a
' search dialog, deleting grid lines from the keyboard, and showing an item's cost on hover. The
' store change passes a chain of guards. For a saved document it writes the new store ID to the
' database before updating the text boxes, then refreshes the grid and records a history entry.
' The cost display loads the last purchase price and the document's added-charge rows in one
' batch. It drops that result if a newer request started or any captured screen value changed
' during the await.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Partial Public Class FrmFatora
    Inherits XtraForm

    Private Async Sub EntajStoreName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles EntajStoreName.ButtonClick
        ' The editor's delete button is handled as a Delete key press on the same editor, after
        ' the click is marked on the sender.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EntajStoreName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        If EntajStoreName.ReadOnly Then
            Exit Sub
        End If
        If ManufacturingDraftEditable() = False Then
            Exit Sub
        End If
        If HasPendingItemEntry() Then
            Exit Sub
        End If

        If Not UserDr Is Nothing Then
            ' A zero ChangeStore value on the user row blocks the change; with no user row the
            ' change is allowed.
            If OBJ.ToDec(UserDr("ChangeStore")) = 0 Then
                Exit Sub
            End If
        End If

        If IsIntegratedExpenseDocument AndAlso Not EnsurePendingFatoraTotalsBeforeSave() Then
            Exit Sub
        End If

        Dim oldNumber As New String("")
        ' The snapshot is read before the dialog opens and is later passed to the save. For a
        ' saved integrated expense document, a blank snapshot means the document is still being
        ' read, so the change is refused.
        oldNumber = GetInvoiceDocumentSnapshot(OBJ.SQLconn.ConnectionString, OBJ.ToDec(FatoraID.Text), DocumentType_Sheet)
        If IsIntegratedExpenseDocument AndAlso OBJ.ToDec(FatoraID.Text) > 0 AndAlso String.IsNullOrWhiteSpace(oldNumber) Then
            XtraMessageBox.Show("انتظر اكتمال قراءة المذكرة قبل تغيير مخزن الإنتاج.", "مخزن الإنتاج")
            Exit Sub
        End If

        Dim oldName As String = EntajStoreName.Text.Trim()

        Dim no As Long
        Using FormSearch As New FrmSearch
            FormSearch.Query = "SELECT StoreID AS i, StoreID AS no, StoreName AS name FROM TblStore WHERE 1=1" & DocumentStoreCondition() & " "
            FormSearch.GridView1.Columns.ColumnByName("colName").Caption = "اسم مخزن الإنتاج التـام"
            FormSearch.ShowDialog()
            no = FormSearch.ReturnedNo
            ' A returned number of 0 means nothing was picked, so every field keeps its old value.
            If no = 0 Then
                Exit Sub
            End If

            ' Only a saved document with a production line ID is written to the database here. If
            ' that save fails, the method exits before the boxes change and before is_Dirty is
            ' set. An unsaved document only updates the boxes.
            If OBJ.ToDec(FatoraID.Text) > 0 AndAlso OBJ.ToDec(EntajIDNumber.Text) > 0 Then
                Try
                    Await RunTrackedUserItemEntryAsync(
                        Function() SaveUserChangeStoreIdAsync(
                            oldNumber,
                            OBJ.SQLconn.ConnectionString,
                            OBJ.ToDec(FatoraID.Text),
                            DocumentType_Sheet,
                            no))
                Catch ex As Exception
                    FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", ex, "FrmFatora.EntajStoreName_ButtonClick", Me, "", "")
                    Exit Sub
                End Try
            End If

            is_Dirty = True
            EntajStoreID.Text = no
            EntajStoreName.Text = FormSearch.ReturnedName

        End Using

        If IsIntegratedExpenseDocument AndAlso OBJ.ToDec(FatoraID.Text) > 0 Then
            FillGrid(, , , FatoraGridRefreshMode.Full)
        End If

        ' With an item already chosen, the barcode box is cleared for the next scan; otherwise the
        ' user is sent to pick an item.
        If OBJ.ToDec(EntajItemID.Text) <> 0 Then
            ItemBarcode.Text = ""

            ItemBarcode.Select()
        Else
            EntajItemName.Select()
        End If
        Dim newNumber As String = EntajStoreName.Text.Trim()

        ' History is written only for a numbered document and records the old and new store names.
        If OBJ.ToDec(FatoraID.Text) <> 0 Then
            Dim massageBody As String = "تعديل مخزن الإنتاج التـام في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ] "
            massageBody &= " من: [ " & oldName & " ] إلى: [ " & newNumber & " ]  عند الساعة: " & Now() & " "
            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "تعديل مخزن الإنتاج التـام", massageBody)
        End If

    End Sub

    Private Async Sub GridControl1_KeyDown(sender As Object, e As KeyEventArgs) Handles GridControl1.KeyDown
        Dim handledByShortcut As Boolean = Await HandleInvoiceLineOrderKeyAsync(e)
        If handledByShortcut Then
            Exit Sub
        End If
        ' Delete removes the line only when no cell editor is open, so a Delete press inside a
        ' cell stays with the editor.
        If e.KeyCode = Keys.Delete AndAlso Not GridView1.IsEditing AndAlso GridView1.ActiveEditor Is Nothing Then
            BtnDeleteItem_Click(Nothing, Nothing)
        End If
    End Sub

    Private Async Function ShowItemCostAsync() As Task
        ' Each call takes a new version number, so a later hover makes an earlier pending result
        ' stale.
        Dim showVersion As Long = Threading.Interlocked.Increment(_itemCostDisplayVersion)
        Dim itemID As Object = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID))
        ' Continues only when there is no user row or BarMojmalDakhl equals 1.
        If Not (IsNothing(UserDr) OrElse UserDr("BarMojmalDakhl") = 1) Then Exit Function
        ' A zero rate becomes 1 to keep the division below valid. For example, cost 30 at rate 1.5
        ' shows 20.000.
        If OBJ.ToDec(CurrSarf.Text) = 0 Then CurrSarf.Text = 1
        ' These values are captured before the await and compared again afterwards.
        Dim uiVersion As Long = _shortcutDocumentVersion
        Dim documentNumber As Object = OBJ.ToDec(FatoraID.Text)
        Dim documentType As Object = OBJ.ToDec(Me.DocumentType.Text)
        Dim uiExchangeRate As Object = OBJ.ToDec(CurrSarf.Text)
        Dim uiSalesTax As Object = OBJ.ToDec(CurrFatoraAlsafy.Text)
        Dim uiUnitCost As Object = OBJ.ToDec(OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemCost)) / uiExchangeRate, "n3")
        ShowItemCost.Text = uiUnitCost
        ItemLastSarShra.Text = ""

        ' Finds the newest purchase line for the item on sheet types 2, 6 or 14 that is not
        ' waiting or deleted. The price is CurrSar per unit, with a zero or null unit count taken
        ' as 1, followed by the currency name.
        Dim CMD1 As String = "SELECT TOP(1) (CONVERT(nVarchar, FORMAT(CurrSar/ISNULL(NULLIF(UnitKmia, 0), 1), 'n3')) + ' ' + CONVERT(nVarchar, (SELECT CurrName FROM TblCurrency WHERE CurrID=b.CurrID))) As LastItemSarShra FROM TblFatoraHaraka a JOIN TblFatora b" &
                " ON ( a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType) JOIN TblSheet s ON a.DocumentType=s.SheetID WHERE a.ItemID=" & itemID & " " &
                "AND   (s.DocumentType=2 OR s.DocumentType=6 OR s.DocumentType=14) AND a.KmiaShra>0 AND ISNULL(a.KmiaPay,0)=0 AND ISNULL(s.StopFatoraHaraka,0)<>1 " &
                "AND (s.DocumentType=2 OR s.DocumentType=6 OR s.DocumentType=14) AND a.KmiaShra>0 AND ISNULL(a.KmiaPay,0)=0 AND ISNULL(s.StopFatoraHaraka,0)<>1 " &
                "AND b.DocumentWait<>1 AND b.Del<>1 " &
                "ORDER BY b.DocumentDate DESC, a.IDNumber DESC"

        ' Loads the added-charge rows of the current document.
        Dim CMD2 As String = "SELECT * FROM TblFatoraNisba WHERE FatoraID=" & documentNumber & " AND DocumentType=" & documentType & ""

        Dim ds As DataSet
        Try
            ds = Await VelratoReadOnlyDataLoader.ExecuteDataSetBatchAsync({CMD1, CMD2}, InvoiceMinimumRowHeight)
        Catch
            ' On a load error the box keeps the bare unit cost and the last price stays blank.
            Exit Function
        End Try

        Using ds
            ' Any changed value or a newer request means the loaded data no longer matches the
            ' screen, so nothing is shown.
            If showVersion <> Threading.Interlocked.Read(_itemCostDisplayVersion) _
                OrElse IsDisposed _
                OrElse Disposing _
                OrElse uiVersion <> _shortcutDocumentVersion _
                OrElse documentNumber <> OBJ.ToDec(FatoraID.Text) _
                OrElse documentType <> OBJ.ToDec(Me.DocumentType.Text) _
                OrElse itemID <> OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID)) _
                OrElse uiExchangeRate <> OBJ.ToDec(CurrSarf.Text) _
                OrElse uiSalesTax <> OBJ.ToDec(CurrFatoraAlsafy.Text) Then
                Exit Function
            End If
            If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 AndAlso Not IsDBNull(ds.Tables(0).Rows(0)("LastItemSarShra")) Then
                ItemLastSarShra.Text = ds.Tables(0).Rows(0)("LastItemSarShra").ToString()
            Else
                ItemLastSarShra.Text = ""
            End If
            If ds.Tables.Count > 1 Then
                Dim dt As DataTable = ds.Tables(1)
                If dt.Rows.Count > 0 Then
                    Dim totalNisbaValue As Double = 0
                    For i = 0 To dt.Rows.Count - 1
                        Dim value As Double = 0
                        Dim txt As Object = dt.Rows(i)("NisbaQema")
                        ' A value containing % is taken as a percentage of CurrFatoraAlsafy; any
                        ' other value is a fixed amount. With 500, "10%" gives 50 and "7" gives 7,
                        ' so a unit cost of 20 shows 77.000.
                        If txt.Contains("%") Then
                            value = uiSalesTax * (OBJ.ToDec(txt.Split("%")(0)) / 100)
                        Else
                            value = OBJ.ToDec(txt)
                        End If
                        totalNisbaValue += value
                    Next
                    Dim totalNisbaValueStr As Object = OBJ.ToDec(totalNisbaValue, "n3")
                    ShowItemCost.Text = OBJ.ToDec(OBJ.ToDec(uiUnitCost) + totalNisbaValueStr, "n3")
                End If
            End If
        End Using
    End Function

    Private Async Sub ShowItemCost_MouseEnter(sender As Object, e As EventArgs) Handles ShowItemCost.MouseEnter, ItemLastSarShra.MouseEnter
        ' Hovering over either cost box starts a new lookup.
        Await ShowItemCostAsync()
    End Sub

End Class
