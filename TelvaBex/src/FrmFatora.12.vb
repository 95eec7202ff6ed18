' Ties the invoice form's branch lease to the state of the company connection. StartBranchLease
' opens a lease for an invoice and sheet, replacing any earlier one, and records its id, sheet and
' connection string in shared fields. When the link drops, InterruptForCompanyLoss stops the lease
' timer, cancels pending reads and discards entry in progress. RestoreLeaseAfterLinkLoss clears
' that state and touches the lease again unless the form is closing. PrepareForOutageClose runs
' the interruption, freezes the lease into an outage document with a note, and zeroes the lease
' fields.
Imports System.Text
Imports System.Threading

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Function StartBranchLease(invoice As Long, sheet As Long) As SilaBranchInvoiceLease
        ' When the connection's token cannot be canceled, no lease is made and Nothing is
        ' returned, so callers must handle a null result.
        If Not SilaCompanyLinkState.TokenFor(OBJ.SQLconn).CanBeCanceled Then
            Return Nothing
        End If
        ' An abandoned entry throws instead of returning Nothing, which keeps a lost link apart
        ' from an untracked connection.
        If EntryAbandoned() Then
            Throw New SilaCompanyLinkLostException()
        End If
        ' Only one lease is held at a time. The previous one is released by its stored invoice id
        ' before the fields are overwritten.
        If _branchLease IsNot Nothing Then
            ReleaseOpenLease(_openLeaseFatoraId)
        End If
        _openLeaseFatoraId = invoice
        _openLeaseSheet = sheet
        _openLeaseSource = OBJ.SQLconn.ConnectionString
        _branchLease = New SilaBranchInvoiceLease(_openLeaseSource, invoice, sheet, CLng(OBJ.ToDec(User, Nothing)))
        Return _branchLease
    End Function

    Friend Function LeaseForFirstHeader() As SilaBranchInvoiceLease
        Return StartBranchLease(CLng(OBJ.ToDec(FatoraID.Text, Nothing)), CLng(OBJ.ToDec(DocumentType_Sheet, Nothing)))
    End Function

    Friend Sub InterruptForCompanyLoss()
        ' Keeps the first outage time, so repeated calls while the link stays down don't move the
        ' cut time later.
        If _companyLostUtc = DateTime.MinValue Then
            _companyLostUtc = DateTime.UtcNow
        End If
        If _openingBranchLease IsNot Nothing Then
            _openingBranchLease = Nothing
            Enabled = True
        End If
        ' OrElse with its own value keeps an earlier true across repeated calls. Any pending item,
        ' two-trip session, type-ahead data or queued cashier command marks entry as interrupted.
        _entryAtOutage = _entryAtOutage OrElse
                         HasPendingItemEntry() OrElse
                         _twoTripEntry IsNot Nothing OrElse
                         _typeAheadBarcodes.Count <> 0 OrElse
                         _typeAheadBuffer.Length <> 0 OrElse
                         _cashierQueueCommand <> CashierQueueCommand.None
        If _entryAtOutage Then
            _interruptedEntry = True
            _invoiceEntryRequiresReopen = True
        End If
        If _openLeaseTimer IsNot Nothing Then
            _openLeaseTimer.Stop()
        End If
        Dim readCancellation As CancellationTokenSource = _invoiceEntryReadCancellation
        If readCancellation IsNot Nothing Then
            ' Cancel is handed to Task.Run, so this method does not wait for cancellation
            ' callbacks to finish.
            Task.Run(Sub() readCancellation.Cancel())
        End If
        If _activeInputBlock IsNot Nothing Then
            _activeInputBlock.Dispose()
        End If
        _liveEntryCapture = False
        _openItemPickerAfterEntry = False
        _openItemPickerAfterEntryText = Nothing
        DiscardTypeAhead("connection-lost")
        CancelCashierCommand("", False)
        EndDrainBridge()
        ' The session is detached from the field before disposal, so other code sees Nothing while
        ' the background Dispose runs.
        Dim entry As SilaInvoiceLineEntrySession = _twoTripEntry
        _twoTripEntry = Nothing
        _twoTripAuthority = Nothing
        _twoTripNeedsGridReload = False
        If entry IsNot Nothing Then
            Task.Run(Sub() entry.Dispose())
        End If
    End Sub

    Friend Sub RestoreLeaseAfterLinkLoss()
        _companyLostUtc = DateTime.MinValue
        _interruptedEntry = False
        ' PrepareForOutageClose sets _closingForOutage and zeroes the id, so a frozen invoice is
        ' never touched again here.
        If Not _closingForOutage AndAlso _openLeaseFatoraId > 0 Then
            TouchOpenLease(True)
        End If
    End Sub

    ''' <summary>
    ''' Freezes this form's still-live invoice as an outage document at the
    ''' moment the company line dies. The note states what was open and that
    ''' the last entered item may not have been saved.
    ''' </summary>
    Friend Function PrepareForOutageClose(company As String, source As String) As String
        InterruptForCompanyLoss()

        Dim invoice As Long = CLng(OBJ.ToDec(FatoraID.Text, Nothing))
        Dim document As String = If(DocumentNo.Text.Trim.Length > 0, DocumentNo.Text.Trim, FatoraID.Text.Trim)
        Dim label As String = If(String.IsNullOrWhiteSpace(LblTitel.Text), Text, LblTitel.Text).Trim

        Dim note As String
        ' An id of zero or less gets the unsaved wording. A visible DonDocumentLable or a
        ' DocumentWait other than 1 counts as still open. Otherwise the invoice is treated as
        ' pending with its items.
        If invoice <= 0 Then
            note = label & " أُغلقت قبل حفظ رقم لها."
        ElseIf DonDocumentLable.Visible OrElse
               OBJ.ToDec(DocumentWait.Text, Nothing) <> 1 Then
            note = label & " رقم " & document & " كانت مفتوحة عند الانقطاع."
        Else
            note = label & " رقم " & document & " بقيت معلّقة في الشركة بأصنافها. " &
                   "ما عدّلته في رأسها بعد آخر صنف لم يُحفظ."
        End If
        If _entryAtOutage Then
            note &= " آخر صنف أدخلته قد لا يكون حُفظ."
        End If

        ' Uses the invoice and sheet recorded when the lease started, not the ones on screen, and
        ' the first outage time kept by InterruptForCompanyLoss.
        Dim outageDocument As New SilaOutageDocument With {
            .Invoice = _openLeaseFatoraId,
            .Sheet = _openLeaseSheet,
            .UserNumber = CLng(OBJ.ToDec(User, Nothing)),
            .CutUtcTicks = _companyLostUtc.Ticks,
            .Note = note
        }

        If _branchLease IsNot Nothing Then
            _branchLease.Freeze(outageDocument)
        End If
        ' Cleared even when no lease existed, so a later StartBranchLease won't release the frozen
        ' lease.
        _branchLease = Nothing

        _closingForOutage = True
        ' A failure to remember the document is only traced, so the note is still returned.
        ' OutOfMemoryException is not caught.
        Try
            SilaOutageDocuments.Remember(company, source, outageDocument)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.TraceWarning("SILA_OUTAGE_NOTE_FAILED " & ex.GetType().Name)
        End Try

        _openLeaseFatoraId = 0
        _openLeaseSheet = 0
        Return note
    End Function

    ''' <summary>
    ''' Any of these makes StartBranchLease throw SilaCompanyLinkLostException.
    ''' </summary>
    Private Function EntryAbandoned() As Boolean
        Return _closingForOutage OrElse
               _interruptedEntry OrElse
               IsDisposed OrElse
               Disposing OrElse
               SilaCompanyLinkState.IsLost
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
