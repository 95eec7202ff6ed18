' Handles two invoice actions: turning an invoice into a final document, and resetting its
' exchange rate from linked payment receipts, plus the follow-up after a currency change.
' Finalization first runs the store and proforma gates, then saves a new or draft document through
' FatoraDonAsync and waits for posting. Only then does SaveNewFatora create the final document
' chosen by the button Tag. Both async currency paths snapshot the invoice ID, document type and
' connection string before awaiting DispatchFatoraCurrencyChangeAsync, and stop if any of them
' changed.
Imports DevExpress.DataProcessing
Imports DevExpress.Utils.About.ModuleInfo
Imports DevExpress.Utils.DragDrop
Imports DevExpress.XtraBars.Navigation
Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.XtraTreeList.Columns
Imports Newtonsoft.Json
Imports Npgsql
Imports System.Net.WebRequestMethods
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ProgressBar
Imports DevExpress.PivotGrid.PLinq

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' زر إعتماد فاتورة
    ''' </summary>
    Private Async Sub BtnSaveAsFinalFatora_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSaveAsFinalFatora.Click

        ' Store classification is synced before HandleStoreFinal and ProformaConvertGate run;
        ' either gate returning True ends the click.
        SyncClassificationFromStore()
        If HandleStoreFinal() Then Exit Sub
        If ProformaConvertGate() Then Exit Sub

        'اعتماد فاتورة إرجاع : 
        If FormType_Number = 5 Or FormType_Number = 17 Or FormType_Number = 13 Or FormType_Number = 18 Then

            ' A Nothing e means the handler was called from code rather than by a click, so the
            ' confirmation is skipped.
            If Not IsNothing(e) Then
                If DevExpress.XtraEditors.XtraMessageBox.Show("هـل تريد إعتماد الـفـاتـورة كفاتورة نهائية ؟", "رسـالة", MessageBoxButtons.YesNo,
                                  MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.No Then Exit Sub
            End If

            ' Saving happens only when the document is new, still a draft, deleted, or a deleted
            ' document is on display. Otherwise the stored invoice is used as it is. A failed save
            ' or posting wait stops finalization.
            If Not (OBJ.ToDec(FatoraID.Text) > 0 AndAlso OBJ.ToDec(DocumentWait.Text) <> 1 AndAlso OBJ.ToDec(Del.Text) = 0 AndAlso Not DeletedDocumentShown()) Then
                If Not Await FatoraDonAsync(True, False) Then Exit Sub
                If Not Await WaitPendingInvoicePostingAsync("تعذر اعتماد الفاتورة") Then Exit Sub
            End If

            ' Checked again because the save above may have changed the proforma state.
            If ProformaConvertGate() Then Exit Sub 'الفاتورة الاولية اعتمدت
            ' The button Tag picks the final document kind: 1 for "FinalFatoraPay" and 2 for
            ' "FinalFatoraShra". Any other Tag creates nothing, though the reload below still
            ' runs.
            If BtnSaveAsFinalFatora.Tag.ToString.Trim = "FinalFatoraPay" Then
                SaveNewFatora("FinalFatoraPay", 1, 0)
            ElseIf BtnSaveAsFinalFatora.Tag.ToString.Trim = "FinalFatoraShra" Then
                SaveNewFatora("FinalFatoraShra", 2, 0)
            End If
            ReloadAfterProformaConversion()

        Else

            ' Other form types only act on index 2. Confirming moves the type to index 1 before
            ' saving; No or Cancel leaves it unchanged.
            If FatoraType.SelectedIndex = 2 Then '"فاتورة حجز"
                If DevExpress.XtraEditors.XtraMessageBox.Show("هـل تريد اعتماد فاتورة الحـجــز ؟", "رسـالة", MessageBoxButtons.YesNoCancel,
                                 MessageBoxIcon.Exclamation) <> System.Windows.Forms.DialogResult.Yes Then Exit Sub

                FatoraType.SelectedIndex = 1
                If Not Await FatoraDonAsync(True, False) Then Exit Sub
                If Not Await WaitPendingInvoicePostingAsync("تعذر اعتماد الفاتورة") Then Exit Sub
            End If

        End If

    End Sub

    ''' <summary>
    ''' اكمال تغيير عملة الفاتورة بعد الرجوع
    ''' </summary>
    Private Async Sub CompleteFatoraCurrencyChange(ByVal OldCurrName As String, ByVal TempOldCurrSarf As Decimal, ByVal TempOldCurrID As Long)
        ' Snapshot of the loaded document. If another invoice is opened or the connection switches
        ' during the await, the history entry and the clearing below are skipped.
        Dim _loadedFatoraID As Object = OBJ.ToDec(FatoraID.Text)
        Dim _loadedDocumentType As Object = DocumentType_Sheet
        Dim _loadedConnectionString As String = OBJ.SQLconn.ConnectionString
        Await DispatchFatoraCurrencyChangeAsync(TempOldCurrSarf, TempOldCurrID)
        If _loadedFatoraID <> OBJ.ToDec(FatoraID.Text) OrElse _loadedDocumentType <> DocumentType_Sheet OrElse
           Not String.Equals(_loadedConnectionString, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) Then Exit Sub
        ItemBarcode.Select()
        ItemBarcode.SelectAll()

        Dim NewCurrName As String = CurrName.Text.Trim
        ' History is written only for a saved invoice with a nonzero ID, recording the old and new
        ' currency names and the current time.
        If OBJ.ToDec(FatoraID.Text) <> 0 Then
            Dim Texts As String = "تعديل العملة في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ] "
            Texts &= " من: [ " & OldCurrName & " ] إلى: [ " & NewCurrName & " ]  عند الساعة: " & Now() & " "
            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "تعديل العملة", Texts)
        End If

        ClearItemDetails(False)

    End Sub

    Private Async Sub BtnSetSarSarf_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSetSarSarf.Click

        ' Runs only on form type 2, with the draft tool open, the done label hidden, and the
        ' invoice unsaved or still a draft.
        If OpenInvoiceDraftTool() Is Nothing OrElse DonDocumentLable.Visible OrElse (OBJ.ToDec(FatoraID.Text) > 0 AndAlso OBJ.ToDec(DocumentWait.Text) <> 1) OrElse FormType_Number <> 2 Then Exit Sub

        'إعادة ضبط سعر الصرف بناءً على سعر الصرف من قيود الدفع المرتبطة بالفاتورة إلاّ في العملة الرئيسية :
        Dim NewCurrSarf As Object = OBJ.ToDec(0)
        Dim NewCurrName As String = CurrName.Text.Trim
        ' The old rate and currency are captured before CurrSarf is overwritten, so the dispatch
        ' below receives the pre-change values.
        Dim TempOldCurrSarf As Object = OBJ.ToDec(CurrSarf.Text)
        Dim TempOldCurrID As Object = OBJ.ToDec(CurrID.Text)
        Dim TempFatoraCurrTotalMoneyByEsal As Double = 0 'مجموع المدفوعات على الفاتورة بعملة الفاتورة
        Dim TempFatoraTotalAfterSafy As Double = 0 'اجمالي الفاتورة بعد الخصم
        Dim TempFC_Currency As Double = 0
        ' Any currency other than the program's main currency gets a rate derived from the
        ' payments; the main currency is fixed at 1.
        If OBJ.ToDec(CurrID.Text) <> ProgDr("CurrID") Then

            'يجب التأكد أن مجموع المدفوعات على الفاتورة بعملة الفاتورة لا تستطيع ان تغطي اجمالي الفاتورة بعد الخصم :
            Dim TempSqlDr As String = "SELECT SUM(EsalAlqema) AS EsalAlqema FROM TblEsal a JOIN TblEsalAndFatora b "
            TempSqlDr &= "ON (a.EsalID=b.EsalID AND a.DocumentType=b.EsalDocumentType)  WHERE b.FatoraID=" & OBJ.ToDec(FatoraID.Text)
            TempSqlDr &= " AND b.FatoraDocumentType=" & OBJ.ToDec(DocumentType_Sheet) & " AND a.DocumentWait<>1 AND a.Del<>1"
            TempFatoraCurrTotalMoneyByEsal = OBJ.ToDec(OBJ.GetValue(TempSqlDr, "EsalAlqema"), "n4")

            ' Only receipts whose CurrID matches the invoice currency are summed here; this total
            ' feeds the equality check further down.
            Dim TempSqlDr0 As String = "SELECT SUM(CurrEsalAlqema) AS EsalAlqema FROM TblEsal a JOIN TblEsalAndFatora b "
            TempSqlDr0 &= "ON (a.EsalID=b.EsalID AND a.DocumentType=b.EsalDocumentType)  WHERE b.FatoraID=" & OBJ.ToDec(FatoraID.Text)
            TempSqlDr0 &= " AND b.FatoraDocumentType=" & OBJ.ToDec(DocumentType_Sheet) & " AND a.CurrID=" & OBJ.ToDec(CurrID.Text)
            TempSqlDr0 &= " AND a.DocumentWait<>1 AND a.Del<>1"
            TempFC_Currency = OBJ.ToDec(OBJ.GetValue(TempSqlDr0, "EsalAlqema"), "n4")

            ' Sums the net amounts of every invoice of this document type linked to any receipt of
            ' this invoice, since one receipt can cover several invoices.
            Dim TempSqlDr1 As String = "SELECT SUM(CurrFatoraAlsafy) AS CurrFatoraAlsafy FROM TblFatora a " &
             " WHERE a.FatoraID IN (SELECT FatoraID FROM TblEsalAndFatora WHERE EsalID IN (SELECT EsalID FROM TblEsalAndFatora WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text) & " AND FatoraDocumentType=" & OBJ.ToDec(DocumentType_Sheet) & "))" &
             " AND DocumentType=" & OBJ.ToDec(DocumentType_Sheet) & " AND a.DocumentWait<>1 AND a.Del<>1"
            TempFatoraTotalAfterSafy = OBJ.ToDec(OBJ.GetValue(TempSqlDr1, "CurrFatoraAlsafy"), "n4")

            ' The rate is the EsalAlqema total over the linked net total, formatted "n4"; for
            ' example 3750 and 1000 give 3.7500.
            NewCurrSarf = OBJ.ToDec(TempFatoraCurrTotalMoneyByEsal / TempFatoraTotalAfterSafy, "n4")

        Else
            NewCurrSarf = 1
        End If

        ' In the main-currency branch both sums stay 0 and pass. Otherwise the invoice-currency
        ' receipts must exactly equal the linked net total, or nothing is changed.
        If TempFC_Currency <> TempFatoraTotalAfterSafy Then
            DevExpress.XtraEditors.XtraMessageBox.Show("إجمالي المدفوعات على الفاتورة لا يساوي صافي قيمة الفاتورة, الرجاء التأكد", "رسـالة", MessageBoxButtons.OK,
                                 MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        CurrSarf.Text = OBJ.ToDec(NewCurrSarf, "n4")
        ' Keeps the text before the first "-" and appends the new rate, so "USD - 3.6000" becomes
        ' "USD - 3.7500".
        CurrName.Text = CurrName.Text.Split("-")(0) & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
        Dim _loadedFatoraID As Object = OBJ.ToDec(FatoraID.Text)
        Dim _loadedDocumentType As Object = DocumentType_Sheet
        Dim _loadedConnectionString As String = OBJ.SQLconn.ConnectionString
        Await DispatchFatoraCurrencyChangeAsync(TempOldCurrSarf, TempOldCurrID)
        If _loadedFatoraID <> OBJ.ToDec(FatoraID.Text) OrElse _loadedDocumentType <> DocumentType_Sheet OrElse
           Not String.Equals(_loadedConnectionString, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) Then Exit Sub
        DevExpress.XtraEditors.XtraMessageBox.Show("تم تعديل سعر صرف الفاتورة من [ " & TempOldCurrSarf & " ]  الي [ " & NewCurrSarf & " ] بنجاح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)

        ' The draft is saved without posting only if the draft tool is still open after the
        ' dispatch.
        If OpenInvoiceDraftTool() IsNot Nothing Then
            SaveInvoiceDraftWithoutPosting()
        End If

    End Sub

End Class
