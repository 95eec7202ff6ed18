' Turns offline journal entries, looked up by sequence number, into readable details, reprints,
' voids and counts over the local store. Every public method calls AcquireStore and returns an
' empty or default result when that gives Nothing. Otherwise it calls ReleaseSoon in a Finally
' block, so the store is handed back on every return path; ReleaseStore instead calls ReleaseNow
' directly. ReadDetails and AccountOfRow both parse the stored JSON payload and share PartyOfBody
' for the party name. Void relies on the _stopped flag that RefreshStopped sets, and on success it
' updates the day totals and the snapshot.
Imports System.Globalization
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaOfflineDeskController
    Implements IDisposable

    ''' <summary>
    ''' Builds the caption list and line table for one entry by branching on its kind, and each
    ''' branch returns early. Unlike AccountOfRow there is no Catch here, so a payload that fails to
    ''' parse raises to the caller, with ReleaseSoon still running first. A missing store, a missing
    ''' entry or an entry with no body gives Nothing.
    ''' </summary>
    Public Function ReadDetails(seq As Long) As SilaDeskDetails
        Dim store As VelratoOfflineStore = AcquireStore()
        If store Is Nothing Then Return Nothing
        Try
            Dim stored As SilaOfflineStoredEntry = store.ReadEntry(seq)
            If stored Is Nothing OrElse stored.Entry Is Nothing Then Return Nothing
            ' Row is taken from the stored state record, not from the payload, so it reflects the
            ' entry's current status.
            Dim details As New SilaDeskDetails With {.Row = RowOf(stored.State)}
            Dim body As JObject = JObject.Parse(stored.Entry.Payload)
            Dim kind As String = stored.Entry.Kind
            details.Account = PartyOfBody(kind, body)
            ' An unknown sheet_id leaves BookName empty, and then the book caption below is
            ' skipped.
            Dim bookId As Long = Convert.ToInt64(ParseDecimal(body("sheet_id")))
            Dim book As SilaSnapBook = _snapshot.FindBook(bookId)
            details.BookName = If(book Is Nothing, String.Empty, book.Name)
            details.Note = If(body("note") Is Nothing, String.Empty, CStr(body("note")))
            ' Parts is shown in the order it is filled, so the kind name and reference always come
            ' first and the common captions are added before any kind-specific ones.
            details.Parts.Add(KindName(kind) & " " & stored.Entry.Ref)
            If details.Account.Length > 0 Then details.Parts.Add(PartyCaption(kind) & ": " & details.Account)
            If details.BookName.Length > 0 Then details.Parts.Add("الدفتر: " & details.BookName)
            If kind = "receipt.collection" OrElse kind = "receipt.payment" OrElse kind = "receipt.transfer" Then
                details.Amount = FormatMoney(ParseDecimal(body("amount")))
                details.Discount = FormatMoney(ParseDecimal(body("discount")))
                ' A transfer shows its destination account and the other receipt kinds show their
                ' cash box; a value not above zero falls back to the user's own cash box.
                Dim method As Long = Convert.ToInt64(ParseDecimal(body(If(kind = "receipt.transfer", "to_account_id", "cashbox_id"))))
                details.Payment = AccountName(If(method > 0, method, _snapshot.User.CashBoxId))
                details.Parts.Add("الخزنة: " & details.Payment)
                details.Parts.Add("قيمة الإيصال: " & details.Amount)
                ' Discount is always formatted into the field, but its caption appears only when
                ' the discount is above zero.
                If ParseDecimal(body("discount")) > 0D Then details.Parts.Add("الخصم: " & details.Discount)
                If details.Note.Length > 0 Then details.Parts.Add("ملاحظات: " & details.Note)
                Return details
            End If
            If kind = "currency.purchase" OrElse kind = "currency.sale" Then
                ' The sides are swapped by kind: for a sale the credit side holds the currency
                ' quantity and rate and the debit side holds the cash account, while a purchase
                ' reads them the other way round.
                Dim creditSide As JObject = TryCast(body(If(kind = "currency.sale", "credit", "debit")), JObject)
                Dim debitSide As JObject = TryCast(body(If(kind = "currency.sale", "debit", "credit")), JObject)
                Dim quantity As Decimal = If(creditSide Is Nothing, 0D, ParseDecimal(creditSide("amount")))
                Dim rate As Decimal = If(creditSide Is Nothing, 0D, ParseDecimal(creditSide("rate")))
                Dim cashAccount As Long = If(debitSide Is Nothing, 0L, Convert.ToInt64(ParseDecimal(debitSide("account_id"))))
                details.Payment = AccountName(If(cashAccount > 0, cashAccount, _snapshot.User.CashBoxId))
                ' The system-currency value is quantity times rate, rounded to three places away
                ' from zero. For example, 100 × 3.2505 gives 325.050, and a product of 0.0005
                ' rounds up to 0.001.
                details.Amount = FormatMoney(Decimal.Round(quantity * rate, 3, MidpointRounding.AwayFromZero))
                details.Parts.Add("الكمية: " & FormatMoney(quantity))
                details.Parts.Add("سعر الصرف: " & rate.ToString("0.0000", CultureInfo.InvariantCulture))
                details.Parts.Add("الخزنة: " & details.Payment)
                details.Parts.Add("القيمة بعملة النظام: " & details.Amount)
                If details.Note.Length > 0 Then details.Parts.Add("البيان: " & details.Note)
                Return details
            End If
            If kind = "settlement.cash" OrElse kind = "settlement.card" Then
                details.Amount = FormatMoney(ParseDecimal(body("delivered")))
                details.Parts.Add("المسلَّم: " & details.Amount)
                details.Parts.Add("الباقي في الدرج: " & FormatMoney(ParseDecimal(body("remaining"))))
                If details.Note.Length > 0 Then details.Parts.Add("البيان: " & details.Note)
                Return details
            End If
            If kind = "shift.open" Then
                details.Amount = FormatMoney(ParseDecimal(body("opening_cash")))
                details.Parts.Add("افتتاح الخزينة: " & details.Amount)
                ' The bank opening caption is added only when the key exists in the body, so a
                ' cash-only shift shows just the drawer amount.
                If body("opening_bank") IsNot Nothing Then details.Parts.Add("افتتاح المصرف: " & FormatMoney(ParseDecimal(body("opening_bank"))))
                If details.Note.Length > 0 Then details.Parts.Add("ملاحظات: " & details.Note)
                Return details
            End If
            ' Each account whose type is not "bank" overwrites Amount, so with several cash
            ' accounts the last one wins, and with none Amount keeps its default.
            If kind = "shift.close" Then
                Dim accounts As JArray = TryCast(body("accounts"), JArray)
                If accounts IsNot Nothing Then
                    For Each item As JToken In accounts
                        Dim account As JObject = TryCast(item, JObject)
                        If account Is Nothing Then Continue For
                        Dim counted As String = FormatMoney(ParseDecimal(account("counted")))
                        If TextOf(account, "type") = "bank" Then
                            details.Parts.Add("المعدود في المصرف: " & counted)
                        Else
                            details.Amount = counted
                            details.Parts.Add("المعدود في الخزينة: " & counted)
                        End If
                    Next
                End If
                If details.Note.Length > 0 Then details.Parts.Add("ملاحظات: " & details.Note)
                Return details
            End If
            ' Here the shared line table is reused: Price holds the debit, Total holds the credit
            ' and UnitName holds the line note, and a zero side is left blank. The totals add up
            ' every line, whether or not it is zero.
            If kind = "journal.entry" OrElse kind = "financialtxn.entry" Then
                Dim totalDebit As Decimal = 0D
                Dim totalCredit As Decimal = 0D
                Dim lines As JArray = TryCast(body("lines"), JArray)
                If lines IsNot Nothing Then
                    For Each item As JToken In lines
                        Dim row As JObject = TryCast(item, JObject)
                        If row Is Nothing Then Continue For
                        Dim debit As Decimal = ParseDecimal(row("debit"))
                        Dim credit As Decimal = ParseDecimal(row("credit"))
                        totalDebit += debit
                        totalCredit += credit
                        details.Lines.Add(New SilaDeskDetailLine With {.Name = AccountName(Convert.ToInt64(ParseDecimal(row("account_id")))),
                                                                        .Price = If(debit > 0D, FormatMoney(debit), String.Empty),
                                                                        .Total = If(credit > 0D, FormatMoney(credit), String.Empty),
                                                                        .Quantity = String.Empty,
                                                                        .UnitName = If(row("note") Is Nothing, String.Empty, CStr(row("note")))})
                    Next
                End If
                details.Parts.Add("إجمالي المدين: " & FormatMoney(totalDebit))
                details.Parts.Add("إجمالي الدائن: " & FormatMoney(totalCredit))
                If details.Note.Length > 0 Then details.Parts.Add("البيان: " & details.Note)
                Return details
            End If
            ' Creation entries have no money lines; each caption is added only when its key is
            ' present in the body.
            If kind = "account.create" OrElse kind = "item.create" OrElse kind = "category.create" Then
                If body("mobile") IsNot Nothing Then details.Parts.Add("الهاتف: " & CStr(body("mobile")))
                If body("address") IsNot Nothing Then details.Parts.Add("العنوان: " & CStr(body("address")))
                If body("code") IsNot Nothing Then details.Parts.Add("الرمز: " & CStr(body("code")))
                If body("unit_name") IsNot Nothing Then details.Parts.Add("الوحدة: " & CStr(body("unit_name")))
                If body("price1") IsNot Nothing Then details.Parts.Add("السعر: " & FormatMoney(ParseDecimal(body("price1"))))
                If details.Note.Length > 0 Then details.Parts.Add("ملاحظات: " & details.Note)
                Return details
            End If
            ' All remaining kinds, such as invoices, fall through to the item-line handling below.
            ' A missing payment object or mode counts as "credit"; "cash" maps to the first label,
            ' "card" or "bank" to the second, and anything else to the deferred label.
            Dim payment As JObject = TryCast(body("payment"), JObject)
            If payment IsNot Nothing OrElse kind = "sale.invoice" Then
                Dim mode As String = If(payment Is Nothing OrElse payment("mode") Is Nothing, "credit", CStr(payment("mode")))
                details.Payment = If(mode = "cash", "نقدي",
                    If(mode = "card" OrElse mode = "bank", "بطاقة", "آجل"))
                details.Parts.Add("الدفع: " & details.Payment)
            End If
            Dim gross As Decimal = 0D
            Dim priced As Boolean = True
            Dim rows As JArray = TryCast(body("lines"), JArray)
            If rows IsNot Nothing Then
                For Each item As JToken In rows
                    Dim row As JObject = TryCast(item, JObject)
                    If row Is Nothing Then Continue For
                    ' An item that is not in the snapshot is shown as "—" with no unit. If its
                    ' item_ref matches a pending item's RequestId, that item's name and first unit
                    ' are used instead, and when several match, the last one wins.
                    Dim snap As SilaSnapItem = _snapshot.FindItem(Convert.ToInt32(ParseDecimal(row("item_id"))))
                    Dim unit As SilaSnapUnit = If(snap Is Nothing, Nothing, snap.UnitById(Convert.ToInt32(ParseDecimal(row("unit_id")))))
                    Dim name As String = If(snap Is Nothing, "—", snap.Name)
                    Dim unitName As String = If(unit Is Nothing, "", unit.Name)
                    If snap Is Nothing AndAlso row("item_ref") IsNot Nothing Then
                        For Each pending As SilaDeskPendingItem In _pendingItems
                            If pending.RequestId = CStr(row("item_ref")) Then
                                name = pending.Name
                                unitName = pending.Item.Units(0).Name
                            End If
                        Next
                    End If
                    Dim serials As JArray = TryCast(row("serials"), JArray)
                    If serials IsNot Nothing AndAlso serials.Count > 0 Then
                        ' Serial numbers are appended to the display name in parentheses, joined
                        ' with the Arabic comma.
                        name = name & " (" & String.Join("، ", serials.Select(Function(token) CStr(token))) & ")"
                    End If
                    Dim line As New SilaDeskDetailLine With {.Name = name, .UnitName = unitName,
                                                              .Quantity = ParseDecimal(row("quantity")).ToString("0.###", CultureInfo.InvariantCulture)}
                    ' A single line without a price marks the whole document unpriced, which
                    ' suppresses the discount and net captions below.
                    If row("price") IsNot Nothing Then
                        Dim price As Decimal = ParseDecimal(row("price"))
                        ' This uses Decimal.Round's default banker's rounding, unlike the
                        ' away-from-zero rounding used for currency, so 0.0025 gives 0.002 while
                        ' 0.0015 also gives 0.002.
                        Dim total As Decimal = Decimal.Round(price * ParseDecimal(row("quantity")), 3)
                        gross += total
                        line.Price = FormatMoney(price)
                        line.Total = FormatMoney(total)
                    Else
                        priced = False
                    End If
                    details.Lines.Add(line)
                Next
            End If
            ' Net is the gross of the line totals minus the discount. For example, lines of 10.000
            ' and 5.500 with a discount of 1.5 give a net of 14.000. Stock transfers never show a
            ' net.
            If priced AndAlso kind <> "stock.transfer" Then
                Dim rebate As Decimal = ParseDecimal(body("discount"))
                details.Discount = FormatMoney(rebate)
                details.Net = FormatMoney(Decimal.Round(Decimal.Round(gross, 3) - rebate, 3))
                ' The discount caption depends on the key being present, not on its value, so an
                ' explicit zero discount is still listed.
                If body("discount") IsNot Nothing Then details.Parts.Add("الخصم: " & details.Discount)
                details.Parts.Add("الصافي: " & details.Net)
            End If
            If details.Note.Length > 0 Then details.Parts.Add("ملاحظات: " & details.Note)
            Return details
        Finally
            ReleaseSoon()
        End Try
    End Function

    ''' <summary>
    ''' Uses three decimals with invariant grouping, so 1234.5 becomes "1,234.500" and a negative
    ''' value keeps its leading minus sign.
    ''' </summary>
    Public Shared Function FormatMoney(value As Decimal) As String
        Return value.ToString("N3", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Gives just the party name for one row. Any failure other than running out of memory,
    ''' including a bad payload, yields an empty string instead of raising.
    ''' </summary>
    Public Function AccountOfRow(seq As Long) As String
        Dim store As VelratoOfflineStore = AcquireStore()
        If store Is Nothing Then Return String.Empty
        Try
            Dim stored As SilaOfflineStoredEntry = store.ReadEntry(seq)
            If stored Is Nothing OrElse stored.Entry Is Nothing Then Return String.Empty
            Return PartyOfBody(stored.Entry.Kind, JObject.Parse(stored.Entry.Payload))
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return String.Empty
        Finally
            ReleaseSoon()
        End Try
    End Function

    ''' <summary>
    ''' The store is released as soon as the entry is read, before printing, so PrintEntry runs
    ''' without holding it. The official number comes from the state record.
    ''' </summary>
    Public Function Reprint(seq As Long) As SilaDeskPrintOutcome
        Dim store As VelratoOfflineStore = AcquireStore()
        If store Is Nothing Then Return New SilaDeskPrintOutcome()
        Dim stored As SilaOfflineStoredEntry = Nothing
        Try
            stored = store.ReadEntry(seq)
        Finally
            ReleaseSoon()
        End Try
        If stored Is Nothing OrElse stored.Entry Is Nothing Then
            Return New SilaDeskPrintOutcome()
        End If
        Return PrintEntry(stored.Entry, stored.State.OfficialNo, True)
    End Function

    ''' <summary>
    ''' The checks run in a fixed order and the first one that fails sets the message: stopped
    ''' device, no store, missing entry, already voided, another user's entry, no longer pending,
    ''' then a shift with later live entries. Only when all of them pass does the store record the
    ''' void.
    ''' </summary>
    Public Function Void(seq As Long, reason As String) As SilaDeskVoidResult
        Dim outcome As New SilaDeskVoidResult
        If _stopped Then
            outcome.Message = StoppedLine
            Return outcome
        End If
        Dim store As VelratoOfflineStore = AcquireStore()
        If store Is Nothing Then
            outcome.Message = StoreUnavailableLine
            Return outcome
        End If
        Try
            Dim stored As SilaOfflineStoredEntry = store.ReadEntry(seq)
            If stored Is Nothing OrElse stored.Entry Is Nothing Then
                outcome.Message = VoidMissingLine
            ElseIf stored.State.Voided Then
                outcome.Message = VoidAlreadyLine
            ElseIf stored.Entry.UserNo <> _userNo Then
                outcome.Message = VoidNotMineLine
            ElseIf stored.State.State <> "pending" Then
                outcome.Message = VoidNotPendingLine
            ElseIf IsShiftKind(stored.Entry.Kind) AndAlso LiveEntryAfter(store, seq, False) Then
                outcome.Message = ShiftHasLaterLine
            Else
                ' The void is stamped with the local date as yyyy-MM-dd in the invariant culture,
                ' together with the user, the branch and the app version.
                Dim result As SilaOfflineVoidResult = store.CaptureVoid(seq, reason,
                    CInt(_userNo), CInt(_snapshot.BranchId), LocalNow.Invoke().ToString("yyyy-MM-dd", CultureInfo.InvariantCulture), _appVersion)
                Select Case result.Status
                    Case VelratoOfflineVoidStatus.Ok
                        outcome.Ok = True
                        outcome.Message = VoidedLine
                        ' On success the entry's effect is taken back out of the day totals, and
                        ' the snapshot is reloaded from the store so captured data stays in step.
                        AddToDay(stored.Entry, -1)
                        _snapshot.RefreshCaptured(store, 0L)
                    Case VelratoOfflineVoidStatus.ReasonEmpty
                        outcome.Message = VoidReasonLine
                    Case VelratoOfflineVoidStatus.ReasonTooLong
                        outcome.Message = VoidReasonLongLine
                    Case VelratoOfflineVoidStatus.ReasonInvalid
                        outcome.Message = VoidReasonInvalidLine
                    Case VelratoOfflineVoidStatus.AlreadyVoided
                        outcome.Message = VoidAlreadyLine
                    ' Any status not listed here is reported with the same message as a missing
                    ' entry.
                    Case Else
                        outcome.Message = VoidMissingLine
                End Select
            End If
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ' A failure inside the store call is reported as a save failure instead of being
            ' raised to the caller.
            outcome.Message = SaveFailedLine
        Finally
            ReleaseSoon()
        End Try
        Return outcome
    End Function

    ''' <summary>
    ''' When the store cannot be acquired, _stopped keeps its previous value.
    ''' </summary>
    Public Sub RefreshStopped()
        Dim store As VelratoOfflineStore = AcquireStore()
        If store Is Nothing Then Exit Sub
        Try
            _stopped = VelratoOfflineDeviceState.IsStopped(store)
        Finally
            ReleaseSoon()
        End Try
    End Sub

    Public Sub ReleaseStore()
        ReleaseNow(Nothing)
    End Sub

    ''' <summary>
    ''' Counts every state not marked "done", including voided ones and entries of every kind.
    ''' </summary>
    Public Function ExportableCount() As Integer
        Dim store As VelratoOfflineStore = AcquireStore()
        If store Is Nothing Then Return 0
        Try
            Dim count As Integer = 0
            For Each info As SilaOfflineStateInfo In store.ListStates()
                If info.State <> "done" Then count += 1
            Next
            Return count
        Finally
            ReleaseSoon()
        End Try
    End Function

    Public Function ExportToFolder(folder As String) As SilaOfflineFileExportResult
        Dim store As VelratoOfflineStore = AcquireStore()
        ' With no store, the result carries the "not_provisioned" status without touching the
        ' folder.
        If store Is Nothing Then Return New SilaOfflineFileExportResult With {.Status = "not_provisioned"}
        Try
            Return VelratoOfflineFileSync.Export(store, folder, Nothing)
        Finally
            ReleaseSoon()
        End Try
    End Function

    ''' <summary>
    ''' Unlike ExportableCount, this skips voided entries and non-desk kinds, and counts only the
    ''' "pending" and "deposited" states.
    ''' </summary>
    Public Function WaitingCount() As Integer
        Dim store As VelratoOfflineStore = AcquireStore()
        If store Is Nothing Then Return 0
        Try
            Dim count As Integer = 0
            For Each info As SilaOfflineStateInfo In store.ListStates()
                If info.Voided OrElse IsDeskKind(info.Kind) = False Then Continue For
                If info.State = "pending" OrElse info.State = "deposited" Then count += 1
            Next
            Return count
        Finally
            ReleaseSoon()
        End Try
    End Function

End Class
