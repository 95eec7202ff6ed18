' Handles the invoice form's asynchronous follow-ups: tracking a posting task's save status,
' moving and saving invoice line order from keys or bar buttons, reopening an approved invoice for
' marble edits, and deleting marble lines. Values read from the form before an await are compared
' with the form again afterwards, so results for an invoice no longer shown are dropped. Marble
' work builds one company guard delegate and calls it again after background work returns.
Imports DevExpress.XtraBars

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

''' <summary>
''' Any exception or non-blank text from the task counts as a failed save. Status is reported only
''' when no newer document version or different invoice, sheet or source replaced this one during
''' the await.
''' </summary>
Private Async Sub FollowInvoicePostingStatusAsync(task As Task(Of String), invoice As Long, sheet As Long, source As String)
    If Me.InvoicePostingStatusCurrent(invoice, sheet, source) Then
        Me.RememberInvoiceSaveStatusIdentity()
        ' The version and operation are taken before awaiting, so the check below can detect edits
        ' made while the task ran.
        Dim documentVersion = Me._shortcutDocumentVersion, saveOperation = Me.SaveStatus.BeginOperation : Me.SaveStatus.RefreshStatus()
        Dim saveFailed As Boolean
        Try
            saveFailed = Not String.IsNullOrWhiteSpace(Await task)
        Catch
            saveFailed = True
        End Try
        If documentVersion = Me._shortcutDocumentVersion AndAlso Me.InvoicePostingStatusCurrent(invoice, sheet, source) Then
            If saveFailed Then
                Me.SaveStatus.ReportSaveUnknown(saveOperation)
            Else
                ' A DocumentWait value of 1 selects the first message; any other value selects the
                ' second.
                Me.SaveStatus.ReportSaved(saveOperation, If(TelvaBexModule.OBJ.ToDec(Me.DocumentWait.Text, Nothing) = 1, "تم حفظ التعليق", "تم اعتماد الفاتورة"))
            End If
            Me.SaveStatus.RefreshStatus()
        End If
    End If
End Sub
''' <summary>
''' Returns True when the key was consumed. Alt+Up moves the line by -1, Alt+Down by +1, and Ctrl+S
''' saves the pending order. The key is suppressed so the grid does not act on it too.
''' </summary>
Private Async Function HandleInvoiceLineOrderKeyAsync(e As System.Windows.Forms.KeyEventArgs) As Task(Of Boolean)
    If e.Alt AndAlso (e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down) Then
        e.Handled = True : e.SuppressKeyPress = True : Await Me.MoveInvoiceLineAsync(If(e.KeyCode = Keys.Up, -1, 1)) : Return True
    ElseIf e.Control AndAlso e.KeyCode = Keys.S Then
        e.Handled = True : e.SuppressKeyPress = True : Me.SavePendingInvoiceLineOrder() : Return True
    End If
    Return False
End Function
Private Async Sub BarInvoiceOrderUp_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarInvoiceOrderUp.ItemClick
    Await Me.MoveInvoiceLineAsync(-1)
End Sub
Private Async Sub BarInvoiceOrderDown_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarInvoiceOrderDown.ItemClick
    Await Me.MoveInvoiceLineAsync(1)
End Sub
Private Async Sub EnterTypedItemFromBar()
    Await Me.RunTrackedUserItemEntryAsync(Function() Me.EnterItemCoreAsync(True))
End Sub
''' <summary>
''' An invoice whose DocumentWait is 1 needs no reopening and returns True at once. Otherwise Edit
''' permission is required, and every identifier is read before the first await.
''' </summary>
Private Async Function PrepareMarbleDraftAsync() As Task(Of Boolean)
    If OBJ.ToDec(DocumentWait.Text, Nothing) = 1D Then Return True
    If Not SilaPermissionEvaluator.CanExecuteDocument(FormType_Number, "Edit", False) Then Return False
    Dim connectionString As String = OBJ.SQLconn.ConnectionString,
        invoiceId As Long = OBJ.ToDec(FatoraID.Text, Nothing),
        sheetId As Long = CType(DocumentType_Sheet, Long),
        formType As Object = FormType_Number,
        userNumber = VelratoWorkspaceAuthorizationService.CurrentUserNumber(),
        companyGuard = Me.MarbleCompanyGuard(connectionString, userNumber, VelratoWorkspaceAuthorizationService.CurrentScopeIdentity())
    If Not Await Me.WaitPendingInvoicePostingAsync("تعديل مصنعيات الرخام") Then Return False
    ' Runs the guard again after the wait and before any data is read.
    companyGuard()
    ' The snapshot is read before reopening, so it holds the approved journal as it was.
    Me._legacyPreviousApprovedSnapshot = Await Task.Run(
        Function() LegacyApprovedSnapshotHash(invoiceId, sheetId, connectionString))
    Await Me.EditTblFatoraCoreAsync(True, 1, True)
    Me.SaveTblQaid()
    ' The final wait decides the result, so False means the reopen did not finish posting.
    Return Await Me.WaitPendingInvoicePostingAsync("تعذر إعادة فتح الفاتورة للتعديل")
End Function
''' <summary>
''' Returns an empty string on success, or when the form was disposed or switched to another invoice
''' or sheet during removal, and returns the exception message on failure.
''' </summary>
Private Async Function DeleteMarbleLineAsync(invoice As Long, sheet As Long, lineID As Long) As Task(Of String)
    Dim connectionString As String = OBJ.SQLconn.ConnectionString,
        userNumber = VelratoWorkspaceAuthorizationService.CurrentUserNumber(),
        companyGuard = Me.MarbleCompanyGuard(connectionString, userNumber, VelratoWorkspaceAuthorizationService.CurrentScopeIdentity())
    Try
        Dim service As New SilaMarbleFactoryService(connectionString, userNumber, companyGuard)
        Dim hasLines As Boolean = Await Task.Run(Function() service.RemoveInvoiceLine(invoice, sheet, lineID))
        companyGuard()
        If invoice <> CLng(OBJ.ToDec(Me.FatoraID.Text, Nothing)) OrElse
           sheet <> CType(Me.DocumentType_Sheet, Long) OrElse Me.IsDisposed Then Return String.Empty
        ' The service's result tells whether marble lines remain, and it sets both the header flag
        ' and the "1"/"0" detail marker.
        Me.AcceptOwnMarbleHeaderFlag(hasLines)
        Me.HasMarbleDetails.Text = If(hasLines, "1", "0")
        Return String.Empty
    Catch ex As Exception
        Return ex.Message
    End Try
End Function
''' <summary>
''' Row handles outside 0 to DataRowCount-1 are ignored. Only the target row is left selected so the
''' delete acts on that row alone.
''' </summary>
Private Async Sub EntryDeleteLineAt(rowHandle As Integer)
    If Me.IsDisposed OrElse Me.Disposing OrElse rowHandle < 0 OrElse rowHandle >= Me.GridView1.DataRowCount Then Exit Sub
    If Me.EntryCanDeleteLines() = False Then Exit Sub
    Me.GridView1.FocusedRowHandle = rowHandle : Me.GridView1.ClearSelection() : Me.GridView1.SelectRow(rowHandle)
    Await Me.DeleteItemsFromUserAsync(True)
End Sub
End Class
