Imports DevExpress.XtraEditors

Partial Public Class FrmFatora
    Inherits XtraForm

    ''' <summary>
    ''' Runs one explicit manufacturing-product action (received/sold), acknowledging the
    ''' pending quantity edit itself when it still exists. Temporarily disables the batch action,
    ''' runs the capture cycle, and on success completes the quantity acknowledgement.
    ''' A batch click made while another action is running is ignored.
    ''' Any UI/SQL failure is reported instead of being swallowed.
    ''' </summary>
    Private Async Function RunManufacturingProductActionAsync(ByVal e As VelratoManufacturingProductActionEventArgs, ByVal suppressAcknowledgement As Boolean) As Task(Of Boolean)
        ' serialize the whole workflow (capture, DB, UI rebuild, visual sync, per-serial acknowledge);
        ' a concurrent batch click is ignored instead of racing this one
        If _manufacturingBatchActionBusy Then Return False
        _manufacturingBatchActionBusy = True

        Dim inputBlock As InvoiceInputBlock = Nothing
        Dim keepOpen As Boolean = True
        Try
            ApplyManufacturingBatchUiState(False)
            inputBlock = New InvoiceInputBlock(Me)
            ResetQuantityAcknowledgement()
            Await ExecuteManufacturingProductActionAsync(e)
            ' If the form is closing or the connection is gone, the settle step is skipped and
            ' keepOpen stays True.
            If Not (IsDisposed OrElse Disposing OrElse OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing) Then
                keepOpen = Await SettleProductPresentationAsync(OBJ.SQLconn.ConnectionString, CLng(OBJ.ToDec(FatoraID.Text, Nothing)), CLng(DocumentType_Sheet))
            End If
        Catch ex As Exception
            ' A failure reports False, so the panel closes and the acknowledgement below is
            ' skipped.
            keepOpen = False
            If Not IsDisposed AndAlso Not Disposing Then
                XtraMessageBox.Show(Me, ex.GetBaseException().Message, "منتجات التصنيع", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Finally
            If inputBlock IsNot Nothing Then inputBlock.Dispose()
            _manufacturingBatchActionBusy = False
            ApplyManufacturingBatchUiState(False)
            Dim lineID As Long = _quantityAcknowledgeLineID
            ' The pending confirmation is applied only if the panel stays open, was not
            ' suppressed, and the invoice, sheet and connection still match the ones recorded, so
            ' it never lands on a different document loaded during the await.
            If lineID > 0 AndAlso keepOpen AndAlso Not suppressAcknowledgement AndAlso
               Not IsDisposed AndAlso Not Disposing AndAlso _manufacturingProductsUi IsNot Nothing AndAlso
               FormType_Number = 14 AndAlso OBJ.SQLconn IsNot Nothing AndAlso
               _quantityAcknowledgeInvoice = CLng(OBJ.ToDec(FatoraID.Text, Nothing)) AndAlso
               _quantityAcknowledgeSheet = CLng(DocumentType_Sheet) AndAlso
               String.Equals(_quantityAcknowledgeConnection, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) Then
                If _quantityAcknowledgeAdvance Then
                    _manufacturingProductsUi.CompleteQuantityConfirmation(lineID, _quantityAcknowledgeUnchanged)
                ElseIf _quantityAcknowledgeRestoreOnly Then
                    _manufacturingProductsUi.RestoreQuantityInputFocus(lineID)
                End If
            End If
            ' Cleared on every outcome so a stale acknowledgement cannot carry over into the next
            ' action.
            ResetQuantityAcknowledgement()
        End Try
        Return keepOpen
    End Function

End Class
