' Runs one user item-entry action on the invoice form as a tracked session and routes each item
' row write to the right path. RunTrackedUserItemEntryAsync refuses to start while another entry,
' the initial load or an outage is in progress. It resets per-session flags, starts trace,
' cancellation and company state, awaits the action, and then clears that state in its Finally
' block. That block decides what runs next: cancel a queued cashier command, drain type-ahead
' input, or reopen the item picker through OpenItemPickerAfterEntryAsync.
' AddItemEntryFieldRowAsync and AddItemEntryIdentityRowAsync choose between synchronous and
' asynchronous writers and special document paths.
Imports System.IO
Imports System.Drawing.Drawing2D
Imports DevExpress.XtraEditors

Imports System.Diagnostics
Imports System.Threading
Imports System.Threading.Tasks

Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors.Repository
Imports System.Globalization

Partial Public Class FrmFatora
    Inherits XtraForm

    ''' <summary>
    ''' Asks each open FrmShortCut, one at a time, to finish its pending entries for this invoice.
    ''' The first False stops the loop, so later forms are not asked. With no shortcut forms open
    ''' the result is True.
    ''' </summary>
    Private Async Function CompletePendingShortcutEntriesAsync() As Task(Of Boolean)
        Dim shortcutForms As New List(Of FrmShortCut)()

        ' The forms are copied into a list first, so none of the awaited calls below run while
        ' Application.OpenForms is being enumerated.
        For Each openForm As Form In Application.OpenForms
            Dim shortcutForm = TryCast(openForm, FrmShortCut)
            If shortcutForm IsNot Nothing Then
                shortcutForms.Add(shortcutForm)
            End If
        Next

        For Each shortcutForm In shortcutForms
            If Not Await shortcutForm.CompletePendingEntriesForInvoiceAsync(Me) Then
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Every early exit here happens before any session state is touched, so a refused call leaves
    ''' the form exactly as it was.
    ''' </summary>
    Private Async Function RunTrackedUserItemEntryAsync(operation As Func(Of Task)) As Task

        ' A session cannot start while another entry, the initial load or an outage is in progress.
        If operation Is Nothing OrElse InvoiceInitialLoadPending OrElse HasPendingItemEntry() OrElse _closingForOutage OrElse
           SilaCompanyLinkState.IsLost OrElse Not InvoiceEntryWriteOutcomeReady() Then Return


        ' Clear flags explicitly at the start of each session so that presence
        ' or absence of the shortcut form does not change failure detection.
        _entryRejectedDuringOperation = False
        _itemSaveAttemptedDuringOperation = False
        ' Save count taken at the start. The Finally block compares against it to tell whether a
        ' save was attempted but no native item save completed.
        Dim nativeSaveCountBaseline As Long = _completedNativeItemSaves

        ' A request can be queued before the picker observes a focus transition.
        ' The session decides whether the completed result still needs the picker.
        _openItemPickerAfterEntry = False
        _openItemPickerAfterEntryText = Nothing
        ' Capture currency-entry state once per session.
        _itemEntryGroupPriceEnabledAtStart = GroupSar.Enabled


        ' Interruption flags are reset per session so a previous session's outage cannot mark this
        ' one.
        _interruptedEntry = False
        _entryAtOutage = False


        ' Blocks input for the length of the session. It is disposed and _activeInputBlock is
        ' cleared in Finally.
        Dim inputBlock As New InvoiceInputBlock(Me)
        _activeInputBlock = inputBlock
        ' Capture native item keystrokes only when the dedicated live-entry setting is active.
        _liveEntryCapture = VelratoStartupPerformanceSwitches.EntryQueueAll AndAlso Sheet_ChFatoraLiveEnter = 1
        Dim userEntryTask As Task = Nothing

        ' Stays True only until the action hands back its task, then again after that task
        ' finishes.
        _itemEntryDispatchActive = True
        ' Records the connection string the session started on. Finally clears it together with
        ' the trace ID and the read cancellation source.
        _invoiceEntryCompany = OBJ.SQLconn.ConnectionString
        _invoiceEntryReadCancellation = New CancellationTokenSource()
        _invoiceEntryTraceID = Guid.NewGuid().ToString("N")
        _invoiceEntryReadCount = 0
        _invoiceEntryWriteCount = 0
        Dim entryTraceStopwatch = Stopwatch.StartNew()
        ' Starts as "completed" and is overwritten by any failure. Finally uses it both for the
        ' trace and to decide which follow-up actions may run.
        Dim entryOutcome = "completed"

        Using busyTimer As New System.Windows.Forms.Timer() With {.Interval = 100}
            AddHandler busyTimer.Tick,
                Sub()
                    ' Example: save buttons 80 and 90 wide and cancel 100 wide give a name width
                    ' of 90 and a group width of max(100, 90*2+6) = 186. The cancel button then
                    ' becomes 186-90-6 = 90 wide.
                    Dim completedNameWidth = Math.Max(siticoneNameButtonSave.Width, siticoneNameButtonSaveFatora.Width)
                    Dim completedNamesWidth = Math.Max(siticoneNameButtonCancelFatora.Width, completedNameWidth * 2 + 6)
                    Dim completedNamesRight = siticonePanel1.Right
                    ' When the group leaves more than 140 pixels spare in the panel, the right
                    ' edge is pushed 140 further out.
                    If completedNamesWidth < siticonePanel1.ClientSize.Width - 140 Then completedNamesRight = siticonePanel1.Right + 140
                    Dim requiredNamesWidth = CInt(completedNamesWidth / 0.9)
                    ' The backslash is integer division, so an odd panel Left is rounded down
                    ' before being halved.
                    Dim minimumNamesRight = requiredNamesWidth - (siticonePanel1.Left\2 + completedNamesWidth)
                    completedNamesRight = Math.Max(completedNamesRight, minimumNamesRight)
                    ' The panel gets 10 percent more than the computed span from its left edge to
                    ' the chosen right edge.
                    siticonePanel1.Width = (completedNamesRight - siticonePanel1.Left) * 1.1
                    siticoneNameButtonSave.Width = completedNameWidth
                    siticoneNameButtonSaveFatora.Width = completedNameWidth
                    siticoneNameButtonCancelFatora.Width = completedNamesWidth - completedNameWidth - 6
                End Sub
            busyTimer.Start()

            Try
                ' The action's synchronous part runs here, before any await.
                userEntryTask = operation()

                ' Register the dispatch before its validation can synchronously report a save.
                If userEntryTask Is Nothing Then Return
                ' Stored before awaiting. Finally only resets it to a completed task if it still
                ' holds this same task, so a task stored by a later dispatch is not overwritten.
                _pendingItemEntryTask = userEntryTask
                _itemEntryDispatchActive = False
                Await userEntryTask
                _itemEntryDispatchActive = True
                EnsureInvoiceEntryCompanyCurrent()

                ' A False result from the grid presentation task counts as a failure even though
                ' the entry itself finished.
                If Not Await _gridPresentationTask Then
                    entryOutcome = "display-failed"
                End If
            Catch ex As OperationCanceledException
                ' Cancellation is recorded as an outcome but never shows the error dialog.
                entryOutcome = "cancelled"
            Catch ex As Exception
                entryOutcome = ex.GetType().Name
                If Not EntryAbandoned() Then
                    Global.TelvaBex.FrmVelratoErrorDetails.ShowFailure(
                        "تعذر إكمال العملية. أعد فتح المستند للتحقق من النتيجة قبل تكرارها.",
                        ex, "FrmFatora.RunTrackedUserItemEntryAsync", Me, "", "")
                End If
            Finally
                ' Teardown runs on every path, including the early Return when the action gives no
                ' task.
                busyTimer.Stop()
                TraceInvoiceEntryPhase("total", entryTraceStopwatch, entryOutcome)
                _invoiceEntryReadCancellation.Dispose()
                _invoiceEntryReadCancellation = Nothing
                _invoiceEntryCompany = Nothing
                _invoiceEntryTraceID = Nothing
                _itemEntryDispatchActive = False
                _itemEntryGroupPriceEnabledAtStart = False
                If userEntryTask IsNot Nothing AndAlso ReferenceEquals(_pendingItemEntryTask, userEntryTask) Then
                    _pendingItemEntryTask = Task.CompletedTask
                End If

                ' The capture bridge is only set up after a clean completion that does not require
                ' reopening the document, and only while the form still has a live handle.
                If _liveEntryCapture AndAlso entryOutcome = "completed" AndAlso
                    Not _invoiceEntryRequiresReopen Then
                    ' Show the disposable capture bridge so any keystroke that arrived
                    ' before native capture is enabled is submitted once.
                    If _typeAheadBarcodes.Count > 0 OrElse _typeAheadBuffer.Length > 0 Then
                        If Not IsDisposed AndAlso Not Disposing AndAlso IsHandleCreated Then
                            If _drainBridgeBlock Is Nothing Then _drainBridgeBlock = New InvoiceInputBlock(Me)
                            _drainBridgeCapture = True
                        End If
                    End If
                End If

                inputBlock.Dispose()
                _activeInputBlock = Nothing
                If Not EntryAbandoned() Then
                    RepairCashierBarcodeReadOnly()
                    ' A queued cashier command can only be dispatched after its shortcut form
                    ' has completed or undone its own save.
                    Dim shortcutCommitReceived As Boolean = _itemSaveAttemptedDuringOperation AndAlso
                        _completedNativeItemSaves = nativeSaveCountBaseline AndAlso
                        Not (_cashierShortcutEntryActive AndAlso _cashierShortcutEntryCommitted)

                    If _entryRejectedDuringOperation OrElse shortcutCommitReceived OrElse entryOutcome <> "completed" OrElse
                        _invoiceEntryRequiresReopen Then
                        CancelCashierCommand("أُلغي الطلب المؤجل بسبب تعذر إدخال صنف.", True)
                    ElseIf Not _cashierShortcutEntryActive AndAlso _cashierQueueCommand <> CashierQueueCommand.None AndAlso
                        _typeAheadBarcodes.Count = 0 AndAlso IsHandleCreated AndAlso Not IsDisposed AndAlso Not Disposing Then
                        ' BeginInvoke posts the dispatch to run after this method returns, once
                        ' the input block is already released.
                        BeginInvoke(New Action(AddressOf DispatchCashierCommand))
                    End If
                    _entryRejectedDuringOperation = False
                    _liveEntryCapture = False
                    If Not IsDisposed AndAlso Not Disposing Then ApplyManufacturingBatchUiState(False)

                    ' Leftover type-ahead is thrown away after any failure or when a reopen is
                    ' required. Otherwise it is drained later on the UI thread.
                    If _typeAheadBarcodes.Count > 0 OrElse _typeAheadBuffer.Length > 0 Then
                        If entryOutcome <> "completed" OrElse _invoiceEntryRequiresReopen Then
                            DiscardTypeAhead("discarded")
                        ElseIf Not IsDisposed AndAlso Not Disposing AndAlso IsHandleCreated Then
                            BeginInvoke(New Action(AddressOf DrainTypeAheadAsync))
                        End If
                    End If

                    If _openItemPickerAfterEntry Then
                        _openItemPickerAfterEntry = False
                        ' With type-ahead pending, the stored picker text is dropped and the
                        ' picker is not opened, because the next condition needs both buffers
                        ' empty.
                        If _typeAheadBarcodes.Count > 0 OrElse _typeAheadBuffer.Length > 0 Then _openItemPickerAfterEntryText = Nothing
                        If _typeAheadBarcodes.Count = 0 AndAlso _typeAheadBuffer.Length = 0 AndAlso
                            entryOutcome = "completed" AndAlso Not _invoiceEntryRequiresReopen AndAlso Not IsDisposed AndAlso Not Disposing AndAlso IsHandleCreated Then
                            BeginInvoke(New Action(AddressOf OpenItemPickerAfterEntryAsync))
                        End If
                    End If

                End If
            End Try
        End Using
    End Function

    Private Async Sub OpenItemPickerAfterEntryAsync()
        If IsDisposed OrElse Disposing Then Return
        ' The text is taken and cleared before any await, so a later request cannot be overwritten
        ' or reused by this call.
        Dim pickerText = _openItemPickerAfterEntryText
        _openItemPickerAfterEntryText = Nothing
        Try
            If Not String.IsNullOrEmpty(pickerText) Then
                TempFrmSearchItem.PendingSearchText = pickerText
            End If
            ' A failure here is only captured for diagnostics and is never shown to the user.
            Await BtnSearchItemCoreAsync(True)
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "FrmFatora.OpenItemPickerAfterEntry", "", Nothing)
        Finally
            ' If the picker has not consumed this request yet, clear it so
            ' disposal cannot leak invoice text.
            If Not String.IsNullOrEmpty(pickerText) AndAlso Not IsDisposed AndAlso Not Disposing Then
                TempFrmSearchItem.PendingSearchText = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns error text, and an empty string means success, matching what OBJ.AddFieldRow
    ''' returns. Integrated-expense purchase and return lines commit the whole document atomically.
    ''' Manufacturing lines take their own path. All other rows go straight to the chosen writer.
    ''' </summary>
    Private Async Function AddItemEntryFieldRowAsync(useAsyncWriter As Boolean, tableName As String, fields As IEnumerable(Of KeyValuePair(Of String, Object))) As Task(Of String)
        If (FormType_Number = 2 OrElse FormType_Number = 4) AndAlso IsIntegratedExpenseDocument AndAlso
           String.Equals(tableName, "TblFatoraHaraka", StringComparison.OrdinalIgnoreCase) Then
            ' The document's wait value is restored from the checkpoint and formatted with the
            ' invariant culture before the grid is refreshed and totals are checked.
            DocumentWait.Text = _purchaseItemCheckpointOriginalWait.
                ToString(CultureInfo.InvariantCulture)
            FillGrid("", -1, False, FatoraGridRefreshMode.Full)
            ' Totals must be current before the line is committed.
            If useAsyncWriter Then
                If Not Await EnsurePendingFatoraTotalsBeforeSaveAsync() Then Throw New InvoiceSaveReportedException()
            Else
                If Not EnsurePendingFatoraTotalsBeforeSave() Then Throw New InvoiceSaveReportedException()
            End If
            ' Any failed step throws InvoiceSaveReportedException instead of returning error text.
            ' The checkpoint flag is set only after the atomic commit succeeds.
            If Not CommitInvoiceDocumentAtomic(1, False, Nothing, fields) Then Throw New InvoiceSaveReportedException()
            _purchaseItemCheckpointCommitted = True
            Return ""
        End If
        ' Raw valuation lines must enter their Manufacturing activity rather
        ' than the normal invoice path.
        If IsManufacturingBatchUiActive AndAlso
           String.Equals(tableName, "TblFatoraHaraka", StringComparison.OrdinalIgnoreCase) Then
            Return Await InsertManufacturingBatchRawFieldsAsync(useAsyncWriter, fields)
        End If
        EnsureInvoiceEntryCompanyCurrent()
        If Not useAsyncWriter Then
            Return OBJ.AddFieldRow(tableName, fields)
        End If

        ' Only asynchronous writes are counted toward the session's write count.
        _invoiceEntryWriteCount += 1
        Return Await OBJ.AddFieldRowAsync(tableName, fields)
    End Function


    Private Async Function AddItemEntryIdentityRowAsync(useAsyncWriter As Boolean, tableName As String, identityColumn As String, saveUser As Long) As Task(Of VelratoIdentityInsertResult)
        EnsureInvoiceEntryCompanyCurrent()
        If Not useAsyncWriter Then
            Dim errorText = OBJ.AddFieldRow(tableName, New Dictionary(Of String, Object) From {{"SaveUser", saveUser}})
            If Not String.IsNullOrWhiteSpace(errorText) Then Return New VelratoIdentityInsertResult() With {.Identity = 0L, .ErrorMessage = errorText, .UsedAtomicIdentity = False}

            ' The synchronous path takes the identity as the highest value of the identity column
            ' among rows with this SaveUser, and reports UsedAtomicIdentity as False.
            Return New VelratoIdentityInsertResult() With {.Identity = CLng(OBJ.GetMaxID(tableName, identityColumn, "WHERE SaveUser=" & saveUser)), .ErrorMessage = "", .UsedAtomicIdentity = False}
        End If

        Dim insertResult = Await OBJ.AddIdentityRowAsync(tableName, identityColumn, saveUser)
        ' The company is checked again after the await, so a connection switch during the insert
        ' is detected before the result is used.
        EnsureInvoiceEntryCompanyCurrent()
        Return insertResult
    End Function

End Class
