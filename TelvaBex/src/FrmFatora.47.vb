' Grid mouse events and invoice-level buttons for the invoice form. A double-click in GridView7
' opens the chosen invoice through FatoraID_DoubleClick. A middle-click in GridView1 edits the
' focused line's additions or product description, reloads the grid, saves, and writes a
' user-history entry. The mouse wheel moves the focused row instead of scrolling. The copy and
' convert buttons call SaveNewFatora with different target form types and sheet values.
Imports DevExpress.XtraEditors

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub GridView7_DoubleClick(sender As Object, e As EventArgs) Handles GridView7.DoubleClick
        Try
            ' A zero ID ends the handler, so rows without a usable invoice ID do nothing.
            Dim FID = OBJ.ToDec(GridView7.GetFocusedRowCellDisplayText(colFatoraID), Nothing)
            If FID = 0 Then Exit Sub
            ' The ID is passed as the third argument, with Nothing for sender and e.
            FatoraID_DoubleClick(Nothing, Nothing, CStr(FID))
        Catch ex As Exception
            ' Any exception is shown through ShowFailure, tagged with this handler's name.
            FrmVelratoErrorDetails.ShowFailure("تعذر عرض البيانات. أعد فتح الشاشة ثم حاول مرة أخرى.", ex, "FrmFatora.GridView7_DoubleClick", Me, "", "")
        End Try
    End Sub

    Private Sub GridView1_MouseDown(sender As Object, e As MouseEventArgs) Handles GridView1.MouseDown
        If e.Button = MouseButtons.Middle AndAlso DonDocumentLable.Visible = False Then
            ' Editing is blocked only when the invoice has a positive ID and DocumentWait is not
            ' 1. For example, FatoraID 15 with DocumentWait 0 is blocked, while DocumentWait 1
            ' allows editing.
            If Not (OBJ.ToDec(FatoraID.Text, Nothing) > 0 AndAlso OBJ.ToDec(DocumentWait.Text, Nothing) <> 1) Then
                ' The column comes from the click position, but every row value below is read from
                ' the focused row.
                Dim hi As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = CType(sender, DevExpress.XtraGrid.Views.Grid.GridView).CalcHitInfo(e.Location)
                Dim TempIDNumber = GridView1.GetFocusedRowCellDisplayText(colIDNumber)
                If TempIDNumber <> "" AndAlso hi.Column IsNot Nothing Then
                    Dim TempColumnName As String = hi.Column.Name
                    Dim TempColumnCaption As String = hi.Column.Caption
                    Dim TempItemID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID), Nothing)
                    Dim TempItemName = GridView1.GetFocusedRowCellDisplayText(colItemName)
                    ' Lines without an item ID are ignored even when an IDNumber exists.
                    If TempItemID <> 0 Then
                        If TempColumnName = colItemName.Name Then
                            Dim FrmSearch As New FrmAledafat
                            FrmSearch.TempFatoraIDNumber = CLng(TempIDNumber)
                            FrmSearch.TempTxtEdafat = GridView1.GetFocusedRowCellDisplayText(colItemAledafat)
                            FrmSearch.TempItemSar = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemSar), Nothing)
                            FrmSearch.ShowDialog(Me)
                            ' This runs after the dialog closes, so an empty additions text leaves
                            ' the additions amount at zero.
                            If FrmSearch.TempTxtEdafat = "" Then FrmSearch.TempTxtEdafatSar = 0
                            ' The full refresh passes the line's IDNumber so the grid can return
                            ' to that line before the invoice is saved.
                            ClearItemDetails(False)
                            FillGrid("", TempIDNumber, False, FatoraGridRefreshMode.Full)
                            EditTblFatora(1, False)
                            ' The history text is built before Dispose because it reads
                            ' TempTxtEdafat from the dialog.
                            Dim HistoryLogText = "تعديل إضافات الصنف: [ " & TempItemID & " - " & TempItemName & " ]  في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text, Nothing) & " ]  إلى: [ " & FrmSearch.TempTxtEdafat & " ]  عند الساعة: " & Now & " "
                            FrmSearch.Dispose()
                            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text, Nothing), "تعديل إضافات الصنف", HistoryLogText)
                        ElseIf TempColumnName = colItemBayan.Name Then
                            Dim FrmSearch As New FrmSearch
                            ' Every non-empty ItemBayan already used for this document type is
                            ' offered as a suggestion, with i and no fixed at 0.
                            FrmSearch.Query = "SELECT i=0, no=0, ItemBayan AS name FROM TblFatoraHaraka WHERE  DocumentType=" & DocumentType_Sheet & " AND ItemBayan<>'' AND ItemBayan IS NOT NULL"
                            FrmSearch.GridView1.Columns.ColumnByName("colName").Caption = "بيان المنتج"
                            Dim HistoryLogText As String
                            Try
                                FrmSearch.ShowDialog()
                                ' Exit Sub inside the Try still runs the Finally block, so the
                                ' dialog is disposed and no history entry is written.
                                If FrmSearch.ReturnedName = "" Then Exit Sub
                                ' Single quotes are doubled so the chosen text fits inside the SQL
                                ' string literal.
                                ERR = RunInvoiceMovementCellSql("UPDATE TblFatoraHaraka SET ItemBayan='" & Replace(FrmSearch.ReturnedName, "'", "''") & "' WHERE IDNumber=" & TempIDNumber)
                                If FormType_Number = 10 Then
                                    ERR &= RunInvoiceMovementCellSql("UPDATE TblFatoraHaraka SET ItemBayan='" & Replace(FrmSearch.ReturnedName, "'", "''") & "' WHERE IDNumber=" & TempIDNumber + 1)
                                End If
                                ' Errors from both updates accumulate in ERR. A failure is
                                ' reported, yet the grid refresh and history logging still run.
                                If ERR.Trim <> "" Then
                                    FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", New InvalidOperationException(ERR), "FrmFatora.GridView1_MouseDown", Me, ERR, "")
                                End If
                                FillGrid("", CStr(TempIDNumber), False, FatoraGridRefreshMode.Full)
                                HistoryLogText = "تعديل بيان المنتج: [ " & TempItemID & " - " & TempItemName & " ]  في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text, Nothing) & " ]  إلى: [ " & FrmSearch.ReturnedName & " ]  عند الساعة: " & Now & " "
                            Finally
                                FrmSearch.Dispose()
                            End Try
                            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text, Nothing), "تعديل بيان المنتج", HistoryLogText)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub GridView1_MouseWheel(sender As Object, e As MouseEventArgs) Handles GridView1.MouseWheel
        If GridView1.RowCount > 0 Then
            GridView1.Focus()
            Dim CurrentRow = GridView1.FocusedRowHandle
            ' A positive delta (wheel up) moves focus one row up, and the first and last rows act
            ' as limits.
            If e.Delta > 0 Then
                If CurrentRow > 0 Then GridView1.FocusedRowHandle = CurrentRow - 1
            Else
                If CurrentRow < GridView1.RowCount - 1 Then GridView1.FocusedRowHandle = CurrentRow + 1
            End If
            ' Marking the event handled stops the grid from also scrolling.
            DevExpress.Utils.DXMouseEventArgs.GetMouseArgs(e).Handled = True
        End If
    End Sub

    Private Sub BtnCopyFatora_Click(sender As Object, e As EventArgs) Handles BtnCopyFatora.Click
        ' Copying needs a saved invoice with a nonzero ID.
        If OBJ.ToDec(FatoraID.Text, Nothing) = 0 Then Exit Sub
        Dim Msg As New FrmMessageList
        Msg.Text = "فـاتـورة مماثلة"
        Msg.lbl_text.Text = "الـرجـاء إخـتـيار الإجراء المطلـوب"
        Msg.Btn1.Text = "نسخ في الدفتر نفسه"
        Msg.Btn2.Text = "نسخ إلى نوع أو دفتر آخر"
        Msg.Btn3.Text = "إلـغــاء"

        Try
            Msg.ShowDialog(Me)
            ' Btn1 copies with the current form type and sheet; Btn2 passes zeros for both. Btn3
            ' or closing the dialog does nothing.
            If Msg.ResponseButton = "Btn1" Then
                SaveNewFatora("CopyFatora", FormType_Number, DocumentType_Sheet)
            ElseIf Msg.ResponseButton = "Btn2" Then
                SaveNewFatora("CopyFatora", 0, 0)
            End If
        Finally
            Msg.Dispose()
        End Try
    End Sub

    Private Sub BtnConvertToFatoraPay_Click(sender As Object, e As EventArgs) Handles BtnConvertToFatoraPay.Click
        ' Form type 2 converts to type 1 and type 16 converts to type 15; other form types are
        ' ignored.
        If FormType_Number = 2 Then
            ' A caller passing Nothing for e skips the question, and any answer other than No
            ' proceeds.
            If IsNothing(e) OrElse XtraMessageBox.Show("هـل تريد تحويل هذه الفاتورة إلى فاتوة مبيعات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.No Then
                SaveNewFatora("ConvertToFatoraPay", 1, 0)
            End If
        ElseIf FormType_Number = 16 Then
            If IsNothing(e) OrElse XtraMessageBox.Show("هـل تريد تحويل إذن الإستلام إلى إذن صرف ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.No Then
                SaveNewFatora("ConvertToFatoraPay", 15, 0)
            End If
        End If
    End Sub

End Class
