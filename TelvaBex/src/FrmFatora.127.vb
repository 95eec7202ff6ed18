' Lets the user raise or lower the quantity of the focused invoice grid row by a step typed in the
' barcode box, or by 1 when the box is empty. Each button handler calls
' ChangeInvoiceQuantityFromButtonAsync with a direction of +1 or -1. That method queues the
' command while an item entry is still pending, or otherwise parses the step and runs the core
' change as tracked user work. The core reads and checks the focused row, passes a snapshot of the
' connection, invoice and sheet to SetKmiaCoreAsync, and refocuses the row afterwards only if that
' context is unchanged.
Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Function ChangeSelectedInvoiceQuantityCoreAsync(useAsyncWriter As Boolean, delta As Decimal) As Task
        ' While ItemID holds a nonzero value, the change is dropped with no message.
        If OBJ.ToDec(ItemID.Text, Nothing) <> 0 Then
            Return
        End If

        If GridView1.FocusedRowHandle < 0 OrElse GridView1.RowCount = 0 OrElse delta = 0D Then
            ShowInvalidInvoiceQuantity()
            Return
        End If

        Dim idNumber As Long = CLng(OBJ.ToDec(GridView1.GetFocusedRowCellValue(colIDNumber), Nothing))
        Dim rowItemID As Long = CLng(OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemID), Nothing))
        Dim unitID As Long = CLng(OBJ.ToDec(GridView1.GetFocusedRowCellValue(colUnitID), Nothing))
        Dim oldQuantity As Decimal = CDec(OBJ.ToDec(GridView1.GetFocusedRowCellValue(colFatoraKmia), Nothing))
        Dim unitFactor As Decimal = CDec(OBJ.ToDec(GridView1.GetFocusedRowCellValue(colUnitKmia), Nothing))

        ' Adding two Decimals can throw OverflowException beyond the Decimal range, so that case
        ' is reported as an invalid quantity.
        Dim newQuantity As Decimal
        Try
            newQuantity = oldQuantity + delta
        Catch ex As OverflowException
            ShowInvalidInvoiceQuantity()
            Return
        End Try

        ' The result must stay above zero, so Minus cannot empty a row: an old quantity of 3 with
        ' a delta of -5 gives -2 and is rejected.
        If idNumber <= 0 OrElse rowItemID <= 0 OrElse unitID <= 0 OrElse unitFactor <= 0D OrElse newQuantity <= 0D Then
            ShowInvalidInvoiceQuantity()
            Return
        End If

        ' The connection string, invoice and sheet are captured before the await so they can be
        ' compared after it.
        Dim invoiceQuantityCompany As String = OBJ.SQLconn.ConnectionString
        Dim invoiceQuantityID As Object = OBJ.ToDec(FatoraID.Text, Nothing)
        Dim invoiceQuantitySheetID As Object = DocumentType_Sheet
        Dim commandSnapshot As New InvoiceQuantityCommandSnapshot() With {
            .Company = invoiceQuantityCompany,
            .InvoiceID = CLng(invoiceQuantityID),
            .SheetID = CInt(invoiceQuantitySheetID),
            .RowID = idNumber,
            .ItemID = rowItemID,
            .UnitID = unitID,
            .UnitFactor = unitFactor,
            .OldQuantity = oldQuantity,
            .NewQuantity = newQuantity,
            .ItemName = GridView1.GetFocusedRowCellDisplayText(colItemName),
            .DocumentTitle = LblTitel.Text
        }

        Await SetKmiaCoreAsync(useAsyncWriter, rowItemID, idNumber, delta, newQuantity, False, "", 0D, Nothing, commandSnapshot)
        ' During the await the form may close, or the user may switch connection, invoice or
        ' sheet, so the row is refocused only when all three still match.
        If Not Me.IsDisposed AndAlso Not Me.Disposing AndAlso invoiceQuantityCompany = OBJ.SQLconn.ConnectionString AndAlso
           Not (invoiceQuantityID <> OBJ.ToDec(FatoraID.Text, Nothing)) AndAlso
           Not (invoiceQuantitySheetID <> DocumentType_Sheet) Then
            ' The last grid row carrying the same IDNumber is refocused.
            Dim rowHandle As Integer = GetLastGridRowHandleByIDNumber(idNumber)
            If rowHandle >= 0 Then
                GridView1.FocusedRowHandle = rowHandle
            End If
        End If
    End Function

    Private Async Function ChangeInvoiceQuantityFromButtonAsync(direction As Integer) As Task
        ' If an entry is still pending after the initial load, the command is queued for later
        ' instead of being lost.
        If HasPendingItemEntry() AndAlso Not InvoiceInitialLoadPending AndAlso OBJ.ToDec(ItemID.Text, Nothing) = 0 Then
            EnqueueQuantityCommand(direction)
            Return
        End If

        If HasPendingItemEntry() OrElse InvoiceInitialLoadPending OrElse OBJ.ToDec(ItemID.Text, Nothing) <> 0 Then
            Return
        End If

        Dim newQuantityValue As Decimal = 1D
        Dim explicitEntry As Decimal
        Dim explicitSign As Boolean
        Dim entryText = ItemBarcode.Text.Trim()

        ' A plain number is tried in the current culture, then the invariant culture;
        ' AllowDecimalPoint rejects signs and group separators.
        If entryText.Length > 0 Then
            If TryReadInvoiceQuantityCommand(entryText, explicitEntry, explicitSign) Then
                ' A recognised command must carry an explicit sign; only its magnitude is used,
                ' because the button supplies the direction.
                If Not explicitSign Then
                    ShowInvalidInvoiceQuantity()
                    Return
                End If
                newQuantityValue = Math.Abs(explicitEntry)
            ElseIf Not Decimal.TryParse(entryText, Globalization.NumberStyles.AllowDecimalPoint, Globalization.CultureInfo.CurrentCulture, newQuantityValue) AndAlso
                   Not Decimal.TryParse(entryText, Globalization.NumberStyles.AllowDecimalPoint, Globalization.CultureInfo.InvariantCulture, newQuantityValue) Then
                ShowInvalidInvoiceQuantity()
                Return
            End If
        End If

        ' Text such as "0" parses but is rejected here.
        If newQuantityValue <= 0D Then
            ShowInvalidInvoiceQuantity()
            Return
        End If

        ' For example, Minus with "2.5" gives a delta of -2.5, and InvoiceInitialLoadCompleted
        ' chooses the writer path.
        Await RunTrackedUserItemEntryAsync(
            Function()
                Return ChangeSelectedInvoiceQuantityCoreAsync(InvoiceInitialLoadCompleted, direction * newQuantityValue)
            End Function)
    End Function

    Private Async Sub BtnAddFatoraKmia_Click(sender As Object, e As EventArgs) Handles BtnAddFatoraKmia.Click
        Await ChangeInvoiceQuantityFromButtonAsync(1)
    End Sub

    ''' <summary>
    ''' Uses the same path as Add, with the sign reversed.
    ''' </summary>
    Private Async Sub BtnMinusFatoraKmia_Click(sender As Object, e As EventArgs) Handles BtnMinusFatoraKmia.Click
        Await ChangeInvoiceQuantityFromButtonAsync(-1)
    End Sub

    Private Async Sub BtnSearchItemButton_Click(sender As Object, e As EventArgs) Handles BtnSearchItem.Click
        Await BtnSearchItemCoreAsync(True)
    End Sub

End Class
