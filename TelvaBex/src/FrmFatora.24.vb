' Handles cashier entry on the invoice form while item entry is still running. Barcodes typed
' ahead wait in _typeAheadBarcodes, and a pressed Approve or New Invoice command is stored in
' _cashierQueueCommand rather than run at once. FilterCashierQueueCommand catches the key and
' mouse messages that turn into those deferred commands. DropTypeAheadItemMarkers, RefuseShortcut
' and CancelCashierCommand remove waiting work again, and the hint and queue-label helpers keep
' the cashier informed. The shared SQL builders resolve entered text to an item in several ways:
' by ID, barcode, default barcode or item code, then by a narrow name match, and last by a wide
' multi-word search.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ' Re-enables the barcode editor when it was left read-only although no item
    ' entry is pending and the document can still be edited.
    Private Sub RepairCashierBarcodeReadOnly()
        ' The repair runs only in no-silent-drop mode. It also needs no item loaded (ItemID that
        ' OBJ.ToDec reads as 0), no finished-document label, no deleted document on screen and no
        ' pending reopen. A barcode box that is both read-only and enabled is treated as left
        ' over, not as intentionally locked.
        If VelratoStartupPerformanceSwitches.ShortcutQueueNoSilentDrop AndAlso
           Not HasPendingItemEntry() AndAlso
           ItemBarcode.ReadOnly AndAlso ItemBarcode.Enabled AndAlso
           OBJ.ToDec(ItemID.Text, Nothing) = 0 AndAlso
           Not DonDocumentLable.Visible AndAlso
           Not DeletedDocumentShown() AndAlso
           Not _invoiceEntryRequiresReopen Then
            ItemBarcode.ReadOnly = False
        End If
    End Sub

    ''' <summary>
    ''' Writes only when the global performance trace and the deep entry trace are both on. The item
    ''' ID is formatted with the invariant culture, so trace lines read the same on every locale.
    ''' </summary>
    Private Sub TraceShortcutEnqueue(ByVal itemId As Long, ByVal outcome As String)
        If VelratoWorkspacePerformanceOptions.EnablePerformanceTrace AndAlso
           VelratoStartupPerformanceSwitches.EntryDeepTrace Then
            SilaWorkspacePerformanceTrace.Write("shortcut.enqueue", "FrmFatora",
                "item=" & itemId.ToString(Globalization.CultureInfo.InvariantCulture) &
                ";result=" & outcome)
        End If
    End Sub

    ''' <summary>
    ''' Any deferred Approve/NewInvoice is cancelled because an item it depended on was not entered.
    ''' CancelCashierCommand returns early when nothing is queued, so its own hint appears only if a
    ''' command was waiting. The second, item-specific hint is shown only in no-silent-drop mode.
    ''' </summary>
    Private Sub RefuseShortcut(ByVal itemId As Long, ByVal reason As String, ByVal message As String)
        TraceShortcutEnqueue(itemId, "refused:" & reason)
        CancelCashierCommand("أُلغي الطلب المؤجل بسبب تعذر إدخال صنف.", True)
        If VelratoStartupPerformanceSwitches.ShortcutQueueNoSilentDrop Then
            CashierEntryHint(message, True, False)
        End If
    End Sub

    ' Shows a hint to the cashier. The warning sound plays at most once a second
    ' unless the hint is immediate.
    Private Sub CashierEntryHint(ByVal message As String, Optional ByVal playSound As Boolean = True, Optional ByVal immediate As Boolean = False)
        ' Timestamps are Stopwatch ticks, and Stopwatch.Frequency ticks make one second. The hint
        ' text always updates; only the sound is throttled. Example: with Frequency 10,000,000 and
        ' the last hint at tick 5,000,000, a hint at tick 12,000,000 shows its text but plays no
        ' sound. A silent hint that passes the check still resets the one-second window.
        If IsDisposed OrElse Disposing Then Return
        Dim now = Stopwatch.GetTimestamp()
        SaveStatus.ShowHint(message)
        If immediate OrElse _lastCashierEntryHint = 0 OrElse now - _lastCashierEntryHint >= Stopwatch.Frequency Then
            _lastCashierEntryHint = now
            If playSound Then
                System.Media.SystemSounds.Hand.Play()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The original caption is saved only once, while _entryQueueLabelBase is Nothing. Repeated
    ''' updates therefore never save the waiting text as the base caption. It is restored when the
    ''' queue empties or EntryQueueAll is off. Example: three waiting entries show the label with 3,
    ''' and zero restores the saved caption.
    ''' </summary>
    Private Sub UpdateEntryQueueIndicator()
        If LabelItemBarcode Is Nothing OrElse IsDisposed OrElse Disposing Then Return
        Dim count = _typeAheadBarcodes.Count
        If count > 0 AndAlso VelratoStartupPerformanceSwitches.EntryQueueAll Then
            If _entryQueueLabelBase Is Nothing Then
                _entryQueueLabelBase = LabelItemBarcode.Text
            End If
            LabelItemBarcode.Text = "في الانتظار: " & count.ToString(Globalization.CultureInfo.InvariantCulture)
        ElseIf _entryQueueLabelBase IsNot Nothing Then
            LabelItemBarcode.Text = _entryQueueLabelBase
            _entryQueueLabelBase = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Ends the drain bridge: restores the queue indicator, clears capture and
    ''' releases the bridge block.
    ''' </summary>
    Private Sub EndDrainBridge()
        ' The indicator is refreshed before capture is cleared. The block is disposed and then set
        ' to Nothing, so a second call leaves the block alone.
        UpdateEntryQueueIndicator()
        _drainBridgeCapture = False
        If _drainBridgeBlock IsNot Nothing Then
            _drainBridgeBlock.Dispose()
            _drainBridgeBlock = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the queue from a snapshot: it clears it, then enqueues the plain barcodes again in
    ''' their original order. Marker entries (TypeAheadItemMarker followed by an item ID) are
    ''' dropped. Example: [barcode, marker+"42"] becomes [barcode], and item 42 is refused when
    ''' no-silent-drop is on. A marker whose suffix does not parse, or any marker when the switch is
    ''' off, disappears without a hint.
    ''' </summary>
    Private Sub DropTypeAheadItemMarkers()
        If _typeAheadBarcodes.Count = 0 Then Return
        Dim items = _typeAheadBarcodes.ToArray()
        _typeAheadBarcodes.Clear()
        For Each entry In items
            If Not entry.StartsWith(TypeAheadItemMarker, StringComparison.Ordinal) Then
                _typeAheadBarcodes.Enqueue(entry)
                Continue For
            End If
            Dim droppedItemId As Long
            If VelratoStartupPerformanceSwitches.ShortcutQueueNoSilentDrop AndAlso
               Long.TryParse(entry.Substring(TypeAheadItemMarker.Length), droppedItemId) Then
                RefuseShortcut(droppedItemId, "document-changed", "تغيرت الفاتورة. أعد اختيار الأصناف المنتظرة.")
            End If
        Next
    End Sub

    ' True when target sits inside a grid of the item shortcut tile panel.
    Friend Function IsShortcutTileTarget(ByVal target As Control) As Boolean
        ' Walks up the parent chain and remembers whether a GridControl was passed on the way. It
        ' returns True only when the panel is reached after a grid. A grid cell editor inside the
        ' panel counts; the panel's search box or a grid outside the panel does not.
        If Not VelratoStartupPerformanceSwitches.EntryQueueAll OrElse ItemShortcutPanel Is Nothing OrElse
           Not ItemShortcutPanel.Visible Then Return False
        Dim tileGridSeen As Boolean = False
        Dim cur As Control = target
        While cur IsNot Nothing
            If TypeOf cur Is DevExpress.XtraGrid.GridControl Then tileGridSeen = True
            If Object.ReferenceEquals(cur, ItemShortcutPanel) Then Return tileGridSeen
            cur = cur.Parent
        End While
        Return False
    End Function

    ' True when target sits inside the search box of the item shortcut panel.
    Friend Function IsShortcutSearchTarget(ByVal target As Control) As Boolean
        ' Unlike the tile check, this one is not gated by EntryQueueAll. Reaching the panel before
        ' the search box means the target sits elsewhere in the panel.
        If ItemShortcutPanel Is Nothing OrElse Not ItemShortcutPanel.Visible OrElse ItemShortcutPanel.SearchShortcuts Is Nothing Then Return False
        Dim cur As Control = target
        While cur IsNot Nothing
            If Object.ReferenceEquals(cur, ItemShortcutPanel.SearchShortcuts) Then Return True
            If Object.ReferenceEquals(cur, ItemShortcutPanel) Then Return False
            cur = cur.Parent
        End While
        Return False
    End Function

    ''' <summary>
    ''' True only when the barcode box is writable and every entry editor has empty text. The
    ''' skip-quantity box must also be unchecked and the three grids unbound, so any leftover value
    ''' from a previous item makes this False.
    ''' </summary>
    Private Function CashierEntryEditorsAreClear() As Boolean
        Return Not ItemBarcode.ReadOnly AndAlso
            ItemBarcode.Text.Length = 0 AndAlso ItemID.Text.Length = 0 AndAlso
            ItemName.Text.Length = 0 AndAlso UnitID.Text.Length = 0 AndAlso
            UnitName.Text.Length = 0 AndAlso UnitKmia.Text.Length = 0 AndAlso
            FatoraKmia.Text.Length = 0 AndAlso CurrSar.Text.Length = 0 AndAlso
            Sum.Text.Length = 0 AndAlso SlahiaDate.Text.Length = 0 AndAlso
            Altol.Text.Length = 0 AndAlso Alard.Text.Length = 0 AndAlso
            Alertefa.Text.Length = 0 AndAlso Aladad.Text.Length = 0 AndAlso
            CysarexBarcodeID.Text.Length = 0 AndAlso CysarexBarcode.Text.Length = 0 AndAlso
            Not ChSkipAddKmia.Checked AndAlso GridControl2.DataSource Is Nothing AndAlso
            GridControl4.DataSource Is Nothing AndAlso GridControl5.DataSource Is Nothing
    End Function

    ''' <summary>
    ''' A True result swallows the message. Nothing is filtered unless item entry is busy, so
    ''' outside a running entry every key and click reaches its control normally.
    ''' </summary>
    Private Function FilterCashierQueueCommand(ByVal target As Control, ByRef message As Message) As Boolean
        If Not IsItemEntryBusy Then Return False
        ' WM_KEYDOWN, WM_KEYUP
        If message.Msg = &H100 OrElse message.Msg = &H101 Then
            ' The low 16 bits of wParam hold the virtual key. Bit 30 of lParam is the previous key
            ' state, so fresh is True only for the first WM_KEYDOWN and not for auto-repeat or
            ' key-up.
            Dim keyCode = CType(message.WParam.ToInt64() And &HFFFF, Keys)
            Dim fresh = message.Msg = &H100 AndAlso
                (message.LParam.ToInt64() And &H40000000) = 0
            ' Escape is swallowed on down, repeat and up alike, but only a fresh press cancels, so
            ' holding the key cancels once.
            If keyCode = Keys.Escape AndAlso
               VelratoStartupPerformanceSwitches.ShortcutQueueNoSilentDrop Then
                If fresh Then CancelCashierTypeAhead()
                Return True
            End If
            Dim modifiers = Control.ModifierKeys
            ' F1/F12 without Ctrl or Alt is always swallowed while entry is busy, even when
            ' nothing is deferred. F12 defers ApproveAndPrint. F1 defers Approve, or NewInvoice
            ' with Shift, and only when BtnFatoraDon is enabled.
            If VelratoStartupPerformanceSwitches.EntryQueueCommands AndAlso
               (keyCode = Keys.F1 OrElse keyCode = Keys.F12) AndAlso
               (modifiers And (Keys.Control Or Keys.Alt)) = Keys.None Then
                If fresh Then
                    If keyCode = Keys.F12 Then
                        DeferCashierCommand(CashierQueueCommand.ApproveAndPrint)
                    ElseIf BtnFatoraDon.Enabled Then
                        DeferCashierCommand(If((modifiers And Keys.Shift) <> Keys.None, CashierQueueCommand.NewInvoice, CashierQueueCommand.Approve))
                    End If
                End If
                Return True
            End If
        End If
        If Not VelratoStartupPerformanceSwitches.EntryQueueCommands Then Return False
        ' Mouse handling covers only the two command buttons, and only while they are enabled and
        ' visible.
        Dim commandButton = ((target Is BtnFatoraDon OrElse target Is BtnNewFatore) AndAlso
            target.Enabled AndAlso target.Visible)
        ' WM_LBUTTONDOWN, WM_LBUTTONDBLCLK
        If message.Msg = &H201 OrElse
           message.Msg = &H203 Then
            ' The button is remembered on mouse-down so the matching mouse-up can be recognised.
            ' The down is swallowed, so the button never starts its own click.
            _cashierCommandPressTarget = If(commandButton, target, Nothing)
            Return commandButton
        End If
        ' WM_LBUTTONUP
        If message.Msg <> &H202 Then Return False
        Dim pressed = _cashierCommandPressTarget
        _cashierCommandPressTarget = Nothing
        ' The press target is always cleared here. An up counts as a click only on a command
        ' button that either received the down or holds mouse capture.
        If Not commandButton OrElse (pressed IsNot target AndAlso Not target.Capture) Then Return False
        ' lParam packs x in the low word and y in the high word as signed 16-bit values.
        ' Subtracting bit 15 sign-extends each one: a low word of &HFFFE gives &H7FFE - &H8000 =
        ' -2, a point left of the button. A release outside the client area passes through as no
        ' click.
        Dim packedPoint = message.LParam.ToInt64()
        Dim localPoint = New Point(CInt(packedPoint And &H7FFFL) - CInt(packedPoint And &H8000L),
                                   CInt((packedPoint >> 16) And &H7FFFL) - CInt((packedPoint >> 16) And &H8000L))
        If Not target.ClientRectangle.Contains(localPoint) Then Return False
        If target Is BtnFatoraDon Then
            DeferCashierCommand(CashierQueueCommand.Approve)
        ElseIf target Is BtnNewFatore Then
            DeferCashierCommand(CashierQueueCommand.NewInvoice)
        Else
            Return False
        End If
        ' The up message is swallowed, so capture is released here; otherwise the button would
        ' keep the mouse.
        If target.Capture Then target.Capture = False
        Return True
    End Function

    ''' <summary>
    ''' The count is read before discarding so the hint reports how many entries were dropped. The
    ''' command is cancelled without its own hint, so only this single silent, immediate hint
    ''' appears.
    ''' </summary>
    Private Sub CancelCashierTypeAhead()
        Dim count = _typeAheadBarcodes.Count
        DiscardTypeAhead("cancelled")
        CancelCashierCommand("", False)
        CashierEntryHint("أُلغي ما في الانتظار (" & count.ToString(Globalization.CultureInfo.InvariantCulture) & ").", False, True)
    End Sub

    ''' <summary>
    ''' While _entryRejectedDuringOperation stays set, DeferCashierCommand ignores new requests. A
    ''' waiting command is cancelled with a sounded hint.
    ''' </summary>
    Private Sub RejectDeferredCashierCommand()
        _entryRejectedDuringOperation = True
        CancelCashierCommand("أُلغي الطلب المؤجل. راجع الصنف ثم أعد الاعتماد عند الحاجة.", True)
    End Sub

    ' A deferred Approve/NewInvoice is recorded together with the document it was
    ' requested for and runs once the pending item entries are done.
    Private Sub DeferCashierCommand(ByVal command As CashierQueueCommand)
        ' Only one command can wait. A different request while one is queued gets a hint and is
        ' dropped, and a repeat of the same request is ignored quietly. The document version,
        ' connection string, sheet and invoice ID are captured so the waiting command can be
        ' matched against the document it was asked for.
        If _entryDialogOpen OrElse _entryRejectedDuringOperation Then Return
        If _cashierQueueCommand <> CashierQueueCommand.None Then
            If _cashierQueueCommand <> command Then CashierEntryHint("يوجد طلب ينتظر انتهاء إدخال الأصناف.", False, False)
            Return
        End If
        _cashierQueueCommand = command
        _cashierCommandDocumentVersion = _shortcutDocumentVersion
        _cashierCommandCompany = OBJ.SQLconn.ConnectionString
        _cashierCommandSheet = CLng(DocumentType_Sheet)
        _cashierCommandInvoiceId = CLng(OBJ.ToDec(FatoraID.Text, Nothing))
        CashierEntryHint(If(command = CashierQueueCommand.NewInvoice,
            "ستُفتح فاتورة جديدة بعد إدخال الأصناف المنتظرة.",
            "سيُعتمد المستند بعد إدخال الأصناف المنتظرة."), False, True)
    End Sub

    ''' <summary>
    ''' Does nothing when no command is queued, so no hint is shown in that case.
    ''' </summary>
    Private Sub CancelCashierCommand(ByVal message As String, Optional ByVal showHint As Boolean = True)
        If _cashierQueueCommand = CashierQueueCommand.None Then Return
        _cashierQueueCommand = CashierQueueCommand.None
        _cashierCommandCompany = Nothing
        _cashierCommandPressTarget = Nothing
        If showHint Then
            CashierEntryHint(message, True, True)
        End If
    End Sub

    Friend ReadOnly Property ShortcutDocumentVersion As Long
        Get
            Return _shortcutDocumentVersion
        End Get
    End Property

    ''' <summary>
    ''' The shortcut forms are copied into a list first, because enumerating Application.OpenForms
    ''' while forms open or close throws. The first form that reports failure stops the loop, and
    ''' any later forms are not asked.
    ''' </summary>
    Private Function CompletePendingShortcutEntries() As Boolean
        Dim shortcutForms As New List(Of FrmShortCut)()
        For Each openForm As Form In Application.OpenForms
            Dim shortcutForm = TryCast(openForm, FrmShortCut)
            If shortcutForm IsNot Nothing Then shortcutForms.Add(shortcutForm)
        Next
        For Each shortcutForm As FrmShortCut In shortcutForms
            If Not shortcutForm.CompletePendingEntriesForInvoice(Me) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' A task that faulted or was cancelled has IsCompleted True, so it no longer counts as
    ''' pending.
    ''' </summary>
    Private Function HasPendingItemEntry() As Boolean
        Return _unitSelectionActive OrElse _itemEntryDispatchActive OrElse
            (_pendingItemEntryTask IsNot Nothing AndAlso Not _pendingItemEntryTask.IsCompleted)
    End Function

    ' Blocks further entry while the outcome of an earlier write could not be
    ' confirmed; the invoice has to be reopened first.
    Private Function InvoiceEntryWriteOutcomeReady() As Boolean
        ' Returns True without any UI when no reopen is required; otherwise it shows a modal
        ' warning and returns False.
        If Not _invoiceEntryRequiresReopen Then Return True
        DevExpress.XtraEditors.XtraMessageBox.Show(
            "تعذر التأكد من نتيجة التعديل السابق. أغلق شاشة الفاتورة وأعد فتحها للتحقق قبل متابعة الإدخال.",
            "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Return False
    End Function

    ' Cancels entry work when the form is closing, the company link is lost or
    ' the active company is no longer the one the invoice was opened for.
    Private Sub EnsureInvoiceEntryCompanyCurrent()
        ' Outage, interruption or a lost company link cancel right away. Disposal or a changed
        ' connection string first cancel the in-flight read through _invoiceEntryReadCancellation.
        ' When no entry company was recorded, only disposal triggers the second branch.
        If _closingForOutage OrElse _interruptedEntry OrElse SilaCompanyLinkState.IsLost Then Throw New OperationCanceledException()
        If IsDisposed OrElse Disposing OrElse (_invoiceEntryCompany IsNot Nothing AndAlso
            _invoiceEntryCompany <> OBJ.SQLconn.ConnectionString) Then
            If _invoiceEntryReadCancellation IsNot Nothing Then _invoiceEntryReadCancellation.Cancel()
            Throw New OperationCanceledException("Invoice company context changed.")
        End If
    End Sub

    ' Writes a trace line for an item entry phase with its elapsed time and the
    ' number of reads and writes of the entry operation.
    Private Sub TraceInvoiceEntryPhase(ByVal phase As String, ByVal watch As Stopwatch, Optional ByVal outcome As String = "completed")
        ' Stops the caller's watch and does not restart it. The read and write counts are totals
        ' for the whole entry operation, not for this phase. Without a trace ID the operation is
        ' written as standalone.
        watch.Stop()
        SilaWorkspacePerformanceTrace.Write("invoice.entry." & phase, "FrmFatora",
            "operation=" & If(_invoiceEntryTraceID, "standalone") &
            ";elapsedMs=" & watch.ElapsedMilliseconds.ToString(Globalization.CultureInfo.InvariantCulture) &
            ";reads=" & _invoiceEntryReadCount.ToString(Globalization.CultureInfo.InvariantCulture) &
            ";writes=" & _invoiceEntryWriteCount.ToString(Globalization.CultureInfo.InvariantCulture) &
            ";outcome=" & outcome)
    End Sub

    ' TblItem.ItemCode is not present in every schema. The answer is cached per
    ' connection string, so the check costs one round trip per company.
    Private Shared Function ItemEntryCodeColumnExists(connectionString As String) As Boolean
        ' The cache is read under the lock, but the query runs outside it so a slow round trip
        ' does not block other callers. Two threads may both query the same company, and the later
        ' one stores the same answer. COL_LENGTH returns NULL when the table or the column is
        ' missing. A failed query returns False without caching, so the next call tries again.
        If String.IsNullOrEmpty(connectionString) Then Return False
        Dim exists As Boolean
        SyncLock ItemCodeColumnByCompany
            If ItemCodeColumnByCompany.TryGetValue(connectionString, exists) Then Return exists
        End SyncLock
        Try
            Using connection As New SqlConnection(connectionString),
                  command As New SqlCommand("SELECT CASE WHEN COL_LENGTH(N'dbo.TblItem',N'ItemCode') IS NULL THEN 0 ELSE 1 END", connection)
                connection.Open()
                exists = Convert.ToInt32(command.ExecuteScalar()) = 1
            End Using
        Catch
            Return False
        End Try
        SyncLock ItemCodeColumnByCompany
            ItemCodeColumnByCompany(connectionString) = exists
        End SyncLock
        Return exists
    End Function

    ' Accepts only a positive item ID written with digits, at most 40 characters.
    Friend Shared Function ItemEntryTextAsItemId(ByVal text As String, ByRef itemId As Long) As Boolean
        ' Example: "  0042 " gives 42 and True. "-5", "12a" and "0" give False, and digits beyond
        ' the Long range fail TryParse. The 40-character limit rejects very long input before any
        ' parsing.
        itemId = 0
        Dim value = If(text, "").Trim()
        If value.Length = 0 OrElse value.Length > 40 Then Return False
        For Each ch In value
            If ch < "0"c OrElse ch > "9"c Then Return False
        Next
        Return Long.TryParse(value, Globalization.NumberStyles.None,
                             Globalization.CultureInfo.InvariantCulture, itemId) AndAlso itemId > 0
    End Function

    ' Builds one statement that resolves the entered text to an item and unit. The
    ' probes (item ID, barcode, default barcode, item code) run in the given order
    ' and the first one that finds an item wins.
    Friend Shared Function BuildItemEntryLookupSql(selectQuery As String,
                                                   itemProjection As String,
                                                   itemFilter As String,
                                                   itemIdFirst As Boolean,
                                                   includeBarcode As Boolean,
                                                   hasItemCode As Boolean,
                                                   hasItemId As Boolean) As String
        ' The item must have a default unit.
        Dim defaultUnitFilter = " AND EXISTS(SELECT 1 FROM TblUnity c WHERE c.ItemID=a.ItemID AND c.UnitDefult=1)"
        ' Uses the barcode row with the lowest BarcodeID when several share the text. Joining
        ' TblUnity on the barcode's unit means a barcode whose unit row is missing finds nothing.
        Dim barcodeLookupSql = "FROM TblItem a JOIN TblBarcode b ON a.ItemID=b.ItemID JOIN TblUnity c ON (a.ItemID=c.ItemID AND c.UnitID=b.BarcodeUnitID) WHERE b.ItemBarcode=@sila_text" & itemFilter & " ORDER BY b.BarcodeID"
        Dim signals = New List(Of String)()
        ' Example: with every flag True the order is id, bc, df, cd; with itemIdFirst False it is
        ' bc, df, cd, id. The default-barcode probe is always present.
        If itemIdFirst AndAlso hasItemId Then signals.Add("id")
        If includeBarcode Then signals.Add("bc")
        signals.Add("df")
        If hasItemCode Then signals.Add("cd")
        If Not itemIdFirst AndAlso hasItemId Then signals.Add("id")
        ' A later probe runs only when every earlier probe found nothing.
        Dim projection = Function(signal As String) As String
                             Select Case signal
                                 Case "bc"
                                     Return "(SELECT TOP(1) a.ItemID " & barcodeLookupSql & ")"
                                 Case "df"
                                     Return "(SELECT TOP(1) a.ItemID FROM TblItem a WHERE a.DefultItemBarcode=@sila_text" & defaultUnitFilter & itemFilter & " ORDER BY a.ItemID)"
                                 Case "cd"
                                     Return "(SELECT TOP(1) a.ItemID FROM TblItem a WHERE a.ItemCode=@sila_text" & defaultUnitFilter & itemFilter & " ORDER BY a.ItemID)"
                                 Case Else
                                     Return "(SELECT TOP(1) a.ItemID FROM TblItem a WHERE a.ItemID=@sila_id" & defaultUnitFilter & itemFilter & ")"
                             End Select
                         End Function
        Dim probeSql As New StringBuilder()
        Dim idParts = New List(Of String)()
        Dim unitParts = New List(Of String)()
        Dim nullGroup = New List(Of String)()
        For probeIndex As Integer = 0 To signals.Count - 1
            Dim signal = signals(probeIndex)
            ' The first probe is an OUTER APPLY on the one-row seed, so a miss leaves a NULL row
            ' instead of removing the seed. Only the barcode probe supplies a unit; the others
            ' return a NULL unit, which later selects the default unit.
            If probeIndex = 0 Then
                Dim firstProbe As String
                Select Case signal
                    Case "bc"
                        firstProbe = "SELECT TOP(1) a.ItemID AS KItemID, b.BarcodeUnitID AS KUnitID " & barcodeLookupSql
                    Case "df"
                        firstProbe = "SELECT TOP(1) a.ItemID AS KItemID, CAST(NULL AS bigint) AS KUnitID FROM TblItem a WHERE a.DefultItemBarcode=@sila_text" & defaultUnitFilter & itemFilter & " ORDER BY a.ItemID"
                    Case "cd"
                        firstProbe = "SELECT TOP(1) a.ItemID AS KItemID, CAST(NULL AS bigint) AS KUnitID FROM TblItem a WHERE a.ItemCode=@sila_text" & defaultUnitFilter & itemFilter & " ORDER BY a.ItemID"
                    Case Else
                        firstProbe = "SELECT TOP(1) a.ItemID AS KItemID, CAST(NULL AS bigint) AS KUnitID FROM TblItem a WHERE a.ItemID=@sila_id" & defaultUnitFilter & itemFilter
                End Select
                probeSql.Append(" OUTER APPLY (").Append(firstProbe).Append(") p0")
                idParts.Add("p0.KItemID")
                unitParts.Add("p0.KUnitID")
                nullGroup.Add("p0.KItemID")
            Else
                Dim [alias] = "l" & probeIndex.ToString(Globalization.CultureInfo.InvariantCulture)
                Dim whenClause = " WHEN " & String.Join(" AND ", nullGroup.Select(Function(column) column & " IS NULL")) & " THEN "
                Dim idExpr = "CASE" & whenClause & projection(signal) & " END AS F" & probeIndex.ToString(Globalization.CultureInfo.InvariantCulture)
                If signal = "bc" Then
                    ' A barcode probe in a later position also yields its unit, under the same
                    ' guard, so the unit is non-NULL only when the barcode probe is the one that
                    ' found the item.
                    idExpr = idExpr & ", CASE" & whenClause & "(SELECT TOP(1) b.BarcodeUnitID " & barcodeLookupSql & ") END AS U" & probeIndex.ToString(Globalization.CultureInfo.InvariantCulture)
                    unitParts.Add([alias] & ".U" & probeIndex.ToString(Globalization.CultureInfo.InvariantCulture))
                End If
                probeSql.Append(" CROSS APPLY (SELECT ").Append(idExpr).Append(") ").Append([alias])
                idParts.Add([alias] & ".F" & probeIndex.ToString(Globalization.CultureInfo.InvariantCulture))
                nullGroup.Add([alias] & ".F" & probeIndex.ToString(Globalization.CultureInfo.InvariantCulture))
            End If
        Next
        ' At most one probe column is non-NULL, so COALESCE in probe order picks the winning item.
        ' The unit stays NULL unless a barcode probe won.
        Dim resolvedItemExpression = If(idParts.Count = 1, idParts(0), "COALESCE(" & String.Join(",", idParts) & ")")
        Dim resolvedUnitExpression = If(unitParts.Count = 1, unitParts(0), "COALESCE(" & String.Join(",", unitParts) & ")")
        ' The single seed row keeps the derived row present. The item joins to the barcode's unit
        ' when one was found and to its default unit otherwise. When no probe finds anything,
        ' KItemID is NULL and the statement returns no rows.
        Return "SELECT " & selectQuery & itemProjection & " FROM TblItem a JOIN TblUnity c ON a.ItemID=c.ItemID LEFT JOIN TblCurrency d ON a.ItemCurrID = d.CurrID JOIN (SELECT " & resolvedItemExpression & " AS KItemID, " & resolvedUnitExpression & " AS KUnitID FROM (SELECT 1 AS SilaSeed) s" & probeSql.ToString() & ") k ON (k.KItemID=a.ItemID AND ((k.KUnitID IS NOT NULL AND c.UnitID=k.KUnitID) OR (k.KUnitID IS NULL AND c.UnitDefult=1)))"
    End Function

    ' Narrow name lookup: at most two live items whose name contains the pattern
    ' and that have a default unit.
    Friend Shared Function BuildItemEntryNameSearchSql(itemFilter As String) As String
        ' Del NULL counts as not deleted. Two rows are enough to tell exactly one match from
        ' several.
        Return "SELECT TOP(2) a.ItemID FROM TblItem a WHERE ISNULL(a.Del,0)=0 AND a.ItemName LIKE @sila_like ESCAPE N'\' AND EXISTS(SELECT 1 FROM TblUnity c WHERE c.ItemID=a.ItemID AND c.UnitDefult=1)" & itemFilter & " ORDER BY a.ItemID"
    End Function

    ' Escapes \ % _ and [ so the text matches literally inside a LIKE with ESCAPE N'\'.
    Friend Shared Function ItemEntryNameLikePattern(text As String) As String
        ' The backslash is escaped first; otherwise the backslashes added for %, _ and [ would be
        ' doubled. Example: 50%_a becomes %50\%\_a%.
        Dim escaped = If(text, "").Trim().Replace("\", "\\").Replace("%", "\%").Replace("_", "\_").Replace("[", "\[")
        Return "%" & escaped & "%"
    End Function

    ' Splits the text into at most six search words. On a point-of-sale book an
    ' all-digit text of eight or more characters is a barcode and gives no words.
    Friend Shared Function ItemEntryNameSearchWords(text As String, pointOfSaleBook As Boolean) As List(Of String)
        Dim words = New List(Of String)()
        Dim value = If(text, "").Trim()
        ' Example on a point-of-sale book: 12345678 gives no words, while 1234567 is searched as
        ' one word.
        If pointOfSaleBook AndAlso value.Length >= 8 Then
            Dim numeric = True
            For Each numericChar As Char In value
                If numericChar < "0"c OrElse numericChar > "9"c Then numeric = False : Exit For
            Next
            If numeric Then Return words
        End If
        ' Splits on space, tab and non-breaking space, dropping empty pieces; words after the
        ' sixth are ignored.
        For Each rawWord As String In value.Split(New Char() {" "c, ControlChars.Tab, ChrW(160)}, StringSplitOptions.RemoveEmptyEntries)
            If words.Count >= 6 Then Exit For
            words.Add(rawWord)
        Next
        Return words
    End Function

    Friend Shared Function ItemEntryNameSearchParameters(text As String, words As IList(Of String)) As List(Of SqlParameter)
        Dim parameters As New List(Of SqlParameter) From {
            New SqlParameter("@sila_like", SqlDbType.NVarChar, 4000) With {.Value = ItemEntryNameLikePattern(text)}
        }
        For wordIndex As Integer = 0 To words.Count - 1
            parameters.Add(New SqlParameter("@sila_w" & wordIndex.ToString(Globalization.CultureInfo.InvariantCulture), SqlDbType.NVarChar, 4000) With {.Value = ItemEntryNameLikePattern(words(wordIndex))})
        Next
        Return parameters
    End Function

    ' Wide name lookup, used only when the narrow name match finds nothing. Every
    ' word must match the item's name, one of its text columns, a barcode, a unit
    ' name, its category or its filter group/classification; items whose name
    ' matches every word rank first. At most two items are returned.
    Friend Shared Function BuildItemEntryWideNameSearchSql(itemFilter As String, wordCount As Integer, itemColumns As ISet(Of String)) As String
        ' Optional columns and lookup tables enter the statement only when itemColumns reports the
        ' column. A schema without them therefore still gets a statement that names no missing
        ' column.
        Dim hasColumn = Function(column As String) itemColumns.Contains(column)
        Dim defaultUnitFilter = " AND EXISTS(SELECT 1 FROM TblUnity c WHERE c.ItemID=a.ItemID AND c.UnitDefult=1)"
        Dim matchName = Function(expression As String, parameter As String) expression & " LIKE " & parameter & " ESCAPE N'\'"
        Dim captionTerms = New List(Of String)()
        Dim itemConditions = New List(Of String)()
        ' Within one word the terms are ORed; across words they are ANDed. captionTerms keeps only
        ' the name match per word and is used for ranking.
        For wordIndex As Integer = 0 To wordCount - 1
            Dim parameter = "@sila_w" & wordIndex.ToString(Globalization.CultureInfo.InvariantCulture)
            captionTerms.Add(matchName("a.ItemName", parameter))
            Dim terms = New List(Of String) From {matchName("a.ItemName", parameter)}
            For Each txtColumn In {"ItemFullName", "ItemAlwasf", "ItemCode", "ItemNo", "DefultItemBarcode"}
                If hasColumn(txtColumn) Then terms.Add(matchName("a." & txtColumn, parameter))
            Next
            terms.Add("EXISTS(SELECT 1 FROM TblBarcode sb WHERE sb.ItemID=a.ItemID AND " & matchName("sb.ItemBarcode", parameter) & ")")
            terms.Add("EXISTS(SELECT 1 FROM TblUnity su WHERE su.ItemID=a.ItemID AND " & matchName("su.UnitName", parameter) & ")")
            If hasColumn("ItemCategoryID") Then terms.Add("EXISTS(SELECT 1 FROM TblItemCategory sc WHERE sc.CategoryID=a.ItemCategoryID AND (" & matchName("sc.CategoryName", parameter) & " OR " & matchName("sc.CategoryCode", parameter) & "))")
            If hasColumn("ItemFilterGroupID") Then terms.Add("EXISTS(SELECT 1 FROM TblItemFilterGroup sg WHERE sg.FilterGroupID=a.ItemFilterGroupID AND " & matchName("sg.GroupName", parameter) & ")")
            If hasColumn("ItemFilterClassificationID") Then terms.Add("EXISTS(SELECT 1 FROM TblItemFilterClassification sk WHERE sk.FilterClassificationID=a.ItemFilterClassificationID AND " & matchName("sk.ClassificationName", parameter) & ")")
            itemConditions.Add("(" & String.Join(" OR ", terms) & ")")
        Next
        ' The narrow predicate appears twice: once for its own rows with rank 0, and once inside
        ' NOT EXISTS so the wide branch yields rows only when the narrow one finds nothing.
        Dim narrowPredicate = "ISNULL(a.Del,0)=0 AND a.ItemName LIKE @sila_like ESCAPE N'\'" & defaultUnitFilter & itemFilter
        ' MIN(Rnk) OVER() is the best rank among all rows, and only rows with that rank survive.
        ' Example: no narrow match, wide matches A (rank 1), B (rank 2), C (rank 1); Best is 1, so
        ' A and C are returned by ItemID, at most two.
        Return "SELECT TOP(2) y.ItemID FROM (SELECT x.ItemID, x.Rnk, MIN(x.Rnk) OVER() AS Best FROM (" &
            "SELECT a.ItemID, 0 AS Rnk FROM TblItem a WHERE " & narrowPredicate & " " &
            "UNION ALL SELECT w.ItemID, w.Rnk FROM " &
            "(SELECT 1 AS Gate WHERE NOT EXISTS(SELECT 1 FROM TblItem a WHERE " & narrowPredicate & ")) g " &
            "CROSS APPLY (SELECT a.ItemID, CASE WHEN " & String.Join(" AND ", captionTerms) &
            " THEN 1 ELSE 2 END AS Rnk FROM TblItem a WHERE ISNULL(a.Del,0)=0" & defaultUnitFilter & itemFilter & " AND " & String.Join(" AND ", itemConditions) &
            ") w" &
            ") x) y WHERE y.Rnk=y.Best ORDER BY y.ItemID"
    End Function

    Private Function DeletedDocumentShown() As Boolean
        ' Needs a positive invoice ID and Del read as 1. An unsaved document is therefore never
        ' treated as deleted.
        Return OBJ.ToDec(FatoraID.Text, Nothing) > 0 AndAlso OBJ.ToDec(Del.Text, Nothing) = 1
    End Function

    Private Sub StartInvoiceEntryGap()
        ' Runs only with both trace switches on and an active entry trace ID. Start and last are
        ' set to the same tick, so the first gap is measured from here.
        If Not VelratoStartupPerformanceSwitches.EntryDeepTrace OrElse Not VelratoWorkspacePerformanceOptions.EnablePerformanceTrace Then Return
        _entryGapOperation = _invoiceEntryTraceID
        If _entryGapOperation Is Nothing Then Return
        _entryGapStart = Stopwatch.GetTimestamp()
        _entryGapLast = _entryGapStart
        MarkInvoiceEntryGap("tripA-ready")
    End Sub

End Class
