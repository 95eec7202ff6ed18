Imports System.Globalization

Partial Public NotInheritable Class SilaOfflineDeskController
    Implements IDisposable

    ' ---------- Finding journal accounts ----------

    ''' <summary>The ledger accounts whose name or number hold every word of the
    ''' search, up to the limit.</summary>
    Public Function FindJournalAccounts(text As String, limit As Integer) As List(Of SilaDeskParty)
        Dim found As New List(Of SilaDeskParty)
        If _snapshot Is Nothing Then Return found
        Dim words = VelratoOfflineSnapshot.Fold(text).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
        For Each acc As SilaSnapLedgerAccount In _snapshot.Ledger
            If MatchesWords(words, acc.Name & " " & acc.Number) Then
                found.Add(New SilaDeskParty With {.Id = acc.Id, .Name = acc.Name, .Number = acc.Number})
                ' The limit is tested only after an add, so a limit of zero or less still returns
                ' the first match.
                If found.Count >= limit Then Exit For
            End If
        Next
        Return found
    End Function

    ' ---------- Journal lines — bookkeeping work of any book ----------

    ''' <summary>Appends one journal line. The cashier names the account and the
    ''' sides; exactly one side must hold money, and neither may be negative.</summary>
    Public Function AddJournalLine(doc As SilaDeskDocument, accountId As Long, debit As Decimal, credit As Decimal, note As String) As String
        If accountId <= 0 OrElse Not LedgerHas(accountId) Then Return JournalAccountLine
        Dim d = Decimal.Round(debit, 3)
        Dim c = Decimal.Round(credit, 3)
        Dim debitSide = d > 0D
        Dim creditSide = c > 0D
        ' Equal sides refuse both a line with no money and a line with money on both sides.
        ' Rounding comes first, so 0.0004 counts as no money. The sign checks catch a negative
        ' side paired with a positive one.
        If debitSide = creditSide OrElse d < 0D OrElse c < 0D Then Return JournalSideLine
        Dim memo = (If(note, String.Empty)).Trim()
        ' The note is trimmed and cut to 300 characters.
        If memo.Length > 300 Then memo = memo.Substring(0, 300)
        doc.JournalLines.Add(New SilaDeskJournalLine With {
            .LineId = "j" & (doc.JournalLines.Count + 1).ToString(CultureInfo.InvariantCulture) & Guid.NewGuid().ToString("N").Substring(0, 6),
            .AccountId = accountId, .AccountName = AccountName(accountId),
            .Debit = d, .Credit = c, .Note = memo})
        Return String.Empty
    End Function

    ''' <summary>Removes a journal line the cashier took back.</summary>
    Public Sub RemoveJournalLine(doc As SilaDeskDocument, line As SilaDeskJournalLine)
        doc.JournalLines.Remove(line)
    End Sub

    ''' <summary>The checks every journal voucher passes. When all else is in
    ''' order, lines that do not balance are refused too.</summary>
    Private Sub CheckJournal(doc As SilaDeskDocument, book As SilaSnapBook, check As SilaDeskCheck)
        If doc.JournalLines.Count < 2 Then check.Refusals.Add(JournalMinLinesLine)
        If doc.Note.Length = 0 Then check.Refusals.Add(JournalNoteLine)
        If book.JournalCurrencyId > 0 AndAlso doc.CurrencyId <> book.JournalCurrencyId Then check.Refusals.Add(CurrencyLine)
        ' A cost center is demanded only when the setting is on, the user may not change it, and
        ' neither the book nor the user supplies one.
        If _snapshot.Settings.EnterTreeCost AndAlso Not _snapshot.Can("accounting.changecostcenter.access") _
                AndAlso book.JournalTreeCostId <= 0 AndAlso _snapshot.User.TreeCostId <= 0 Then
            check.Refusals.Add(CostCenterLine)
        End If
        Dim badAccount = False, badSide = False
        For Each l As SilaDeskJournalLine In doc.JournalLines
            If l.AccountId <= 0 OrElse Not LedgerHas(l.AccountId) Then badAccount = True
            If (l.Debit > 0D) = (l.Credit > 0D) Then badSide = True
        Next
        If badAccount Then check.Refusals.Add(JournalAccountLine)
        If badSide Then check.Refusals.Add(JournalSideLine)
        ' The balance check runs only when nothing else was refused, so an unbalanced voucher gets
        ' its difference reported only once its lines are otherwise valid.
        If check.Refusals.Count > 0 Then Return
        ' A positive difference is reported as missing credit and a negative one as missing debit,
        ' always shown as a positive amount.
        Dim diff = JournalDifference(doc)
        If diff > 0D Then
            check.Refusals.Add(String.Format(CultureInfo.InvariantCulture, JournalCreditMissingFormat, FormatMoney(diff)))
        ElseIf diff < 0D Then
            check.Refusals.Add(String.Format(CultureInfo.InvariantCulture, JournalDebitMissingFormat, FormatMoney(-diff)))
        End If
    End Sub

    ' ---------- Currency deals — buy and sell foreign money at a cash box ----------

    ''' <summary>A currency book's side accounts of one kind.</summary>
    Public Function CurrencySideAccounts(book As SilaSnapBook, side As Integer) As List(Of SilaSnapSideAccount)
        Dim result As New List(Of SilaSnapSideAccount)
        If book Is Nothing OrElse _snapshot Is Nothing Then Return result
        For Each sa As SilaSnapSideAccount In _snapshot.CurrencyAccounts
            If sa.SheetId = book.SheetId AndAlso sa.Side = side Then result.Add(sa)
        Next
        Return result
    End Function

    ''' <summary>The cashier may type the rate, or is held to the stored rate.</summary>
    Public ReadOnly Property CanTypeRate As Boolean
        Get
            Return _snapshot IsNot Nothing AndAlso _snapshot.Can("receipts.currency.rates.access")
        End Get
    End Property

    ''' <summary>The stored rate of a currency, rounded to four places; zero when
    ''' the currency is unknown.</summary>
    Public Function StoredRate(currencyId As Integer) As Decimal
        Dim cur = If(_snapshot Is Nothing, Nothing, _snapshot.FindCurrency(currencyId))
        If cur Is Nothing Then Return 0D
        ' Rounding is away from zero, so a stored 1.23455 becomes 1.2346.
        Return Decimal.Round(cur.Rate, 4, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>Picking the foreign account also fixes the deal's currency and
    ''' the rate that goes with it.</summary>
    Public Sub SetCurrencyAccount(doc As SilaDeskDocument, accountId As Long)
        doc.CurrencyAccountId = accountId
        Dim sa = _snapshot.CurrencyAccounts.FirstOrDefault(Function(a) a.AccountId = accountId)
        ' An account that is not a currency side account clears both the currency and the rate to
        ' zero.
        doc.CurrencyId = If(sa Is Nothing, 0, sa.CurrencyId)
        doc.Rate = If(sa Is Nothing, 0D, StoredRate(sa.CurrencyId))
    End Sub

    ''' <summary>The cash boxes a deal may take from or pay to — the cashier's
    ''' own, and (with permission) the allowed ones.</summary>
    Public Function CurrencyCashBoxes(book As SilaSnapBook) As List(Of KeyValuePair(Of Long, String))
        Dim result As New List(Of KeyValuePair(Of Long, String))
        If book Is Nothing OrElse _snapshot Is Nothing Then Return result
        ' The own cash box and card box may be the same account or may reappear among the allowed
        ' ones. The set keeps the first name, and ids of zero or less are skipped.
        Dim seen As New HashSet(Of Long)
        Dim add = Sub(id As Long, name As String)
                      If id > 0 AndAlso seen.Add(id) Then result.Add(New KeyValuePair(Of Long, String)(id, name))
                  End Sub
        add(_snapshot.User.CashBoxId, AccountName(_snapshot.User.CashBoxId))
        add(_snapshot.User.CardBoxId, AccountName(_snapshot.User.CardBoxId))
        If _snapshot.Can("receipts.changecashbox.access") Then
            ' The book kind decides which parent counts: a currency sale takes its cash on the
            ' debit side, a purchase pays it from the credit side. With a parent, the side-2 accounts are
            ' offered; without one, accounts of kind 4 or 8 that have no currency or the base
            ' currency are offered.
            Dim parent = If(book.Kind = EngineKind(SilaDeskMode.CurrencySale), book.EsalParentMa, book.EsalParentDa)
            If parent > 0 Then
                For Each a In CurrencySideAccounts(book, 2)
                    add(a.AccountId, a.Name)
                Next
            Else
                For Each acc In _snapshot.Accounts
                    If (acc.KindMask And (4 Or 8)) <> 0 AndAlso _
                            (acc.CurrencyId = 0 OrElse acc.CurrencyId = _snapshot.Settings.BaseCurrencyId) Then
                        add(acc.Id, acc.Name)
                    End If
                Next
            End If
        End If
        Return result
    End Function

    ''' <summary>The converted value of a deal or a converter.</summary>
    Public Shared Function CurrencyLocal(doc As SilaDeskDocument) As Decimal
        ' The result is rounded to three places away from zero. For example, 1.5 × 1.2345 =
        ' 1.85175 gives 1.852.
        Return Decimal.Round(doc.Amount * doc.Rate, 3, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>The checks of a currency deal.</summary>
    Private Sub CheckCurrency(doc As SilaDeskDocument, book As SilaSnapBook, check As SilaDeskCheck)
        Dim sale = (doc.Mode = SilaDeskMode.CurrencySale)
        ' Only side-1 accounts of the book count as the foreign account. An id that is set but not
        ' among them is refused as a missing right.
        Dim sa = CurrencySideAccounts(book, 1).FirstOrDefault(Function(a) a.AccountId = doc.CurrencyAccountId)
        If doc.CurrencyAccountId <= 0 Then
            check.Refusals.Add(If(sale, CurrencySaleAccountLine, CurrencyAccountLine))
        ElseIf sa Is Nothing Then
            check.Refusals.Add(NoRightLine)
        ElseIf book.EsalCurrencyId > 0 AndAlso book.EsalCurrencyId <> _snapshot.Settings.BaseCurrencyId _
                AndAlso book.EsalCurrencyId <> sa.CurrencyId Then
            check.Refusals.Add(CurrencyBookLine)
        End If
        If doc.Amount <= 0D Then check.Refusals.Add(If(sale, QuantitySaleLine, QuantityAmountLine))
        If sa IsNot Nothing Then
            If CanTypeRate Then
                ' A typed rate must be above zero, at most 99,999,999 and carry at most four
                ' decimals, so 3.67251 is refused.
                If doc.Rate <= 0D OrElse doc.Rate > 99999999D OrElse doc.Rate <> Decimal.Round(doc.Rate, 4) Then
                    check.Refusals.Add(RateTypeLine)
                End If
            ElseIf StoredRate(sa.CurrencyId) <= 0D Then
                check.Refusals.Add(RateMissingLine)
            End If
        End If
        ' The cash box must be one this method would offer, and it may not be the foreign account
        ' itself.
        If doc.CashBoxId <= 0 OrElse CurrencyCashBoxes(book).All(Function(k) k.Key <> doc.CashBoxId) Then
            check.Refusals.Add(NoCashBoxLine)
        ElseIf doc.CashBoxId = doc.CurrencyAccountId Then
            check.Refusals.Add(CashBoxSameLine)
        End If
        If _snapshot.Settings.EnterTreeCost AndAlso Not _snapshot.Can("accounting.changecostcenter.access") Then
            ' Each side falls back to the user's cost center on its own, and both sides must end
            ' up with one.
            Dim code = If(book.EsalCostMa > 0, book.EsalCostMa, _snapshot.User.TreeCostId)
            Dim codeMa = If(book.EsalCostDa > 0, book.EsalCostDa, _snapshot.User.TreeCostId)
            If code <= 0 OrElse codeMa <= 0 Then check.Refusals.Add(CostCenterLine)
        End If
        RemoveDuplicates(check.Refusals)
    End Sub

    ' ---------- Vouchers — simple posting between accounts ----------

    ''' <summary>One ledger account by id, or Nothing.</summary>
    Private Function LedgerAccount(accountId As Long) As SilaSnapLedgerAccount
        For Each acc As SilaSnapLedgerAccount In _snapshot.Ledger
            If acc.Id = accountId Then Return acc
        Next
        Return Nothing
    End Function

    ''' <summary>Looks up a voucher account — any ledger account the book may
    ''' use, except the fixed header account itself, which is chosen once at the
    ''' top and never appears on a line.</summary>
    Public Function FindVoucherAccounts(text As String, doc As SilaDeskDocument, limit As Integer) As List(Of SilaDeskParty)
        Dim found As New List(Of SilaDeskParty)
        ' No limit is set here, so accounts filtered out below cannot use up the caller's limit.
        For Each p In FindJournalAccounts(text, Integer.MaxValue)
            If Not VoucherLineAllowed(doc, p.Id) OrElse p.Id = doc.HeaderAccountId Then Continue For
            found.Add(p)
            If found.Count >= limit Then Exit For
        Next
        Return found
    End Function

    ''' <summary>A voucher line may go only to an account from the book's allowed
    ''' group, unless the book has no such group or the cashier may see the whole
    ''' tree.</summary>
    Private Function VoucherLineAllowed(doc As SilaDeskDocument, accountId As Long) As Boolean
        Dim book = FindBook(doc.SheetId)
        ' Any account is allowed when there is no book, no group parent, or the right to see the
        ' whole tree. A book with a parent but no stored group allows nothing.
        If book Is Nothing OrElse book.EsalParentDa <= 0 OrElse _snapshot.Can("accounting.showalltree.access") Then Return True
        Dim group As HashSet(Of Long) = Nothing
        Return _snapshot.BookGroups.TryGetValue(book.SheetId, group) AndAlso group.Contains(accountId)
    End Function

    ''' <summary>The header account's two-sided total of a voucher's lines: Item1
    ''' is the sum of the lines' credit, Item2 the sum of their debit.</summary>
    Public Shared Function VoucherHeaderSides(doc As SilaDeskDocument) As Tuple(Of Decimal, Decimal)
        Dim ma As Decimal = 0D, da As Decimal = 0D
        For Each l As SilaDeskJournalLine In doc.JournalLines
            ma += Decimal.Round(l.Debit, 3)
            da += Decimal.Round(l.Credit, 3)
        Next
        ' The sums go out swapped: Item1 is the lines' credit total and Item2 their debit total,
        ' because the header account takes the side opposite its lines. For example, lines with
        ' debit 100 and credit 0 give (0, 100), so the header is credited 100.
        Return Tuple.Create(da, ma)
    End Function

    ''' <summary>The checks for a voucher — the shared journal ones plus the
    ''' header account and the nature rule: the header account too is held to its
    ''' side, by its two-sided total.</summary>
    Private Sub CheckVoucher(doc As SilaDeskDocument, book As SilaSnapBook, check As SilaDeskCheck)
        If doc.HeaderAccountId <= 0 Then
            check.Refusals.Add(HeaderAccountLine)
        ElseIf book.EsalParentMa > 0 AndAlso doc.HeaderAccountId <> book.EsalParentMa Then
            check.Refusals.Add(HeaderFixedLine)
        ElseIf Not LedgerHas(doc.HeaderAccountId) Then
            check.Refusals.Add(NoRightLine)
        End If
        If doc.JournalLines.Count = 0 Then check.Refusals.Add(VoucherLinesLine)
        If book.JournalCurrencyId > 0 AndAlso doc.CurrencyId <> book.JournalCurrencyId Then check.Refusals.Add(CurrencyLine)
        ' A voucher in a currency other than the base currency needs a stored rate.
        If doc.CurrencyId <> _snapshot.Settings.BaseCurrencyId AndAlso StoredRate(doc.CurrencyId) <= 0D Then check.Refusals.Add(VoucherRateLine)
        If _snapshot.Settings.EnterTreeCost AndAlso Not _snapshot.Can("accounting.changecostcenter.access") _
                AndAlso book.JournalTreeCostId <= 0 AndAlso _snapshot.User.TreeCostId <= 0 Then
            check.Refusals.Add(CostCenterLine)
        End If
        Dim skip = _snapshot.Can("accounting.skipaccountnature.access")
        For Each l As SilaDeskJournalLine In doc.JournalLines
            If l.AccountId <= 0 OrElse Not LedgerHas(l.AccountId) Then
                check.Refusals.Add(JournalAccountLine)
            Else
                If l.AccountId = doc.HeaderAccountId Then check.Refusals.Add(VoucherHeaderLineLine)
                If (l.Debit > 0D) = (l.Credit > 0D) Then check.Refusals.Add(JournalSideLine)
                If Not VoucherLineAllowed(doc, l.AccountId) Then check.Refusals.Add(VoucherGroupLine)
                Dim acc = LedgerAccount(l.AccountId)
                ' A debit needs an IsMa account and a credit an IsDa account, unless the user may
                ' skip account nature.
                If Not skip AndAlso acc IsNot Nothing AndAlso
                        ((l.Debit > 0D AndAlso Not acc.IsMa) OrElse (l.Credit > 0D AndAlso Not acc.IsDa)) Then
                    check.Refusals.Add(String.Format(CultureInfo.InvariantCulture, VoucherNatureFormat, acc.Name))
                End If
            End If
        Next
        Dim headerAcc = If(doc.HeaderAccountId > 0, LedgerAccount(doc.HeaderAccountId), Nothing)
        If Not skip AndAlso headerAcc IsNot Nothing Then
            Dim sides = VoucherHeaderSides(doc)
            ' The header account is held to its nature through the swapped totals. Lines' credit
            ' becomes a header debit and needs IsMa; lines' debit becomes a header credit and
            ' needs IsDa.
            If (sides.Item1 > 0D AndAlso Not headerAcc.IsMa) OrElse (sides.Item2 > 0D AndAlso Not headerAcc.IsDa) Then
                check.Refusals.Add(String.Format(CultureInfo.InvariantCulture, VoucherNatureFormat, headerAcc.Name))
            End If
        End If
        ' The line loop adds one refusal per bad line, and this collapses the repeats to one
        ' message each.
        RemoveDuplicates(check.Refusals)
    End Sub

    ''' <summary>Appends one voucher line — the shared journal line, except the
    ''' fixed header account may not take part as a line of its own.</summary>
    Public Function AddVoucherLine(doc As SilaDeskDocument, accountId As Long, debit As Decimal, credit As Decimal, note As String) As String
        ' The group check applies only to known ledger accounts, so unknown ones still get the
        ' account refusal from AddJournalLine.
        If accountId > 0 AndAlso accountId = doc.HeaderAccountId Then Return VoucherHeaderLineLine
        If accountId > 0 AndAlso LedgerHas(accountId) AndAlso Not VoucherLineAllowed(doc, accountId) Then Return VoucherGroupLine
        Return AddJournalLine(doc, accountId, debit, credit, note)
    End Function

    ' ---------- The checks, per mode ----------

    ''' <summary>The checks every manual stock-count voucher passes — service
    ''' goods hold no stock to count, and counted quantities are never
    ''' negative.</summary>
    Private Sub CheckJard(doc As SilaDeskDocument, book As SilaSnapBook, check As SilaDeskCheck)
        ' The store must be one of the book's stores, and it must be the book's own store when the
        ' book fixes one.
        If doc.StoreId <= 0 OrElse StoresFor(book).All(Function(s) s.Id <> doc.StoreId) _
               OrElse (book.StoreId > 0 AndAlso doc.StoreId <> book.StoreId) Then check.Refusals.Add(StoreLine)
        Dim counted = 0
        If _snapshot.Settings.EnterTreeCost AndAlso book.TreeCostId <= 0 AndAlso _snapshot.User.TreeCostId <= 0 Then check.Refusals.Add(CostCenterLine)
        For Each l In doc.Lines
            ' Lines still marked NotCounted are neither checked nor counted, so placeholders from
            ' ShowCountScope never block a count.
            If Not l.NotCounted Then
                counted += 1
                If l.Item.IsService Then check.Refusals.Add(CountServiceLine)
                If l.Quantity < 0D Then check.Refusals.Add(CountQuantityLine)
                ' An expiry date is demanded only for a positive quantity. A zero count without a
                ' date passes.
                If l.Item.HasExpiry AndAlso Not l.Expiry.HasValue AndAlso l.Quantity > 0D Then _
                    check.Refusals.Add(String.Format(CultureInfo.InvariantCulture, CountExpiryNeededFormat, l.Item.Name))
            End If
        Next
        ' The message tells an empty voucher apart from one holding only uncounted placeholders.
        If counted = 0 Then check.Refusals.Add(If(doc.Lines.Count = 0, NoLinesLine, CountNothingLine))
        RemoveDuplicates(check.Refusals)
    End Sub

    Private Sub CheckCount(doc As SilaDeskDocument, book As SilaSnapBook, check As SilaDeskCheck)
        If doc.StoreId <= 0 OrElse StoresFor(book).All(Function(s) s.Id <> doc.StoreId) _
               OrElse (book.StoreId > 0 AndAlso doc.StoreId <> book.StoreId) Then check.Refusals.Add(StoreLine)
        Dim counted = 0
        If _snapshot.Settings.EnterTreeCost AndAlso book.TreeCostId <= 0 AndAlso _snapshot.User.TreeCostId <= 0 Then check.Refusals.Add(CostCenterLine)
        For Each l In doc.Lines
            If Not l.NotCounted Then
                counted += 1
                If l.Item.IsService Then check.Refusals.Add(CountServiceLine)
                If l.Quantity < 0D Then check.Refusals.Add(CountQuantityLine)
                If l.Item.HasExpiry AndAlso Not l.Expiry.HasValue AndAlso l.Quantity > 0D Then _
                    check.Refusals.Add(String.Format(CultureInfo.InvariantCulture, CountExpiryNeededFormat, l.Item.Name))
            End If
        Next
        If counted = 0 Then check.Refusals.Add(If(doc.Lines.Count = 0, NoLinesLine, CountNothingLine))
        ' Editing an existing count is limited to CountPartLines counted lines.
        If doc.EditOfSeq > 0 AndAlso counted > CountPartLines Then check.Refusals.Add(CountBigEditLine)
        RemoveDuplicates(check.Refusals)
        ' The incomplete-count warning is only given to counts that would otherwise pass.
        If check.Refusals.Count = 0 AndAlso doc.ApproveOnArrival Then
            Dim remaining = CountRemaining(doc)
            If remaining > 0 Then check.Warnings.Add(String.Format(CultureInfo.InvariantCulture, CountIncompleteFormat, remaining))
        End If
    End Sub

    ' ---------- Stock counts — filling a count by category ----------

    ''' <summary>The cashier may approve a stock count.</summary>
    Public ReadOnly Property CanApproveCount As Boolean
        Get
            Return CanApprove(SilaDeskMode.StockCount)
        End Get
    End Property

    ''' <summary>The key of one counted item and expiry date.</summary>
    Private Shared Function CountKey(itemId As Integer, expiry As DateTime?) As String
        ' Item 12 without an expiry gives "12|". The date keeps only the day, so two expiries on
        ' the same day share one key.
        Return itemId.ToString(CultureInfo.InvariantCulture) & "|" & If(expiry.HasValue, expiry.Value.ToString("yyyyMMdd", CultureInfo.InvariantCulture), String.Empty)
    End Function

    ''' <summary>An item's default unit, or else its first unit with a factor.</summary>
    Private Shared Function DefaultUnitOf(item As SilaSnapItem) As SilaSnapUnit
        For Each u As SilaSnapUnit In item.Units
            ' A default unit without a positive factor is passed over. When no unit has a positive
            ' factor, Nothing is returned and ShowCountScope skips the item.
            If u.IsDefault AndAlso u.Factor > 0D Then Return u
        Next
        For Each u As SilaSnapUnit In item.Units
            If u.Factor > 0D Then Return u
        Next
        Return Nothing
    End Function

    ''' <summary>The stocked goods of the count's store that the book may use,
    ''' by name.</summary>
    Private Function CountStoreItems(doc As SilaDeskDocument) As List(Of SilaSnapItem)
        Dim result As New List(Of SilaSnapItem)
        Dim book = FindBook(doc.SheetId)
        If book Is Nothing OrElse doc.StoreId <= 0 Then Return result
        For Each key As Long In _snapshot.Stock.Keys
            ' Each stock key holds the store id in its low 32 bits and the item id in its high 32
            ' bits. For example, item 7 in store 3 is 7 × 4294967296 + 3 = 30064771075.
            If CInt(key And 4294967295L) = doc.StoreId Then
                Dim item = _snapshot.FindItem(CInt(key >> 32))
                If item IsNot Nothing AndAlso Not item.IsService AndAlso _snapshot.ItemAllowedInBook(book, item.Id) Then result.Add(item)
            End If
        Next
        ' Names that compare equal are ordered by id, so the list order stays fixed.
        result.Sort(Function(x As SilaSnapItem, y As SilaSnapItem)
                        Dim order = String.Compare(x.Name, y.Name, StringComparison.CurrentCulture)
                        If order = 0 Then Return x.Id.CompareTo(y.Id)
                        Return order
                    End Function)
        Return result
    End Function

    ''' <summary>The categories of the goods a count may cover.</summary>
    Public Function CountCategories(doc As SilaDeskDocument) As List(Of String)
        Dim seen As New HashSet(Of String)(StringComparer.Ordinal)
        Dim result As New List(Of String)
        If doc Is Nothing OrElse _snapshot Is Nothing Then Return result
        For Each item In CountStoreItems(doc)
            Dim path = (If(item.CategoryPath, String.Empty)).Trim()
            ' Blank category paths are left out. Paths are deduplicated by ordinal comparison and
            ' then sorted by the current culture.
            If path.Length > 0 AndAlso seen.Add(path) Then result.Add(path)
        Next
        result.Sort(StringComparer.CurrentCulture)
        Return result
    End Function

    ''' <summary>An item lies in the scope when the scope is "*", its category,
    ''' or a parent of its category.</summary>
    Private Shared Function InCountScope(item As SilaSnapItem, scope As String) As Boolean
        If scope = "*" Then Return True
        Dim path = (If(item.CategoryPath, String.Empty)).Trim()
        ' The separator is " \ ", so scope "A" covers "A" and "A \ B" but not "AB".
        Return path = scope OrElse path.StartsWith(scope & " \ ", StringComparison.Ordinal)
    End Function

    ''' <summary>Replaces the uncounted lines with one empty line per item and
    ''' expiry date of the scope; returns the number of lines added.</summary>
    Public Function ShowCountScope(doc As SilaDeskDocument, scope As String) As Integer
        If doc Is Nothing OrElse doc.Mode <> SilaDeskMode.StockCount OrElse _snapshot Is Nothing Then Return 0
        doc.CountScope = If(scope, String.Empty)
        ' Untouched placeholders go before anything else, so an empty scope simply clears them
        ' while counted lines stay.
        doc.Lines.RemoveAll(Function(l) l.NotCounted)
        If doc.CountScope.Length = 0 Then Return 0
        ' Keys of the remaining lines stop an item and date that was already counted from getting
        ' a second line.
        Dim keys As New HashSet(Of String)(StringComparer.Ordinal)
        For Each line In doc.Lines
            keys.Add(CountKey(line.Item.Id, line.Expiry))
        Next
        Dim added = 0
        For Each item In CountStoreItems(doc)
            If InCountScope(item, doc.CountScope) Then
                Dim unit = DefaultUnitOf(item)
                If unit IsNot Nothing Then
                    ' An item with expiry but no dates stored for this store gets a single undated
                    ' line.
                    Dim dates = If(item.HasExpiry, _snapshot.ExpiryDates(item.Id, doc.StoreId), Nothing)
                    If dates IsNot Nothing AndAlso dates.Count > 0 Then
                        For Each entry In dates
                            If keys.Add(CountKey(item.Id, entry.Key)) Then
                                doc.Lines.Add(NewCountLine(doc, item, unit, entry.Key, True))
                                added += 1
                            End If
                        Next
                        ' An undated line is added beside the dated ones only when the undated
                        ' stock differs from zero by more than 0.0001.
                        If Math.Abs(CountUndatedBucket(item.Id, doc.StoreId)) > 0.0001D Then
                            If keys.Add(CountKey(item.Id, Nothing)) Then
                                doc.Lines.Add(NewCountLine(doc, item, unit, Nothing, True))
                                added += 1
                            End If
                        End If
                    Else
                        If keys.Add(CountKey(item.Id, Nothing)) Then
                            doc.Lines.Add(NewCountLine(doc, item, unit, Nothing, True))
                            added += 1
                        End If
                    End If
                End If
            End If
        Next
        Return added
    End Function

    ''' <summary>A new, empty count line without a price.</summary>
    Private Shared Function NewCountLine(doc As SilaDeskDocument, item As SilaSnapItem, unit As SilaSnapUnit, expiry As DateTime?, notCounted As Boolean) As SilaDeskLine
        Dim line As New SilaDeskLine With {
            .LineId = "l" & (doc.Lines.Count + 1).ToString(CultureInfo.InvariantCulture) & Guid.NewGuid().ToString("N").Substring(0, 6),
            .Item = item, .Unit = unit}
        line.Quantity = 0D
        line.Expiry = expiry
        line.NotCounted = notCounted
        ' Count lines carry no price and start at zero quantity until the cashier counts them.
        line.NoPrice = True
        line.Barcode = item.DefaultBarcode
        Return line
    End Function

End Class
