' Adds the slabs chosen in a selection dialog to the open sheet invoice, takes the edit lease on a
' branch document, and saves and shows the admission number linked to an invoice. Before each
' await, the code records form state such as the connection string, invoice number and document
' type. After the await it checks that state again and quietly stops if the form has moved on.
' Slab insertion rereads the chosen barcodes from TblBarcode and copies current sale and dimension
' values onto the requested rows. It then enters the rows one at a time through EnterItemCoreAsync
' and watches _completedNativeItemSaves to detect a stop.
Imports DevExpress.XtraEditors

Partial Public Class FrmFatora
    Inherits XtraForm

    Private Async Function InsertSelectedSlabsAsync(rows As DataTable, useAsyncWriter As Boolean) As Task
        ' An empty or missing selection inserts nothing.
        If rows Is Nothing OrElse rows.Rows.Count = 0 Then Return

        ' Removes duplicate ids and keeps the first row for each. For example, ids 5, 7, 5 give
        ' rows 5 and 7. A non-positive id aborts the whole batch before anything is read or
        ' inserted.
        Dim requestedRows As DataTable = rows.Clone()
        Dim selectedIds As New HashSet(Of Long)
        For Each row As DataRow In rows.Rows
            Dim barcodeId As Long = CLng(OBJ.ToDec(row("BarcodeID"), Nothing))
            If barcodeId <= 0 Then Throw New InvalidOperationException("هوية اللوح غير صحيحة. أعد فتح الاختيار.")
            If selectedIds.Add(barcodeId) Then requestedRows.ImportRow(row)
        Next
        rows = requestedRows

        ' These values are recorded before the await so the code can detect a connection, invoice
        ' or document type switch that happens while the query runs.
        Dim snapshotConnectionString = OBJ.SQLconn.ConnectionString
        Dim snapshotInvoiceNumber = CLng(OBJ.ToDec(FatoraID.Text, Nothing))
        Dim snapshotDocumentType = CLng(DocumentType_Sheet)

        Dim snapshotBarcodes = rows.AsEnumerable().
            Select(Function(row) CLng(OBJ.ToDec(row("BarcodeID"), Nothing))).
            Distinct().ToArray()
        ' The IN list is built from the deduplicated Long ids. For example, 5 and 7 give "IN
        ' (5,7)".
        Dim SelectedBooks = Await GetItemEntryDataTableAsync(useAsyncWriter,
            "SELECT BarcodeID, ItemID, ItemBarcode, BarcodeSale, Altol, Alard, Alertefa, Alhozma " &
            "FROM dbo.TblBarcode WHERE BarcodeID IN (" &
            String.Join(",", snapshotBarcodes) & ")", Nothing)
        Dim snapshotStillCurrent =
            snapshotConnectionString = OBJ.SQLconn.ConnectionString AndAlso
            snapshotInvoiceNumber = CLng(OBJ.ToDec(FatoraID.Text, Nothing)) AndAlso
            snapshotDocumentType = CLng(DocumentType_Sheet)
        ' If the form changed during the read, the method returns without an error and inserts no
        ' rows.
        If Not snapshotStillCurrent Then Return
        ' The requested ids are distinct, so a lower count means at least one selected barcode is
        ' no longer found.
        If SelectedBooks.Rows.Count <> snapshotBarcodes.Length Then
            Throw New InvalidOperationException("تغيرت ألواح الحزمة. أعد فتح الاختيار.")
        End If

        Dim selectedById = SelectedBooks.AsEnumerable().
            ToDictionary(Function(row) CLng(OBJ.ToDec(row("BarcodeID"), Nothing)))
        Dim requestedSoldVolumeAccepted = False
        For Each row As DataRow In rows.Rows
            Dim selectedBook As DataRow = selectedById(CLng(OBJ.ToDec(row("BarcodeID"), Nothing)))
            If OBJ.ToDec(selectedBook("ItemID"), Nothing) <> OBJ.ToDec(row("ItemID"), Nothing) OrElse
               CStr(selectedBook("ItemBarcode")) <> CStr(row("ItemBarcode")) Then
                Throw New InvalidOperationException("تغير كود اللوح. أعد فتح الاختيار.")
            End If
            requestedSoldVolumeAccepted = requestedSoldVolumeAccepted OrElse (FrmSlabSelection.IsSold(selectedBook) AndAlso Not FrmSlabSelection.IsSold(row))
            ' The inserted row takes the database's current sale and dimension values, not the
            ' values the dialog showed.
            For Each sourceColumn As String In {"BarcodeSale", "Altol", "Alard", "Alertefa", "Alhozma"}
                row(sourceColumn) = selectedBook(sourceColumn)
            Next
        Next
        If requestedSoldVolumeAccepted AndAlso Not FrmSlabSelection.ConfirmSold(Me, rows) Then Return

        For Each row As DataRow In rows.Rows
            ' Stop when the connection, document type or invoice changed during the insert.
            If snapshotConnectionString <> OBJ.SQLconn.ConnectionString OrElse
               snapshotDocumentType <> CLng(DocumentType_Sheet) Then Exit For
            ' This check is skipped while the recorded number is 0, because a new invoice only
            ' gets its number from the first save.
            If snapshotInvoiceNumber <> 0 AndAlso snapshotInvoiceNumber <> CLng(OBJ.ToDec(FatoraID.Text, Nothing)) Then Exit For
            ItemBarcode.Text = CStr(row("ItemBarcode"))
            ' Each EnterItemCoreAsync call must raise the counter by exactly one. Otherwise the
            ' loop throws, leaving earlier rows saved and the rest uninserted.
            Dim completedBeforeAttempt = _completedNativeItemSaves
            Await EnterItemCoreAsync(useAsyncWriter, 0, 0, 0, row)
            If _completedNativeItemSaves <> completedBeforeAttempt + 1 Then
                Throw New InvalidOperationException("توقف إدراج الألواح عند هذا اللوح. راجع البنود المحفوظة قبل إعادة الاختيار؛ لم تُدرج الألواح المتبقية تلقائيًا.")
            End If
            ' Binds the remaining rows to the number the first save gave the new invoice.
            If snapshotInvoiceNumber = 0 Then snapshotInvoiceNumber = CLng(OBJ.ToDec(FatoraID.Text, Nothing))
        Next
    End Function

    Private Async Sub AcquireBranchEditable(invoice As Long)
        Dim currentLease As SilaBranchInvoiceLease = Nothing
        Try
            currentLease = StartBranchLease(invoice, CLng(OBJ.ToDec(DocumentType_Sheet, Nothing)))
            ' Marks this attempt as the opening one. The Finally block re-enables the form only if
            ' no newer attempt has replaced this one.
            _openingBranchLease = currentLease
            Enabled = False
            Dim leaseToken = SilaCompanyLinkState.TokenFor(OBJ.SQLconn)
            ' Acquire the document lease off the UI thread.
            Dim acquired = Await Task.Run(Function() currentLease.AcquireOrRenew(True, leaseToken))
            ' Leaves without an error if another lease became current, the entry was abandoned, or
            ' the token was cancelled during the acquire.
            If _branchLease IsNot currentLease OrElse EntryAbandoned() OrElse leaseToken.IsCancellationRequested Then Return
            If Not acquired Then
                Throw New System.Data.DBConcurrencyException("المستند مفتوح لدى مستخدم آخر.")
            End If
            TouchOpenLease(False)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ' Only an attempt that still owns the current lease locks the buttons and reports the
            ' failure.
            If _branchLease Is currentLease AndAlso Not EntryAbandoned() Then
                ' Keep the document read-only until it is reopened.
                _invoiceEntryRequiresReopen = True
                BtnFatoraDon.Enabled = False
                BtnDocumentWait.Enabled = False
                BtnDelete.Enabled = False
                ShowDocumentLockLabel(False)
                ShowWriterRefusal("FrmFatora.SetFatoraBusy", ex.Message, "تعذر فتح المستند للتعديل. أعد فتحه للتحقق من حالته.")
            End If
        Finally
            If _openingBranchLease Is currentLease Then
                _openingBranchLease = Nothing
                If Not IsDisposed AndAlso Not Disposing Then Enabled = True
            End If
        End Try
    End Sub

    Private Async Function PersistInvoiceAdmissionLinkAsync(useAsyncHeader As Boolean) As Task
        ' Nothing is written when the link table is not ready, the admission field is hidden, or
        ' the invoice has no number.
        If Not _admLinkTableReady OrElse Not InvoiceAdmissionNo.Visible Then Return
        Dim invoiceNumber = CLng(OBJ.ToDec(FatoraID.Text, Nothing))
        If invoiceNumber <= 0 Then Return

        Dim enterNo = CLng(OBJ.ToDec(InvoiceAdmissionNo.Text, Nothing))
        ' The write still goes ahead when the field is cleared but a number was saved before. For
        ' example, a field of 0 with a saved 5 writes 0.
        If enterNo <= 0 AndAlso _admLinkSavedEnterNo <= 0 Then Return

        ' These values are read on the calling thread before any Task.Run.
        Dim connectionString = MedicalClinicalSql.ConnectionString()
        Dim documentType = CLng(DocumentType_Sheet)
        Dim userId = MedicalClinicalSql.UserNo()
        Dim saved As Boolean
        If useAsyncHeader Then
            saved = Await Task.Run(Function() WriteInvoiceAdmissionLink(connectionString, documentType, invoiceNumber, enterNo, userId))
        Else
            saved = WriteInvoiceAdmissionLink(connectionString, documentType, invoiceNumber, enterNo, userId)
        End If
        ' The saved number changes only when the write succeeds.
        If saved Then _admLinkSavedEnterNo = enterNo
    End Function

    Private Async Sub ShowInvoiceAdmissionLink(sender As Object, e As EventArgs) Handles FatoraID.TextChanged
        If Not InvoiceAdmissionNo.Visible Then Return
        Dim invoiceNumber = CLng(OBJ.ToDec(FatoraID.Text, Nothing))
        Dim previousInvoice = _admLinkShownInvoice
        ' Repeated TextChanged events for the same invoice number are ignored.
        If invoiceNumber = previousInvoice Then Return
        _admLinkShownInvoice = invoiceNumber
        ' A missing or zero invoice number clears both the field and the saved number.
        If invoiceNumber <= 0 Then
            InvoiceAdmissionNo.Text = ""
            _admLinkSavedEnterNo = 0
            Return
        End If

        ' Read the linked admission number off the UI thread.
        Dim connectionString = MedicalClinicalSql.ConnectionString()
        Dim documentType = CLng(DocumentType_Sheet)
        Dim admittedEnterNo As String = ""
        Await Task.Run(Sub()
                           admittedEnterNo = BranchIO.ReadScalarOrDefault(connectionString,
                               "SELECT EnterNo FROM TblVelratoInvoiceAdmission WHERE InvoiceNumber=@n AND DocumentType=@d",
                               Sub(c)
                                   c.Parameters.AddWithValue("@n", invoiceNumber)
                                   c.Parameters.AddWithValue("@d", documentType)
                               End Sub, "")
                       End Sub)
        ' The result is discarded if the form closed or the invoice number changed during the
        ' read.
        If IsDisposed OrElse Disposing OrElse invoiceNumber <> CLng(OBJ.ToDec(FatoraID.Text, Nothing)) Then Return

        ' If no link is found and the previous invoice was 0, the field is left as it is, so a
        ' number typed for a new invoice survives.
        If admittedEnterNo <> "" Then
            InvoiceAdmissionNo.Text = admittedEnterNo
            _admLinkSavedEnterNo = CLng(OBJ.ToDec(admittedEnterNo, Nothing))
        ElseIf previousInvoice > 0 Then
            ' Clear the admission number left from the previous invoice.
            InvoiceAdmissionNo.Text = ""
            _admLinkSavedEnterNo = 0
        End If
    End Sub

End Class
