' Builds and edits offline desk documents against the local snapshot: it searches accounts and
' items, applies book-dependent defaults, prices lines, adds items by pick, barcode or serial, and
' enforces serial and expiry rules. A document normally starts in NewDocument, which hands its
' first book to SetBook; later changes of party go through SetParty or SetCustomer, and both end
' in FixPayment and Reprice so payment and prices follow the new inputs. Every item addition
' funnels into AddItemCore, which resolves the unit, runs the stop and book checks, merges repeats
' and prices through PriceLineOf. The serial methods share SerialsOfOtherLines so a serial sits on
' at most one line of a document. State read here is _snapshot, _session, _pendingItems and the
' lazily cached _datedItems.
Imports System.Globalization

Partial Public NotInheritable Class SilaOfflineDeskController
    Implements IDisposable

    ''' <summary>
    ''' The checks run in order: Transfer accepts no party, stock issue, stock receipt and payment
    ''' accept any party, purchase-side modes accept only supplier cards, and every other mode
    ''' accepts only non-supplier cards.
    ''' </summary>
    Private Shared Function PendingPartyFits(mode As SilaDeskMode, card As SilaDeskParty) As Boolean
        If mode = SilaDeskMode.Transfer Then Return False
        If mode = SilaDeskMode.StockIssue OrElse mode = SilaDeskMode.StockReceipt OrElse
           mode = SilaDeskMode.Payment Then Return True
        If IsPurchaseSide(mode) Then Return card.Supplier
        Return Not card.Supplier
    End Function
    ''' <summary>
    ''' Returns matching accounts in snapshot order, stopping once the list reaches limit; an
    ''' unknown book gives an empty list. Blank search text yields no words, so every account
    ''' passing the book filters is listed.
    ''' </summary>
    Public Function FindCustomers(text As String, doc As SilaDeskDocument, limit As Integer) As List(Of SilaSnapAccount)
        Dim list As New List(Of SilaSnapAccount)
        Dim book = FindBook(doc.SheetId)
        If book Is Nothing Then Return list
        Dim words = VelratoOfflineSnapshot.Fold(text).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        For Each account In _snapshot.Accounts
            ' Accounts lacking bit 1 of KindMask are skipped unless the document is a Collection
            ' or ShowsAllAccounts is on.
            If (account.KindMask And 1) = 0 AndAlso doc.Mode <> SilaDeskMode.Collection AndAlso
               Not ShowsAllAccounts Then Continue For
            ' Collection documents filter by parent account through ReceiptAccountAllowed instead
            ' of book membership; other modes need AccountInBook unless ShowsAllAccounts is on.
            If doc.Mode = SilaDeskMode.Collection Then
                If Not ReceiptAccountAllowed(account, book) Then Continue For
            ElseIf Not ShowsAllAccounts AndAlso Not _snapshot.AccountInBook(account, book, False) Then
                Continue For
            End If
            If words.Length > 0 Then
                ' Each search word must occur somewhere in the folded name, number and mobile, in
                ' any order: the words "ab" and "12" match the same accounts as "12 ab", and a
                ' single missing word rejects the account.
                Dim card = VelratoOfflineSnapshot.Fold(account.Name & " " & account.Number & " " & account.Mobile)
                Dim fits As Boolean = True
                For Each word In words
                    If card.IndexOf(word, StringComparison.Ordinal) < 0 Then
                        fits = False
                        Exit For
                    End If
                Next
                If Not fits Then Continue For
            End If
            list.Add(account)
            If list.Count >= limit Then Exit For
        Next
        Return list
    End Function
    ''' <summary>
    ''' With no EsalParentDa on the book (zero or less) or the accounting.showalltree.access
    ''' permission, every account passes; otherwise the parent must equal EsalParentDa, or
    ''' EsalParentDa2 when that one is positive.
    ''' </summary>
    Private Function ReceiptAccountAllowed(account As SilaSnapAccount, book As SilaSnapBook) As Boolean
        If book.EsalParentDa <= 0 OrElse _snapshot.Can("accounting.showalltree.access") Then Return True
        Return account.ParentId = book.EsalParentDa OrElse
               (book.EsalParentDa2 > 0 AndAlso account.ParentId = book.EsalParentDa2)
    End Function
    ''' <summary>
    ''' Pending items matching the text come first, then snapshot hits are appended until the
    ''' combined list reaches limit; if pending matches alone already reach limit, no snapshot hit
    ''' is added.
    ''' </summary>
    Public Function SearchItems(text As String, limit As Integer) As List(Of SilaSnapItem)
        Dim listed = _snapshot.SearchItems(text, limit)
        If _pendingItems.Count = 0 Then Return listed
        Dim first = PendingItemMatches(text)
        For Each item In listed
            If first.Count >= limit Then Exit For
            first.Add(item)
        Next
        Return first
    End Function
    Public Function AvailableQuantity(item As SilaSnapItem, storeId As Integer) As Decimal
        Return _snapshot.EstimatedQuantity(item.Id, storeId)
    End Function
    ''' <summary>
    ''' Empty when there is no session or no days are left; otherwise the count is formatted with
    ''' invariant culture.
    ''' </summary>
    Public Function DaysLeftLine() As String
        If _session Is Nothing OrElse _session.LicenceDaysLeft <= 0 Then Return String.Empty
        Return String.Format(CultureInfo.InvariantCulture, DaysLeftFormat, _session.LicenceDaysLeft)
    End Function
    ''' <summary>
    ''' Card modes only get the base currency and no book; other modes take the first book offered
    ''' for the mode, and SetBook fills the remaining defaults. With no books the document is
    ''' returned without a book.
    ''' </summary>
    Public Function NewDocument(mode As SilaDeskMode) As SilaDeskDocument
        Dim doc As New SilaDeskDocument With {.Mode = mode}
        If IsCardMode(mode) Then
            doc.CurrencyId = _snapshot.Settings.BaseCurrencyId
            Return doc
        End If
        Dim bookList = Books(mode)
        If bookList.Count > 0 Then SetBook(doc, bookList(0).SheetId)
        Return doc
    End Function
    ''' <summary>
    ''' SheetId is stored even when the book cannot be found, and then nothing else changes.
    ''' Otherwise the branches are tried in order: receipt-like, Journal, currency modes, Voucher,
    ''' settlement, and finally line documents.
    ''' </summary>
    Public Sub SetBook(doc As SilaDeskDocument, sheetId As Long)
        doc.SheetId = sheetId
        Dim book = FindBook(sheetId)
        If book Is Nothing Then Return
        If IsReceiptLike(doc.Mode) Then
            doc.CurrencyId = ChooseCurrency(book.EsalCurrencyId, doc.AccountId)
            ' The user's own cash box wins when the book offers it; otherwise the first offered
            ' box is used, and 0 remains when the book has none.
            Dim boxes = CashBoxes(book)
            doc.CashBoxId = 0
            For Each box In boxes
                If box.Key = _snapshot.User.CashBoxId Then
                    doc.CashBoxId = box.Key
                    Exit For
                End If
            Next
            If doc.CashBoxId = 0 AndAlso boxes.Count > 0 Then doc.CashBoxId = boxes(0).Key
            Return
        End If
        If doc.Mode = SilaDeskMode.Journal Then
            ' Journal documents use the book's journal currency when positive, else the base
            ' currency.
            doc.CurrencyId = If(book.JournalCurrencyId > 0, book.JournalCurrencyId, _snapshot.Settings.BaseCurrencyId)
            Return
        End If
        If IsCurrencyMode(doc.Mode) Then
            ' A chosen currency account is cleared when it is no longer among the book's side-1
            ' accounts; the cash box is kept when still offered, else replaced by the first box or
            ' 0. The currency itself is left as it was.
            If doc.CurrencyAccountId > 0 AndAlso
               CurrencySideAccounts(book, 1).All(Function(side) side.AccountId <> doc.CurrencyAccountId) Then
                SetCurrencyAccount(doc, 0)
            End If
            Dim boxes = CurrencyCashBoxes(book)
            If boxes.All(Function(box) box.Key <> doc.CashBoxId) Then
                doc.CashBoxId = If(boxes.Count > 0, boxes(0).Key, 0)
            End If
            Return
        End If
        If doc.Mode = SilaDeskMode.Voucher Then
            ' A header account is set only when the book has a positive EsalParentMa; otherwise
            ' the previous HeaderAccountId stays.
            doc.CurrencyId = If(book.JournalCurrencyId > 0, book.JournalCurrencyId,
                                _snapshot.Settings.BaseCurrencyId)
            If book.EsalParentMa > 0 Then doc.HeaderAccountId = book.EsalParentMa
            Return
        End If
        ' Settlement documents keep everything except the new SheetId.
        If IsSettlementMode(doc.Mode) Then Return
        ' The destination store is cleared when it equals the new default store so source and
        ' destination differ. Payment and prices are refreshed last because both depend on the
        ' book and currency just set.
        doc.StoreId = DefaultStoreId(book)
        If doc.ToStoreId = doc.StoreId Then doc.ToStoreId = 0
        doc.CurrencyId = ChooseCurrency(book.CurrencyId, doc.AccountId)
        FixPayment(doc)
        Reprice(doc)
    End Sub
    ''' <summary>
    ''' Precedence is book currency, then the account's own currency, then the base currency; for
    ''' example book 0 with an account in currency 3 gives 3, while book 2 gives 2 whatever the
    ''' account.
    ''' </summary>
    Private Function ChooseCurrency(bookCurrency As Integer, accountId As Long) As Integer
        If bookCurrency > 0 Then Return bookCurrency
        If accountId > 0 Then
            Dim account = _snapshot.FindAccount(accountId)
            If account IsNot Nothing AndAlso account.CurrencyId > 0 Then Return account.CurrencyId
        End If
        Return _snapshot.Settings.BaseCurrencyId
    End Function

    ''' <summary>
    ''' AccountRef is cleared so a pending party reference does not outlive a change of account.
    ''' Receipt-like modes draw the currency from EsalCurrencyId, others from CurrencyId, and prices
    ''' are redone because the account feeds the price lookup.
    ''' </summary>
    Public Sub SetCustomer(doc As SilaDeskDocument, accountId As Long)
        doc.AccountId = accountId
        doc.AccountRef = String.Empty
        Dim book = FindBook(doc.SheetId)
        If book IsNot Nothing Then
            doc.CurrencyId = ChooseCurrency(If(IsReceiptLike(doc.Mode), book.EsalCurrencyId, book.CurrencyId),
                                            accountId)
        End If
        FixPayment(doc)
        Reprice(doc)
    End Sub
    ''' <summary>
    ''' A pending party is held by reference with AccountId 0; the reference must be written after
    ''' SetCustomer, which clears AccountRef.
    ''' </summary>
    Public Sub SetParty(doc As SilaDeskDocument, party As SilaDeskParty)
        If party Is Nothing Then
            SetCustomer(doc, 0)
        ElseIf party.Pending Then
            SetCustomer(doc, 0)
            doc.AccountRef = party.Ref
        Else
            SetCustomer(doc, party.Id)
        End If
    End Sub
    ''' <summary>
    ''' Only Sale and SaleReturn are touched. A current payment still among the choices is kept;
    ''' otherwise the first choice is used, and with no choices "cash" applies to documents without
    ''' an account and "credit" to those with one.
    ''' </summary>
    Private Sub FixPayment(doc As SilaDeskDocument)
        If doc.Mode = SilaDeskMode.Sale OrElse doc.Mode = SilaDeskMode.SaleReturn Then
            Dim choices = PaymentChoices(doc)
            For Each choice In choices
                If choice.Key = doc.Payment Then Return
            Next
            doc.Payment = If(choices.Count > 0, choices(0).Key, If(doc.AccountId = 0, "cash", "credit"))
        End If
    End Sub

    Private Function Rate(doc As SilaDeskDocument) As Decimal
        ' A missing document rate falls back to 1.
        Return If(SilaOfflinePricing.DocumentRate(_snapshot, doc.CurrencyId, Nothing), 1D)
    End Function

    ''' <summary>
    ''' Stock transfer, count and stocktake lines carry no price, so every price flag is cleared and
    ''' both prices are nulled.
    ''' </summary>
    Private Sub PriceLineOf(doc As SilaDeskDocument, line As SilaDeskLine)
        Dim priceKind As Integer = EngineKind(doc.Mode)
        If doc.Mode = SilaDeskMode.StockTransfer OrElse doc.Mode = SilaDeskMode.StockCount OrElse
           doc.Mode = SilaDeskMode.ItemStocktake Then
            line.NoPrice = True
            line.Hidden = False
            line.FreePrice = False
            line.Blocked = False
            line.Price = Nothing
            line.ListPrice = Nothing
            Return
        End If
        ' Lines for pending items keep the prices set when they were added; only the block is
        ' lifted.
        If line.ItemRef.Length > 0 Then
            line.Blocked = False
            Return
        End If
        ' The lookup uses the mode's engine kind, book, account, item, unit, quantity, today's
        ' local date and document currency.
        Dim result = SilaOfflinePricing.UnitPrice(_snapshot, priceKind, doc.SheetId, doc.AccountId, line.Item.Id,
                                                 line.Unit.UnitId, line.Quantity, LocalNow.Invoke().Date, doc.CurrencyId,
                                                 Nothing)
        ' A kept price survives when the result is not hidden; only the free-price flag and list
        ' price are refreshed.
        If line.KeepPrice AndAlso line.Price.HasValue AndAlso Not result.Hidden Then
            line.Hidden = False
            line.FreePrice = result.AcceptsAnyPrice
            line.Blocked = False
            line.ListPrice = If(result.Status = SilaOfflinePriceStatus.Known, New Decimal?(result.Price), Nothing)
            Return
        End If
        line.KeepPrice = False
        line.Hidden = result.Hidden
        line.FreePrice = result.AcceptsAnyPrice
        line.Blocked = False
        ' A hidden price nulls both prices, and the line is blocked when the result would have
        ' accepted any price.
        If result.Hidden Then
            line.Price = Nothing
            line.ListPrice = Nothing
            If result.AcceptsAnyPrice Then line.Blocked = True
        ElseIf result.Status = SilaOfflinePriceStatus.Known Then
            line.ListPrice = result.Price
            If Not line.PriceTyped OrElse Not line.FreePrice Then
                line.Price = result.Price
                line.PriceTyped = False
            End If
        Else
            line.ListPrice = Nothing
            If Not line.FreePrice Then
                line.Blocked = True
                line.Price = Nothing
            ElseIf Not line.PriceTyped Then
                line.Price = Nothing
            End If
        End If
    End Sub
    ''' <summary>
    ''' Documents without lines are left untouched.
    ''' </summary>
    Public Sub Reprice(doc As SilaDeskDocument)
        If Not IsLineMode(doc.Mode) Then Return
        For Each line In doc.Lines
            PriceLineOf(doc, line)
        Next
    End Sub
    Private Shared Function RoundQuantity(q As Decimal) As Decimal
        ' Three decimals, halves away from zero: 1.2345 becomes 1.235 and -1.2345 becomes -1.235.
        Return Decimal.Round(q, 3, MidpointRounding.AwayFromZero)
    End Function
    Public Function AddByBarcode(doc As SilaDeskDocument, code As String) As SilaDeskAddResult
        ' A null code is treated as empty, and the trimmed code is both looked up and stored on
        ' the new line with the unit the barcode names.
        Dim hit = _snapshot.FindByBarcode((If(code, String.Empty)).Trim())
        If hit Is Nothing Then Return New SilaDeskAddResult With {.NotFound = True, .Message = BarcodeUnknownLine}
        Return AddItemCore(doc, hit.Item, hit.UnitId, (If(code, String.Empty)).Trim())
    End Function
    ''' <summary>
    ''' A unitId of 0 lets AddItemCore choose the default unit.
    ''' </summary>
    Public Function AddItem(doc As SilaDeskDocument, item As SilaSnapItem, Optional unitId As Integer = 0) As SilaDeskAddResult
        Return AddItemCore(doc, item, unitId, String.Empty)
    End Function
    ''' <summary>
    ''' Checks run in a fixed order: mode and item (failure returns no message), unit, count-mode
    ''' hand-off, movement stop, sale stop, book membership, repeat merge, pricing; a failing step
    ''' returns its message and leaves the document unchanged.
    ''' </summary>
    Private Function AddItemCore(doc As SilaDeskDocument, item As SilaSnapItem, unitId As Integer,
                                 barcode As String) As SilaDeskAddResult
        Dim result As New SilaDeskAddResult()
        If Not IsLineMode(doc.Mode) OrElse item Is Nothing Then Return result
        Dim book = FindBook(doc.SheetId)
        Dim unit As SilaSnapUnit = Nothing
        If unitId > 0 Then unit = item.UnitById(unitId)
        ' Without a valid requested unit, the first unit marked IsDefault is taken, else the first
        ' unit of the item.
        If unit Is Nothing Then
            For Each candidate In item.Units
                If candidate.IsDefault Then
                    unit = candidate : Exit For
                End If
            Next
            If unit Is Nothing AndAlso item.Units.Length > 0 Then unit = item.Units(0)
        End If
        If unit Is Nothing OrElse unit.Factor <= 0 Then
            result.Message = BlockedLine(doc.Mode)
            Return result
        End If
        ' Count and stocktake documents bypass the stop, book and repeat checks and use
        ' AddCountItemCore.
        If doc.Mode = SilaDeskMode.StockCount OrElse doc.Mode = SilaDeskMode.ItemStocktake Then Return AddCountItemCore(doc, book, item, unit, barcode, Nothing, False)
        If item.MovementStopped Then
            result.Message = ItemMovementStoppedLine
            Return result
        End If
        If doc.Mode = SilaDeskMode.Sale OrElse doc.Mode = SilaDeskMode.SaleQuotation OrElse
           doc.Mode = SilaDeskMode.SupplyOrder Then
            If item.SaleStopped Then
                result.Message = ItemSaleStoppedLine
                Return result
            End If
        End If
        Dim pendItem = PendingItemOf(item)
        ' Pending items skip the book membership check.
        If pendItem Is Nothing AndAlso Not _snapshot.ItemAllowedInBook(book, item.Id) Then
            result.Message = ItemOutsideBookLine
            Return result
        End If
        ' When repeats are not allowed, scanning a non-service item again adds 1 to an existing
        ' line of the same unit without expiry instead of adding a line.
        If Not _snapshot.Settings.AllowRepeatItem AndAlso Not item.IsService Then
            For Each existing In doc.Lines
                If existing.Item.Id = item.Id AndAlso existing.Unit.UnitId = unit.UnitId AndAlso Not existing.Expiry.HasValue Then
                    existing.Quantity = RoundQuantity(existing.Quantity + 1)
                    result.Added = True
                    result.Line = existing
                    Return result
                End If
            Next
        End If
        ' The id joins "l", the next line count and six hex characters of a new GUID, e.g. "l3"
        ' plus six characters for a third line; the GUID part keeps ids distinct after removals
        ' reuse a count.
        Dim line = New SilaDeskLine With {
            .LineId = "l" & (doc.Lines.Count + 1).ToString(CultureInfo.InvariantCulture) & _
                      Guid.NewGuid().ToString("N").Substring(0, 6),
            .Item = item, .Unit = unit, .Quantity = 1D, .Barcode = barcode
        }
        ' Pending item lines get their prices here, because PriceLineOf leaves lines with an
        ' ItemRef alone. A positive pending price becomes both price and list price; without one,
        ' a user who sees prices gets free pricing so a price can be typed.
        If pendItem IsNot Nothing Then
            line.ItemRef = pendItem.RequestId
            line.UnitLineId = "default"
            line.Hidden = Not SeesPrices
            line.FreePrice = _snapshot.Can("sales.changeprice.access") OrElse item.IsService
            If SeesPrices AndAlso pendItem.Price.HasValue AndAlso pendItem.Price.Value > 0 Then
                line.Price = pendItem.Price
                line.ListPrice = pendItem.Price
            ElseIf SeesPrices Then
                line.FreePrice = True
            End If
        End If
        PriceLineOf(doc, line)
        ' Blocked lines are never added; the message depends on whether the mode sells or buys.
        If line.Blocked Then
            result.Message = BlockedLine(doc.Mode)
            Return result
        End If
        doc.Lines.Add(line)
        result.Added = True
        result.Line = line
        Return result
    End Function
    ''' <summary>
    ''' Sale, sale return, quotation and supply order modes report an unsellable item; every other
    ''' mode reports an unknown purchase price.
    ''' </summary>
    Public Shared Function BlockedLine(mode As SilaDeskMode) As String
        If mode = SilaDeskMode.Sale OrElse mode = SilaDeskMode.SaleReturn OrElse
           mode = SilaDeskMode.SaleQuotation OrElse mode = SilaDeskMode.SupplyOrder Then
            Return NotSellableLine
        End If
        Return PurchasePriceUnknownLine
    End Function
    ''' <summary>
    ''' Returns an empty string on success or a message, leaving the line unchanged on failure.
    ''' Count modes accept zero and clear the not-counted and auto-zero marks so the line counts as
    ''' entered.
    ''' </summary>
    Public Function SetQuantity(doc As SilaDeskDocument, line As SilaDeskLine, quantity As Decimal) As String
        Dim q As Decimal = RoundQuantity(quantity)
        If doc.Mode = SilaDeskMode.StockCount OrElse doc.Mode = SilaDeskMode.ItemStocktake Then
            If q < 0 Then Return CountQuantityLine
            line.Quantity = q
            line.NotCounted = False
            line.AutoZero = False
            Return String.Empty
        End If
        If q <= 0 Then Return QuantityLine
        ' The quantity in base units must cover the serials already attached: with factor 12 and 3
        ' serials, 0.2 gives 2.4 and is rejected, 0.25 gives 3 and is accepted.
        If line.Serials.Count > 0 AndAlso q * line.Unit.Factor < line.Serials.Count Then Return SerialBelowLine
        line.Quantity = q
        Return String.Empty
    End Function
    Public Function TakesSerials(doc As SilaDeskDocument, line As SilaDeskLine) As Boolean
        ' Needs a real item with serials (not a pending one), a serial mode, and a snapshot that
        ' both carries and licenses serials.
        If doc Is Nothing OrElse line Is Nothing OrElse line.Item Is Nothing OrElse
          Not line.Item.HasSerial OrElse line.ItemRef.Length > 0 Then Return False
        If Not SerialMode(doc.Mode) Then Return False
        Return _snapshot IsNot Nothing AndAlso _snapshot.SerialsCarried AndAlso _snapshot.SerialsLicensed
    End Function
    ''' <summary>
    ''' Count and stocktake never take serials; other modes follow their engine kind.
    ''' </summary>
    Public Shared Function SerialMode(mode As SilaDeskMode) As Boolean
        Select Case mode
            Case SilaDeskMode.StockCount, SilaDeskMode.ItemStocktake : Return False
        End Select
        Return VelratoOfflineSerials.ScreenKind(EngineKind(mode))
    End Function
    Public Shared Function SerialOutMode(mode As SilaDeskMode) As Boolean
        Return SerialMode(mode) AndAlso VelratoOfflineSerials.TakesOut(EngineKind(mode))
    End Function
    Public Function SerialsMissing(doc As SilaDeskDocument, line As SilaDeskLine) As Integer
        If Not TakesSerials(doc, line) Then Return 0
        ' Base units are rounded up before the attached serials are subtracted: 1.5 units at
        ' factor 1 need 2, so one serial leaves 1 missing. The result is capped at 100000 and is 0
        ' when nothing is missing.
        Dim [short] As Decimal = Decimal.Ceiling(line.Quantity * line.Unit.Factor) - line.Serials.Count
        Return If([short] > 0, CInt(Math.Min([short], 100000D)), 0)
    End Function
    ''' <summary>
    ''' Offered only in out modes: snapshot serials available for the item plus edit serials
    ''' recorded for it, skipping serials on other lines and case-insensitive repeats. Serials
    ''' already on this line remain offered.
    ''' </summary>
    Public Function SerialChoices(doc As SilaDeskDocument, line As SilaDeskLine) As List(Of String)
        Dim list As New List(Of String)
        If Not TakesSerials(doc, line) OrElse Not SerialOutMode(doc.Mode) Then Return list
        Dim taken = SerialsOfOtherLines(doc, line)
        Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each serial In _snapshot.AvailableSerials(line.Item.Id)
            If taken.Contains(serial) OrElse Not seen.Add(serial) Then Continue For
            list.Add(serial)
        Next
        For Each code In doc.EditSerials
            Dim bar = code.IndexOf("|"c)
            ' Entries are "itemId|serial"; an entry without a bar or with an empty item part is
            ' skipped, so "42|ABC" offers ABC only for item 42.
            If bar <= 0 OrElse code.Substring(0, bar) <> line.Item.Id.ToString(CultureInfo.InvariantCulture) Then Continue For
            Dim serial = code.Substring(bar + 1)
            If taken.Contains(serial) OrElse Not seen.Add(serial) Then Continue For
            list.Add(serial)
        Next

        Return list
    End Function
    Private Shared Function SerialsOfOtherLines(doc As SilaDeskDocument,
                                                line As SilaDeskLine) As HashSet(Of String)
        ' Compares case-insensitively and skips the given line by reference.
        Dim [set] As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each other In doc.Lines
            If other Is line Then Continue For
            For Each s In other.Serials : [set].Add(s) : Next
        Next
        Return [set]
    End Function
    Public Function SerialWarning(doc As SilaDeskDocument, line As SilaDeskLine, serial As String) As String
        If Not TakesSerials(doc, line) Then Return String.Empty
        Dim clean As String = VelratoOfflineSerials.Clean(serial)
        Dim out As Boolean = SerialOutMode(doc.Mode)
        ' In out modes a serial also counts as known when the document's edit serials hold it for
        ' this item.
        Dim known As Boolean = _snapshot.SerialAvailable(line.Item.Id, clean) OrElse
            (out AndAlso doc.EditSerials.Contains(line.Item.Id.ToString(CultureInfo.InvariantCulture) & "|" & clean))
        ' Out modes warn when the serial is not known; other modes warn when it is already known
        ' in stock.
        If out Then Return If(known, String.Empty, WarnSerialUnknownLine)
        Return If(known, WarnSerialInStockLine, String.Empty)
    End Function
    ''' <summary>
    ''' The whole list is checked before anything is stored, so any failure leaves line.Serials as
    ''' it was. Blank serials after cleaning are dropped, one longer than 200 characters fails, and
    ''' a repeat within the list or on another line fails naming it.
    ''' </summary>
    Public Function SetSerials(doc As SilaDeskDocument, line As SilaDeskLine, serials As IEnumerable(Of String)) As String
        If Not TakesSerials(doc, line) Then Return String.Empty
        Dim taken = SerialsOfOtherLines(doc, line)
        Dim kept As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim list As New List(Of String)()
        For Each item In If(serials, Enumerable.Empty(Of String)())
            Dim serial As String = VelratoOfflineSerials.Clean(item)
            If serial.Length = 0 Then Continue For
            If serial.Length > 200 Then Return SerialLongLine
            If taken.Contains(serial) OrElse Not kept.Add(serial) Then
                Return String.Format(CultureInfo.InvariantCulture, SerialTwiceFormat, serial)
            End If
            list.Add(serial)
        Next
        line.Serials = list
        ' The quantity is only ever raised, to the next thousandth covering the serials: 5 serials
        ' at factor 12 give ceiling(416.67) = 417, so 0.417 units, 5.004 base units.
        If line.Unit.Factor > 0 AndAlso list.Count > line.Quantity * line.Unit.Factor Then
            line.Quantity = Decimal.Ceiling(CDec(list.Count) * 1000D / line.Unit.Factor) / 1000D
        End If
        Return String.Empty
    End Function
    ''' <summary>
    ''' Works only in out modes with licensed serials; the serial must map to a snapshot item that
    ''' has serials and must not already be on any line.
    ''' </summary>
    Public Function AddBySerial(doc As SilaDeskDocument, code As String) As SilaDeskAddResult
        Dim serial As String = VelratoOfflineSerials.Clean(code)
        Dim notFound As SilaDeskAddResult = New SilaDeskAddResult() With {.NotFound = True, .Message = SerialNotFoundLine}
        If doc Is Nothing OrElse Not SerialOutMode(doc.Mode) OrElse _snapshot Is Nothing OrElse
           Not _snapshot.SerialsLicensed OrElse serial.Length = 0 Then Return notFound
        Dim itemId As Integer = _snapshot.FindSerialItem(serial)
        Dim item As SilaSnapItem = If(itemId > 0, _snapshot.FindItem(itemId), Nothing)
        If item Is Nothing OrElse Not item.HasSerial Then Return notFound
        For Each existing In doc.Lines
            If existing.Serials.Contains(serial, StringComparer.OrdinalIgnoreCase) Then
                Return New SilaDeskAddResult() With {.Message = String.Format(CultureInfo.InvariantCulture, SerialTwiceFormat, serial)}
            End If
        Next
        Dim before As Integer = doc.Lines.Count
        Dim line As SilaDeskLine = Nothing
        ' When repeats are not allowed, the first line of the item without expiry is reused
        ' whatever its unit, but only while it still has room for another serial; otherwise
        ' AddItemCore adds or merges.
        If Not _snapshot.Settings.AllowRepeatItem AndAlso Not item.IsService Then
            line = doc.Lines.FirstOrDefault(Function(existing) existing.Item.Id = item.Id AndAlso existing.Expiry Is Nothing)
        End If
        Dim got As SilaDeskAddResult = If(line IsNot Nothing AndAlso line.Serials.Count < line.Quantity * line.Unit.Factor, New SilaDeskAddResult() With {.Added = True, .Line = line}, AddItemCore(doc, item, 0, String.Empty))
        If Not got.Added OrElse got.Line Is Nothing Then Return got
        Dim taken As New List(Of String)(got.Line.Serials)
        taken.Add(serial)
        Dim problem As String = SetSerials(doc, got.Line, taken)
        If problem.Length > 0 Then
            ' Only a line created by this call is removed when the serial is refused; a line that
            ' existed before stays in the document.
            If doc.Lines.Count > before Then doc.Lines.Remove(got.Line)
            Return New SilaDeskAddResult() With {.Message = problem}
        End If
        Return got
    End Function
    Public Function TakesExpiry(doc As SilaDeskDocument, line As SilaDeskLine) As Boolean
        ' Count and stocktake documents take an expiry for any dated, non-pending item regardless
        ' of the snapshot expiry flags.
        If doc Is Nothing OrElse line Is Nothing OrElse line.Item Is Nothing OrElse
          Not line.Item.HasExpiry OrElse line.ItemRef.Length > 0 Then Return False
        If doc.Mode = SilaDeskMode.StockCount OrElse doc.Mode = SilaDeskMode.ItemStocktake Then Return True
        If Not ExpiryMode(doc.Mode) Then Return False
        Return _snapshot IsNot Nothing AndAlso _snapshot.ExpiryCarried AndAlso _snapshot.ExpiryEnabled
    End Function
    Public Shared Function ExpiryMode(mode As SilaDeskMode) As Boolean
        Return mode = SilaDeskMode.PurchaseInvoice OrElse mode = SilaDeskMode.StockOpening OrElse
               mode = SilaDeskMode.StockTransfer OrElse mode = SilaDeskMode.StockReceipt
    End Function
    Public Function ExpiryColumnShown(mode As SilaDeskMode) As Boolean
        If mode = SilaDeskMode.StockCount OrElse mode = SilaDeskMode.ItemStocktake Then
            ' Count modes show the column when the snapshot has any dated non-service item.
            Return _snapshot IsNot Nothing AndAlso HasDatedItems()
        End If
        Return ExpiryMode(mode) AndAlso _snapshot IsNot Nothing AndAlso
               _snapshot.ExpiryCarried AndAlso _snapshot.ExpiryEnabled
    End Function
    Private Function HasDatedItems() As Boolean
        ' Computed on first use and reused afterwards.
        If Not _datedItems.HasValue Then
            _datedItems = _snapshot.Items.Any(Function(i) i.HasExpiry AndAlso Not i.IsService)
        End If
        Return _datedItems.Value
    End Function
    ''' <summary>
    ''' The same modes as ExpiryMode except StockReceipt.
    ''' </summary>
    Public Shared Function ExpiryAsked(mode As SilaDeskMode) As Boolean
        Return mode = SilaDeskMode.PurchaseInvoice OrElse mode = SilaDeskMode.StockOpening OrElse
               mode = SilaDeskMode.StockTransfer
    End Function
End Class
