' Edits and validates offline desk documents before they are saved. SetExpiry, SetUnit and
' SetPrice change one line and return either an empty string or a message. Normalize fixes header
' fields for each mode. CheckDocument runs Normalize, checks the user's rights and the book, then
' hands off to one check per mode that fills refusals and warnings. Totals feeds the screen and
' the invoice discount and credit checks. Shared state is the offline snapshot, the ledger id set
' built on first use, and the clock-went-back flag. Warnings about the clock and the snapshot's
' age are added only when nothing was refused.
Imports System.Globalization

Partial Public NotInheritable Class SilaOfflineDeskController
    Implements IDisposable

    ''' <summary>
    ''' Returns an empty string on success and also when the line takes no expiry. merged is reset
    ''' first, so callers can tell whether the line was removed from doc.Lines. Only the date part
    ''' of value is kept, so two expiries on the same day compare equal below.
    ''' </summary>
    Public Function SetExpiry(doc As SilaDeskDocument, line As SilaDeskLine, value As Date?, Optional ByRef merged As Boolean = False) As String
        Dim current = line
        Dim newExpiry As Date?
        merged = False
        If Not TakesExpiry(doc, current) Then Return String.Empty
        newExpiry = If(value.HasValue, value.Value.Date, CType(Nothing, Date?))
        ' In stock counts, a second line with the same item and expiry is refused rather than
        ' merged. Lines flagged NotCounted are ignored here, so they never block the change.
        If doc.Mode = SilaDeskMode.StockCount Then
            For Each other In doc.Lines
                If Not Object.ReferenceEquals(other, current) AndAlso Not other.NotCounted AndAlso other.Item.Id = current.Item.Id AndAlso Nullable.Equals(other.Expiry, newExpiry) Then Return CountExpiryTwiceLine
            Next
            ' With no clash the line keeps its place and its count; nothing is merged.
            current.Expiry = newExpiry
            Return String.Empty
        End If
        ' When repeat items are not allowed, a goods line whose item, unit and new expiry match
        ' another line is folded into that line. Quantities are added and rounded, serials are
        ' appended unless already present (ignoring case), and the edited line is removed.
        ' Example: lines of 2 and 3 in the same unit and expiry leave one line of 5.
        If Not _snapshot.Settings.AllowRepeatItem AndAlso Not current.Item.IsService Then
            For Each other In doc.Lines
                If Not Object.ReferenceEquals(other, current) AndAlso other.Item.Id = current.Item.Id AndAlso other.Unit.UnitId = current.Unit.UnitId AndAlso Nullable.Equals(other.Expiry, newExpiry) Then
                    other.Quantity = RoundQuantity(other.Quantity + current.Quantity)
                    For Each serialKey In current.Serials
                        If Not other.Serials.Contains(serialKey, StringComparer.OrdinalIgnoreCase) Then other.Serials.Add(serialKey)
                    Next
                    ' The method returns right after removing current, so the loop over doc.Lines
                    ' does not continue after the collection has changed.
                    doc.Lines.Remove(current)
                    merged = True
                    Return String.Empty
                End If
            Next
        End If
        current.Expiry = newExpiry
        Return String.Empty
    End Function

    ''' <summary>
    ''' An unknown unit or a factor of zero or less is refused before anything changes. Clearing
    ''' PriceTyped and KeepPrice lets PriceLineOf reprice the line for the new unit. If that pricing
    ''' marks the line blocked, the unit stays changed but a blocked message is returned.
    ''' </summary>
    Public Function SetUnit(doc As SilaDeskDocument, line As SilaDeskLine, unitId As Integer) As String
        Dim unit = line.Item.UnitById(unitId)
        If unit Is Nothing OrElse unit.Factor <= 0D Then Return BlockedLine(doc.Mode)
        line.Unit = unit
        line.PriceTyped = False
        line.KeepPrice = False
        PriceLineOf(doc, line)
        Return If(line.Blocked, BlockedLine(doc.Mode), String.Empty)
    End Function

    ''' <summary>
    ''' Accepted only for visible, free-price lines. The price is rounded to three places before the
    ''' sign check, so -0.0004 becomes 0 and is accepted. PriceTyped records that the user typed the
    ''' price.
    ''' </summary>
    Public Function SetPrice(doc As SilaDeskDocument, line As SilaDeskLine, price As Decimal) As String
        If line.Hidden OrElse Not line.FreePrice Then Return PriceLockedLine
        Dim p As Decimal = Decimal.Round(price, 3)
        If p < 0D Then Return PriceLine
        line.Price = p
        line.PriceTyped = True
        Return String.Empty
    End Function

    Public Sub RemoveLine(doc As SilaDeskDocument, line As SilaDeskLine)
        doc.Lines.Remove(line)
    End Sub

    Public Function Totals(doc As SilaDeskDocument) As SilaDeskTotals
        ' Amounts are shown only to users who see prices and outside transfers, counts and item
        ' stocktakes. Quantity and total are summed in every case.
        Dim result As New SilaDeskTotals With {.ShowsAmounts = (SeesPrices AndAlso doc.Mode <> SilaDeskMode.StockTransfer AndAlso doc.Mode <> SilaDeskMode.StockCount AndAlso doc.Mode <> SilaDeskMode.ItemStocktake)}
        result.LineCount = doc.Lines.Count
        Dim total0 As Decimal = 0
        For Each line In doc.Lines
            ' A NotCounted line is taken off the count and skipped, so it adds neither quantity
            ' nor total.
            If line.NotCounted Then result.LineCount -= 1 : Continue For
            result.Quantity += line.Quantity
            total0 += line.Total
        Next
        ' Rounding comes after summing. Net is Total minus Discount and LocalNet is Net times
        ' Rate, each rounded to three places. Example: Total 100, Discount 10 and Rate 1.5 give
        ' Net 90 and LocalNet 135.
        result.Total = Decimal.Round(total0, 3)
        result.Discount = Decimal.Round(doc.Discount, 3)
        result.Net = Decimal.Round(result.Total - result.Discount, 3)
        result.Rate = Rate(doc)
        result.LocalNet = Decimal.Round(result.Net * result.Rate, 3)
        Return result
    End Function

    ''' <summary>
    ''' Builds the Arabic day phrase for the stale warning. 1 and 2 each return a word with no
    ''' digits. 3 to 10 put the number before one plural form. Every other value, including 11 and
    ''' above, puts the number before another form.
    ''' </summary>
    Private Shared Function DaysText(days As Integer) As String
        If days = 1 Then Return "يوم"
        If days = 2 Then Return "يومين"
        If days >= 3 AndAlso days <= 10 Then Return days.ToString(CultureInfo.InvariantCulture) & " أيام"
        Return days.ToString(CultureInfo.InvariantCulture) & " يومًا"
    End Function

    ''' <summary>
    ''' Counts whole days since the snapshot was built by comparing the injected local clock,
    ''' converted to UTC, with BuiltUtc. Floor makes 2.9 days count as 2. Returns 0 when there is no
    ''' snapshot. The result is negative when the clock is behind the build time.
    ''' </summary>
    Private Function StaleDaysNow() As Integer
        If _snapshot Is Nothing Then Return 0
        Dim span = LocalNow.Invoke().ToUniversalTime() - _snapshot.BuiltUtc
        Return CInt(Math.Floor(span.TotalDays))
    End Function

    ''' <summary>
    ''' Returns an empty string under three days, so callers can test Length. From three days on,
    ''' WarnOldFormat receives the day phrase.
    ''' </summary>
    Public Function StaleLine() As String
        Dim days = StaleDaysNow()
        If days < 3 Then Return String.Empty
        Return String.Format(CultureInfo.InvariantCulture, WarnOldFormat, DaysText(days))
    End Function

    ''' <summary>
    ''' Changes doc in place. CheckDocument calls it first, so every check sees trimmed and clamped
    ''' values. Notes are cut to 500 characters. Money fields are floored at zero and rounded to
    ''' three places. The discount is set to zero in modes that take neither a discount nor
    ''' receipts.
    ''' </summary>
    Public Sub Normalize(doc As SilaDeskDocument)
        doc.Note = If(doc.Note, String.Empty).Trim()
        If doc.Note.Length > 500 Then doc.Note = doc.Note.Substring(0, 500)
        doc.Discount = If(TakesDiscount(doc.Mode) OrElse IsReceiptLike(doc.Mode), Decimal.Round(Math.Max(0D, doc.Discount), 3), 0D)
        doc.Amount = Decimal.Round(Math.Max(0D, doc.Amount), 3)
        doc.Remaining = Decimal.Round(Math.Max(0D, doc.Remaining), 3)
        Dim book = FindBook(doc.SheetId)
        ' Line modes fill the store and currency from the book only when they are unset (zero or
        ' below). They then clear fields that belong to other modes: InTransit outside purchase
        ' quotations and orders, ToStoreId outside transfers, and the account when the mode's rule
        ' is "none".
        If IsLineMode(doc.Mode) Then
            If doc.StoreId <= 0 Then doc.StoreId = DefaultStoreId(book)
            If doc.CurrencyId <= 0 Then doc.CurrencyId = ChooseCurrency(If(book Is Nothing, 0, book.CurrencyId), doc.AccountId)
            FixPayment(doc)
            If doc.Mode <> SilaDeskMode.PurchaseQuotation AndAlso doc.Mode <> SilaDeskMode.PurchaseOrder Then doc.InTransit = False
            If doc.Mode <> SilaDeskMode.StockTransfer Then doc.ToStoreId = 0
            If AccountRule(doc.Mode) = "none" Then doc.AccountId = 0 : doc.AccountRef = String.Empty
        ElseIf IsReceiptLike(doc.Mode) Then
            If doc.CurrencyId <= 0 Then doc.CurrencyId = ChooseCurrency(If(book Is Nothing, 0, book.EsalCurrencyId), doc.AccountId)
            If doc.CashBoxId <= 0 Then doc.CashBoxId = _snapshot.User.CashBoxId
        ElseIf IsCurrencyMode(doc.Mode) Then
            ' Currency modes take the currency from the book's account pair that matches
            ' AccountId. When the user cannot type a rate, the stored rate for that currency
            ' overwrites the entered one. With no matching pair, the typed currency and rate stay,
            ' and the rate is only floored at zero.
            Dim pair = If(book Is Nothing, Nothing, CurrencySideAccounts(book, 1).FirstOrDefault(Function(x) x.AccountId = doc.AccountId))
            If pair IsNot Nothing Then
                doc.CurrencyId = pair.CurrencyId
                If Not CanTypeRate Then doc.Rate = StoredRate(pair.CurrencyId)
            End If
            doc.Rate = Math.Max(0D, doc.Rate)
            If doc.CashBoxId <= 0 Then doc.CashBoxId = _snapshot.User.CashBoxId
        ElseIf doc.Mode = SilaDeskMode.Journal OrElse doc.Mode = SilaDeskMode.Voucher Then
            ' Journals and vouchers default to the book's journal currency, or else the base
            ' currency. A voucher's header account is forced from the book whenever the book sets
            ' one. Each journal line's note is trimmed and cut to 300 characters, and its debit
            ' and credit are floored at zero and rounded.
            If doc.CurrencyId <= 0 Then doc.CurrencyId = If(book IsNot Nothing AndAlso book.JournalCurrencyId > 0, book.JournalCurrencyId, _snapshot.Settings.BaseCurrencyId)
            If doc.Mode = SilaDeskMode.Voucher AndAlso book IsNot Nothing AndAlso book.EsalParentMa > 0 Then doc.HeaderAccountId = book.EsalParentMa
            For Each jl In doc.JournalLines
                jl.Note = If(jl.Note, String.Empty).Trim()
                If jl.Note.Length > 300 Then jl.Note = jl.Note.Substring(0, 300)
                jl.Debit = Decimal.Round(Math.Max(0D, jl.Debit), 3)
                jl.Credit = Decimal.Round(Math.Max(0D, jl.Credit), 3)
            Next
        ElseIf IsCardMode(doc.Mode) Then
            ' Card text fields turn null into an empty string before trimming, so later checks can
            ' read Length safely.
            doc.CardName = If(doc.CardName, String.Empty).Trim()
            doc.CardMobile = If(doc.CardMobile, String.Empty).Trim()
            doc.CardAddress = If(doc.CardAddress, String.Empty).Trim()
            doc.CardCode = If(doc.CardCode, String.Empty).Trim()
            doc.CardUnit = If(doc.CardUnit, String.Empty).Trim()
            doc.CardPrice = Decimal.Round(Math.Max(0D, doc.CardPrice), 3)
        End If
    End Sub

    ''' <summary>
    ''' Normalizes first, so the document is changed even when the check refuses it. Missing rights
    ''' for the mode stop everything at once. Cards and shifts skip the book test. Every other mode
    ''' needs a book of the matching kind that is offered for that mode.
    ''' </summary>
    Public Function CheckDocument(doc As SilaDeskDocument) As SilaDeskCheck
        Dim result As New SilaDeskCheck
        Normalize(doc)
        Dim book = FindBook(doc.SheetId)
        If Not HasKindRight(doc.Mode) Then
            result.Refusals.Add(NoRightLine) : Return result
        End If
        If IsCardMode(doc.Mode) Then
            CheckCard(doc, result)
            Dim oldCard = StaleLine()
            If result.Refusals.Count = 0 Then
                If _clockWentBack Then result.Warnings.Add(WarnClockLine)
                If oldCard.Length > 0 Then result.Warnings.Add(oldCard)
            End If
            Return result
        End If
        If IsShiftMode(doc.Mode) Then
            CheckShift(doc, result)
            ' Shifts get the clock warning but never the stale-snapshot warning.
            If result.Refusals.Count = 0 AndAlso _clockWentBack Then result.Warnings.Add(WarnClockLine)
            Return result
        End If
        ' A missing book reports NoBookLine, while a book that exists but does not fit is reported
        ' as a rights refusal.
        If book Is Nothing OrElse book.Kind <> EngineKind(doc.Mode) OrElse Not Books(doc.Mode).Contains(book) Then
            result.Refusals.Add(If(book Is Nothing, NoBookLine, NoRightLine)) : Return result
        End If
        If IsReceiptLike(doc.Mode) Then
            CheckCollection(doc, book, result)
        ElseIf doc.Mode = SilaDeskMode.Journal Then
            CheckJournal(doc, book, result)
        ElseIf IsCurrencyMode(doc.Mode) Then
            CheckCurrency(doc, book, result)
        ElseIf doc.Mode = SilaDeskMode.Voucher Then
            CheckVoucher(doc, book, result)
        ElseIf doc.Mode = SilaDeskMode.StockCount Then
            CheckCount(doc, book, result)
        ElseIf doc.Mode = SilaDeskMode.ItemStocktake Then
            CheckJard(doc, book, result)
        ElseIf IsSettlementMode(doc.Mode) Then
            CheckSettlement(doc, result)
        Else
            CheckInvoice(doc, book, result)
        End If
        ' Clock and age warnings are added only when the mode's check found no refusals, so a
        ' refused document shows just its refusals.
        Dim stale = StaleLine()
        If result.Refusals.Count = 0 Then
            If _clockWentBack Then result.Warnings.Add(WarnClockLine)
            If stale.Length > 0 Then result.Warnings.Add(stale)
        End If
        Return result
    End Function

    ' whether the account is in the ledger index of the offline snapshot; the index is read once
    Private Function LedgerHas(accountId As Long) As Boolean
        If _ledgerIds Is Nothing Then
            _ledgerIds = New HashSet(Of Long)
            For Each entry In _snapshot.Ledger
                _ledgerIds.Add(entry.Id)
            Next
        End If
        Return _ledgerIds.Contains(accountId)
    End Function

    ''' <summary>
    ''' Matches AccountRef against the pending parties from PendingParties(). A matching ref counts
    ''' only when the party also fits the document's mode.
    ''' </summary>
    Private Function PendingPartyKnown(doc As SilaDeskDocument) As Boolean
        For Each party In PendingParties()
            If party.Ref = doc.AccountRef AndAlso PendingPartyFits(doc.Mode, party) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Collects refusals instead of stopping at the first one. The exceptions are the
    ''' empty-document, payment and party checks, which return at once. Once refusals exist, they
    ''' are deduplicated and the method returns before the stock and credit checks, so those
    ''' warnings only reach documents that are otherwise acceptable.
    ''' </summary>
    Private Sub CheckInvoice(doc As SilaDeskDocument, book As SilaSnapBook, check As SilaDeskCheck)
        Dim mode = doc.Mode
        Dim saleMode = mode = SilaDeskMode.Sale
        Dim forSale = mode = SilaDeskMode.Sale OrElse mode = SilaDeskMode.SaleReturn
        Dim known = Not IsWalkIn(doc)
        If doc.Lines.Count = 0 Then
            check.Refusals.Add(NoLinesLine) : Return
        End If
        ' For sales and sale returns, an unknown payment key is refused with the most specific
        ' reason that applies. A walk-in credit sale when credit is permitted and NaqdyAjel is not
        ' 1, a walk-in return, a walk-in on a book with NaqdyAjel 2, and a known customer's sale
        ' on a book with NaqdyAjel 1 each get their own message. Anything else gets the generic
        ' payment refusal.
        If forSale Then
            Dim choices = PaymentChoices(doc)
            Dim known2 = False
            For Each choice In choices
                If choice.Key = doc.Payment Then known2 = True
            Next
            If Not known2 Then
                If Not known Then
                    If saleMode AndAlso _snapshot.Can("sales.creditinvoice.access") AndAlso book.NaqdyAjel <> 1 Then
                        check.Refusals.Add(CreditNeedsCustomerLine) : Return
                    End If
                End If
                If Not known AndAlso Not saleMode Then
                    check.Refusals.Add(ReturnNeedsCustomerLine) : Return
                End If
                If Not known AndAlso book.NaqdyAjel = 2 Then
                    check.Refusals.Add(BookCreditOnlyLine) : Return
                End If
                If known Then
                    If saleMode AndAlso book.NaqdyAjel = 1 Then
                        check.Refusals.Add(BookCashOnlyLine) : Return
                    End If
                End If
                check.Refusals.Add(NoPaymentLine) : Return
            End If
        ElseIf AccountRule(mode) = "required" Then
            If Not known Then
                check.Refusals.Add(SupplierRequiredLine) : Return
            End If
        End If
        ' The store falls back to the book's default and must be among the book's stores. A
        ' transfer also needs an existing destination store that differs from the source store.
        Dim store = If(doc.StoreId > 0, doc.StoreId, DefaultStoreId(book))
        Dim storeOk = False
        For Each item In StoresFor(book)
            If item.Id = store Then storeOk = True
        Next
        If Not storeOk Then check.Refusals.Add(StoreLine)
        If mode = SilaDeskMode.StockTransfer Then
            Dim toOk = False
            For Each item In _snapshot.Stores
                If item.Id = doc.ToStoreId Then toOk = True
            Next
            If doc.ToStoreId <= 0 OrElse Not toOk Then check.Refusals.Add(ToStoreRequiredLine) _
                Else If doc.ToStoreId = store Then check.Refusals.Add(SameStoreLine)
        End If
        Dim account As SilaSnapAccount = Nothing
        ' An account missing from the snapshot's account list can still pass when the book allows
        ' ledger parties and the ledger index holds it. A party not yet synced passes only through
        ' PendingPartyKnown.
        If doc.AccountId > 0 Then
            account = _snapshot.FindAccount(doc.AccountId)
            If account Is Nothing Then
                If Not LedgerPartyAllowed(mode, book) OrElse Not LedgerHas(doc.AccountId) Then check.Refusals.Add(NoRightLine)
            Else : If Not PartyAllowed(mode, account, book) Then check.Refusals.Add(NoRightLine)
            End If
        ElseIf doc.AccountRef.Length > 0 AndAlso Not PendingPartyKnown(doc) Then
            check.Refusals.Add(NoRightLine)
        End If
        If _snapshot.Settings.EnterOrderLink AndAlso mode <> SilaDeskMode.SupplyOrder AndAlso mode <> SilaDeskMode.PurchaseOrder AndAlso Not _snapshot.Can("workorders.skipinvoices.access") Then
            check.Refusals.Add(OrderRequiredLine)
        End If
        If _snapshot.Settings.EnterTreeCost AndAlso Not _snapshot.Can("accounting.changecostcenter.access") AndAlso book.TreeCostId <= 0 AndAlso _snapshot.User.TreeCostId <= 0 Then
            check.Refusals.Add(CostCenterLine)
        End If
        Dim approve = False
        ' Serial refusals for a wrong count or missing serials apply only to users who hold the
        ' approve permission for this document kind.
        If mode = SilaDeskMode.Sale OrElse mode = SilaDeskMode.SaleReturn OrElse mode = SilaDeskMode.PurchaseInvoice Then approve = _snapshot.Can(SilaPermissionCatalog.DocumentPermissionKey(EngineKind(mode), "approve"))
        For Each line In doc.Lines
            If line.Blocked Then
                check.Refusals.Add(BlockedLine(mode))
            ElseIf line.Quantity <= 0D Then
                check.Refusals.Add(QuantityLine)
            End If
            ' Serials are counted in base units: quantity times unit factor. Example: 2 boxes of
            ' factor 6 need 12 serials. 13 is always refused, while 11 is refused only for
            ' approvers without the skip permission. The message rounds a fractional target up.
            If TakesSerials(doc, line) Then
                Dim baseTarget = line.Quantity * line.Unit.Factor
                If line.Serials.Count > baseTarget Then
                    check.Refusals.Add(String.Format(CultureInfo.InvariantCulture, SerialOverFormat, line.Item.Name))
                ElseIf line.Serials.Count <> baseTarget Then
                    If approve AndAlso Not _snapshot.Can("sales.skipserial.access") Then check.Refusals.Add(String.Format(CultureInfo.InvariantCulture, SerialCountFormat, Decimal.Ceiling(baseTarget).ToString("0", CultureInfo.InvariantCulture), line.Item.Name))
                End If
            ElseIf line.Item.HasSerial Then
                If approve AndAlso Not _snapshot.Can("sales.skipserial.access") AndAlso (Not _snapshot.SerialsCarried OrElse _snapshot.SerialsLicensed) Then check.Refusals.Add(SerialLine)
            End If
        Next
        ' Warnings are deduplicated by exact text, so two unpriced lines of the same item give one
        ' warning.
        For Each line In doc.Lines
            If Not line.Blocked AndAlso line.Quantity > 0D AndAlso Not line.NoPrice AndAlso Not line.Hidden AndAlso (Not line.Price.HasValue OrElse line.Price.Value <= 0D) Then
                Dim free = String.Format(CultureInfo.InvariantCulture, WarnFreeLineFormat, line.Item.Name)
                If Not check.Warnings.Contains(free) Then check.Warnings.Add(free)
            End If
            For Each sn In line.Serials
                Dim serialIssue = SerialWarning(doc, line, sn)
                If serialIssue.Length > 0 AndAlso Not check.Warnings.Contains(serialIssue) Then check.Warnings.Add(serialIssue)
            Next
            If ExpiryAsked(mode) AndAlso TakesExpiry(doc, line) AndAlso Not line.Expiry.HasValue Then
                Dim expiry = String.Format(CultureInfo.InvariantCulture, WarnExpiryMissingFormat, line.Item.Name)
                If Not check.Warnings.Contains(expiry) Then check.Warnings.Add(expiry)
            End If
        Next
        Dim sums = Totals(doc)
        ' The discount is refused when it exceeds the total. For users whose limit is not 100, it
        ' is also refused when its share of the total is above the limit. Example: 15 off 100 is
        ' 15% and fails a 10% limit. A zero total skips the percentage test and so avoids dividing
        ' by zero.
        If SeesPrices AndAlso TakesDiscount(mode) Then
            If doc.Discount > sums.Total Then
                check.Refusals.Add(DiscountOverTotalLine)
            ElseIf doc.Discount > 0D AndAlso _snapshot.User.MaxDiscountPercent <> 100D AndAlso sums.Total > 0D AndAlso doc.Discount / sums.Total * 100 > _snapshot.User.MaxDiscountPercent Then
                check.Refusals.Add(String.Format(CultureInfo.InvariantCulture, DiscountOverLimitFormat, _snapshot.User.MaxDiscountPercent.ToString("0.##", CultureInfo.InvariantCulture)))
            End If
        End If
        ' For purchase invoices, a negative credit limit acts as a floor. The estimated balance
        ' minus the invoice's local net must not fall below it.
        If mode = SilaDeskMode.PurchaseInvoice AndAlso account IsNot Nothing AndAlso account.CreditLimit < 0D AndAlso Not _snapshot.Can("inventory.skipmaxbalance.access") AndAlso sums.ShowsAmounts AndAlso _snapshot.EstimatedBalance(account.Id) - Decimal.Round(sums.Net * sums.Rate, 3) < account.CreditLimit Then
            check.Refusals.Add(SupplierCeilingLine)
        End If
        ' RemoveDuplicates keeps one copy of each refusal. The stock and credit checks after this
        ' point only add warnings.
        If check.Refusals.Count > 0 Then RemoveDuplicates(check.Refusals) : Return
        If mode = SilaDeskMode.StockIssue OrElse mode = SilaDeskMode.Sale OrElse mode = SilaDeskMode.PurchaseReturn OrElse mode = SilaDeskMode.StockTransfer Then
            If Not book.SkipStockCheck AndAlso Not _snapshot.Can("inventory.skipitembalance.access") AndAlso Not _snapshot.Settings.CompanySkipStockCheck AndAlso Not (saleMode AndAlso book.StopsMovement) Then
                ' Need is summed per item in base units across all lines, so two lines of one item
                ' are tested together against the store's estimated quantity. Services are
                ' skipped. The loop exits on the first shortfall because one warning is enough.
                Dim need As New Dictionary(Of Integer, Decimal)
                For Each line In doc.Lines
                    If line.Item.IsService Then Continue For
                    Dim cur As Decimal = 0
                    need.TryGetValue(line.Item.Id, cur) : need(line.Item.Id) = cur + line.Quantity * line.Unit.Factor
                Next
                For Each pair In need
                    If _snapshot.EstimatedQuantity(pair.Key, store) < pair.Value Then check.Warnings.Add(WarnStockLine) : Exit For
                Next
            End If
        End If
        ' Credit sales to a customer with a positive limit only warn, never refuse, when the
        ' balance plus the local net would exceed the limit.
        If saleMode AndAlso doc.Payment = "credit" AndAlso account IsNot Nothing AndAlso account.CreditLimit > 0D AndAlso Not _snapshot.Can("inventory.skipmaxbalance.access") AndAlso sums.ShowsAmounts AndAlso _snapshot.EstimatedBalance(account.Id) + Decimal.Round(sums.Net * sums.Rate, 3) > account.CreditLimit Then
            check.Warnings.Add(WarnCreditLine)
        End If
    End Sub

    ''' <summary>
    ''' Walks backwards so RemoveAt never shifts entries that are still to be visited. Because later
    ''' entries are seen first, the last occurrence of each message is the one kept.
    ''' </summary>
    Private Shared Sub RemoveDuplicates(list As List(Of String))
        Dim seen As New HashSet(Of String)(StringComparer.Ordinal)
        For index = list.Count - 1 To 0 Step -1
            If Not seen.Add(list(index)) Then list.RemoveAt(index)
        Next
    End Sub

    ''' <summary>
    ''' Serves payments, transfers and the other receipt-like modes. The missing-party message
    ''' depends on the mode. The same message is reused when the cash box equals the account.
    ''' </summary>
    Private Sub CheckCollection(doc As SilaDeskDocument, book As SilaSnapBook, check As SilaDeskCheck)
        Dim isPay = doc.Mode = SilaDeskMode.Payment
        Dim isMove = doc.Mode = SilaDeskMode.Transfer
        Dim partyLine = If(isMove, TransferAccountLine, If(isPay, PayAccountLine, NoCustomerLine))
        If doc.AccountId <= 0 AndAlso doc.AccountRef.Length = 0 Then check.Refusals.Add(partyLine)
        If doc.Amount <= 0D AndAlso doc.Discount <= 0D Then check.Refusals.Add(AmountLine)
        If doc.CashBoxId <= 0 OrElse Not _snapshot.OfferableCashBoxIds(book, False).Contains(doc.CashBoxId) Then check.Refusals.Add(NoCashBoxLine)
        Dim account As SilaSnapAccount = If(doc.AccountId > 0, _snapshot.FindAccount(doc.AccountId), Nothing)
        If doc.AccountId > 0 Then
            If account Is Nothing Then
                If Not LedgerPartyAllowed(doc.Mode, book) OrElse Not LedgerHas(doc.AccountId) Then check.Refusals.Add(NoRightLine)
            Else : If Not PartyAllowed(doc.Mode, account, book) Then check.Refusals.Add(NoRightLine)
            End If
        ElseIf doc.AccountRef.Length > 0 AndAlso Not PendingPartyKnown(doc) Then
            check.Refusals.Add(NoRightLine)
        End If
        If doc.CashBoxId > 0 AndAlso doc.CashBoxId = doc.AccountId Then check.Refusals.Add(partyLine)
        ' Each cost centre side falls back to the user's centre when the book sets none. The
        ' document is refused if either side is still missing.
        If _snapshot.Settings.EnterTreeCost AndAlso Not _snapshot.Can("accounting.changecostcenter.access") Then
            Dim mah = If(book.EsalCostMa > 0, book.EsalCostMa, _snapshot.User.TreeCostId)
            Dim dah = If(book.EsalCostDa > 0, book.EsalCostDa, _snapshot.User.TreeCostId)
            If mah <= 0 OrElse dah <= 0 Then check.Refusals.Add(CostCenterLine)
        End If
        ' Balance limits need a snapshot account and no earlier refusal. Transfers never reach
        ' them.
        If check.Refusals.Count > 0 OrElse account Is Nothing OrElse isMove Then Return
        ' The limit is divided by the document rate before it is compared with the balance.
        ' Example: a limit of 300 at rate 3 gives 100. A receipt is then refused when balance
        ' minus amount is below 100, and a payment when balance plus amount is above 100. A zero
        ' rate skips the test.
        If Not _snapshot.Can("inventory.skipmaxbalance.access") AndAlso account.CreditLimit <> 0D Then
            Dim docRate = Rate(doc)
            If docRate <> 0D Then
                If Not isPay AndAlso _snapshot.EstimatedBalance(account.Id) - doc.Amount < account.CreditLimit / docRate Then check.Refusals.Add(CeilingLine)
                If isPay AndAlso _snapshot.EstimatedBalance(account.Id) + doc.Amount > account.CreditLimit / docRate Then check.Refusals.Add(PayCeilingLine)
            End If
        End If
        ' Restaurant customers placed directly under the book's customer root are held to a limit
        ' of zero in both directions.
        If _snapshot.Settings.Restaurant AndAlso Not _snapshot.Can("inventory.skipmaxbalance.access") AndAlso book.CustomerRoot > 0 AndAlso account.ParentId = book.CustomerRoot Then
            If Not isPay AndAlso _snapshot.EstimatedBalance(account.Id) - doc.Amount < 0D Then check.Refusals.Add(CeilingLine)
            If isPay AndAlso _snapshot.EstimatedBalance(account.Id) + doc.Amount > 0D Then check.Refusals.Add(PayCeilingLine)
        End If
    End Sub

    ''' <summary>
    ''' Each line is rounded to three places before summing. A result of zero means balanced, and a
    ''' positive result means debits exceed credits.
    ''' </summary>
    Public Shared Function JournalDifference(doc As SilaDeskDocument) As Decimal
        Dim debit As Decimal = 0, credit As Decimal = 0
        For Each line In doc.JournalLines
            debit += Decimal.Round(line.Debit, 3)
            credit += Decimal.Round(line.Credit, 3)
        Next
        Return Decimal.Round(debit - credit, 3)
    End Function

End Class
