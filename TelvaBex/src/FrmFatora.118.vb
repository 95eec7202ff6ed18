' Clears every item line from the open invoice after lock, permission and confirmation checks,
' then deletes the stored lines and their dependent records and refreshes the form. The click
' handler checks the document state and decides whether serial numbers must also go. It then
' snapshots the grid rows and hands them to ClearInvoiceItemsAsync through
' RunTrackedUserItemEntryAsync. The worker deletes from the database first and stops if the line
' deletion reports an error. Otherwise it resets per-item flags from the snapshot, writes a user
' history entry, refills the grid and runs EditTblFatoraCoreAsync.
Imports ZaldaTor
Imports DevExpress.XtraEditors

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Sub BtnClearGridRows_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnClearGridRows.Click
        ' A document that is not in waiting state 1, is marked deleted, or shows the
        ' completed-document label counts as locked, and the attempt is only reported.
        If TelvaBexModule.OBJ.ToDec(Me.DocumentWait.Text, Nothing) <> 1 OrElse TelvaBexModule.OBJ.ToDec(Me.Del.Text, Nothing) <> 0 OrElse Me.DonDocumentLable.Visible = True Then
            Me.NotifyLockedEditAttempt()
        ElseIf Not SilaPermissionEvaluator.CanExecuteLegacyField("ChRemoveFatoraItem", True) OrElse Me.DonDocumentLable.Visible = True OrElse TelvaBexModule.OBJ.ToDec(Me.FatoraID.Text, Nothing) > 0 AndAlso TelvaBexModule.OBJ.ToDec(Me.DocumentWait.Text, Nothing) <> 1 Then
            '. ودى معلومات لاى شخص يقوم بتعديل الكود الخاص بعمليات الحذف, 
            '. فى حالة لو كانوا عايزين يخلو فيه كناري يقول التفاصيل ايضا بيتم مسحها 
            '. لازم التعديل يكون في التعديل الفردى وتعديل الاصناف
            '. لانى اضفت شرط يمنع المستخدم من تعديل الصنف وهو في طور الانتظار او بعد اكتمال المستند 
            '. قد يؤثر على عملية الحذف
            '. او ممكن تخلى شرط التأكد ان هذا المستخدم له الحق في الحذف في اكمال مستند لانه في حالته سيتم حذف التفاصيل ايضا وهذا غير مقبول
            '. اما بالنسبة للريفرش فيجب ان يتم كتابتة هنا ويتم تفريغ الدالة العمومية للريفرش
            '. لاني لو تركت الريفرش داخل الدالة العمومية سيقوم بعملية الريفرش كل مرة وهذا غير مقبول لان الصنف سيختفي من التفاصيل ومازلنا في طور التعديل
        ElseIf TelvaBexModule.OBJ.ToDec(Me.DocumentWait.Text, Nothing) = 0 AndAlso Not IsNothing(TelvaBexModule.UserDr) AndAlso TelvaBexModule.UserDr("ChRemoveFatoraItem") = 0 Then
            DevExpress.XtraEditors.XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            Dim deleteSerialNumbers As Boolean = False
            ' Serial numbers are considered only when the user can open the serial numbers screen
            ' and the form type is 1, 2, 3, 4, 6, 10, 15 or 16. For example, type 4 with one row
            ' whose serial flag reads 1 sets deleteSerialNumbers, while type 5 never does.
            Dim serialAccess As Boolean = GlobalVariables.FormAccess("الأرقام التسلسلية", False)
            Dim serialFormType As Object = Me.FormType_Number = 1 Or Me.FormType_Number = 2 Or Me.FormType_Number = 3 Or Me.FormType_Number = 4 Or Me.FormType_Number = 6 Or Me.FormType_Number = 10 Or Me.FormType_Number = 15 Or Me.FormType_Number = 16
            If serialAccess AndAlso serialFormType Then
                For i As Integer = 0 To Me.GridView1.RowCount - 1
                    ' The scan stops at the first row whose serial flag converts to 1.
                    If TelvaBexModule.OBJ.ToDec(Me.GridView1.GetRowCellDisplayText(i, Me.colItemHasSerialNumber), Nothing) = 1 Then
                        deleteSerialNumbers = True
                        Exit For
                    End If
                Next
            End If
            ' With serials involved the confirmation is always shown. Otherwise it is skipped when
            ' e is Nothing, so a call that passes Nothing clears without asking.
            If deleteSerialNumbers = True Then
                If DevExpress.XtraEditors.XtraMessageBox.Show("هـل تريد تأكيد إزالة جميع الأصناف مع الأرقام التسلسلية المرتبطـة بها ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
            Else
                If IsNothing(e) = False Then
                    If DevExpress.XtraEditors.XtraMessageBox.Show("سيتم إزالة جميع الأصناف من الـفـاتـورة, هل تريد الإستمرار ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.No Then
                        Exit Sub
                    End If
                End If
            End If
            ' Row values are copied out of the grid now because the worker clears and refills the
            ' grid afterwards. Each value is read as display text and converted with ToDec where a
            ' number is needed.
            Dim clearRows As New List(Of InvoiceClearRowSnapshot)()
            For i As Integer = 0 To Me.GridView1.RowCount - 1
                clearRows.Add(New InvoiceClearRowSnapshot() With {
                    .IDNumber = TelvaBexModule.OBJ.ToDec(Me.GridView1.GetRowCellDisplayText(i, Me.colIDNumber), Nothing),
                    .ItemID = TelvaBexModule.OBJ.ToDec(Me.GridView1.GetRowCellDisplayText(i, Me.colItemID), Nothing),
                    .ItemName = Me.GridView1.GetRowCellDisplayText(i, Me.colItemName),
                    .CarIDNo = Me.GridView1.GetRowCellDisplayText(i, Me.colCarIDNo).ToString(),
                    .CysarexBarcodeID = Me.GridView1.GetRowCellDisplayText(i, Me.colCysarexBarcodeID).ToString()
                })
            Next
            ' These Object values are converted to Long and Integer when passed to
            ' ClearInvoiceItemsAsync.
            Dim clearFatoraID As Object = TelvaBexModule.OBJ.ToDec(Me.FatoraID.Text, Nothing)
            Dim clearDocumentType As Object = Me.DocumentType_Sheet
            ' True makes every database statement in the worker run through the asynchronous IO
            ' path.
            Await Me.RunTrackedUserItemEntryAsync(Function() ClearInvoiceItemsAsync(True, clearRows, clearFatoraID, clearDocumentType, deleteSerialNumbers))
        End If
    End Sub

    ''' <summary>
    ''' Works only from the captured arguments, except FormType_Number, Sheet_ShowCysarex and
    ''' LblTitel, which are still read from the form during the run.
    ''' </summary>
    Private Async Function ClearInvoiceItemsAsync(ByVal useAsyncIO As Boolean, ByVal rows As List(Of InvoiceClearRowSnapshot), ByVal clearFatoraID As Long, ByVal clearDocumentType As Integer, ByVal deleteSerialNumbers As Boolean) As System.Threading.Tasks.Task
        ' When marble details were saved, a draft must be prepared first; if that returns False
        ' nothing is deleted.
        If Me.HasSavedMarbleDetails() = True AndAlso Not (Await Me.PrepareMarbleDraftAsync()) Then
            Return
        End If
        If deleteSerialNumbers Then
            ' Serial numbers are removed before the item lines, matched on invoice ID and document
            ' type.
            TelvaBexModule.ERR = Await Me.RunItemEntrySqlCommandAsync(useAsyncIO, "DELETE FROM TblSerialNumber WHERE FatoraID=" & clearFatoraID.ToString() & " AND DocumentType=" & clearDocumentType.ToString())
        End If
        ' Only visible lines are deleted; rows whose HideRow is set to a nonzero value stay in the
        ' table.
        Dim deleteSql As String = "DELETE FROM TblFatoraHaraka WHERE FatoraID=" & clearFatoraID.ToString() & " AND DocumentType=" & clearDocumentType.ToString() & " AND (HideRow=0 OR HideRow IS NULL)"
        If Me.HasSavedMarbleDetails() = True Then
            ' For saved marble details this call replaces the plain DELETE statement.
            TelvaBexModule.ERR = Await Me.ClearMarbleLinesAsync(clearFatoraID, clearDocumentType)
        Else
            TelvaBexModule.ERR = Await Me.RunItemEntrySqlCommandAsync(useAsyncIO, deleteSql)
        End If
        ' A non-empty ERR ends the run before flags, history or grid are touched, which is why the
        ' message asks the user to reopen the document.
        If TelvaBexModule.ERR.Trim() <> "" Then
            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New System.InvalidOperationException(TelvaBexModule.ERR), "FrmFatora.ClearInvoiceItemsAsync", Me, TelvaBexModule.ERR, "")
            Return
        End If
        ' Only form type 1 also removes percentage rows tied to an item (ItemNisbaID set);
        ' unlinked rows stay. A failure here is captured and shown, but the run continues.
        If Me.FormType_Number = 1 Then
            Await Me.EnsureFatoraItemNisbaSchemaAsync(useAsyncIO)
            Dim nisbaSql As String = "DELETE FROM TblFatoraNisba WHERE FatoraID=" & clearFatoraID.ToString() & " AND DocumentType=" & clearDocumentType.ToString() & " AND ItemNisbaID IS NOT NULL"
            Dim nisbaError As String = Await Me.RunItemEntrySqlCommandAsync(useAsyncIO, nisbaSql)
            If nisbaError.Trim() <> "" Then
                VelratoFailureDiagnostics.Capture(New System.InvalidOperationException(nisbaError), "FrmFatora.ClearInvoiceItemsAsync", "", Nothing)
                DevExpress.XtraEditors.XtraMessageBox.Show("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If
        For Each row As InvoiceClearRowSnapshot In rows
            ' Rows whose ID number converts to 0 get no flag resets at all.
            If row.IDNumber = 0 Then
                Continue For
            End If
            Me.SetItemMelsavel(row.ItemID, 0, False)
            ' The CarSale, CarHajez and CarStore groups are reset together, only when the car
            ' option is 1, the row has a car ID and the form type is in the listed set.
            If TelvaBexModule.ProgDr("SystemEdit_Car") = 1 AndAlso row.CarIDNo.Trim() <> "" AndAlso (Me.FormType_Number = 1 Or Me.FormType_Number = 3 Or Me.FormType_Number = 5 Or Me.FormType_Number = 17 Or Me.FormType_Number = 13 Or Me.FormType_Number = 18 Or Me.FormType_Number = 14 Or Me.FormType_Number = 15) Then
                Await Me.RunItemEntrySqlBatchAsync(useAsyncIO, New String() {
                    "UPDATE TblItem SET CarSale=0, CarSaleName=NULL, CarSaleDate=NULL WHERE ItemID=" & row.ItemID,
                    "UPDATE TblItem SET CarHajez=0, CarHajezName=NULL, CarHajezDate=NULL WHERE ItemID=" & row.ItemID,
                    "UPDATE TblItem SET CarStore=0, CarStoreName=NULL, CarStoreDate=NULL WHERE ItemID=" & row.ItemID})
            End If
            ' The outer test admits eight form types, but only type 1 actually resets BarcodeSale
            ' for the row's barcode.
            If Me.Sheet_ShowCysarex = 1 AndAlso TelvaBexModule.OBJ.ToDec(row.CysarexBarcodeID, Nothing) <> 0 AndAlso (Me.FormType_Number = 1 Or Me.FormType_Number = 3 Or Me.FormType_Number = 5 Or Me.FormType_Number = 17 Or Me.FormType_Number = 14 Or Me.FormType_Number = 13 Or Me.FormType_Number = 18 Or Me.FormType_Number = 15) Then
                If Me.FormType_Number = 1 Then
                    Await Me.RunItemEntrySqlCommandAsync(useAsyncIO, "UPDATE TblBarcode SET BarcodeSale=0 WHERE BarcodeID=" & CLng(TelvaBexModule.OBJ.ToDec(row.CysarexBarcodeID, Nothing)))
                End If
            End If
        Next
        ' The history text combines the form title, the invoice ID and the current time.
        Dim historyText As String = "إزالة جميع الأصناف من [ " & Me.LblTitel.Text & " ] رقم: [ " & clearFatoraID & " ]  عند الساعة:  " & Now() & "  "
        TelvaBexModule.SetUserHistory(clearDocumentType, clearFatoraID, "إزالة جميع الأصناف", historyText)
        ' Details are cleared, the grid is reloaded in full, and only then does
        ' EditTblFatoraCoreAsync run with 1 and True.
        Me.ClearItemDetails(False)
        Me.FillGrid("", -1, False, FatoraGridRefreshMode.Full)
        Await Me.EditTblFatoraCoreAsync(useAsyncIO, 1, True)
    End Function

End Class
