' Supports the invoice form's save and entry paths: it prepares the financial shift with short
' reuse windows, builds branch-scoped store filters and book numbering rules, lazily keeps helper
' search forms, and snapshots the opened header row. Keyboard, mouse and shortcut-tile input that
' arrives while an item is busy is captured into a 64-character type-ahead buffer and a bounded
' token queue. That queue holds barcodes, "+"/"-" quantity signs, a search marker and item
' markers, and DrainTypeAheadAsync, scheduled through BeginInvoke, consumes it. Queued item
' markers are stamped with document version, document type and connection string, so stale ones
' are dropped when the document or database changes.
Imports DevExpress.XtraEditors
Imports ZaldaTor.Core

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Full shift preparation; after success a zero-valued ShiftID is normalised to 0 so later
    ''' numeric reads see a definite value.
    ''' </summary>
    Private Function PrepareShiftForSave() As Boolean
        If Not SilaShiftService.PrepareFinancialShift(Me, ShiftID) Then Return False
        If OBJ.ToDec(ShiftID.Text, Nothing) = 0 Then ShiftID.Text = 0
        Return True
    End Function

    Private Function PrepareShiftForSaveOncePerDocument() As Boolean
        ' Reuse only if a preparation was flagged within the last 60,000 ticks: prepared at
        ' 1,000,000 and checked at 1,030,000 gives 30,000, so the shift is reused; at 1,070,000 it
        ' is prepared again.
        Dim canReuse As Boolean = _shiftPreparedForNextQaid AndAlso Math.Abs(Environment.TickCount - _shiftPreparedTick) < 60000
        ' The flag is cleared before the branch, so a reuse can happen at most once per flagging.
        _shiftPreparedForNextQaid = False

        If canReuse Then
            If OBJ.ToDec(ShiftID.Text, Nothing) = 0 Then ShiftID.Text = 0
            Return True
        End If

        Return PrepareShiftForSave()
    End Function

    Private Function PrepareShiftForItemEntryOncePerDocument() As Boolean
        ' Unlike the save path, this flag is not cleared, so every call within 60 seconds of the
        ' last full preparation reuses it, but only on the same connection string. A database
        ' switch forces a new preparation.
        Dim canReuse As Boolean = _itemEntryShiftPrepared AndAlso
                                  Math.Abs(Environment.TickCount - _itemEntryShiftPreparedTick) < 60000 AndAlso
                                  OBJ.SQLconn IsNot Nothing AndAlso
                                  String.Equals(_itemEntryShiftPreparedConnection, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal)

        If canReuse Then
            If OBJ.ToDec(ShiftID.Text, Nothing) = 0 Then ShiftID.Text = 0
            Return True
        End If

        If Not PrepareShiftForSave() Then Return False

        ' The tick is stamped only after a full preparation, so reuse calls do not extend the
        ' window.
        _itemEntryShiftPrepared = True
        _itemEntryShiftPreparedTick = Environment.TickCount
        _itemEntryShiftPreparedConnection = OBJ.SQLconn.ConnectionString
        Return True
    End Function

    Private Function PrepareShiftForHeaderUpdate() As Boolean
        ' Outside header updates during item entry, or when the item-entry path returns False, a
        ' full PrepareShiftForSave runs, which in the failure case is a second attempt.
        If _itemEntryHeaderInProgress AndAlso PrepareShiftForItemEntryOncePerDocument() Then Return True
        Return PrepareShiftForSave()
    End Function

    ''' <summary>
    ''' These three properties are declared without As, so they are typed Object.
    ''' </summary>
    Public Property FormTypeMardod_Number
    Public Property TblFatoraNo
    Public Property TempTreeParentID

    Public Property SelectedTreeCostID As Long
    Public Property SelectedFatoraID As Long
    Public Property SelectedGarmetraAmalID As Long
    Public Property SelectedGarmetraAmalDocumentType As Long
    Public Property SelectedFatoraPayShraID As Long
    Public Property SelectedFatoraDocumentType As Long
    Public Property SelectedOldFatoraPayShraName As String
    Public Property SelectedMardodFatoraID As String = ""
    Public Property TempDocumentDateTaslem As DateTime

#Region "BookBranch"

    ' QA24 BK-03 – affectation d'entrepôt par branche via la carte en-tête.
    ' Le BranchID du carnet (MW_BookSheetType) devient l'entrepôt par défaut
    ' dès la création d'une feuille.
    Private Shared Function BookBranchOf(bookRow As System.Data.DataRow) As Long
        Try
            ' Null row, missing column, DBNull or a conversion failure all yield 0, meaning no
            ' branch.
            If bookRow Is Nothing OrElse
               Not bookRow.Table.Columns.Contains("BranchID") OrElse
               IsDBNull(bookRow("BranchID")) Then Return 0L
            Return CLng(OBJ.ToDec(bookRow("BranchID"), Nothing))
        Catch
            Return 0L
        End Try
    End Function

    Private Function DocumentStoreCondition() As String
        Try
            ' Returns an SQL fragment appended to store queries; any exception while resolving the
            ' book branch falls back to the general sheet condition.
            Dim bookBranchId As Long = SilaDimensionTags.ToId(BranchID.Text)
            If bookBranchId > 0 AndAlso
               VelratoBranchScope.IsOtherBranchBook(bookBranchId) AndAlso
               VelratoBranchScope.BookAllowed(bookBranchId) Then
                ' Keeps stores with no branch plus the book's own branch. For book branch 7 this
                ' gives " AND ISNULL(BranchID,0) IN (0,7) "; invariant culture keeps the number
                ' free of group separators.
                Return " AND ISNULL(BranchID,0) IN (0," &
                       bookBranchId.ToString(System.Globalization.CultureInfo.InvariantCulture) & ") "
            End If
        Catch
        End Try
        Return VelratoBranchScope.SheetCondition("BranchID")
    End Function

    Private Sub ShowBookBranchNoticeOnce(sheetId As Long, sheetBranchId As Long)
        ' Only a book belonging to another branch goes further.
        If Not VelratoBranchScope.IsOtherBranchBook(sheetBranchId) Then Return

        Try
            BeginInvoke(Sub()
                        End Sub)
        Catch
        End Try
    End Sub

#End Region

#Region "BookNumbering"

    ' QA24 REF-01 – règle de saisie du N° DOIT selon le carnet :
    ' Sheet_NumberPrefix vide  => N° saisi librement (carnet libre) ;
    ' Sheet_NumberPrefix rempli => N° donné automatiquement à l'enregistrement
    '                             (carnet strict), champ en lecture seule.
    Private Sub ApplyBookNumberingFields()
        ' A non-empty prefix means a strict book: the number is assigned at save, so the field is
        ' read-only, shows a prompt when empty and is skipped by Tab.
        Dim strictBook As Boolean = (Sheet_NumberPrefix <> "")

        DocumentNo.Properties.ReadOnly = strictBook
        DocumentNo.Properties.NullValuePrompt = If(strictBook, "يُعطى عند الحفظ", "")
        DocumentNo.Properties.NullValuePromptShowForEmptyValue = strictBook
        DocumentNo.TabStop = Not strictBook

        ' QA32 : N° المرجع يتبع القاعدة نفسها — في الكتاب ذي الترقيم الخارجي
        ' يبقى متاحًا؛ وعندما يعود معطلًا تُسحب الخريطة إلى اليسار لتملأ مكانه.
        If _fatoraNoteBounds.IsEmpty Then _fatoraNoteBounds = FatoraNote.Bounds
        ExternalRef.Visible = strictBook
        LabelExternalRef.Visible = strictBook
        If strictBook Then
            SilaDimensionUi.ShareRowFromLeft(FatoraNote, LabelExternalRef)
        ElseIf FatoraNote.Left > _fatoraNoteBounds.Left Then
            ' N° المرجع معطل: استرجع رقعة الخريطة إلى امتدادها الأصلي.
            FatoraNote.SetBounds(_fatoraNoteBounds.Left, FatoraNote.Top,
                                 FatoraNote.Right - _fatoraNoteBounds.Left,
                                 FatoraNote.Height)
        End If
    End Sub

#End Region

#Region "تعريفات محركات البحث"

    Private Function GetInvoiceSearchHelper(Of T As {Form, New})(ByRef helper As T) As T
        ' A disposed or disposing invoice form throws rather than creating helpers that nothing
        ' would dispose.
        If IsDisposed OrElse Disposing Then Throw New ObjectDisposedException("FrmFatora")
        ' ByRef lets the caller's field receive the new instance; a helper disposed elsewhere is
        ' recreated on next access.
        If helper Is Nothing OrElse helper.IsDisposed Then helper = New T
        Return helper
    End Function

    Private ReadOnly Property TempFrmSearchItem() As FrmSearchItem
        Get
            Return GetInvoiceSearchHelper(_invoiceHelperTempFrmSearchItem)
        End Get
    End Property

    Private ReadOnly Property TempFrmSearchTree() As FrmSearchTree
        Get
            Return GetInvoiceSearchHelper(_invoiceHelperTempFrmSearchTree)
        End Get
    End Property

    ''' <summary>
    ''' A second, independent FrmSearchTree instance kept in its own field, separate from
    ''' TempFrmSearchTree.
    ''' </summary>
    Private ReadOnly Property TempFrmSearchTree_2() As FrmSearchTree
        Get
            Return GetInvoiceSearchHelper(_invoiceHelperTempFrmSearchTree_2)
        End Get
    End Property

    Private ReadOnly Property TempFrmSearchFatora() As FrmSearchFatora
        Get
            Return GetInvoiceSearchHelper(_invoiceHelperTempFrmSearchFatora)
        End Get
    End Property

    Private ReadOnly Property FrmSearchFatoraPayShra() As FrmSearchFatora
        Get
            Return GetInvoiceSearchHelper(_invoiceHelperFrmSearchFatoraPayShra)
        End Get
    End Property

    Private ReadOnly Property FrmSearchFatoraGarmetraPayShra() As FrmSearchFatora
        Get
            Return GetInvoiceSearchHelper(_invoiceHelperFrmSearchFatoraGarmetraPayShra)
        End Get
    End Property

    ' ------------------------------------------------------------------ //
    '  تفريغ نماذج البحث بلا حلقة أوامر مخفية عند إغلاق الفاتورة         //
    ' ------------------------------------------------------------------ //
    Private Sub DisposeInvoiceSearchHelpers(sender As Object, e As EventArgs) Handles Me.Disposed
        ' Fields never accessed are still Nothing and are skipped by the check below.
        Dim helpers() As Form = {_invoiceHelperTempFrmSearchItem,
                                 _invoiceHelperTempFrmSearchTree,
                                 _invoiceHelperTempFrmSearchTree_2,
                                 _invoiceHelperTempFrmSearchFatora,
                                 _invoiceHelperFrmSearchFatoraPayShra,
                                 _invoiceHelperFrmSearchFatoraGarmetraPayShra}

        For Each helper As Form In helpers
            If helper IsNot Nothing AndAlso Not helper.IsDisposed Then
                helper.Dispose()
            End If
        Next
    End Sub

    ''' <summary>
    '''   Remembers a pristine copy of the newly-opened invoice header row.
    ''' </summary>
    Private Sub RememberInvoiceOriginalHeader(row As System.Data.DataRow,
                                              context As FatoraJournalContext)
        ' Snapshots only when the display context is current and the row matches the context's
        ' FatoraID and DocumentType, so a late load for another document is ignored.
        If row Is Nothing OrElse Not IsInvoiceDisplayIdentityCurrent(context) Then Return
        If CLng(OBJ.ToDec(row("FatoraID"), Nothing)) <> context.FatoraID OrElse
           CLng(OBJ.ToDec(row("DocumentType"), Nothing)) <> context.DocumentType Then Return

        ' Clone copies only the schema; ImportRow then copies the values, so later edits to the
        ' live row leave the snapshot unchanged.
        Dim snapshot = row.Table.Clone()
        snapshot.ImportRow(row)
        _invoiceOriginalHeader = snapshot.Rows(0)
        _invoiceOriginalHeaderSource = context.ConnectionString
        _invoiceOriginalHeaderVersion = context.DocumentVersion
    End Sub

    Private Function GetInvoiceOriginalHeader() As System.Data.DataRow
        ' The snapshot is returned only while document version, connection string, FatoraID and
        ' DocumentType all still match; otherwise Nothing.
        If _invoiceOriginalHeader Is Nothing OrElse
           _invoiceOriginalHeaderVersion <> _shortcutDocumentVersion OrElse
           _invoiceOriginalHeaderSource <> OBJ.SQLconn.ConnectionString Then Return Nothing
        If CLng(OBJ.ToDec(_invoiceOriginalHeader("FatoraID"), Nothing)) <> CLng(OBJ.ToDec(FatoraID.Text, Nothing)) OrElse
           CLng(OBJ.ToDec(_invoiceOriginalHeader("DocumentType"), Nothing)) <> CLng(DocumentType_Sheet) Then Return Nothing
        Return _invoiceOriginalHeader
    End Function

#End Region

#Region "مسار الباركود المبكر والإدخال المتعلق بالصندوق السريع"

#Region "إدخال واع بالحالة عبر type-ahead"
    Private Function IsBarcodeTypeAheadTarget(target As System.Windows.Forms.Control) As Boolean
        ' Returns True when a message for this control should be captured instead of reaching the
        ' control.
        If target Is Nothing OrElse IsDisposed OrElse Disposing OrElse
           ItemBarcode Is Nothing OrElse Not ItemBarcode.Enabled Then Return False
        If IsShortcutSearchTarget(target) Then Return False
        ' During live entry or bridge capture every key on the form goes to
        ' the type-ahead buffer.
        If _liveEntryCapture OrElse _drainBridgeCapture Then Return True
        ' A read-only barcode box captures input only while an item save is in flight.
        If ItemBarcode.ReadOnly AndAlso Not _itemSaveInFlight Then Return False

        ' Walks up the parent chain, so inner child controls of an editor count as the editor
        ' itself.
        Dim cursor As System.Windows.Forms.Control = target
        Do While cursor IsNot Nothing
            If ReferenceEquals(cursor, ItemBarcode) Then Return True
            If _itemSaveInFlight AndAlso
               (ReferenceEquals(cursor, ItemName) OrElse
                ReferenceEquals(cursor, FatoraKmia) OrElse
                ReferenceEquals(cursor, CurrSar) OrElse
                ReferenceEquals(cursor, Sum) OrElse
                ReferenceEquals(cursor, BtnSaveItem)) Then Return True
            cursor = cursor.Parent
        Loop
        Return False
    End Function

    Private Sub DiscardTypeAhead(Optional reason As String = "discarded")
        If VelratoStartupPerformanceSwitches.EntryDeepTrace Then
            ' Tracing only: each queued item marker is logged as refused with the reason before
            ' the queue is cleared.
            For Each queued In _typeAheadBarcodes
                Dim queuedItemId As Long
                If queued.StartsWith(TypeAheadItemMarker, StringComparison.Ordinal) AndAlso
                   Long.TryParse(queued.Substring(TypeAheadItemMarker.Length), queuedItemId) Then
                    TraceShortcutEnqueue(queuedItemId, "refused:" & reason)
                End If
            Next
        End If
        ' Both the queued tokens and the partly typed buffer are dropped, and the indicator is
        ' refreshed.
        _typeAheadBarcodes.Clear()
        _typeAheadBuffer.Clear()
        UpdateEntryQueueIndicator()
    End Sub

    ' Toute fenetre de refus visible pour le caissier passe par ce point.
    ' Une commande differee est refusee avant l'affichage ; un avertissement
    ' pendant la saisie par raccourci est signale sans boite de dialogue.
    Private Function ShowEntryRejectDialog(text As String, caption As String,
                                           buttons As MessageBoxButtons,
                                           icon As MessageBoxIcon,
                                           Optional defaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1) As DialogResult
        ' In MessageBoxIcon, Warning shares Exclamation's value, so warning dialogs also cancel a
        ' deferred cashier command before anything is shown.
        If icon = MessageBoxIcon.Exclamation OrElse
           icon = MessageBoxIcon.Error Then RejectDeferredCashierCommand()
        ' During shortcut entry an OK-only warning becomes a non-modal hint and a refusal flag,
        ' and reports OK as if dismissed.
        If _cashierShortcutEntryActive AndAlso
           VelratoStartupPerformanceSwitches.ShortcutQueueNoSilentDrop AndAlso
           buttons = MessageBoxButtons.OK AndAlso icon = MessageBoxIcon.Warning Then
            _cashierShortcutEntryRefused = True
            CashierEntryHint(text, True, False)
            Return DialogResult.OK
        End If
        If VelratoStartupPerformanceSwitches.EntryQueueAll AndAlso
           (icon = MessageBoxIcon.Error OrElse icon = MessageBoxIcon.Warning) Then System.Media.SystemSounds.Hand.Play()

        ' The flag is true only while the dialog is up; Finally resets it even if Show throws.
        _entryDialogOpen = True
        Try
            Return XtraMessageBox.Show(text, caption, buttons, icon, defaultButton)
        Finally
            _entryDialogOpen = False
        End Try
    End Function

    ' Pendant la boite de dialogue, les caracteres vont au tampon de saisie
    ' anticipee ; Entree valide le tampon s'il n'est pas vide.
    Private Function FilterEntryDialogKeyboard(message As System.Windows.Forms.Message) As Boolean
        ' Returning True consumes the message so the dialog never sees it.
        Select Case message.Msg
            Case WM_CHAR
                ' The character code is the low 16 bits of WParam.
                Dim ch As Integer = CInt(message.WParam.ToInt64() And &HFFFFL)
                ' Backspace (8) removes the last buffered character; other codes below 32 are
                ' dropped, and the buffer stops growing at 64 characters.
                If ch = 8 Then
                    If _typeAheadBuffer.Length > 0 Then _typeAheadBuffer.Length -= 1
                ElseIf ch >= 32 AndAlso _typeAheadBuffer.Length < 64 Then
                    _typeAheadBuffer.Append(ChrW(ch))
                End If
                Return True

            Case WM_KEYDOWN, WM_SYSKEYDOWN
                Dim virtualKey As Integer = CInt(message.WParam.ToInt64() And &HFFFFL)
                ' Enter with buffered text commits it and is consumed: typing "12" then Enter
                ' queues "12"; a second Enter finds the buffer empty and reaches the dialog as its
                ' confirm key.
                If virtualKey = VK_RETURN Then
                    If _typeAheadBuffer.Length > 0 Then
                        CommitTypeAheadBuffer()
                        Return True
                    End If
                    Return False
                End If
                ' Escape passes through so the dialog can still be cancelled; every other key is
                ' swallowed.
                Return virtualKey <> VK_ESCAPE

            Case WM_KEYUP, WM_SYSKEYUP
                Return CInt(message.WParam.ToInt64() And &HFFFFL) <> VK_ESCAPE
        End Select

        Return False
    End Function

    Private Sub EnqueueQuantityCommand(direction As Integer)
        ' A full queue drops the command silently.
        If _typeAheadBarcodes.Count >= TypeAheadBarcodeLimit Then Exit Sub
        _typeAheadBarcodes.Enqueue(If(direction < 0, "-", "+"))
        ' A drain is scheduled only when no item entry is pending and a window handle exists,
        ' since BeginInvoke needs a handle.
        If Not HasPendingItemEntry() AndAlso Not IsDisposed AndAlso
           Not Disposing AndAlso IsHandleCreated Then
            BeginInvoke(New Action(AddressOf DrainTypeAheadAsync))
        End If
    End Sub

    ''' <summary>
    ''' Saisie rapide pendant le traitement et mémoire des codes scannés.
    ''' </summary>
    Friend Function TryCaptureTypeAhead(target As System.Windows.Forms.Control, message As Integer, wParam As System.IntPtr) As Boolean
        If target IsNot Nothing AndAlso
           (ReferenceEquals(target, BtnAddFatoraKmia) OrElse
            ReferenceEquals(target, BtnMinusFatoraKmia)) Then
            If target.Enabled AndAlso target.Visible Then
                ' 514 is the Win32 left-button-up message; a click on a quantity button is queued
                ' only when no item is loaded yet.
                If message = 514 AndAlso
                   OBJ.ToDec(ItemID.Text, Nothing) = 0 Then
                    EnqueueQuantityCommand(If(ReferenceEquals(target, BtnMinusFatoraKmia), -1, 1))
                End If
                ' 513 to 526 is the Win32 mouse message range; capture is released so the button
                ' does not stay pressed, and the messages are consumed.
                If message >= 513 AndAlso
                   message <= 526 AndAlso target.Capture Then target.Capture = False
                Return message >= 513 AndAlso message <= 526
            End If
        End If

        If _itemSaveInFlight AndAlso target IsNot Nothing AndAlso
           ReferenceEquals(target, BtnSearchItem) AndAlso target.Enabled AndAlso target.Visible Then
            ' During a save, a search-button click queues one search marker at most, never a
            ' duplicate.
            If message = 514 AndAlso
               Not _typeAheadBarcodes.Contains(TypeAheadSearchMarker) AndAlso
               _typeAheadBarcodes.Count < TypeAheadBarcodeLimit Then
                _typeAheadBarcodes.Enqueue(TypeAheadSearchMarker)
            End If
            If message >= 513 AndAlso message <= 526 AndAlso target.Capture Then target.Capture = False
            Return message >= 513 AndAlso message <= 526
        End If

        ' Caissier : pendant la saisie en direct, le pavé numérique alimente
        ' le tampon de saisie anticipée.
        If _liveEntryCapture AndAlso target IsNot Nothing AndAlso target.Enabled AndAlso
           target.Visible AndAlso IsEntryDigitPadButton(target) Then
            ' On button release the digit pad's caption is appended, within the 64-character cap.
            If message = 514 AndAlso _typeAheadBuffer.Length < 64 Then
                _typeAheadBuffer.Append(DirectCast(target, DevExpress.XtraEditors.SimpleButton).Text)
            End If
            If message >= 513 AndAlso message <= 526 AndAlso target.Capture Then target.Capture = False
            Return message >= 513 AndAlso message <= 526
        End If

        If Not IsBarcodeTypeAheadTarget(target) Then Return False
        Select Case message
            Case WM_KEYDOWN, WM_SYSKEYDOWN
                Dim virtualKey As Integer = CInt(wParam.ToInt64() And &HFFFFL)
                If virtualKey = VK_RETURN Then
                    ' Enter commits only when not auto-repeating, so holding Enter does not queue
                    ' repeated empty or duplicate entries.
                    If Not _typeAheadKeyRepeat Then CommitTypeAheadBuffer()
                ElseIf virtualKey = VK_ESCAPE AndAlso _itemSaveInFlight Then
                    DiscardTypeAhead()
                End If
                ' All key messages for a capture target are consumed, including Escape outside a
                ' save.
                Return True
            Case WM_KEYUP, WM_SYSKEYUP
                Return True
            Case WM_CHAR
                Dim ch As Integer = CInt(wParam.ToInt64() And &HFFFFL)
                If ch = 8 Then
                    If _typeAheadBuffer.Length > 0 Then _typeAheadBuffer.Length -= 1
                ElseIf ch >= 32 AndAlso _typeAheadBuffer.Length < 64 Then
                    _typeAheadBuffer.Append(ChrW(ch))
                End If
                Return True
        End Select
        Return False
    End Function

    Private Function IsEntryDigitPadButton(target As System.Windows.Forms.Control) As Boolean
        Return ReferenceEquals(target, Btn0) OrElse ReferenceEquals(target, Btn1) OrElse
               ReferenceEquals(target, Btn2) OrElse ReferenceEquals(target, Btn3) OrElse
               ReferenceEquals(target, Btn4) OrElse ReferenceEquals(target, Btn5) OrElse
               ReferenceEquals(target, Btn6) OrElse ReferenceEquals(target, Btn7) OrElse
               ReferenceEquals(target, Btn8) OrElse ReferenceEquals(target, Btn9)
    End Function

    Private Sub CommitTypeAheadBuffer()
        ' Once a search is queued, later commits are ignored and the buffer is kept.
        If _typeAheadBarcodes.Contains(TypeAheadSearchMarker) Then Exit Sub
        Dim barcode As String = _typeAheadBuffer.ToString().Trim()
        ' The buffer is cleared before the limit check, so text typed while the queue is full is
        ' lost.
        _typeAheadBuffer.Clear()
        If _typeAheadBarcodes.Count >= TypeAheadBarcodeLimit Then Exit Sub
        If barcode.Length = 0 Then
            ' An empty Enter during a save becomes a search request, but only when
            ' Sheet_ChFatoraLiveEnter is 0.
            If _itemSaveInFlight AndAlso Sheet_ChFatoraLiveEnter = 0 Then _typeAheadBarcodes.Enqueue(TypeAheadSearchMarker)
            Exit Sub
        End If
        _typeAheadBarcodes.Enqueue(barcode)
        ' Le compteur de la file reste a jour pour le caissier.
        UpdateEntryQueueIndicator()
    End Sub

    Friend ReadOnly Property TypeAheadQueuedCount() As Integer
        Get
            Return _typeAheadBarcodes.Count
        End Get
    End Property

    Friend ReadOnly Property IsItemEntryBusy() As Boolean
        Get
            ' Busy covers a pending entry, queued tokens, or an active drain, even if the queue
            ' has just emptied.
            Return HasPendingItemEntry() OrElse _typeAheadBarcodes.Count > 0 OrElse _typeAheadDraining
        End Get
    End Property

    ' Ligne courante encore valide pour un article choisi dans l'arbre ou par
    ' raccourci ? Faux apres changement de document ou de base.
    Private Function TypeAheadItemIdentityCurrent() As Boolean
        ' False until the first item marker has stamped a connection, or when no connection
        ' exists.
        If _typeAheadItemConnection Is Nothing OrElse OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing Then Return False
        ' Connection strings are compared ordinally, so any difference in text counts as a
        ' different database.
        Return _typeAheadItemDocumentVersion = _shortcutDocumentVersion AndAlso
               _typeAheadItemDocumentType = CLng(OBJ.ToDec(DocumentType_Sheet, Nothing)) AndAlso
               String.Equals(_typeAheadItemConnection, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal)
    End Function

    Friend Sub EnqueueUserSelectedItem(itemId As Long)
        If itemId <= 0 OrElse IsDisposed OrElse Disposing Then Return
        ' Refusal checks run in order: reopen required, still loading, then the shortcut-switch
        ' document checks.
        If _invoiceEntryRequiresReopen Then
            RefuseShortcut(itemId, "reopen-required", "راجع الفاتورة قبل إضافة صنف آخر.")
            Return
        End If
        If InvoiceInitialLoadPending OrElse ItemBarcode Is Nothing Then
            RefuseShortcut(itemId, "loading", "انتظر حتى يكتمل فتح الفاتورة، ثم اختر الصنف.")
            Return
        End If

        If VelratoStartupPerformanceSwitches.ShortcutQueueNoSilentDrop Then
            If _cashierShortcutOpeningNew OrElse _invoicePostingPreparing Then
                RefuseShortcut(itemId, "document-busy", "انتظر حتى تجهز الفاتورة، ثم اختر الصنف.")
                Return
            End If
            Dim hasActiveDocument = OBJ.ToDec(FatoraID.Text, Nothing) > 0
            ' An active, non-waiting, non-deleted document with FormType_Number 1 and a POS or
            ' restaurant sheet, when idle, opens a cashier draft for the item instead of refusing
            ' it.
            If (hasActiveDocument AndAlso OBJ.ToDec(DocumentWait.Text, Nothing) = 0) AndAlso
            OBJ.ToDec(Del.Text, Nothing) <> 1 AndAlso FormType_Number = 1 AndAlso
            (Sheet_Fatora_POS = 1 OrElse Sheet_Fatora_Resturant = 1) AndAlso
            Not IsItemEntryBusy Then
                OpenCashierDraftForShortcut(itemId)
                Return
            End If
            ' Otherwise a visible done label, an active document not in waiting state, or a
            ' deleted one refuses the item.
            If DonDocumentLable.Visible OrElse (hasActiveDocument AndAlso OBJ.ToDec(DocumentWait.Text, Nothing) <> 1) OrElse
               OBJ.ToDec(Del.Text, Nothing) = 1 Then
                RefuseShortcut(itemId, "document-locked", "افتح فاتورة جديدة لإضافة الصنف.")
                Return
            End If
            RepairCashierBarcodeReadOnly()
        End If

        ' Stale markers are dropped before restamping; if stamping came first, the identity check
        ' would always pass.
        If Not TypeAheadItemIdentityCurrent() Then DropTypeAheadItemMarkers()
        _typeAheadItemDocumentVersion = _shortcutDocumentVersion
        _typeAheadItemDocumentType = OBJ.ToDec(DocumentType_Sheet, Nothing)
        _typeAheadItemInvoiceID = OBJ.ToDec(FatoraID.Text, Nothing)
        _typeAheadItemConnection = OBJ.SQLconn.ConnectionString

        ' While entry is busy the item is queued as a marker token, bounded by
        ' TypeAheadBarcodeLimit, and a drain is started if none is running.
        If IsItemEntryBusy Then
            If _typeAheadBarcodes.Count >= TypeAheadBarcodeLimit Then
                RefuseShortcut(itemId, "queue-full", "أصناف كثيرة في الانتظار. انتظر قليلًا ثم أعد اختيار الصنف.")
            Else
                _typeAheadBarcodes.Enqueue(TypeAheadItemMarker & itemId.ToString(Globalization.CultureInfo.InvariantCulture))
                TraceShortcutEnqueue(itemId, "queued")
                If VelratoStartupPerformanceSwitches.ShortcutQueueNoSilentDrop Then
                    ItemShortcutPanel.FlashAcceptedTile(itemId)
                End If
                UpdateEntryQueueIndicator()
                If Not HasPendingItemEntry() AndAlso Not _typeAheadDraining AndAlso
                   Not IsDisposed AndAlso Not Disposing AndAlso IsHandleCreated Then
                    BeginInvoke(New Action(AddressOf DrainTypeAheadAsync))
                End If
            End If
            Return
        End If

        ' When idle, the item is entered directly, which needs an enabled, writable barcode field.
        If Not ItemBarcode.Enabled OrElse ItemBarcode.ReadOnly Then
            RefuseShortcut(itemId, "entry-field-unavailable", "أكمل إدخال الصنف الحالي قبل اختيار صنف آخر.")
            Return
        End If

        TraceShortcutEnqueue(itemId, "entered")
        If VelratoStartupPerformanceSwitches.ShortcutQueueNoSilentDrop Then
            ItemShortcutPanel.FlashAcceptedTile(itemId)
        End If
        EnterShortcutItemCoreAsync(itemId)

    End Sub

#End Region

#End Region

End Class
