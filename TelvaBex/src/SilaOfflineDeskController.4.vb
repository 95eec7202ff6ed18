' Turns desk documents into serialized offline payloads, records them in the local offline store,
' and reopens stored entries for editing. Save checks the controller state and the document, then
' takes one of three paths: the edit path, a split stock count, or a single capture whose
' reference comes from the store's next sequence and device code and whose body comes from
' BuildBodyCore. BuildBodyCore picks a capture shape by mode and writes amounts through Money and
' quantities through Quantity3 as invariant-culture strings. BeginEdit checks a stored entry
' against EditRefusal and returns a rebuilt document stamped with the original sequence, ref and
' request id, so a later Save on it takes the edit path.
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaOfflineDeskController
    Implements IDisposable

    ''' <summary>
    ''' The mode tests run in a fixed order, and any mode that matches none of them falls through to
    ''' the invoice capture at the end. The approve argument reaches only some shapes: stock counts
    ''' take their approval from ApproveOnArrival and CanApproveCount, and stocktakes carry no
    ''' approval at all.
    ''' </summary>
    Private Function BuildBodyCore(doc As SilaDeskDocument, ref As String, capturedUtc As Date, localDate As String, approve As Boolean) As String
        ' The book is looked up only to find the default store. A store equal to that default is
        ' sent as 0, and any other store is sent by id.
        Dim flavour As SilaSnapBook = FindBook(doc.SheetId)
        If IsCardMode(doc.Mode) Then Return BuildCardBody(doc, ref, capturedUtc, localDate)
        If IsShiftMode(doc.Mode) Then Return BuildShiftBody(doc, ref, capturedUtc, localDate)
        ' The destination cash box is sent only when it differs from the user's own box. For
        ' example, with the user's box 5, a document box of 5 sends 0 and a box of 9 sends 9. A
        ' discount of zero or less is sent as an empty string.
        If doc.Mode = SilaDeskMode.Transfer Then
            Return SilaBranchReplayPayloads.BuildTransfer(New VelratoBranchTransferCapture() With {
                .SheetId = doc.SheetId, .FromAccountId = doc.AccountId,
                .ToAccountId = If(doc.CashBoxId <> _snapshot.User.CashBoxId, doc.CashBoxId, 0L), .CurrencyId = doc.CurrencyId,
                .Amount = Money(doc.Amount), .Discount = If(doc.Discount > 0D, Money(doc.Discount), String.Empty),
                .Note = doc.Note, .Ref = ref, .Device = _device, .CapturedUtc = capturedUtc, .LocalDate = localDate})
        End If
        ' Receipts follow the same rule as transfers: a cash box is sent only when it differs from
        ' the user's own box, otherwise 0.
        If IsReceiptMode(doc.Mode) Then
            Return SilaOfflinePayloads.BuildReceipt(New SilaOfflineReceiptCapture() With {
                .SheetId = doc.SheetId, .AccountId = doc.AccountId, .CurrencyId = doc.CurrencyId,
                .Amount = Money(doc.Amount), .Discount = If(doc.Discount > 0D, Money(doc.Discount), String.Empty),
                .Note = doc.Note, .Ref = ref, .Device = _device, .CapturedUtc = capturedUtc, .LocalDate = localDate,
                .AccountRef = doc.AccountRef, .CashBoxId = If(doc.CashBoxId <> _snapshot.User.CashBoxId, doc.CashBoxId, 0L)})
        End If
        ' Each journal line sends an empty string for the side that is zero or less. For example,
        ' Debit 150 and Credit 0 send Debit "150.000" and Credit "".
        If doc.Mode = SilaDeskMode.Journal Then
            Dim capture As New SilaOfflineJournalCapture() With {
                .SheetId = doc.SheetId, .CurrencyId = doc.CurrencyId, .Note = doc.Note, .Ref = ref,
                .Device = _device, .CapturedUtc = capturedUtc, .LocalDate = localDate, .Approve = approve}
            For Each ln As SilaDeskJournalLine In doc.JournalLines
                capture.Lines.Add(New SilaOfflineJournalLine() With {
                    .LineId = ln.LineId, .AccountId = ln.AccountId,
                    .Debit = If(ln.Debit > 0D, Money(ln.Debit), String.Empty), .Credit = If(ln.Credit > 0D, Money(ln.Credit), String.Empty), .Note = ln.Note})
            Next
            Return SilaOfflinePayloads.BuildJournal(capture)
        End If
        ' A stock count ignores the approve argument. It is approved only when the document asks
        ' for approval on arrival and the user may approve counts.
        If doc.Mode = SilaDeskMode.StockCount Then
            Dim capture As New SilaOfflineCountCapture() With {
                .SheetId = doc.SheetId, .StoreId = If(doc.StoreId <> DefaultStoreId(flavour), doc.StoreId, 0), .Note = doc.Note,
                .Approve = (doc.ApproveOnArrival AndAlso CanApproveCount), .Ref = ref, .Device = _device,
                .CapturedUtc = capturedUtc, .LocalDate = localDate}
            For Each ln As SilaDeskLine In doc.Lines
                ' Lines marked NotCounted are left out of the payload entirely rather than sent as
                ' zero.
                If ln.NotCounted Then Continue For
                ' Expiry is written as yyyy-MM-dd in the invariant culture, and the line's
                ' AutoZero flag travels as Auto.
                capture.Lines.Add(New SilaOfflineCaptureLine() With {
                    .LineId = ln.LineId, .ItemId = ln.Item.Id, .UnitId = ln.Unit.UnitId,
                    .Quantity = Quantity3(ln.Quantity), .Expiry = If(ln.Expiry.HasValue, ln.Expiry.Value.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture), String.Empty), .Auto = ln.AutoZero})
            Next
            Return SilaOfflinePayloads.BuildCount(capture)
        End If
        ' An item stocktake mirrors the stock count but sends no note and no approval, and carries
        ' its quantity as Counted.
        If doc.Mode = SilaDeskMode.ItemStocktake Then
            Dim capture As New SilaOfflineJardCapture() With {
                .SheetId = doc.SheetId, .StoreId = If(doc.StoreId <> DefaultStoreId(flavour), doc.StoreId, 0),
                .Ref = ref, .Device = _device, .CapturedUtc = capturedUtc, .LocalDate = localDate}
            For Each ln As SilaDeskLine In doc.Lines
                If ln.NotCounted Then Continue For
                capture.Lines.Add(New SilaOfflineJardLine() With {
                    .LineId = ln.LineId, .ItemId = ln.Item.Id, .UnitId = ln.Unit.UnitId,
                    .Counted = Quantity3(ln.Quantity), .Expiry = If(ln.Expiry.HasValue, ln.Expiry.Value.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture), String.Empty)})
            Next
            Return SilaOfflinePayloads.BuildJard(capture)
        End If
        ' Card is true only for CardSettlement. Delivered comes from the document amount and
        ' Remaining from its Remaining field.
        If IsSettlementMode(doc.Mode) Then
            Return SilaOfflinePayloads.BuildSettlement(New SilaOfflineSettlementCapture() With {
                .Card = (doc.Mode = SilaDeskMode.CardSettlement), .SheetId = doc.SheetId,
                .Delivered = Money(doc.Amount), .Remaining = Money(doc.Remaining), .Note = doc.Note,
                .Ref = ref, .Device = _device, .CapturedUtc = capturedUtc, .LocalDate = localDate, .Approve = approve})
        End If
        ' The rate is rounded to 4 places with trailing zeros dropped, so 3.14159 becomes "3.1416"
        ' and 2.5 becomes "2.5". A rate of zero or less is sent empty. The cash box is sent as is,
        ' without the own-box rule.
        If IsCurrencyMode(doc.Mode) Then
            Dim capture As New SilaOfflineCurrencyCapture() With {
                .SheetId = doc.SheetId, .CurrencyAccountId = doc.CurrencyAccountId, .Amount = Money(doc.Amount),
                .Rate = If(doc.Rate > 0D, Math.Round(doc.Rate, 4).ToString("0.####", Globalization.CultureInfo.InvariantCulture), String.Empty),
                .CashAccountId = doc.CashBoxId, .Note = doc.Note, .Ref = ref, .Device = _device,
                .CapturedUtc = capturedUtc, .LocalDate = localDate, .Approve = approve}
            ' Sale and purchase share one capture shape, and only the builder differs by mode.
            Return If(doc.Mode = SilaDeskMode.CurrencySale, SilaOfflinePayloads.BuildCurrencySale(capture), SilaOfflinePayloads.BuildCurrencyPurchase(capture))
        End If
        ' Vouchers use the same line rules as journals but add a header account.
        If doc.Mode = SilaDeskMode.Voucher Then
            Dim capture As New SilaOfflineFinancialCapture() With {
                .SheetId = doc.SheetId, .HeaderAccountId = doc.HeaderAccountId, .CurrencyId = doc.CurrencyId,
                .Note = doc.Note, .Ref = ref, .Device = _device, .CapturedUtc = capturedUtc,
                .LocalDate = localDate, .Approve = approve}
            For Each ln As SilaDeskJournalLine In doc.JournalLines
                capture.Lines.Add(New SilaOfflineFinancialLine() With {
                    .LineId = ln.LineId, .AccountId = ln.AccountId,
                    .Debit = If(ln.Debit > 0D, Money(ln.Debit), String.Empty), .Credit = If(ln.Credit > 0D, Money(ln.Credit), String.Empty), .Note = ln.Note})
            Next
            Return SilaOfflinePayloads.BuildFinancial(capture)
        End If
        ' Stock bodies build each line through CaptureLineOf and hide prices when the user cannot
        ' see them.
        If IsStockBody(doc.Mode) Then
            Dim capture As New SilaOfflineStockCapture() With {
                .Kind = KindText(doc.Mode), .SheetId = doc.SheetId, .AccountId = doc.AccountId,
                .AccountRef = doc.AccountRef, .CurrencyId = doc.CurrencyId,
                .StoreId = If(doc.StoreId <> DefaultStoreId(flavour), doc.StoreId, 0), .ToStoreId = doc.ToStoreId, .Note = doc.Note,
                .PriceHidden = Not SeesPrices, .Ref = ref, .Device = _device,
                .CapturedUtc = capturedUtc, .LocalDate = localDate, .Approve = approve}
            For Each ln As SilaDeskLine In doc.Lines
                capture.Lines.Add(CaptureLineOf(ln))
            Next
            Return SilaOfflinePayloads.BuildStock(capture)
        End If
        ' This is the fallback for every remaining mode, with the kind text taken from the mode.
        Dim invoice As New SilaOfflineInvoiceCapture() With {
            .Kind = KindText(doc.Mode), .SheetId = doc.SheetId, .AccountId = doc.AccountId,
            .AccountRef = doc.AccountRef, .CurrencyId = doc.CurrencyId,
            .StoreId = If(doc.StoreId <> DefaultStoreId(flavour), doc.StoreId, 0), .Discount = If(doc.Discount > 0D, Money(doc.Discount), String.Empty),
            .Note = doc.Note, .PriceHidden = Not SeesPrices, .Ref = ref, .Device = _device,
            .CapturedUtc = capturedUtc, .LocalDate = localDate, .Approve = approve}
        ' InTransit is carried only on purchase quotations and purchase orders.
        If doc.Mode = SilaDeskMode.PurchaseQuotation OrElse doc.Mode = SilaDeskMode.PurchaseOrder Then invoice.InTransit = doc.InTransit
        If doc.Mode = SilaDeskMode.Sale Then
            invoice.PaymentMode = doc.Payment
        ElseIf doc.Mode = SilaDeskMode.SaleReturn Then
            invoice.ReturnPayment = (doc.Payment = "cash")
            invoice.PaymentMode = If(invoice.ReturnPayment, "cash", "credit")
        End If
        For Each ln As SilaDeskLine In doc.Lines
            invoice.Lines.Add(CaptureLineOf(ln))
        Next
        Return SilaOfflinePayloads.BuildInvoice(invoice)
    End Function

    ''' <summary>
    ''' A price is sent only when it has a value, the user sees prices, and the line is not NoPrice.
    ''' </summary>
    Private Function CaptureLineOf(line As SilaDeskLine) As SilaOfflineCaptureLine
        Dim capture As New SilaOfflineCaptureLine() With {
            .LineId = line.LineId, .ItemId = line.Item.Id, .UnitId = line.Unit.UnitId,
            .Quantity = Quantity3(line.Quantity),
            .Price = If(line.Price.HasValue AndAlso SeesPrices AndAlso Not line.NoPrice, Money(line.Price.Value), String.Empty)}
        ' A line without a price is sent as "0.000" unless it is Hidden, NoPrice, or the user
        ' cannot see prices, in which cases the price stays empty.
        If Not line.Price.HasValue AndAlso SeesPrices AndAlso Not line.NoPrice AndAlso Not line.Hidden Then capture.Price = Money(0D)
        ' When ItemRef is set, the numeric item and unit ids are cleared to 0, and ItemRef with
        ' UnitLineId identify the line instead.
        If line.ItemRef.Length > 0 Then
            capture.ItemId = 0 : capture.UnitId = 0 : capture.ItemRef = line.ItemRef
            capture.UnitLineId = line.UnitLineId
        End If
        ' The serials are copied into a new list, so later edits to the desk line do not change
        ' the capture.
        If line.Serials.Count > 0 Then capture.Serials = New List(Of String)(line.Serials)
        If line.Expiry.HasValue Then capture.Expiry = line.Expiry.Value.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        Return capture
    End Function

    ''' <summary>
    ''' Rounds with Math.Round's default banker's rounding and always prints three decimals. For
    ''' example, 2.0005 gives "2.000", 2.0015 gives "2.002", and 7 gives "7.000".
    ''' </summary>
    Private Shared Function Money(value As Decimal) As String
        Return Math.Round(value, 3).ToString("0.000", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Rounds halves away from zero and drops trailing zeros. For example, 2.0005 gives "2.001",
    ''' 4.500 gives "4.5", and 3 gives "3".
    ''' </summary>
    Private Shared Function Quantity3(value As Decimal) As String
        Return Math.Round(value, 3, MidpointRounding.AwayFromZero).ToString("0.###", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Returns a status the caller must act on. NeedsConfirm means calling again with confirmed set
    ''' to True. The stop flag is checked once from memory and again from the store after it is
    ''' acquired.
    ''' </summary>
    Public Function Save(doc As SilaDeskDocument, confirmed As Boolean, Optional approve As Boolean = False) As SilaDeskSaveResult
        Dim result As New SilaDeskSaveResult()
        If _stopped Then
            result.Status = SilaDeskSaveStatus.Stopped
            result.Message = StoppedLine
            Return result
        End If
        If _snapshot Is Nothing Then
            result.Status = SilaDeskSaveStatus.Failed
            result.Message = StatusLine
            Return result
        End If
        ' An approval the user is not allowed for is dropped silently instead of refusing the
        ' save.
        If approve AndAlso Not CanApprove(doc.Mode) Then approve = False
        ' A document carrying EditOfSeq is validated as an edit. Only the first refusal is
        ' reported back.
        Dim check As SilaDeskCheck = If(doc.EditOfSeq > 0L, CheckEdited(doc), CheckDocument(doc))
        result.Check = check
        If Not check.Ok Then
            result.Status = SilaDeskSaveStatus.Refused
            result.Message = check.Refusals(0)
            Return result
        End If
        ' Warnings block the save until the caller confirms. Refusals cannot be overridden this
        ' way.
        If check.Warnings.Count > 0 AndAlso Not confirmed Then
            result.Status = SilaDeskSaveStatus.NeedsConfirm
            Return result
        End If
        ' The timer covers only store work; validation time is excluded.
        Dim timer As Stopwatch = Stopwatch.StartNew()
        Dim store As VelratoOfflineStore = Nothing
        Try
            store = AcquireStore()
            If store Is Nothing Then
                result.Status = SilaDeskSaveStatus.Failed
                result.Message = StoreUnavailableLine
                Return result
            End If
            ' The stop state is re-read from the store and cached in _stopped, so a stop recorded
            ' there also blocks later saves and edits.
            _stopped = VelratoOfflineDeviceState.IsStopped(store)
            If _stopped Then
                result.Status = SilaDeskSaveStatus.Stopped
                result.Message = StoppedLine
                Return result
            End If
            ' The local date comes from the LocalNow delegate, while the capture time below uses
            ' UTC truncated to whole seconds.
            Dim localDate As String = LocalNow.Invoke().ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
            If doc.EditOfSeq > 0L Then
                SaveEdit(doc, store, localDate, result, approve)
                timer.Stop()
                result.CaptureMilliseconds = timer.Elapsed.TotalMilliseconds
                Return result
            End If
            ' A count is split only when its counted lines exceed CountPartLines, which guarantees
            ' SaveCountParts at least two parts.
            If doc.Mode = SilaDeskMode.StockCount AndAlso CountedLines(doc) > CountPartLines Then
                SaveCountParts(doc, store, localDate, result)
                timer.Stop()
                result.CaptureMilliseconds = timer.Elapsed.TotalMilliseconds
                Return result
            End If
            ' The ref joins the next sequence and the device code. For example, with ReservedSeq
            ' 41 and device code D7 the ref is "42-D7".
            Dim nextSeq As Long = store.ReservedSeq + 1
            Dim ref As String = nextSeq.ToString(Globalization.CultureInfo.InvariantCulture) & "-" & store.Device.DeviceCode
            Dim payload As String = BuildBodyCore(doc, ref, SilaOfflineSeal.TruncateToSecond(Date.UtcNow),
                                    localDate, approve)
            ' Each capture gets a fresh GUID as its request id.
            Dim captured As SilaOfflineCaptureResult = store.Capture(KindText(doc.Mode), payload,
                                                       Guid.NewGuid().ToString("D"), CInt(_userNo),
                                                       CInt(_snapshot.BranchId), localDate, _appVersion)
            timer.Stop()
            result.Entry = captured.Entry
            result.Number = captured.Entry.Ref
            result.ClockAdjusted = captured.ClockAdjusted
            result.CaptureMilliseconds = timer.Elapsed.TotalMilliseconds
            result.Status = SilaDeskSaveStatus.Saved
            ' Mode-specific notices are appended to the saved message according to approval and
            ' mode.
            result.Message = String.Format(Globalization.CultureInfo.InvariantCulture, SavedFormat, captured.Entry.Ref)
            If approve Then result.Message &= " اعتمدتَه هنا، وسيُعتمد تلقائيًا عند وصوله إلى الشركة."
            If Not approve AndAlso doc.Mode = SilaDeskMode.CurrencyPurchase Then result.Message &= " يصل إذن شراء العملة إلى الشركة معلّقًا، ويعتمده المحاسب بترتيبه من «مركز المزامنة» أو من شاشته."
            If Not approve AndAlso doc.Mode = SilaDeskMode.CurrencySale Then result.Message &= " يصل إذن بيع العملة إلى الشركة معلّقًا، ويحسب سيلا ربحه أو خسارته من تكلفة العملة عند اعتماد المحاسب بترتيبه."
            If doc.Mode = SilaDeskMode.StockCount Then result.Message &= " " & If(doc.ApproveOnArrival AndAlso CanApproveCount, CountApproveWaitLine, CountWaitLine)
            If Not approve AndAlso IsSettlementMode(doc.Mode) Then result.Message &= " تصل التسوية إلى الشركة معلّقة، ويرحّلها المحاسب بعد مراجعة العجز والزيادة."
            If doc.Mode = SilaDeskMode.ShiftOpen Then result.Message &= " تُفتح الوردية في الشركة بوقت فتحها هنا."
            If doc.Mode = SilaDeskMode.ShiftClose Then result.Message &= " تُقفل الوردية في الشركة بوقت إقفالها هنا إذا وصلت كل مستنداتها، وإلا يقفلها المدير."
            ' Sales, returns, collections and purchase invoices update the in-memory snapshot
            ' fully. Purchase returns and stock issues update serials only.
            If captured.Entry.Kind = "sale.invoice" OrElse captured.Entry.Kind = "sale.return" OrElse captured.Entry.Kind = "receipt.collection" OrElse captured.Entry.Kind = "purchase.invoice" Then
                _snapshot.ApplyCaptured(captured.Entry.Kind, captured.Entry.Payload)
            ElseIf captured.Entry.Kind = "purchase.return" OrElse captured.Entry.Kind = "stock.issue" Then
                _snapshot.ApplyCapturedSerialsOnly(captured.Entry.Kind, captured.Entry.Payload)
            End If
            If IsCardMode(doc.Mode) Then RememberCard(doc, captured.Entry)
            ' The day tally counts this capture once.
            AddToDay(captured.Entry, 1)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            result.Status = SilaDeskSaveStatus.Failed
            result.Message = SaveFailedLine
            Trace.TraceWarning("SILA_DESKTOP_OFFLINE_SAVE_FAILED " & ex.GetType().Name)
        Finally
            ' Runs on every return inside the Try, including when no store could be acquired.
            ReleaseSoon()
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Splits the counted lines into consecutive parts and captures each part as its own entry with
    ''' its own ref and request id. For example, 250 lines with 100 per part gives (250+99)\100 = 3
    ''' parts of 100, 100 and 50.
    ''' </summary>
    Private Sub SaveCountParts(doc As SilaDeskDocument, store As VelratoOfflineStore, localDate As String, result As SilaDeskSaveResult)
        Dim counted As New List(Of SilaDeskLine)()
        For Each ln As SilaDeskLine In doc.Lines
            If Not ln.NotCounted Then counted.Add(ln)
        Next
        Dim parts As Integer = (counted.Count + CountPartLines - 1) \ CountPartLines
        Dim first As String = String.Empty
        Dim last As SilaOfflineEntry = Nothing
        For part As Integer = 0 To parts - 1
            Dim piece As New SilaDeskDocument() With {
                .Mode = doc.Mode, .SheetId = doc.SheetId, .StoreId = doc.StoreId, .CurrencyId = doc.CurrencyId, .Note = doc.Note,
                .ApproveOnArrival = (doc.ApproveOnArrival AndAlso part = parts - 1)}
            piece.Lines.AddRange(counted.Skip(part * CountPartLines).Take(CountPartLines))
            Dim nextSeq As Long = store.ReservedSeq + 1
            Dim ref As String = nextSeq.ToString(Globalization.CultureInfo.InvariantCulture) & "-" & store.Device.DeviceCode
            Dim payload As String = BuildBodyCore(piece, ref, SilaOfflineSeal.TruncateToSecond(Date.UtcNow),
                                    localDate, False)
            Dim captured As SilaOfflineCaptureResult = store.Capture(KindText(doc.Mode), payload,
                                                       Guid.NewGuid().ToString("D"), CInt(_userNo),
                                                       CInt(_snapshot.BranchId), localDate, _appVersion)
            If part = 0 Then first = captured.Entry.Ref
            last = captured.Entry
            ' The clock-adjusted flag is reported if any part needed an adjustment.
            result.ClockAdjusted = result.ClockAdjusted OrElse captured.ClockAdjusted
            AddToDay(captured.Entry, 1)
        Next
        ' The result points at the last entry, and the message lists the part count and the first
        ' and last refs. CaptureMilliseconds is set by Save.
        result.Entry = last
        result.Number = last.Ref
        result.Status = SilaDeskSaveStatus.Saved
        result.Message = String.Format(Globalization.CultureInfo.InvariantCulture, CountPartsFormat, parts, first, last.Ref) & " " & If(doc.ApproveOnArrival AndAlso CanApproveCount, CountApproveWaitLine, CountWaitLine)
    End Sub

    ''' <summary>
    ''' Checks run in order and the first match wins. An empty string means the entry may be edited.
    ''' </summary>
    Private Function EditRefusal(store As VelratoOfflineStore, stored As SilaOfflineStoredEntry) As String
        If stored.State.Voided Then Return EditVoidedLine
        If stored.Entry.UserNo <> _userNo Then Return EditNotMineLine
        If stored.State.State <> "pending" Then Return EditSentLine
        ' A created account, item or category cannot be edited once a later live entry mentions
        ' its request id.
        If (stored.Entry.Kind = "account.create" OrElse stored.Entry.Kind = "item.create" OrElse stored.Entry.Kind = "category.create") AndAlso CardIsNamed(store, stored.Entry) Then Return EditCardUsedLine
        ' A shift entry is blocked by any later live entry. Other entries are blocked only by a
        ' later live shift entry.
        If IsShiftKind(stored.Entry.Kind) AndAlso LiveEntryAfter(store, stored.Entry.Seq) Then Return ShiftHasLaterLine
        If Not IsShiftKind(stored.Entry.Kind) AndAlso LiveEntryAfter(store, stored.Entry.Seq, True) Then Return EditAfterShiftLine
        Return String.Empty
    End Function

    ''' <summary>
    ''' Voided entries and control kinds are ignored. With shiftOnly set, only shift kinds count.
    ''' </summary>
    Private Shared Function LiveEntryAfter(store As VelratoOfflineStore, seq As Long, Optional shiftOnly As Boolean = False) As Boolean
        For Each info As SilaOfflineStateInfo In store.ListStates()
            If info.Seq > seq AndAlso Not info.Voided AndAlso Not SilaOfflineSeal.IsControlKind(info.Kind) AndAlso (Not shiftOnly OrElse IsShiftKind(info.Kind)) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Searches each later live payload for the card's request id, ignoring case. It reads every
    ''' such entry in full, so its cost grows with the number of entries after the card.
    ''' </summary>
    Private Shared Function CardIsNamed(store As VelratoOfflineStore, card As SilaOfflineEntry) As Boolean
        For Each info As SilaOfflineStateInfo In store.ListStates()
            If info.Seq > card.Seq AndAlso Not info.Voided AndAlso Not SilaOfflineSeal.IsControlKind(info.Kind) Then
                Dim hold As SilaOfflineStoredEntry = store.ReadEntry(info.Seq)
                If hold IsNot Nothing AndAlso hold.Entry IsNot Nothing AndAlso hold.Entry.Payload.IndexOf(card.RequestId, StringComparison.OrdinalIgnoreCase) >= 0 Then Return True
            End If
        Next
        Return False
    End Function

    Private Shared Function ModeOfKind(kind As String, body As JObject) As SilaDeskMode
        ' For account.create, account_kind decides the mode: supplier maps to Supplier and any
        ' other value or a missing field maps to Customer.
        If kind = "account.create" Then Return If(body("account_kind") IsNot Nothing AndAlso CStr(body("account_kind")) = "supplier", SilaDeskMode.Supplier, SilaDeskMode.Customer)
        ' Otherwise the first enum value whose KindText matches wins, and unknown kinds fall back
        ' to Sale.
        For Each value As Object In [Enum].GetValues(GetType(SilaDeskMode))
            If KindText(CType(value, SilaDeskMode)) = kind Then Return CType(value, SilaDeskMode)
        Next
        Return SilaDeskMode.Sale
    End Function

    Private Shared Function TextOf(body As JObject, name As String) As String
        Dim token As JToken = body(name)
        ' A missing token or a JSON null both read as an empty string.
        Return If(token Is Nothing OrElse token.Type = JTokenType.Null, String.Empty, CStr(token))
    End Function

    ''' <summary>
    ''' Opens a stored entry as an editable document, reporting problems through Message.
    ''' </summary>
    Public Function BeginEdit(seq As Long) As SilaDeskEditResult
        Dim result As New SilaDeskEditResult()
        If _stopped Then
            result.Message = StoppedLine
            Return result
        End If
        If _snapshot Is Nothing Then
            result.Message = StatusLine
            Return result
        End If

        Dim store As VelratoOfflineStore = AcquireStore()
        If store Is Nothing Then
            result.Message = StoreUnavailableLine
            Return result
        End If
        Try
            Dim stored As SilaOfflineStoredEntry = store.ReadEntry(seq)
            ' A missing entry and a non-desk kind are both reported as missing.
            If stored Is Nothing OrElse stored.Entry Is Nothing OrElse Not IsDeskKind(stored.Entry.Kind) Then
                result.Message = VoidMissingLine
                Return result
            End If

            Dim refusal As String = EditRefusal(store, stored)
            If refusal.Length > 0 Then
                result.Message = refusal
                Return result
            End If

            ' Rebuilds the document from the stored payload and collects any notes into
            ' result.Notes.
            Dim doc As SilaDeskDocument = DocumentOf(stored.Entry, result.Notes)
            ' Rights are checked against the rebuilt mode, not the stored kind text.
            If Not HasKindRight(doc.Mode) Then
                result.Message = NoRightLine
                Return result
            End If
            ' These stamps send a later Save through CheckEdited and SaveEdit.
            doc.EditOfSeq = seq
            doc.EditOfRef = stored.Entry.Ref
            doc.EditOfRequestId = stored.Entry.RequestId
            result.Document = doc
            result.Ok = True
            result.Message = String.Format(Globalization.CultureInfo.InvariantCulture, EditLineFormat, stored.Entry.Ref)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ' On failure the document is cleared so the caller cannot edit a partial rebuild.
            result.Ok = False
            result.Document = Nothing
            result.Message = SaveFailedLine
            Trace.TraceWarning("SILA_DESKTOP_OFFLINE_EDIT_OPEN_FAILED " & ex.GetType().Name)
        Finally
            ReleaseSoon()
        End Try
        Return result
    End Function

End Class
