' Maps each desk mode to its kind text, caption and behaviour flags, and uses the permission
' snapshot to decide which books, stores, payment choices, cash boxes and parties the desk offers
' for a document. The shared mode predicates feed the instance methods. Books filters snapshot
' books by EngineKind once HasKindRight passes. PaymentChoices and CashBoxes start from the book
' found for a document's SheetId, and FindParties merges pending parties, snapshot accounts and
' ledger accounts under PartyAllowed and LedgerPartyAllowed. Most instance members read _snapshot
' and several expect it to be set, while AccountName and PendingParties fill _ledgerNames and
' _pendingParties lazily on first use.
Partial Public NotInheritable Class SilaOfflineDeskController
    Implements IDisposable

#Region "Mode map"

    ''' <summary>
    ''' Customer and supplier cards share one kind text. Any mode without a case, including
    ''' CategoryCard, falls to the Else branch, so an enum member added without a case here is
    ''' reported as category.create.
    ''' </summary>
    Public Shared Function KindText(ByVal mode As SilaDeskMode) As String
        Select Case mode
            Case SilaDeskMode.Sale : Return "sale.invoice"
            Case SilaDeskMode.SaleReturn : Return "sale.return"
            Case SilaDeskMode.Collection : Return "receipt.collection"
            Case SilaDeskMode.Payment : Return "receipt.payment"
            Case SilaDeskMode.PurchaseInvoice : Return "purchase.invoice"
            Case SilaDeskMode.PurchaseReturn : Return "purchase.return"
            Case SilaDeskMode.PurchaseQuotation : Return "purchase.quotation"
            Case SilaDeskMode.PurchaseOrder : Return "purchase.order"
            Case SilaDeskMode.SaleQuotation : Return "sale.quotation"
            Case SilaDeskMode.SupplyOrder : Return "sale.supplyorder"
            Case SilaDeskMode.StockTransfer : Return "stock.transfer"
            Case SilaDeskMode.StockIssue : Return "stock.issue"
            Case SilaDeskMode.StockReceipt : Return "stock.receipt"
            Case SilaDeskMode.StockOpening : Return "stock.opening"
            Case SilaDeskMode.Journal : Return "journal.entry"
            Case SilaDeskMode.CustomerCard, SilaDeskMode.SupplierCard : Return "account.create"
            Case SilaDeskMode.ItemCard : Return "item.create"
            Case SilaDeskMode.CurrencyPurchase : Return "currency.purchase"
            Case SilaDeskMode.CurrencySale : Return "currency.sale"
            Case SilaDeskMode.Voucher : Return "financialtxn.entry"
            Case SilaDeskMode.StockCount : Return "stock.count.submit"
            Case SilaDeskMode.ItemStocktake : Return "stock.jard"
            Case SilaDeskMode.CashSettlement : Return "settlement.cash"
            Case SilaDeskMode.CardSettlement : Return "settlement.card"
            Case SilaDeskMode.ShiftOpen : Return "shift.open"
            Case SilaDeskMode.ShiftClose : Return "shift.close"
            Case SilaDeskMode.Transfer : Return "receipt.transfer"
            Case Else : Return "category.create"
        End Select
    End Function

    ''' <summary>
    ''' Follows the same case list as KindText, except that customer and supplier cards get separate
    ''' captions; unlisted modes fall to the Else caption, as in KindText.
    ''' </summary>
    Public Shared Function ModeCaption(ByVal mode As SilaDeskMode) As String
        Select Case mode
            Case SilaDeskMode.Sale : Return "فاتورة مبيعات"
            Case SilaDeskMode.SaleReturn : Return "مرتجع مبيعات"
            Case SilaDeskMode.Collection : Return "إيصال قبض"
            Case SilaDeskMode.Payment : Return "إيصال دفع"
            Case SilaDeskMode.PurchaseInvoice : Return "فاتورة مشتريات"
            Case SilaDeskMode.PurchaseReturn : Return "فاتورة مردودات مشتريات"
            Case SilaDeskMode.PurchaseQuotation : Return "طلب شراء"
            Case SilaDeskMode.PurchaseOrder : Return "أمر شراء"
            Case SilaDeskMode.SaleQuotation : Return "عرض سعر"
            Case SilaDeskMode.SupplyOrder : Return "أمر بيع"
            Case SilaDeskMode.StockTransfer : Return "مذكرة مخزون"
            Case SilaDeskMode.StockIssue : Return "إذن صرف"
            Case SilaDeskMode.StockReceipt : Return "إذن استلام"
            Case SilaDeskMode.StockOpening : Return "مخزون أول المدة"
            Case SilaDeskMode.Journal : Return "القيود المالية"
            Case SilaDeskMode.CustomerCard : Return "بطاقة عميل"
            Case SilaDeskMode.SupplierCard : Return "بطاقة مورد"
            Case SilaDeskMode.ItemCard : Return "بطاقة صنف"
            Case SilaDeskMode.CurrencyPurchase : Return "إذن شراء عملة"
            Case SilaDeskMode.CurrencySale : Return "إذن بيع عملة"
            Case SilaDeskMode.Voucher : Return "سند مالي"
            Case SilaDeskMode.StockCount : Return "مذكرة جرد"
            Case SilaDeskMode.ItemStocktake : Return "تسوية جردية"
            Case SilaDeskMode.CashSettlement : Return "تسوية خزينة"
            Case SilaDeskMode.CardSettlement : Return "تسوية بطاقة"
            Case SilaDeskMode.ShiftOpen : Return "فتح وردية"
            Case SilaDeskMode.ShiftClose : Return "إقفال وردية"
            Case SilaDeskMode.Transfer : Return "إيصال تسوية"
            Case Else : Return "فئة أصناف"
        End Select
    End Function

    ''' <summary>
    ''' True for every invoice-body and stock-body mode plus the two count modes; the explicit Sale
    ''' and SaleReturn tests are already covered by IsInvoiceBody.
    ''' </summary>
    Public Shared Function IsLineMode(ByVal mode As SilaDeskMode) As Boolean
        Return mode = SilaDeskMode.Sale OrElse mode = SilaDeskMode.SaleReturn OrElse
               IsInvoiceBody(mode) OrElse IsStockBody(mode) OrElse
               mode = SilaDeskMode.StockCount OrElse mode = SilaDeskMode.ItemStocktake
    End Function

    ''' <summary>
    ''' The eight sale and purchase document modes, including quotations and orders; TakesDiscount
    ''' returns exactly this set.
    ''' </summary>
    Public Shared Function IsInvoiceBody(ByVal mode As SilaDeskMode) As Boolean
        Return mode = SilaDeskMode.Sale OrElse mode = SilaDeskMode.SaleReturn OrElse
               mode = SilaDeskMode.PurchaseInvoice OrElse mode = SilaDeskMode.PurchaseReturn OrElse
               mode = SilaDeskMode.PurchaseQuotation OrElse mode = SilaDeskMode.PurchaseOrder OrElse
               mode = SilaDeskMode.SaleQuotation OrElse mode = SilaDeskMode.SupplyOrder
    End Function

    Public Shared Function IsStockBody(ByVal mode As SilaDeskMode) As Boolean
        Return mode = SilaDeskMode.StockTransfer OrElse mode = SilaDeskMode.StockIssue OrElse
               mode = SilaDeskMode.StockReceipt OrElse mode = SilaDeskMode.StockOpening
    End Function

    Public Shared Function IsReceiptMode(ByVal mode As SilaDeskMode) As Boolean
        Return mode = SilaDeskMode.Collection OrElse mode = SilaDeskMode.Payment
    End Function

    ''' <summary>
    ''' Adds Transfer to the receipt modes, but Books tests IsReceiptMode, so a Transfer book is
    ''' filtered by the non-receipt flags there.
    ''' </summary>
    Public Shared Function IsReceiptLike(ByVal mode As SilaDeskMode) As Boolean
        Return IsReceiptMode(mode) OrElse mode = SilaDeskMode.Transfer
    End Function

    Public Shared Function IsSettlementMode(ByVal mode As SilaDeskMode) As Boolean
        Return mode = SilaDeskMode.CashSettlement OrElse mode = SilaDeskMode.CardSettlement
    End Function

    ''' <summary>
    ''' Books returns an empty list for these four modes before checking any right.
    ''' </summary>
    Public Shared Function IsCardMode(ByVal mode As SilaDeskMode) As Boolean
        Return mode = SilaDeskMode.CustomerCard OrElse mode = SilaDeskMode.SupplierCard OrElse
               mode = SilaDeskMode.ItemCard OrElse mode = SilaDeskMode.CategoryCard
    End Function

    Public Shared Function IsPurchaseSide(ByVal mode As SilaDeskMode) As Boolean
        Return mode = SilaDeskMode.PurchaseInvoice OrElse mode = SilaDeskMode.PurchaseReturn OrElse
               mode = SilaDeskMode.PurchaseQuotation OrElse mode = SilaDeskMode.PurchaseOrder
    End Function

    ''' <summary>
    ''' Only sale, sale return and collection documents report that they print.
    ''' </summary>
    Public Shared Function Prints(ByVal mode As SilaDeskMode) As Boolean
        Return mode = SilaDeskMode.Sale OrElse mode = SilaDeskMode.SaleReturn OrElse
               mode = SilaDeskMode.Collection
    End Function

    ''' <summary>
    ''' Returns one of four rule strings that other methods compare by exact text. None blocks
    ''' FindParties, LedgerPartyAllowed and the show-all shortcut in PartyAllowed. Every mode not
    ''' listed, including cards, receipts and journals, gets optional.
    ''' </summary>
    Public Shared Function AccountRule(ByVal mode As SilaDeskMode) As String
        Select Case mode
            Case SilaDeskMode.StockTransfer, SilaDeskMode.StockOpening, _
                 SilaDeskMode.StockCount, SilaDeskMode.ItemStocktake
                Return "none"
            Case SilaDeskMode.PurchaseInvoice, SilaDeskMode.PurchaseReturn
                Return "required"
            Case SilaDeskMode.Sale, SilaDeskMode.SaleReturn
                Return "walkin"
            Case Else
                Return "optional"
        End Select
    End Function

    Public Shared Function TakesDiscount(ByVal mode As SilaDeskMode) As Boolean
        Return IsInvoiceBody(mode)
    End Function

    ''' <summary>
    ''' Builds the permission key that CanApprove checks. Invoice and stock modes derive it from the
    ''' engine kind through DocumentPermissionKey, currency modes use fixed receipt kinds 19 and 20,
    ''' and the rest use literal keys. Settlements share the journal key, and the empty result means
    ''' no key, which CanApprove treats as a refusal.
    ''' </summary>
    Private Function SnapshotApproveKey(ByVal mode As SilaDeskMode) As String
        Select Case mode
            Case SilaDeskMode.Sale, SilaDeskMode.SaleReturn, _
                 SilaDeskMode.PurchaseInvoice, SilaDeskMode.PurchaseReturn, _
                 SilaDeskMode.PurchaseQuotation, SilaDeskMode.PurchaseOrder, _
                 SilaDeskMode.SaleQuotation, SilaDeskMode.SupplyOrder, _
                 SilaDeskMode.StockTransfer, SilaDeskMode.StockIssue, _
                 SilaDeskMode.StockReceipt, SilaDeskMode.StockOpening
                Return _
                    SilaPermissionCatalog.DocumentPermissionKey(EngineKind(mode), "approve")
            Case SilaDeskMode.Journal, SilaDeskMode.CashSettlement, _
                 SilaDeskMode.CardSettlement
                Return "accounting.journal.approve"
            Case SilaDeskMode.CurrencyPurchase
                Return _
                    SilaPermissionCatalog.ReceiptPermissionKey(19L, "approve")
            Case SilaDeskMode.CurrencySale
                Return _
                    SilaPermissionCatalog.ReceiptPermissionKey(20L, "approve")
            Case SilaDeskMode.Voucher
                Return "accounting.financialtxn.approve"
            Case SilaDeskMode.StockCount
                Return "inventory.countmemo.approve"
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Lists the same nineteen modes for which SnapshotApproveKey returns a key, so both lists must
    ''' change together when a mode becomes approvable.
    ''' </summary>
    Public Shared Function TakesApprove(ByVal mode As SilaDeskMode) As Boolean
        Select Case mode
            Case SilaDeskMode.Sale, SilaDeskMode.SaleReturn, _
                 SilaDeskMode.PurchaseInvoice, SilaDeskMode.PurchaseReturn, _
                 SilaDeskMode.PurchaseQuotation, SilaDeskMode.PurchaseOrder, _
                 SilaDeskMode.SaleQuotation, SilaDeskMode.SupplyOrder, _
                 SilaDeskMode.StockTransfer, SilaDeskMode.StockIssue, _
                 SilaDeskMode.StockReceipt, SilaDeskMode.StockOpening, _
                 SilaDeskMode.Journal, SilaDeskMode.CurrencyPurchase, _
                 SilaDeskMode.Voucher, SilaDeskMode.StockCount, _
                 SilaDeskMode.CashSettlement, SilaDeskMode.CardSettlement, _
                 SilaDeskMode.CurrencySale
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Function CanApprove(ByVal mode As SilaDeskMode) As Boolean
        ' With no snapshot loaded, nothing can be approved, whatever the user number.
        If _snapshot Is Nothing OrElse Not TakesApprove(mode) Then Return False
        ' A stock count needs the count-memo create right before its approve key is even looked
        ' at.
        If mode = SilaDeskMode.StockCount AndAlso _
           Not _snapshot.Can("inventory.countmemo.create") Then Return False
        Dim key As String = SnapshotApproveKey(mode)
        If String.IsNullOrEmpty(key) Then Return False
        ' When a key exists, an administrator user number passes even without that key in the
        ' snapshot.
        Return _snapshot.Can(key) OrElse _
               (SilaOfflineActor.IsSilaAdministrator(_userNo))
    End Function

    ''' <summary>
    ''' Decides whether the user may work with a mode at all, and Books depends on it. Reads
    ''' _snapshot without a null check, so callers test it first, as Books does.
    ''' </summary>
    Private Function HasKindRight(ByVal mode As SilaDeskMode) As Boolean
        Select Case mode
            Case SilaDeskMode.Sale
                Return _snapshot.Can(SilaPermissionCatalog.DocumentPermissionKey(1L, "access"))
            Case SilaDeskMode.SaleReturn
                Return _snapshot.Can(SilaPermissionCatalog.DocumentPermissionKey(3L, "access"))
            Case SilaDeskMode.PurchaseInvoice
                Return _snapshot.Can(SilaPermissionCatalog.DocumentPermissionKey(2L, "access"))
            Case SilaDeskMode.Collection, SilaDeskMode.Payment, _
                 SilaDeskMode.Transfer
                ' Receipt-like modes need both create and approve on their engine kind, not just
                ' one of them.
                Dim _K As Integer = EngineKind(mode)
                Return _snapshot.Can(SilaPermissionCatalog.ReceiptPermissionKey(_K, "create")) AndAlso _
                       _snapshot.Can(SilaPermissionCatalog.ReceiptPermissionKey(_K, "approve"))
            Case SilaDeskMode.PurchaseReturn, SilaDeskMode.PurchaseQuotation, _
                 SilaDeskMode.PurchaseOrder, SilaDeskMode.SaleQuotation, _
                 SilaDeskMode.SupplyOrder, SilaDeskMode.StockTransfer, _
                 SilaDeskMode.StockIssue, SilaDeskMode.StockReceipt, _
                 SilaDeskMode.StockOpening
                ' These document modes need the create right on their engine kind, and supply and
                ' purchase orders also need their own access right.
                If Not _snapshot.Can(SilaPermissionCatalog.DocumentPermissionKey(EngineKind(mode), "create")) Then Return False
                If mode = SilaDeskMode.SupplyOrder Then Return _snapshot.Can("sales.supplyorder.access")
                If mode = SilaDeskMode.PurchaseOrder Then Return _snapshot.Can("purchases.purchaseorder.access")
                Return True
            Case SilaDeskMode.Journal
                Return _snapshot.Can("accounting.journal.access")
            Case SilaDeskMode.CurrencyPurchase
                Return _snapshot.Can(SilaPermissionCatalog.ReceiptPermissionKey(19L, "create"))
            Case SilaDeskMode.CurrencySale
                Return _snapshot.Can(SilaPermissionCatalog.ReceiptPermissionKey(20L, "create"))
            Case SilaDeskMode.Voucher
                Return _snapshot.Can("accounting.financialtxn.create") AndAlso _
                       _snapshot.Can("accounting.financialtxn.access")
            Case SilaDeskMode.StockCount
                Return _snapshot.Can("inventory.countmemo.create")
            Case SilaDeskMode.ItemStocktake
                Return _snapshot.Can("inventory.count.create")
            Case SilaDeskMode.CashSettlement
                ' Settlements also require the user to have a positive cash box id, or card box id
                ' for a card settlement.
                Return _snapshot.Can("receipts.cashsettlement.create") AndAlso _snapshot.User.CashBoxId > 0
            Case SilaDeskMode.CardSettlement
                Return _snapshot.Can("receipts.cardsettlement.create") AndAlso _snapshot.User.CardBoxId > 0
            Case SilaDeskMode.ShiftOpen
                Return ShiftUser() AndAlso _snapshot.Can("shifts.open.access")
            Case SilaDeskMode.ShiftClose
                Return ShiftUser() AndAlso _snapshot.Can("shifts.close.access")
            Case SilaDeskMode.CustomerCard
                Return _snapshot.Can("sales.customer.access") OrElse _snapshot.Can("accounting.accounts.access")
            Case SilaDeskMode.SupplierCard
                Return _snapshot.Can("purchases.supplier.access") OrElse _snapshot.Can("accounting.accounts.access")
            ' Item and category cards, and any mode not listed, fall back to the item access
            ' right.
            Case Else
                Return _snapshot.Can("inventory.item.access")
        End Select
    End Function

    ''' <summary>
    ''' Returns a new list, never Nothing. It stays empty with no snapshot, for card modes, or when
    ''' HasKindRight fails; otherwise it keeps snapshot books whose Kind equals the mode's engine
    ''' kind.
    ''' </summary>
    Public Function Books(ByVal mode As SilaDeskMode) As List(Of SilaSnapBook)
        Dim _list As New List(Of SilaSnapBook)()
        If _snapshot Is Nothing OrElse IsCardMode(mode) OrElse Not HasKindRight(mode) Then Return _list
        Dim _K As Integer = EngineKind(mode)
        For Each _B As SilaSnapBook In _snapshot.Books
            If _B.Kind <> _K Then Continue For
            ' Non-receipt modes skip books flagged Hajez, Hotel or DeviceFix, while Collection and
            ' Payment skip DriverOnly books instead.
            If Not IsReceiptMode(mode) AndAlso (_B.Hajez OrElse _B.Hotel OrElse _B.DeviceFix) Then Continue For
            If IsReceiptMode(mode) AndAlso _B.DriverOnly Then Continue For
            _list.Add(_B)
        Next
        Return _list
    End Function

    Public Function FindBook(ByVal sheetId As Long) As SilaSnapBook
        ' Returns Nothing instead of failing when no snapshot is loaded.
        If _snapshot Is Nothing Then Return Nothing
        Return _snapshot.FindBook(sheetId)
    End Function

    ''' <summary>
    ''' A positive StoreId on the book wins; a null book or a StoreId of zero or less falls back to
    ''' the user's store. Example: book StoreId 0 and user store 3 give 3. Reads _snapshot without a
    ''' null check.
    ''' </summary>
    Public Function DefaultStoreId(ByVal book As SilaSnapBook) As Integer
        Dim _s As Integer = If(book Is Nothing, 0, book.StoreId)
        If _s <= 0 Then _s = _snapshot.User.StoreId
        Return _s
    End Function

    Public Function StoresFor(ByVal book As SilaSnapBook) As List(Of SilaSnapStore)
        Dim _list As New List(Of SilaSnapStore)()
        Dim _s As Integer = DefaultStoreId(book)
        ' Without the change-store right, only the default store is offered; with it, every
        ' snapshot store is.
        Dim _canChange As Boolean = _snapshot.Can("inventory.changestore.access")
        For Each _st As SilaSnapStore In _snapshot.Stores
            If _st.Id = _s OrElse _canChange Then _list.Add(_st)
        Next
        ' If nothing matched and the default id is positive, a placeholder store named by its id
        ' is added so the picker is not empty. A default of zero with no matches still returns an
        ' empty list.
        If _list.Count = 0 AndAlso _s > 0 Then _list.Add(New SilaSnapStore() With {.Id = _s, .Name = _s.ToString(System.Globalization.CultureInfo.InvariantCulture)})
        Return _list
    End Function

#End Region

#Region "Payment choices"

    ''' <summary>
    ''' Cash needs a book, the cash-invoice access right and a positive user cash box, and then the
    ''' book allows it unless its NaqdyAjel is 2.
    ''' </summary>
    Private Function CashAllowed(ByVal book As SilaSnapBook, ByVal mode As SilaDeskMode) As Boolean
        If book Is Nothing OrElse Not _snapshot.Can("sales.cashinvoice.access") OrElse _
           _snapshot.User.CashBoxId <= 0 Then Return False
        Return book.NaqdyAjel <> 2
    End Function

    Private Function CreditAllowed(ByVal book As SilaSnapBook) As Boolean
        If book Is Nothing Then Return False
        ' A NaqdyAjel of 0 passes both this and CashAllowed, 1 fails only here, and 2 fails only
        ' CashAllowed.
        Return _snapshot.Can("sales.creditinvoice.access") AndAlso book.NaqdyAjel <> 1
    End Function

    Private Function CardAllowed(ByVal book As SilaSnapBook) As Boolean
        ' Card payment inherits every cash condition, evaluated as a sale, and also needs a
        ' positive user card box.
        Return CashAllowed(book, SilaDeskMode.Sale) AndAlso _snapshot.User.CardBoxId > 0
    End Function

    ''' <summary>
    ''' A document counts as walk-in only when it has neither an account id nor a pending-party
    ''' reference; doc must not be Nothing.
    ''' </summary>
    Public Shared Function IsWalkIn(ByVal doc As SilaDeskDocument) As Boolean
        Return doc.AccountId = 0 AndAlso String.IsNullOrEmpty(doc.AccountRef)
    End Function

    ''' <summary>
    ''' Returns key and caption pairs, where the keys cash, card and credit are the values to store
    ''' and the captions are display text. Only Sale and SaleReturn produce choices, and a SheetId
    ''' with no matching book produces none.
    ''' </summary>
    Public Function PaymentChoices(ByVal doc As SilaDeskDocument) As List(Of KeyValuePair(Of String, String))
        Dim _list As New List(Of KeyValuePair(Of String, String))()
        Dim _book As SilaSnapBook = FindBook(doc.SheetId)
        If _book Is Nothing Then Return _list
        If doc.Mode = SilaDeskMode.Sale Then
            ' A walk-in sale may be cash or card but never credit. A sale to a named party offers
            ' only credit, and only when CreditAllowed passes, so its list can come back empty.
            If IsWalkIn(doc) Then
                If CashAllowed(_book, doc.Mode) Then _list.Add(New KeyValuePair(Of String, String)("cash", "نقدي"))
                If CardAllowed(_book) Then _list.Add(New KeyValuePair(Of String, String)("card", "بطاقة"))
            ElseIf CreditAllowed(_book) Then
                _list.Add(New KeyValuePair(Of String, String)("credit", "آجل"))
            End If
        ElseIf doc.Mode = SilaDeskMode.SaleReturn Then
            If IsWalkIn(doc) Then
                If CashAllowed(_book, doc.Mode) Then _list.Add(New KeyValuePair(Of String, String)("cash", "نقدًا"))
            Else
                ' A return against a named party offers the credit choice with no further
                ' condition.
                _list.Add(New KeyValuePair(Of String, String)("credit", "على حساب العميل"))
            End If
        End If
        Return _list
    End Function

    ''' <summary>
    ''' Lists the cash boxes the snapshot offers for the book, sorted by CashSideRank and then by
    ''' id, with the user's own box moved to the front when it is offerable. Example: ids 40 (rank
    ''' 1), 12 (rank 0) and 7 (rank 2) with user box 40 sort to 12, 40, 7 and then come out as 40,
    ''' 12, 7.
    ''' </summary>
    Public Function CashBoxes(ByVal book As SilaSnapBook) As List(Of KeyValuePair(Of Long, String))
        Dim _list As New List(Of KeyValuePair(Of Long, String))()
        If book Is Nothing OrElse _snapshot Is Nothing Then Return _list
        Dim _offer As HashSet(Of Long) = _snapshot.OfferableCashBoxIds(book, False)
        ' The set is copied into a list because a HashSet has no order that can be sorted.
        Dim _ids As New List(Of Long)(_offer)
        _ids.Sort(Function(x As Long, y As Long)
                      Dim _rx As Integer = CashSideRank(x)
                      Dim _ry As Integer = CashSideRank(y)
                      If _rx = _ry Then Return x.CompareTo(y)
                      Return _rx.CompareTo(_ry)
                  End Function)
        If _offer.Contains(_snapshot.User.CashBoxId) Then
            ' Remove then Insert keeps the id from appearing twice, because the set holds each id
            ' once.
            _ids.Remove(_snapshot.User.CashBoxId)
            _ids.Insert(0, _snapshot.User.CashBoxId)
        End If
        For Each _id As Long In _ids
            _list.Add(New KeyValuePair(Of Long, String)(_id, AccountName(_id)))
        Next
        Return _list
    End Function

    ''' <summary>
    ''' Ranks an account by its KindMask bits. Bit 4 gives 0; otherwise bit 8 or 16 (mask 24) gives
    ''' 1; an unknown account or one with neither gives 2. Example: KindMask 12 ranks 0 even though
    ''' bit 8 is also set.
    ''' </summary>
    Private Function CashSideRank(ByVal accountId As Long) As Integer
        Dim _a As SilaSnapAccount = _snapshot.FindAccount(accountId)
        If _a Is Nothing Then Return 2
        If (_a.KindMask And 4) <> 0 Then Return 0
        If (_a.KindMask And 24) <> 0 Then Return 1
        Return 2
    End Function

#End Region

#Region "Accounts"

    ''' <summary>
    ''' Looks up a display name in a fixed order: zero maps to WalkInName, then snapshot accounts,
    ''' book cash accounts, the ledger map and currency accounts, with the first hit winning. An id
    ''' found nowhere comes back as its invariant-culture digits, so a name is never empty for a
    ''' nonzero id.
    ''' </summary>
    Public Function AccountName(ByVal accountId As Long) As String
        If accountId = 0 Then Return WalkInName
        Dim _a As SilaSnapAccount = _snapshot.FindAccount(accountId)
        If _a IsNot Nothing Then Return _a.Name
        For Each _b As SilaSnapBookAccount In _snapshot.BookCashAccounts
            If _b.AccountId = accountId Then Return _b.Name
        Next
        ' The ledger map is built once, on the first lookup that reaches this point, and then
        ' reused. When a ledger id appears twice, the indexer assignment keeps the last name read.
        If _ledgerNames Is Nothing Then
            Dim _map As New Dictionary(Of Long, String)()
            For Each _l As SilaSnapLedgerAccount In _snapshot.Ledger
                _map(_l.Id) = _l.Name
            Next
            _ledgerNames = _map
        End If
        Dim _name As String = Nothing
        If _ledgerNames.TryGetValue(accountId, _name) Then Return _name
        For Each _c As SilaSnapSideAccount In _snapshot.CurrencyAccounts
            If _c.AccountId = accountId Then Return _c.Name
        Next
        Return accountId.ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' A pending-party reference takes precedence over AccountId. If the reference matches no
    ''' pending party, the name comes from the account id, and a document with AccountId 0 yields an
    ''' empty string rather than WalkInName.
    ''' </summary>
    Public Function PartyName(ByVal doc As SilaDeskDocument) As String
        If Not String.IsNullOrEmpty(doc.AccountRef) Then
            For Each _p As SilaDeskParty In PendingParties()
                If _p.Ref = doc.AccountRef Then Return _p.Name
            Next
        End If
        Return If(doc.AccountId = 0, String.Empty, AccountName(doc.AccountId))
    End Function

    ''' <summary>
    ''' Decides whether a snapshot account may be chosen as the document's party. Sales need
    ''' KindMask bit 1 and purchase invoices need bit 2, each also checked through AccountInBook.
    ''' For the other listed document modes, a book with a positive FatoraTree1 or FatoraTree2
    ''' limits accounts to those parents; otherwise the KindMask bits decide. Example: a
    ''' purchase-order book with FatoraTree1 50 accepts only ParentId 50.
    ''' </summary>
    Private Function PartyAllowed(ByVal mode As SilaDeskMode,
                                  ByVal a As SilaSnapAccount,
                                  ByVal book As SilaSnapBook) As Boolean
        If a Is Nothing OrElse book Is Nothing Then Return False
        ' Under the show-all right, every mode whose rule is not none returns True here, including
        ' modes such as Journal that would otherwise reach Case Else and be refused.
        If AccountRule(mode) <> "none" AndAlso ShowsAllAccounts Then Return True
        Select Case mode
            Case SilaDeskMode.Sale, SilaDeskMode.SaleReturn
                Return (a.KindMask And 1) <> 0 AndAlso _snapshot.AccountInBook(a, book, False)
            Case SilaDeskMode.PurchaseInvoice
                Return (a.KindMask And 2) <> 0 AndAlso _snapshot.AccountInBook(a, book, True)
            Case SilaDeskMode.PurchaseReturn, SilaDeskMode.PurchaseQuotation, _
                 SilaDeskMode.PurchaseOrder
                If book.FatoraTree1 > 0 OrElse book.FatoraTree2 > 0 Then _
                    Return a.ParentId = book.FatoraTree1 OrElse a.ParentId = book.FatoraTree2
                Return (a.KindMask And 2) <> 0
            Case SilaDeskMode.SaleQuotation, SilaDeskMode.SupplyOrder
                If book.FatoraTree1 > 0 OrElse book.FatoraTree2 > 0 Then _
                    Return a.ParentId = book.FatoraTree1 OrElse a.ParentId = book.FatoraTree2
                Return (a.KindMask And 1) <> 0
            Case SilaDeskMode.StockIssue, SilaDeskMode.StockReceipt
                If book.FatoraTree1 > 0 OrElse book.FatoraTree2 > 0 Then _
                    Return a.ParentId = book.FatoraTree1 OrElse a.ParentId = book.FatoraTree2
                ' Mask 3 accepts an account with either bit 1 or bit 2 set.
                Return (a.KindMask And 3) <> 0
            Case SilaDeskMode.Collection, SilaDeskMode.Transfer
                Return ReceiptAccountAllowed(a, book)
            Case SilaDeskMode.Payment
                Return PaymentAccountAllowed(a, book)
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Evaluates to False instead of failing when no snapshot is loaded.
    ''' </summary>
    Private ReadOnly Property ShowsAllAccounts() As Boolean
        Get
            Return _snapshot IsNot Nothing AndAlso _snapshot.Can("accounting.showalltree.access")
        End Get
    End Property

    ''' <summary>
    ''' Controls whether FindParties adds plain ledger accounts after the snapshot accounts. With
    ''' the show-all right, every mode except those with rule none allows them. Otherwise Payment
    ''' needs no positive EsalParentMa, Collection and Transfer need no positive EsalParentDa, stock
    ''' issue and receipt need neither FatoraTree set, and all other modes get none.
    ''' </summary>
    Private Function LedgerPartyAllowed(ByVal mode As SilaDeskMode,
                                        ByVal book As SilaSnapBook) As Boolean
        If book Is Nothing OrElse AccountRule(mode) = "none" Then Return False
        If ShowsAllAccounts Then Return True
        If mode = SilaDeskMode.Payment Then Return book.EsalParentMa <= 0
        If mode = SilaDeskMode.Collection OrElse mode = SilaDeskMode.Transfer Then
            Return book.EsalParentDa <= 0
        End If
        Return (mode = SilaDeskMode.StockIssue OrElse mode = SilaDeskMode.StockReceipt) AndAlso _
               book.FatoraTree1 <= 0 AndAlso book.FatoraTree2 <= 0
    End Function

    ''' <summary>
    ''' Without a positive EsalParentMa, or with the show-all right, every account passes. Otherwise
    ''' the parent must be EsalParentMa, or EsalParentMa2 when that is positive. Example:
    ''' EsalParentMa 10 and EsalParentMa2 0 accept only ParentId 10. PartyAllowed has already
    ''' rejected a null book.
    ''' </summary>
    Private Function PaymentAccountAllowed(ByVal a As SilaSnapAccount,
                                           ByVal book As SilaSnapBook) As Boolean
        If book.EsalParentMa <= 0 OrElse _snapshot.Can("accounting.showalltree.access") Then Return True
        Return a.ParentId = book.EsalParentMa OrElse _
               (book.EsalParentMa2 > 0 AndAlso a.ParentId = book.EsalParentMa2)
    End Function

    ''' <summary>
    ''' Searches in three passes and returns as soon as limit entries are collected: pending parties
    ''' that fit the mode, then snapshot accounts passing PartyAllowed, then ledger accounts when
    ''' LedgerPartyAllowed holds. Empty or all-space search text lists every allowed candidate up to
    ''' the limit.
    ''' </summary>
    Public Function FindParties(ByVal text As String,
                                ByVal doc As SilaDeskDocument,
                                ByVal limit As Integer) As List(Of SilaDeskParty)
        Dim _list As New List(Of SilaDeskParty)()
        Dim _book As SilaSnapBook = FindBook(doc.SheetId)
        If _book Is Nothing OrElse AccountRule(doc.Mode) = "none" Then Return _list
        ' Search words are the folded text split on spaces with empty pieces dropped, so they
        ' match the folding MatchesWords applies to candidates.
        Dim _words As String() = VelratoOfflineSnapshot.Fold(text).Split(New Char() {" "c}, System.StringSplitOptions.RemoveEmptyEntries)
        For Each _p As SilaDeskParty In PendingParties()
            If Not PendingPartyFits(doc.Mode, _p) Then Continue For
            If MatchesWords(_words, _p.Name & " " & _p.Mobile) Then
                _list.Add(_p)
                If _list.Count >= limit Then Return _list
            End If
        Next
        ' Records listed account ids so the ledger pass does not repeat them. The ledger pass also
        ' skips any id found among snapshot accounts, even one that PartyAllowed rejected.
        Dim _seen As New HashSet(Of Long)()
        For Each _a As SilaSnapAccount In _snapshot.Accounts
            If PartyAllowed(doc.Mode, _a, _book) AndAlso _
               (_words.Length <= 0 OrElse MatchesWords(_words, _a.Name & " " & _a.Number & " " & _a.Mobile)) Then
                _seen.Add(_a.Id)
                _list.Add(New SilaDeskParty() With {.Id = _a.Id, .Name = _a.Name, .Number = _a.Number, .Mobile = _a.Mobile})
                If _list.Count >= limit Then Return _list
            End If
        Next
        If LedgerPartyAllowed(doc.Mode, _book) Then
            For Each _l As SilaSnapLedgerAccount In _snapshot.Ledger
                If _seen.Contains(_l.Id) OrElse _snapshot.FindAccount(_l.Id) IsNot Nothing Then Continue For
                If _words.Length <= 0 OrElse MatchesWords(_words, _l.Name & " " & _l.Number) Then
                    _list.Add(New SilaDeskParty() With {.Id = _l.Id, .Name = _l.Name, .Number = _l.Number})
                    ' Leaves the ledger loop once the limit is reached, which leads to the same
                    ' final Return as a full pass.
                    If _list.Count >= limit Then Exit For
                End If
            Next
        End If
        Return _list
    End Function

    ''' <summary>
    ''' Every word must occur as an ordinal substring of the folded text, in any order and inside
    ''' longer words. Example: words ab and 12 match folded text xabc 3125. An empty word array
    ''' matches everything.
    ''' </summary>
    Private Shared Function MatchesWords(ByVal words As String(), ByVal text As String) As Boolean
        If words.Length = 0 Then Return True
        Dim _f As String = VelratoOfflineSnapshot.Fold(text)
        For Each _w As String In words
            If _f.IndexOf(_w, System.StringComparison.Ordinal) < 0 Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Creates the pending-party list on first call and then returns that same instance, so items a
    ''' caller adds are seen by later PartyName and FindParties calls.
    ''' </summary>
    Public Function PendingParties() As List(Of SilaDeskParty)
        If _pendingParties Is Nothing Then _pendingParties = New List(Of SilaDeskParty)()
        Return _pendingParties
    End Function

#End Region

End Class
