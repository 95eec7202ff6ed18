' Validates one invoice request body and turns it into an invoice draft plus posting flags, using
' the caller's open connection and transaction for every query. The checks run in a fixed order:
' access and book, payment mode and party account, currency and rate, store and cost center, price
' rule, each line in turn, then discount, stock, credit, approval and card share. Many rules are
' relaxed when desktopRequestActive is set, or when DesktopWaits returns True for a rejection
' code. Throughout the function, nativeLines is kept paired one-to-one with draft.Items.
' Everything is returned together in a PreparedInvoice.
Imports System.Data.SqlClient
Imports System.Globalization
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Validates a remote invoice request inside the caller's transaction and builds a draft. A
    ''' failing rule throws SilaWebRejection, but offline price, stock and credit-limit failures
    ''' are queued in Review and force a hold.
    ''' </summary>
    Private Shared Function PrepareInvoice(c As SqlConnection, tx As SqlTransaction,
                                           user As WebUser, body As JObject, kind As Integer,
                                           fixedSheet As Integer, defaults As EditDefaults,
                                           Optional offline As Boolean = False,
                                           Optional lineRefs As Action(Of JObject, String) = Nothing,
                                           Optional orderLinked As Boolean = False,
                                           Optional capturedUtc As Date? = Nothing) As PreparedInvoice
        ' The intent is read first so that, near the end, a present value can override the
        ' permission-based approve flag. Together with a fixed book, it also switches the lines
        ' over to carrying native line ids.
        Dim requestedIntent As Boolean? = ReadInvoiceEntryIntent(body)
        Dim access As String = SilaPermissionCatalog.DocumentPermissionKey(kind, "access")
        ' An empty permission key means the document kind has no access entry, so the request is
        ' refused before the user's own rights are consulted.
        If access = "" Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        DemandKind(user, access)

        ' 1) Target book.
        Dim sheetId As Integer = Id(body, "sheet_id", "sheet_id", fixedSheet > 0)
        ' sheet_id is mandatory only when a fixed book is imposed (the fourth argument of Id), and
        ' it must then equal that book.
        If fixedSheet > 0 AndAlso sheetId <> fixedSheet _
            Then Throw New SilaWebRejection("WEB_SHEET_NOT_ALLOWED", "sheet_id")
        Dim sheetRow As DataRow = Sheet(c, tx, user, sheetId, kind)
        ' realSheet is read back from the loaded book row, and every later scope, posting and gift
        ' query uses it rather than the requested id.
        Dim realSheet As Integer = CInt(sheetRow("SheetID"))

        ' 2) Party and payment.
        Dim accountId As Integer = SubLedgerAccount(c, tx, user, body, "", False, True)
        ' These start as a credit sale with no cash box and no card. Only the cash and card
        ' payment branches below change them, and the paid branch clears creditSale.
        Dim creditSale As Boolean = True
        Dim cashBox As Integer = 0
        Dim cardTreeID As Integer = 0
        Dim cardMode As String = ""
        Dim cardAmount As Decimal? = Nothing
        Dim desktopPayment As JToken = body("payment")
        Select Case kind
            Case 1, 2, 3  ' sale / purchase / return
                ' A sale always needs its payment object; purchases and returns only when sent.
                If kind = 1 OrElse (desktopPayment IsNot Nothing _
                    AndAlso desktopPayment.Type <> JTokenType.Null) Then
                    ' A payment value that is present but not an object, such as a string or an
                    ' array, fails here the same way as a missing one.
                    Dim payment As JObject = TryCast(desktopPayment, JObject)
                    If payment Is Nothing Then _
                        Throw New SilaWebRejection("WEB_PAYMENT_REQUIRED", "payment")
                    ' Only mode, card_amount and card_account_id may appear, and any error path is
                    ' reported under the "payment." prefix.
                    Allow(payment, "payment.", New String() {"mode", "card_amount",
                          "card_account_id"})
                    Dim mode As String = Text(payment, "mode", 10,
                                              "payment.mode")
                    ' card, bank and mixed all count as card payments. They share the cash-box and
                    ' card-account path below; only mixed requires an explicit card amount.
                    Dim cardPayment As Boolean = mode = "card" OrElse
                        mode = "bank" OrElse mode = "mixed"
                    Dim paidPayment As Boolean = mode = "paid"
                    ' The paid mode is accepted only on desktop requests. The in_transit mode
                    ' additionally needs a purchase (kind 2).
                    If paidPayment AndAlso Not desktopRequestActive _
                        Then Throw New SilaWebRejection("WEB_PAYMENT_REQUIRED",
                                                        "payment.mode")
                    Dim transitReceipt As Boolean = mode = "in_transit"
                    If transitReceipt Then
                        If Not desktopRequestActive OrElse kind <> 2 Then _
                            Throw New SilaWebRejection("WEB_PAYMENT_REQUIRED",
                                                       "payment.mode")
                    End If
                    ' Whenever a purchase sends a payment, only paid or in_transit get past this
                    ' point, and both of those already needed desktopRequestActive above.
                    If kind = 2 AndAlso payment IsNot Nothing _
                        AndAlso Not paidPayment AndAlso Not transitReceipt Then _
                        Throw New SilaWebRejection("WEB_PAYMENT_REQUIRED",
                                                   "payment.mode")
                    ' The book's cash/credit setting limits the payment modes.
                    Dim uncategorized As Integer = CInt(NumberOf(sheetRow, "FatoraNaqdyAjel"))
                    ' A FatoraNaqdyAjel value of 1 rejects credit, paid and in_transit. A value of
                    ' 2 (the next check) rejects cash and the card modes, and any other value
                    ' restricts nothing. If DesktopWaits returns True, the request goes on despite
                    ' the mismatch.
                    If uncategorized = 1 AndAlso
                            (mode = "credit" OrElse paidPayment OrElse
                             transitReceipt) _
                        AndAlso Not DesktopWaits("WEB_BOOK_CASH_ONLY", "payment.mode") _
                            Then Throw New SilaWebRejection("WEB_BOOK_CASH_ONLY",
                                                            "payment.mode")
                    If uncategorized = 2 AndAlso (mode = "cash" OrElse cardPayment) _
                        AndAlso Not DesktopWaits("WEB_BOOK_CREDIT_ONLY",
                                                 "payment.mode") _
                            Then Throw New SilaWebRejection("WEB_BOOK_CREDIT_ONLY",
                                                            "payment.mode")
                    ' A delivery book needs a credit sale and a delivery date.
                    If kind = 1 AndAlso Decimal.Compare(
                            NumberOf(sheetRow, "Fatora_Hajez"), Decimal.One) = 0 Then
                        ' The rejection for a non-credit mode names account_id rather than
                        ' payment.mode.
                        If mode <> "credit" Then _
                            Throw New SilaWebRejection("WEB_ACCOUNT_REQUIRED",
                                                       "account_id")
                        Dim deliveryNote As JToken = body("delivery_at")
                        ' delivery_at must be a string that is not blank after trimming; its
                        ' content is not parsed or stored here.
                        If deliveryNote Is Nothing OrElse
                            deliveryNote.Type <> JTokenType.String OrElse
                            CStr(deliveryNote).Trim() = "" Then _
                            Throw New SilaWebRejection("WEB_DELIVERY_REQUIRED",
                                                       "delivery_at")
                    End If
                    ' Card fields sent with a non-card mode are rejected. When both are present,
                    ' the error names card_amount.
                    If Not cardPayment Then
                        If Present(payment, "card_amount") OrElse
                            Present(payment, "card_account_id") _
                            Then Throw New SilaWebRejection(
                                "WEB_INVALID_ENVELOPE",
                                If(Present(payment, "card_amount"),
                                   "payment.card_amount",
                                   "payment.card_account_id"))
                    End If
                    ' In credit mode, creditSale stays True and no cash box is chosen in this
                    ' branch. Sales also need the credit-invoice permission.
                    If mode = "credit" Then
                        If accountId <= 0 _
                            Then Throw New SilaWebRejection("WEB_ACCOUNT_REQUIRED",
                                                             "account_id")
                        If kind = 1 Then
                            Demand(user, "sales.creditinvoice.access", "payment.mode")
                        End If
                    ElseIf paidPayment Then
                        ' The paid mode needs a party account and clears creditSale. Its cash box
                        ' comes from the fallback after the Select.
                        If accountId <= 0 _
                            Then Throw New SilaWebRejection("WEB_ACCOUNT_REQUIRED",
                                                             "account_id")
                        creditSale = False
                    ElseIf transitReceipt Then
                        ' in_transit needs a party account and leaves creditSale True, so the
                        ' sale-side credit-limit check would apply to it.
                        If accountId <= 0 _
                            Then Throw New SilaWebRejection("WEB_ACCOUNT_REQUIRED",
                                                             "account_id")
                    ElseIf mode = "cash" OrElse cardPayment Then
                        ' Cash and card sales expect no party account. The rejection code names
                        ' the card or the cash variant, and DesktopWaits can let it pass.
                        If accountId > 0 _
                            AndAlso Not DesktopWaits(
                                If(cardPayment,
                                   "WEB_CARD_SALE_WITHOUT_ACCOUNT_ONLY",
                                   "WEB_CASH_SALE_WITHOUT_ACCOUNT_ONLY"),
                                "account_id") _
                            Then Throw New SilaWebRejection(
                                If(cardPayment,
                                   "WEB_CARD_SALE_WITHOUT_ACCOUNT_ONLY",
                                   "WEB_CASH_SALE_WITHOUT_ACCOUNT_ONLY"),
                                "account_id")
                        Demand(user, "sales.cashinvoice.access", "payment.mode")
                        ' Cash box precedence: a positive device box from DesktopBranchCashBox
                        ' wins, then a positive defaults.CashBoxID, then user.KhazenaID. For
                        ' example, defaults 0, user 4 and device 9 give 9, while defaults 6, user
                        ' 4 and no device give 6.
                        cashBox = If(defaults IsNot Nothing AndAlso defaults.CashBoxID > 0,
                                    defaults.CashBoxID, user.KhazenaID)
                        Dim deviceBox As Integer = DesktopBranchCashBox(body)
                        If deviceBox > 0 Then cashBox = deviceBox
                        If cashBox <= 0 _
                            Then Throw New SilaWebRejection("WEB_CASHBOX_NOT_ALLOWED",
                                                             "payment.mode")
                        ' A box that the desktop path accepts skips the check that it is a leaf
                        ' under TreeID_Khazena.
                        If Not DesktopAccountAccepted(c, tx, cashBox, "payment.mode") Then
                            RequireLeafUnder(c, tx, cashBox, "TreeID_Khazena",
                                             "payment.mode")
                        End If
                        creditSale = False
                        If cardPayment Then
                            cardMode = mode
                            ' The card account is resolved from the payment and the defaults.
                            ' card_amount is read only when sent and is validated against the net
                            ' total after the lines are built.
                            cardTreeID = ResolveCardAccount(c, tx, user, payment,
                                                            defaults)
                            If Present(payment, "card_amount") Then _
                                cardAmount = Amount(payment, "card_amount",
                                                    "payment.card_amount", True)
                            If mode = "mixed" AndAlso Not cardAmount.HasValue Then _
                                Throw New SilaWebRejection("WEB_AMOUNT_REQUIRED",
                                                           "payment.card_amount")
                        Else
                            ' Plain cash still records a default card account, but cardMode stays
                            ' empty, so no card share is computed for it later.
                            cardTreeID = DefaultCardAccount(c, tx, user, defaults)
                        End If
                    Else
                        ' Any other mode string, including an empty one, is rejected.
                        Throw New SilaWebRejection("WEB_PAYMENT_REQUIRED",
                                                   "payment.mode")
                    End If
                Else
                    ' Purchases and returns that send no payment must name a party account.
                    If accountId <= 0 _
                        Then Throw New SilaWebRejection("WEB_ACCOUNT_REQUIRED",
                                                        "account_id")
                End If
            Case Else
                ' Every kind outside 1 to 3 needs a party account and never reaches the payment
                ' rules.
                If accountId <= 0 _
                    Then Throw New SilaWebRejection("WEB_ACCOUNT_REQUIRED",
                                                    "account_id")
        End Select
        ' Modes that picked no box (credit, paid, in_transit, omitted payments and other kinds)
        ' still return the defaults' or the user's box.
        If cashBox <= 0 Then _
            cashBox = If(defaults IsNot Nothing AndAlso defaults.CashBoxID > 0,
                         defaults.CashBoxID, user.KhazenaID)

        ' Accounts the desktop path does not accept must be leaves under one of the book's root
        ' accounts for this kind.
        If accountId > 0 AndAlso Not DesktopAccountAccepted(c, tx, accountId,
                                                            "account_id") _
            Then RequireLeafUnderBookRoots(c, tx, user, sheetRow, kind, accountId,
                                           "account_id", Nothing)

        ' 3) Currency and rate.
        Dim currencyId As Integer = Id(body, "currency_id", "currency_id", True)
        ' The requested currency is checked against the book's FatoraCurrID before the rate is
        ' resolved.
        RequireBookCurrency(c, tx, CInt(NumberOf(sheetRow, "FatoraCurrID")), currencyId)
        ' Without defaults, DocumentRate receives zero as the fallback currency and rate.
        Dim rate As Decimal = If(defaults IsNot Nothing,
                                 DocumentRate(c, tx, user, body, currencyId,
                                              defaults.CurrencyID, defaults.Rate),
                                 DocumentRate(c, tx, user, body, currencyId,
                                              0, 0D))
        ' The party's currency, balance and customer-group limits.
        Dim tree As DataRow = Nothing
        ' The party row also feeds ResolveDesktopPriceRule and the two credit-limit checks. It
        ' stays Nothing when there is no account, which disables those limit checks.
        If accountId > 0 Then
            ' A party in several customer groups takes the group with the highest CustomerGroupID;
            ' with no group only CustomerMaxMelsavel falls back to 0.
            tree = VelratoStoreRepository.Table(c, tx,
                "SELECT ISNULL(t.TreeCurrID,0) TreeCurrID,ISNULL(t.TreeMelsavel,0) TreeMelsavel," &
                "cg.FatoraSarType,cg.FatoraAddSarNisba," &
                "ISNULL(cg.CustomerMaxMelsavel,0) CustomerMaxMelsavel,cg.CustomerGroupID " &
                "FROM dbo.TblTree t OUTER APPLY(SELECT TOP(1) g.FatoraSarType," &
                "g.FatoraAddSarNisba,g.CustomerMaxMelsavel,g.CustomerGroupID " &
                "FROM dbo.TblCustomerGroupTree gt JOIN dbo.TblCustomerGroup g " &
                "ON gt.CustomerGroupID=g.CustomerGroupID WHERE gt.TreeID=t.TreeID " &
                "ORDER BY gt.CustomerGroupID DESC) cg WHERE t.TreeID=@a",
                "@a", accountId).Rows.Cast(Of DataRow)().FirstOrDefault()
            ' A missing account row is tolerated only for desktop requests. tree then stays
            ' Nothing and the currency check treats the party currency as 0.
            If tree Is Nothing AndAlso Not desktopRequestActive _
                Then Throw New SilaWebRejection("WEB_ACCOUNT_UNAVAILABLE",
                                                "account_id")
            Dim treeCurrency As Integer = If(tree Is Nothing, 0,
                Convert.ToInt32(tree("TreeCurrID")))
            ' A party currency of 0 imposes no restriction. Otherwise it must match the document
            ' currency unless this is a desktop request.
            If treeCurrency > 0 AndAlso treeCurrency <> currencyId _
                AndAlso Not desktopRequestActive _
                Then Throw New SilaWebRejection("WEB_CURRENCY_MISMATCH", "currency_id")
        End If

        ' 4) Store and cost center.
        Dim storeId As Integer = CInt(NumberOf(sheetRow, "FatoraStoreID"))
        ' Store precedence: the book's store, else the user's store, then a positive
        ' defaults.StoreID overrides both. A different store_id then needs the change-store
        ' permission and must lie in the user's branch. For example, book 0, user 2, defaults 5
        ' and store_id 7 give 7.
        If storeId <= 0 Then storeId = user.StoreID
        If defaults IsNot Nothing AndAlso defaults.StoreID > 0 _
            Then storeId = defaults.StoreID
        Dim storePick As Integer = Id(body, "store_id", "store_id", False)
        If storePick > 0 AndAlso storePick <> storeId Then
            Demand(user, "inventory.changestore.access", "store_id")
            storeId = storePick
            RequireStoreInBranch(c, tx, user, storeId, "store_id")
        End If
        ' The chosen store must exist exactly once in TblStore. A zero store from every source
        ' also ends here.
        If storeId <= 0 OrElse Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx,
               "SELECT COUNT(*) FROM dbo.TblStore WHERE StoreID=@s",
               "@s", storeId)) <> 1 _
            Then Throw New SilaWebRejection("WEB_STORE_NOT_ALLOWED", "store_id")

        ' The book's cost center falls back to the user's.
        Dim costCenter As Integer = CInt(NumberOf(sheetRow, "FatoraTreeCostID"))
        If costCenter <= 0 Then costCenter = user.TreeCostID
        ' When defaults are given, their cost center replaces both, even when it is not positive.
        ' RequireCostCenter is told whether the final value is missing.
        If defaults IsNot Nothing Then costCenter = defaults.CostCenterID
        RequireCostCenter(c, tx, user, costCenter <= 0, "sheet_id")
        RequireOrderLink(c, tx, user, kind, orderLinked)
        ' The taqreep setting is read once and passed to every ExpectedUnitPrice call in the loop.
        Dim taqreep As Boolean = TaqreepOn(c, tx, user)
        ' The price rule depends on the book, the user and the party row, so a party in a customer
        ' group can get that group's price type.
        Dim priceRule As DesktopPriceRule = ResolveDesktopPriceRule(
            LockFamilyInvoice, kind, sheetRow, user, tree)
        Dim priceType As Integer = priceRule.PriceType

        ' 5) Header.
        Dim draft As New VelratoInvoiceEntryDraft() With {
            .MainFormType = kind, .SheetId = realSheet, .StoreId = storeId,
            .AccountId = accountId, .CurrID = currencyId, .CurrSarf = rate,
            .CostCenterId = costCenter, .FatoraSarType = priceType,
            .Discount = Amount(body, "discount", "discount", False),
            .Note = Text(body, "note", 500, "note")}

        ' lines must be a JSON array with at least one entry and no more than
        ' MaxLinesOf(ImportMaxDocumentRows) entries.
        Dim items As JArray = TryCast(body("lines"), JArray)
        If items Is Nothing OrElse items.Count < 1 _
            OrElse items.Count > MaxLinesOf(ImportMaxDocumentRows) _
            Then Throw New SilaWebRejection("WEB_LINES_REQUIRED", "lines")

        ' Users without the change-price permission get a price context loaded for the whole line
        ' set before the loop: screen prices for non-purchases, cost data for purchases.
        ' CapturedUtc is passed directly to the screen load and stored on the rule before the cost
        ' load.
        If kind <> 2 AndAlso Not user.Can("sales.changeprice.access") Then _
            LoadScreenPriceContext(c, tx, priceRule, items, accountId, currencyId,
                                   capturedUtc)
        priceRule.CapturedUtc = capturedUtc
        If kind = 2 AndAlso Not user.Can("sales.changeprice.access") Then _
            LoadDesktopCostContext(c, tx, priceRule, items)
        ' line_id values must be unique per request, compared ordinally, so "A1" and "a1" count as
        ' different ids.
        Dim seenLines As New HashSet(Of String)(StringComparer.Ordinal)
        ' A nonzero AllowFatoraItemGroupSheet turns on the per-line item scope check. If the scope
        ' view does not exist, every line fails that check unless DesktopWaits lets it through.
        Dim enforceSheetScope As Boolean =
            Decimal.Compare(NumberOf(sheetRow, "AllowFatoraItemGroupSheet"),
                            0D) <> 0
        Dim floatingItemsAllowed As Boolean =
            enforceSheetScope AndAlso
            ObjectExists(c, tx, "dbo.ViewItemEffectiveSheetScope")
        ' When the program setting AlowRepeateItem is nonzero, the repeated (item, unit, expiry)
        ' check is skipped entirely.
        Dim allowRepeatedItem As Boolean = Decimal.Compare(
            NumberOf(ProgRow(c, tx, user), "AlowRepeateItem"), 0D) <> 0
        Dim seenItemKeys As New HashSet(Of String)(StringComparer.Ordinal)
        ' These settings are looked up lazily, at most once per request, and only when some line
        ' needs them.
        Dim serialsLicensed As Boolean? = Nothing
        Dim expiryEnabled As Boolean? = Nothing
        Dim seenSerials As New HashSet(Of String)(StringComparer.Ordinal)
        ' serialMismatches collects the paths of lines whose serial count is below their base
        ' quantity. They matter only if the document is to be posted.
        Dim serialMismatches As New List(Of String)()
        ' review collects offline failures for price, stock and credit limit. Any entry forces the
        ' document to stay unposted.
        Dim review As New List(Of SilaWebRejection)()
        ' Lines of a fixed book sent with an intent carry their native line ids.
        Dim desktopLines As Boolean = fixedSheet > 0 AndAlso requestedIntent.HasValue
        ' nativeLines gets one entry per kept line, in draft order; lines without a native id
        ' store 0. seenNativeIds catches repeated positive ids.
        Dim nativeLines As New List(Of Long)
        Dim seenNativeIds As New HashSet(Of Long)

        ' iIndex counts raw request positions, including dropped lines, so error paths such as
        ' lines[3].price point at the request element.
        Dim iIndex As Integer = -1
        For Each item As JToken In items
            iIndex += 1
            Dim linePrefix As String = "lines[" & iIndex.ToString(CultureInfo.InvariantCulture) & "]."
            Dim line As JObject = TryCast(item, JObject)
            If line Is Nothing _
                Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "lines")
            ' The allowed line fields are the base invoice fields, plus LineRefFields when a
            ' callback is given, plus slab and branch fields. native_line_id is allowed only for
            ' desktop lines.
            Dim lineFields As IEnumerable(Of String) = WithDesktopSlabLineFields(
                If(lineRefs IsNot Nothing, InvoiceLineFields.Concat(LineRefFields),
                   InvoiceLineFields))
            Allow(line, linePrefix, If(desktopLines,
                WithDesktopBranchLineFields(lineFields).Concat(New String() {"native_line_id"}).ToArray(),
                WithDesktopBranchLineFields(lineFields).ToArray()))
            ' The caller's callback sees each line only after the field whitelist has passed.
            If lineRefs IsNot Nothing Then lineRefs(line, linePrefix)

            ' A zero native id is not tracked, so many lines may carry 0. A repeated positive id
            ' is rejected.
            Dim nativeId As Long = If(desktopLines, NativeLineIdOf(line, linePrefix), 0L)
            If nativeId > 0 AndAlso Not seenNativeIds.Add(nativeId) _
                Then Throw New SilaWebRejection("WEB_DUPLICATE_LINE",
                                                linePrefix & "native_line_id")
            ' The entry is added before the drop test so that removing the last element on a
            ' negative line keeps the list aligned with draft.Items.
            nativeLines.Add(nativeId)
            ' line_id is required, at most 40 characters and unique within the request.
            Dim lineKey As String = Text(line, "line_id", 40, linePrefix & "line_id")
            If lineKey = "" OrElse Not seenLines.Add(lineKey) _
                Then Throw New SilaWebRejection("WEB_DUPLICATE_LINE",
                                                linePrefix & "line_id")

            Dim itemId As Integer = Id(line, "item_id", linePrefix & "item_id",
                                       True)
            Dim unitId As Integer = Id(line, "unit_id", linePrefix & "unit_id",
                                       True)
            ' Without the price permission an absent price is filled from the price rule.
            Dim blankPrice As Boolean = line("price") Is Nothing AndAlso
                Not user.Can("sales.showprice.access")

            ' 6) Quantity and price; a negative line is dropped.
            Dim quantity As Decimal = DesktopLineAmount(line, "quantity",
                                                         linePrefix & "quantity")
            ' A blank price starts at zero and is replaced by the rule price in step 13.
            Dim linePrice As Decimal = If(blankPrice, 0D,
                DesktopLineAmount(line, "price", linePrefix & "price"))
            ' Lines with a negative quantity or price are dropped without error when
            ' DesktopNegativeLine says so. Their nativeLines entry is removed, and no draft item
            ' is added.
            If DesktopNegativeLine(linePrefix & "quantity", quantity) _
                OrElse DesktopNegativeLine(linePrefix & "price", linePrice) _
                Then
                nativeLines.RemoveAt(nativeLines.Count - 1)
                Continue For
            End If
            ' A zero quantity is always rejected, even for desktop requests.
            If Decimal.Compare(quantity, 0D) <= 0 Then _
                Throw New SilaWebRejection("WEB_QUANTITY_REQUIRED",
                                            linePrefix & "quantity")
            ' keptFree applies only to an explicit zero price that KeptZeroPriceLine accepts for
            ' this native line and item. Such lines also skip the price-rule check below.
            Dim keptFree As Boolean = Not blankPrice AndAlso
                Decimal.Compare(linePrice, 0D) = 0 AndAlso
                KeptZeroPriceLine(c, tx, nativeId, itemId)
            ' Work orders (kind 17 with work orders active) may carry zero prices.
            Dim workOrder As Boolean =
                kind = 17 AndAlso
                VelratoOrderWorkflowSettings.WorkOrdersActive(c, tx)
            ' A zero or negative price is rejected unless the line is kept free, left blank, a
            ' work order, or part of a desktop request.
            If Decimal.Compare(linePrice, 0D) <= 0 AndAlso Not keptFree _
                AndAlso Not blankPrice AndAlso Not workOrder _
                AndAlso Not desktopRequestActive _
                Then Throw New SilaWebRejection("WEB_PRICE_REQUIRED",
                                                linePrefix & "price")

            ' The item must exist, not be deleted, and own the given unit with a positive
            ' UnitKmia. Anything else returns no row and fails the single-row check.
            Dim state As DataTable = VelratoStoreRepository.Table(c, tx,
                "SELECT i.ItemName,ISNULL(i.ItemCost,0) ItemCost," &
                "ISNULL(i.ItemType,N'') ItemType," &
                "ISNULL(i.ItemHasSerialNumber,0) HasSerial," &
                "ISNULL(i.ItemHasSlahia,0) HasExpiry," &
                "ISNULL(i.ItemStopPay,0) StopPay," &
                "ISNULL(i.ItemStopHaraka,0) StopMovement," &
                "u.UnitKmia,ISNULL(u.UnitSar,0) UnitSar," &
                "ISNULL(i.ItemSarJ,0) ItemSarJ,ISNULL(i.ItemSarJJ,0) ItemSarJJ," &
                "i.ItemCurrID," &
                "(SELECT TOP(1) cr.CurrSarf FROM dbo.TblCurrency cr " &
                "WHERE cr.CurrID=i.ItemCurrID) ItemCurrRate " &
                "FROM dbo.TblItem i JOIN dbo.TblUnity u ON u.ItemID=i.ItemID " &
                "WHERE i.ItemID=@i AND u.UnitID=@u AND ISNULL(i.Del,0)=0 " &
                "AND u.UnitKmia>0", "@i", itemId, "@u", unitId)
            If state.Rows.Count <> 1 _
                Then Throw New SilaWebRejection("WEB_ITEM_OR_UNIT_UNAVAILABLE",
                                                 linePrefix & "item_id")
            Dim itemState As DataRow = state.Rows(0)
            ' An item whose movement is stopped is rejected unless DesktopWaits lets it through.
            If Convert.ToInt64(itemState("StopMovement")) = 1 _
                AndAlso Not DesktopWaits("WEB_ITEM_MOVEMENT_STOPPED",
                                         linePrefix & "item_id") _
                Then Throw New SilaWebRejection("WEB_ITEM_MOVEMENT_STOPPED",
                                                 linePrefix & "item_id")
            Dim hasSlahia As Boolean = Convert.ToInt64(itemState("HasExpiry")) <> 0
            ' Expiry: an explicit date, or the nearest lot in the store for a required one.
            Dim expiry As Date? = Nothing
            Dim expiryNotApplicable As Boolean = False
            ' For offline purchases, an expiry sent for an item without expiry, or with expiry
            ' dates disabled, is ignored instead of rejected.
            If offline AndAlso kind = 2 AndAlso Present(line, "expiry") Then
                If Not expiryEnabled.HasValue _
                    Then expiryEnabled = ExpiryDatesEnabled(c, tx)
                expiryNotApplicable = Not hasSlahia OrElse Not expiryEnabled.Value
            End If
            ' Otherwise an explicit expiry needs both the item flag and the global setting.
            ' Non-purchase lines of expiry items without a date take NearestExpiry from the chosen
            ' store, while purchases never get an automatic date.
            If Present(line, "expiry") AndAlso Not expiryNotApplicable Then
                If Not hasSlahia _
                    Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE",
                                                     linePrefix & "expiry")
                If Not expiryEnabled.HasValue _
                    Then expiryEnabled = ExpiryDatesEnabled(c, tx)
                If Not expiryEnabled.Value _
                    Then Throw New SilaWebRejection("WEB_EXPIRY_NOT_ENABLED",
                                                     linePrefix & "expiry")
                expiry = DateOf(line, "expiry", linePrefix & "expiry", True)
            ElseIf hasSlahia AndAlso kind <> 2 Then
                If Not expiryEnabled.HasValue Then _
                    expiryEnabled = ExpiryDatesEnabled(c, tx)
                If expiryEnabled.Value Then expiry = NearestExpiry(c, tx,
                                                                   itemId, storeId)
            End If

            ' 7) Serial numbers.
            Dim hasSerial As Boolean = Convert.ToInt64(itemState("HasSerial")) <> 0
            Dim serials As List(Of String) = Nothing
            ' The license is looked up only when a line could use serials, so that
            ' serialsLicensed.Value below is read only after it has been set.
            If hasSerial OrElse (desktopRequestActive AndAlso Present(line, "serials")) Then
                If Not serialsLicensed.HasValue Then _
                    serialsLicensed = SerialNumbersLicensed()
            End If
            ' Desktop requests that send serials while serials are unlicensed have them ignored.
            Dim serialNotApplicable As Boolean = desktopRequestActive AndAlso
                Present(line, "serials") AndAlso Not serialsLicensed.Value
            If Present(line, "serials") AndAlso Not serialNotApplicable Then
                ' Web requests are rejected when they send serials for an item without serials, or
                ' when serials are unlicensed. Desktop requests keep them.
                If Not hasSerial OrElse Not serialsLicensed.Value Then
                    If Not desktopRequestActive _
                        Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE",
                                                        linePrefix & "serials")
                End If
                ' SerialsOf shares seenSerials across all lines, so the same serial cannot appear
                ' on two lines of one request.
                serials = SerialsOf(line, linePrefix, seenSerials)
            End If

            ' 8) Barcode.
            Dim barcodeId As Long = 0
            If Present(line, "barcode_id") _
                Then barcodeId = Id(line, "barcode_id",
                                     linePrefix & "barcode_id", True)

            ' 9) Slab dimensions are validated when present.
            Dim axisNames As String() = {"length", "width", "height", "count"}
            ' Each present dimension is only validated here; the returned amount is not kept in
            ' this loop.
            For Each axisName As String In axisNames
                If Present(line, axisName) Then
                    Amount(line, axisName, linePrefix & axisName, True)
                End If
            Next

            ' 10) Items stopped for sale.
            If kind = 1 AndAlso Convert.ToInt64(itemState("StopPay")) <> 0 _
                AndAlso Not DesktopWaits("WEB_ITEM_SALE_STOPPED",
                                         linePrefix & "item_id") _
                Then Throw New SilaWebRejection("WEB_ITEM_SALE_STOPPED",
                                                 linePrefix & "item_id")

            ' 10b) The item must belong to the book's item scope.
            If enforceSheetScope Then
                ' An item passes when the scope view exists and lists it for this book.
                If (Not floatingItemsAllowed OrElse CountOf(c, tx, "SELECT COUNT(*) " &
                       "FROM dbo.ViewItemEffectiveSheetScope cs " &
                       "WHERE cs.SheetID=@s AND cs.ItemID=@i", "@s", realSheet,
                       "@i", itemId) = 0) _
                    AndAlso Not DesktopWaits("WEB_ITEM_OUTSIDE_BOOK",
                                             linePrefix & "item_id") _
                    Then Throw New SilaWebRejection("WEB_ITEM_OUTSIDE_BOOK",
                                                     linePrefix & "item_id")
            End If

            ' 11) Repeated (item, unit, expiry) lines.
            Dim lineKeyItem As String = String.Concat(itemId.ToString(
                CultureInfo.InvariantCulture), ":", unitId.ToString(
                CultureInfo.InvariantCulture), If(expiry.HasValue,
                String.Concat(":", expiry.Value.ToString("yyyy-MM-dd",
                CultureInfo.InvariantCulture)), ""))
            ' Example key: item 15, unit 3 without expiry gives "15:3", and the same pair with an
            ' expiry gets ":yyyy-MM-dd" appended, making a distinct key. Because of AndAlso, keys
            ' are recorded only for lines that reach Add, so lines of ItemType "1", lines of an
            ' allowed slab repeat, and all lines when repeats are allowed are never recorded.
            If Not allowRepeatedItem AndAlso
                Convert.ToString(itemState("ItemType")) <> "1" AndAlso
                Not DesktopSlabRepeatAllowed(line) AndAlso Not seenItemKeys.Add(lineKeyItem) AndAlso
                Not DesktopWaits("WEB_ITEM_REPEATED",
                                 linePrefix & "item_id") _
                Then Throw New SilaWebRejection("WEB_ITEM_REPEATED",
                                                 linePrefix & "item_id")

            ' 12) Serial count against the quantity in base units.
            Dim unitFactor As Decimal = Convert.ToDecimal(itemState("UnitKmia"))
            ' Serials are compared with the quantity in base units. For quantity 2 of a unit with
            ' UnitKmia 12 (24 units), 25 serials are rejected and 20 are noted as a mismatch.
            ' Without sent serials, an existing native line counts its stored rows.
            If hasSerial AndAlso serialsLicensed.Value Then
                Dim rowCount As Integer = If(serials IsNot Nothing,
                    serials.Count,
                    If(nativeId > 0 AndAlso ObjectExists(c, tx,
                        "dbo.TblSerialNumber"),
                       CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblSerialNumber " &
                                      "WHERE ItemIDNumber=@n", "@n", nativeId),
                       0))
                If Decimal.Compare(rowCount, quantity * unitFactor) > 0 _
                    Then Throw New SilaWebRejection("WEB_SERIAL_COUNT",
                                                    linePrefix & "serials")
                If Decimal.Compare(rowCount, quantity * unitFactor) <> 0 _
                    Then serialMismatches.Add(linePrefix & "serials")
            End If

            ' 13) Price against the book's price rule.
            If blankPrice AndAlso PriceIsFree(user, itemState) _
                Then Throw New SilaWebRejection("WEB_PRICE_REQUIRED",
                                                 linePrefix & "price")
            ' Free-price items and kept-free lines skip the rule check. A blank price on a
            ' free-price item has already been rejected just above.
            If Not keptFree AndAlso Not PriceIsFree(user, itemState) Then
                If Not priceRule.Supported _
                    Then Throw New SilaWebRejection(
                        "WEB_PRICE_TYPE_UNSUPPORTED", linePrefix & "price")
                ' A rule that yields no expected price is treated as unsupported for this line.
                Dim expectedPrice As Decimal? = ExpectedUnitPrice(c, tx, kind,
                    priceRule, itemState, itemId, unitId, unitFactor,
                    currencyId, rate, taqreep)
                If Not expectedPrice.HasValue _
                    Then Throw New SilaWebRejection("WEB_PRICE_TYPE_UNSUPPORTED",
                                                    linePrefix & "price")
                ' A blank price takes the rule price. A zero or negative rule price is rejected
                ' unless this is a desktop request.
                If blankPrice Then
                    If Decimal.Compare(expectedPrice.Value, 0D) <= 0 AndAlso
                        Not desktopRequestActive _
                        Then Throw New SilaWebRejection("WEB_PRICE_REQUIRED",
                                                         linePrefix & "price")
                    linePrice = expectedPrice.Value
                End If
                ' A mismatching price fails unless the rule price is zero and the user may see
                ' prices. Offline requests record the failure in review instead of throwing.
                If Decimal.Compare(linePrice, expectedPrice.Value) <> 0 Then
                    ' A zero rule price may be overridden by a user who sees prices.
                    If Decimal.Compare(expectedPrice.Value, 0D) <> 0 _
                        OrElse Not user.Can("sales.showprice.access") Then
                        If Not offline _
                            Then Throw New SilaWebRejection(
                                "WEB_PRICE_NOT_ALLOWED", linePrefix & "price")
                        ' Offline corrections are held for review.
                        review.Add(New SilaWebRejection(
                                "WEB_PRICE_NOT_ALLOWED", linePrefix & "price"))
                    End If
                End If
            End If

            ' Kmia is the base quantity. LineTotal is rounded to 3 decimals. For a purchase the
            ' cost per base unit is price times rate over UnitKmia, for example 24 × 1.5 / 12 = 3.
            ' Other kinds copy the item's stored cost.
            draft.Items.Add(New VelratoInvoiceEntryLineDraft() With {
                .ItemId = itemId, .ItemName = CStr(itemState("ItemName")),
                .UnitID = unitId, .UnitKmia = unitFactor,
                .FatoraKmia = quantity, .Kmia = quantity * unitFactor,
                .Price = linePrice,
                .LineTotal = Decimal.Round(linePrice * quantity, 3),
                .ItemCost = If(kind = 2,
                               Decimal.Round(linePrice * rate / unitFactor, 6),
                               Convert.ToDecimal(itemState("ItemCost"))),
                .Note = Text(line, "note", 300, linePrefix & "note"),
                .ExpiryDate = expiry, .Serials = serials,
                .BarcodeId = barcodeId})
            ' The branch fields are applied to the item just added, so this call must follow the
            ' Add.
            DesktopBranchLine(c, tx, line, linePrefix, draft.Items(draft.Items.Count - 1))
            ' The slab step gets the whole draft, not just the current line.
            DesktopSlabLine(c, tx, line, linePrefix, draft)
        Next

        ' When every line was dropped as negative, the request fails with the negative-line code
        ' rather than producing an empty draft.
        If draft.Items.Count = 0 _
            AndAlso items.Count > 0 _
            Then Throw New SilaWebRejection(DesktopNegativeLineCode, "lines")

        ' document_id is optional here, and its value is passed on to RequireWebSafeLines.
        RequireWebSafeLines(c, tx, user, sheetRow, draft,
                            Id(body, "document_id", "document_id", False),
                            realSheet)

        ' 14) Discount ceiling.
        Dim subTotal As Decimal = Decimal.Round(draft.Items.Sum(
            Function(l) l.LineTotal), 3)
        ' The discount may not exceed the rounded subtotal unless DesktopWaits lets it through.
        If Decimal.Compare(draft.Discount, subTotal) > 0 _
            AndAlso Not DesktopWaits("WEB_DISCOUNT_EXCEEDS_LIMIT", "discount") _
            Then Throw New SilaWebRejection("WEB_DISCOUNT_EXCEEDS_LIMIT",
                                             "discount")
        ' The percentage check is skipped when the user's maximum is exactly 100 or the subtotal
        ' is zero. For example, a subtotal of 200 with a discount of 30 is 15%, which exceeds a
        ' 10% limit.
        If Decimal.Compare(draft.Discount, 0D) > 0 _
            AndAlso Decimal.Compare(draft.Discount, subTotal) <= 0 _
            AndAlso Decimal.Compare(user.MaxDiscountPercent, 100D) <> 0 _
            AndAlso Decimal.Compare(subTotal, 0D) > 0 _
            AndAlso Decimal.Compare(draft.Discount / subTotal * 100D,
                    user.MaxDiscountPercent) > 0 _
            AndAlso Not DesktopWaits("WEB_DISCOUNT_EXCEEDS_LIMIT", "discount") _
            Then Throw New SilaWebRejection("WEB_DISCOUNT_EXCEEDS_LIMIT",
                                             "discount")

        ' spent is the net total in document currency. The credit checks convert it with the rate,
        ' and the card share is bounded by it.
        Dim spent As Decimal = Decimal.Round(subTotal - draft.Discount, 3)
        ' Purchase: a negative limit caps the balance from below.
        If kind = 2 AndAlso tree IsNot Nothing _
            AndAlso Decimal.Compare(Convert.ToDecimal(tree("CustomerMaxMelsavel")), 0D) < 0 _
            AndAlso Not user.Can("inventory.skipmaxbalance.access") _
            AndAlso Decimal.Compare(Convert.ToDecimal(tree("TreeMelsavel")) -
                Decimal.Round(spent * rate, 3), Convert.ToDecimal(tree("CustomerMaxMelsavel"))) < 0 Then
            ' Example: a balance of -100 and a purchase net of 50 at rate 1 give -150, which is
            ' below a limit of -120, so the request throws online or goes to review offline.
            If Not offline _
                Then Throw New SilaWebRejection("WEB_CREDIT_LIMIT", "account_id")
            review.Add(New SilaWebRejection("WEB_CREDIT_LIMIT", "account_id"))
        End If

        Dim approve As Boolean = False
        ' Only sales get the stock check, the customer credit check and gift lines.
        If kind = 1 Then
            ' Stock is checked unless the book, the user or the settings skip it.
            If Not (Decimal.Compare(NumberOf(sheetRow, "StopFatoraHaraka"), 0D) <> 0 _
                OrElse Decimal.Compare(NumberOf(sheetRow, "SkipCheackItemMelsavel"), 0D) _
                     <> 0 OrElse user.Can("inventory.skipitembalance.access") _
                        OrElse Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, "SELECT " &
                            "COUNT(*) FROM dbo.TblProgSetting WHERE " &
                            "ISNULL(ProgGroupNo,0)=0 AND " &
                            "ISNULL(SkipCheackItemMelsavel,0)<>0")) > 0) _
                Then
                iIndex = -1
                ' Lines are grouped by item alone because the store is the same for every line.
                ' Their base quantities are summed, so 2 boxes of 12 plus 5 pieces request 29
                ' units against the store balance.
                For Each balance In draft.Items.GroupBy(
                        Function(l) New With {Key .Item = l.ItemId, Key .Store = storeId})
                    If Convert.ToString(VelratoStoreRepository.Scalar(c, tx,
                            "SELECT ISNULL(ItemType,N'') FROM " &
                            "dbo.TblItem WHERE ItemID=@i",
                            "@i", balance.Key.Item)) <> "1" Then
                        ' UPDLOCK and HOLDLOCK keep the balance rows locked until the caller's
                        ' transaction ends, so concurrent documents cannot spend the same stock
                        ' before commit.
                        Dim available As Decimal = Convert.ToDecimal(
                            VelratoStoreRepository.Scalar(c, tx,
                            "SELECT ISNULL(SUM(StoreMelsavel),0) FROM " &
                            "dbo.TblStoreItem WITH(UPDLOCK,HOLDLOCK) WHERE " &
                            "ItemID=@i AND StoreID=@s",
                            "@i", balance.Key.Item, "@s", balance.Key.Store))
                        Dim requested As Decimal = balance.Sum(Function(l) l.Kmia)
                        If Decimal.Compare(available, requested) < 0 Then
                            Dim shortItem As Integer = balance.Key.Item
                            Dim shortStore As Integer = balance.Key.Store
                            ' The error points at the first draft line carrying the short item.
                            ' Its index counts kept lines only.
                            Dim blocked As Integer = draft.Items.FindIndex(
                                Function(l) l.ItemId = shortItem _
                                    AndAlso shortStore = storeId)
                            Dim shortage As New SilaWebRejection("WEB_INSUFFICIENT_STOCK",
                                "lines[" & blocked.ToString(
                                CultureInfo.InvariantCulture) & "].quantity")
                            If Not offline Then Throw shortage
                            review.Add(shortage)
                        End If
                    End If
                Next
            End If
            ' Example: a balance of 800 plus a net of 150 at rate 2 (300) gives 1100, which
            ' exceeds a limit of 1000. Only credit sales with a positive group limit are checked.
            If creditSale AndAlso tree IsNot Nothing _
                AndAlso Decimal.Compare(Convert.ToDecimal(tree("CustomerMaxMelsavel")), 0D) > 0 _
                AndAlso Not user.Can("inventory.skipmaxbalance.access") _
                AndAlso Decimal.Compare(Convert.ToDecimal(tree("TreeMelsavel")) +
                    Decimal.Round(spent * rate, 3),
                    Convert.ToDecimal(tree("CustomerMaxMelsavel"))) > 0 Then
                If Not offline _
                    Then Throw New SilaWebRejection("WEB_CREDIT_LIMIT",
                                                    "account_id")
                review.Add(New SilaWebRejection(
                    "WEB_CREDIT_LIMIT", "account_id"))
            End If
            ' Gift lines are added after the stock and credit checks, so those checks do not
            ' include gifts. nativeLines is passed along so the gift step can keep it aligned.
            AddWebGiftLines(c, tx, user, kind, sheetRow, draft,
                            nativeLines, storeId, fixedSheet = 0, desktopLines)
            ' Without an intent, approval follows the approve permission for the kind. Purchases
            ' also need CanPostFromWeb for the book.
            approve = user.Can(SilaPermissionCatalog.DocumentPermissionKey(1L, "approve"))
        ElseIf kind = 3 Then
            approve = user.Can(SilaPermissionCatalog.DocumentPermissionKey(3L, "approve"))
        ElseIf kind = 2 Then
            approve = user.Can(SilaPermissionCatalog.DocumentPermissionKey(2L, "approve")) _
                      AndAlso CanPostFromWeb(c, tx, 2, realSheet)
        End If
        ' An explicit intent overrides that flag. A True intent demands the approve permission and
        ' web posting for the book, while a False intent forces a draft even for users who could
        ' approve.
        If requestedIntent.HasValue Then
            If requestedIntent.Value Then
                Demand(user,
                       SilaPermissionCatalog.DocumentPermissionKey(kind, "approve"),
                       "intent")
                If Not CanPostFromWeb(c, tx, kind, realSheet) _
                    Then Throw New SilaWebRejection("WEB_APPROVE_IN_DESKTOP",
                                                    "intent")
            End If
            approve = requestedIntent.Value
        End If

        ' Card share of the total: the explicit amount, or the whole net total.
        Dim cardCash As Decimal = 0D
        ' The card share is the explicit amount or the whole net total, and must lie in (0,
        ' spent]. In mixed mode it must be strictly below spent, so with a net of 100 a card
        ' amount of 40 passes and 100 is rejected.
        If cardTreeID > 0 AndAlso cardMode <> "" Then
            cardCash = If(cardAmount.HasValue, cardAmount.Value, spent)
            If Decimal.Compare(cardCash, 0D) <= 0 _
                OrElse Decimal.Compare(cardCash, spent) > 0 _
                OrElse (cardMode = "mixed" AndAlso
                        Decimal.Compare(cardCash, spent) >= 0) _
                Then Throw New SilaWebRejection("WEB_CARD_AMOUNT_INVALID",
                                                "payment.card_amount")
        End If

        ' Any review entry forces an unposted document, overriding even a True intent.
        If review.Count > 0 Then approve = False
        ' Serial mismatches block only documents that would be posted, and users with the
        ' skip-serial permission bypass even that.
        If approve AndAlso serialMismatches.Count > 0 _
            AndAlso Not user.Can("sales.skipserial.access") _
            Then Throw New SilaWebRejection("WEB_SERIAL_COUNT",
                                            serialMismatches(0))

        ' 15) Maintenance contracts.
        Dim maintenance As WebMaintenance = ReadMaintenance(body, sheetRow)
        ' Maintenance is applied after all other lines exist and receives nativeLines so that it
        ' can keep the pairing.
        ApplyMaintenance(c, tx, maintenance, draft, nativeLines)

        ' The draft items and the native ids must still pair one-to-one after drops, gifts and
        ' maintenance.
        If nativeLines.Count <> draft.Items.Count _
            Then Throw New InvalidOperationException("WEB_LINE_IDENTITY_ALIGNMENT")

        ' Expenses are read last, from the body and the raw items array.
        Return New PreparedInvoice() With {.Draft = draft, .CashBox = cashBox,
               .CreditSale = creditSale, .Post = approve, .SheetRow = sheetRow,
               .CardTreeID = cardTreeID, .CardAmount = cardCash,
               .Review = review, .NativeIds = nativeLines,
               .Expenses = ReadWebExpenses(c, tx, user, body, kind, items),
               .Maintenance = maintenance}
    End Function

End Class
