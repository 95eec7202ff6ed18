' Tracks which invoice a save or read status belongs to, reports that status as a word, and
' prepares and sends an atomic sales posting for the invoice shown. The status identity fields
' hold the invoice number, sheet and connection string together, so a status recorded for another
' invoice or database is ignored. A read stamp saved from a loaded table must match the current
' invoice before StageAtomicSalesPosting builds the posting object. QueueStagedSalesPosting then
' uses that staged object, so staging must come first. On load, the lock command is attached to
' the invoice menu.
Imports System.Globalization
Imports DevExpress.XtraEditors

Partial Public Class FrmFatora
    Inherits XtraForm

#Region "AllFunctions"

    Private _manufacturingBatchConnection As String = ""
    Private _manufacturingBatchInvoice As Long = -1L
    Private _manufacturingBatchSheet As Long = -1L

    Private _manufacturingUnitNames As New Dictionary(Of Long, String)
    Private _manufacturingStoreNames As New Dictionary(Of Long, String)
    Private _manufacturingValuationHint As String = ""
    Private _invoiceOrderStamp As String = ""
    Private _invoiceOrderConnection As String = ""

    Private _expenseStatus As New LabelControl
    Private _expenseAllocationMenuItems As New List(Of DevExpress.XtraBars.BarCheckItem)
    Private _expenseExpected As New List(Of VelratoInvoiceExpenseLine)()
    Private _expensePercentages As New Dictionary(Of Long, Decimal)()
    Private _expenseManualAmounts As New Dictionary(Of Long, Decimal?)()
    Private _expenseInvoice As Long = -1L
    Private _expenseDocumentType As Long = -1L
    Private _expenseConnection As String = ""
    ''' <summary>
    ''' These tasks start as completed tasks with True, so awaiting one before any work has begun
    ''' returns at once.
    ''' </summary>
    Private _expenseApplicationTask As Task(Of Boolean) = Task.FromResult(True)
    Private _legacySourceApplicationTask As Task(Of Boolean) = Task.FromResult(True)
    Private ReadOnly _integratedInventoryRefreshGate As New Object()
    Private _integratedInventoryRefreshTail As Task(Of Boolean) = Task.FromResult(True)
    Private _statusInvoiceSource As String = ""

    ''' <summary>
    ''' Builds "sheet:id" with invariant digits, so sheet 3 and invoice 120 give "3:120". It returns
    ''' "" when no invoice is remembered, there is no connection, or the connection string has
    ''' changed since the identity was remembered.
    ''' </summary>
    Private Function InvoiceSaveStatusIdentity() As String
        If _statusInvoiceID <= 0L OrElse TelvaBexModule.OBJ Is Nothing OrElse TelvaBexModule.OBJ.SQLconn Is Nothing OrElse
           Not String.Equals(_statusInvoiceSource, TelvaBexModule.OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) Then
            Return ""
        Else
            Return _statusInvoiceSheet.ToString(CultureInfo.InvariantCulture) & ":" & _statusInvoiceID.ToString(CultureInfo.InvariantCulture)
        End If
    End Function

    Private Sub RememberInvoiceSaveStatusIdentity()
        If TelvaBexModule.OBJ IsNot Nothing AndAlso TelvaBexModule.OBJ.SQLconn IsNot Nothing Then
            ' Takes one snapshot of invoice, sheet and connection string, and clears the
            ' read-failure flag so the status word starts again from the current state.
            _statusInvoiceID = CLng(TelvaBexModule.OBJ.ToDec(FatoraID.Text, Nothing))
            _statusInvoiceSheet = CLng(DocumentType_Sheet)
            _statusInvoiceSource = TelvaBexModule.OBJ.SQLconn.ConnectionString
            _statusInvoiceReadFailed = False
        End If
    End Sub

    Private Sub ClearInvoiceSaveStatusIdentity()
        _statusInvoiceID = 0L
        _statusInvoiceSheet = 0L
        _statusInvoiceSource = ""
        _statusInvoiceReadFailed = False
    End Sub

    ''' <summary>
    ''' The order of the checks sets the priority: a failed read comes before loading, and loading
    ''' comes before saving. The pending background journal save is looked up only when none of
    ''' these apply.
    ''' </summary>
    Private Function InvoiceSaveStatusWord() As String
        If _statusInvoiceReadFailed Then
            Return "تعذر القراءة"
        ElseIf IsLoadingInvoice Then
            Return "جارٍ القراءة"
        ElseIf _integratedDocumentSaving OrElse HasPendingItemEntry() Then
            Return "جارٍ الحفظ"
        Else
            If TelvaBexModule.OBJ IsNot Nothing AndAlso TelvaBexModule.OBJ.SQLconn IsNot Nothing Then
                Dim pendingTask As Task(Of String) = GetPendingSaveQaidTask(CLng(TelvaBexModule.OBJ.ToDec(FatoraID.Text, Nothing)), CLng(DocumentType_Sheet))
                ' A pending save task that has already finished does not count as saving.
                If pendingTask IsNot Nothing AndAlso Not pendingTask.IsCompleted Then
                    Return "جارٍ الحفظ"
                End If
            End If
            Return VelratoDocumentStateMark.CurrentDocumentWord(Me)
        End If
    End Function

    Private Sub WatchInvoicePostingStatus(task As Task(Of String), invoice As Long, sheet As Long, source As String)
        ' The task is followed only on the UI thread, with a live handle, and when the Del field
        ' is not 1.
        If task IsNot Nothing AndAlso Not IsDisposed AndAlso IsHandleCreated AndAlso Not InvokeRequired AndAlso
           Not (TelvaBexModule.OBJ.ToDec(Del.Text, Nothing) = 1) Then
            FollowInvoicePostingStatusAsync(task, invoice, sheet, source)
        End If
    End Sub

    ''' <summary>
    ''' Answers whether the form still shows the same invoice, sheet and connection as when the
    ''' posting started. A late result is then not applied to a different invoice.
    ''' </summary>
    Private Function InvoicePostingStatusCurrent(invoice As Long, sheet As Long, source As String) As Boolean
        Return Not IsDisposed AndAlso Not Disposing AndAlso IsHandleCreated AndAlso
               TelvaBexModule.OBJ IsNot Nothing AndAlso TelvaBexModule.OBJ.SQLconn IsNot Nothing AndAlso
               CLng(TelvaBexModule.OBJ.ToDec(FatoraID.Text, Nothing)) = invoice AndAlso
               CLng(DocumentType_Sheet) = sheet AndAlso
               String.Equals(TelvaBexModule.OBJ.SQLconn.ConnectionString, source, StringComparison.Ordinal)
    End Function

    Private Sub AcceptSalesPostingRead(table As DataTable, source As String, invoice As Long, sheet As Long)
        ' The read is kept only when this form uses atomic posting and the table carries the order
        ' stamp. Otherwise the earlier read values stay as they were.
        If UsesAtomicSalesPosting AndAlso table IsNot Nothing AndAlso table.ExtendedProperties.ContainsKey("InvoiceLineOrderStamp") Then
            _salesReadStamp = CStr(table.ExtendedProperties("InvoiceLineOrderStamp"))
            _salesReadInvoice = invoice
            _salesReadSheet = sheet
            _salesReadSource = source
        End If
    End Sub

    Private ReadOnly Property UsesAtomicSalesPosting As Boolean
        Get
            ' Form types 1 and 3 always qualify, and types 2 and 4 only when the document is not
            ' an integrated expense document. Any other form type returns False.
            Return FormType_Number = 1 OrElse FormType_Number = 3 OrElse
                   ((FormType_Number = 2 OrElse FormType_Number = 4) AndAlso Not IsIntegratedExpenseDocument)
        End Get
    End Property

    Private Sub StageAtomicSalesPosting()
        ' Preconditions: DocumentWait must be 1, and the last stamped read must belong to this
        ' exact invoice, sheet and connection with a stamp that is not blank. If any check fails,
        ' the user is told to wait for the read to finish.
        If TelvaBexModule.OBJ.ToDec(DocumentWait.Text, Nothing) <> 1 OrElse
           _salesReadInvoice <> CLng(TelvaBexModule.OBJ.ToDec(FatoraID.Text, Nothing)) OrElse
           _salesReadSheet <> CLng(DocumentType_Sheet) OrElse
           _salesReadSource <> TelvaBexModule.OBJ.SQLconn.ConnectionString OrElse
           String.IsNullOrWhiteSpace(_salesReadStamp) Then
            Throw New InvalidOperationException("انتظر اكتمال قراءة الفاتورة ثم رحّلها.")
        End If
        ' A missing authority stops staging before the header is captured.
        Dim authority As SilaQaidDocumentCommandService.CurrentAuthority = SilaQaidDocumentCommandService.CurrentAuthority.TryCapture()
        If authority Is Nothing Then
            Throw New UnauthorizedAccessException("تعذر التحقق من صلاحية الترحيل.")
        End If
        Dim headerValues As Dictionary(Of String, Object) = TelvaBexModule.OBJ.CaptureInvoiceHeaderValues(Me, CLng(TelvaBexModule.OBJ.ToDec(FatoraID.Text, Nothing)), CLng(DocumentType_Sheet))
        ' The captured header is changed for posting: DocumentWait becomes 0 and FatoraBusy
        ' becomes 1. When no treasury is chosen, the user's default treasury is used, but only if
        ' it is positive.
        headerValues("DocumentWait") = 0
        headerValues("FatoraBusy") = 1
        If TelvaBexModule.OBJ.ToDec(TreeID_Khazena.Text, Nothing) = 0 AndAlso TempUser_Khazena > 0L Then
            headerValues("TreeID_Khazena") = TempUser_Khazena
        End If
        ' The read stamp becomes ExpectedStamp. The journal is suppressed when
        ' Sheet_StopFatoraQaid is 1. The note is the title, then " رقم: ", then DocumentNo, or
        ' FatoraID when DocumentNo is blank.
        _stagedSalesPosting = New VelratoSalesInvoicePosting() With {
            .HeaderValues = headerValues,
            .ExpectedStamp = _salesReadStamp,
            .Authority = authority,
            .SuppressJournal = (Sheet_StopFatoraQaid = 1L),
            .AllowSubPackSplit = VelratoSlabSubPacks.CanSplit(),
            .QaidNote = LblTitel.Text & " رقم: " & If(DocumentNo.Text.Trim() = "", FatoraID.Text, DocumentNo.Text)
        }
    End Sub

    Private Sub QueueStagedSalesPosting()
        Dim staged As VelratoSalesInvoicePosting = _stagedSalesPosting
        If staged IsNot Nothing Then
            ' When TreeID is 0, the account falls back to the treasury in the staged header. A
            ' card id is passed only when there is no TreeID.
            Dim accountTree As Long = CLng(TelvaBexModule.OBJ.ToDec(TreeID.Text, Nothing))
            If accountTree = 0L Then
                accountTree = CLng(TelvaBexModule.OBJ.ToDec(staged.HeaderValues("TreeID_Khazena"), Nothing))
            End If
            Dim cardId As Long = If(TelvaBexModule.OBJ.ToDec(TreeID.Text, Nothing) = 0, CLng(TelvaBexModule.OBJ.ToDec(TreeID_Card.Text, Nothing)), 0L)
            ' The active flag and the journal context are set before the fields change, so work
            ' triggered by the save sees an atomic posting in progress.
            _atomicSalesPostingActive = True
            _activeSalesPostingContext = CaptureFatoraJournalContext()
            Using BeginProgrammaticUpdate(False)
                DocumentWait.Text = "0"
                QaidID.Text = CLng(TelvaBexModule.OBJ.ToDec(QaidID.Text, Nothing)).ToString(CultureInfo.InvariantCulture)
                DocumentID.Text = CLng(TelvaBexModule.OBJ.ToDec(FatoraID.Text, Nothing)).ToString(CultureInfo.InvariantCulture)
                QaidNote.Text = staged.QaidNote
            End Using
            Try
                Using table As New DataTable()
                    ' The first amount is net minus the card payment: a net of 500 with 200 paid
                    ' by card gives 300. The card payment, net, total and discount follow.
                    SaveTblQaid_FireAndForget(table, CStr(accountTree), cardId,
                        CDec(TelvaBexModule.OBJ.ToDec(CurrFatoraAlsafy.Text, Nothing) - TelvaBexModule.OBJ.ToDec(CurrFatoraAlmadfoCard.Text, Nothing)),
                        CDec(TelvaBexModule.OBJ.ToDec(CurrFatoraAlmadfoCard.Text, Nothing)),
                        CDec(TelvaBexModule.OBJ.ToDec(CurrFatoraAlsafy.Text, Nothing)),
                        CDec(TelvaBexModule.OBJ.ToDec(CurrFatoraTotal.Text, Nothing)),
                        CDec(TelvaBexModule.OBJ.ToDec(CurrFatoraAlkhasm.Text, Nothing)))
                End Using
            Catch ex As Exception
                ' Undoes the staging and sets DocumentWait back to "1" so posting can be tried
                ' again, then rethrows the original exception.
                _atomicSalesPostingActive = False
                _stagedSalesPosting = Nothing
                Using BeginProgrammaticUpdate(False)
                    DocumentWait.Text = "1"
                End Using
                Throw
            End Try
        End If
    End Sub

#End Region

#Region "Fast_Entry_Period_Scheduling"

    ''' <summary>
    ''' Marks the commands ready, then adds the lock entry to BtnFatoraDon. That entry is available
    ''' only while BtnInvoiceLock is visible and enabled, and it runs the same click handler. The
    ''' commands are refreshed last.
    ''' </summary>
    Private Sub AttachInvoiceCommands(sender As Object, e As EventArgs) Handles Me.Load
        _invoiceCommandsReady = True
        SilaDocumentLockMenu.Attach(BtnFatoraDon,
            Function() BtnInvoiceLock.Visible AndAlso BtnInvoiceLock.Enabled,
            Sub() InvoiceLockClick(BtnInvoiceLock, EventArgs.Empty))
        RefreshInvoiceCommands()
    End Sub

#End Region
End Class
