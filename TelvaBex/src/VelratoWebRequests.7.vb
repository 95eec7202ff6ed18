' Validates a JSON stock-document request and writes it as a new or replacement invoice, using the
' connection and transaction the caller supplies. SaveStockDocument first checks the envelope
' fields, permissions, book sheet, account, currency, stores and cost center. It then walks every
' line to resolve the item and unit row, apply the stop, scope, repeat and pricing rules, and
' build a VelratoInvoiceEntryDraft. For desktop offline captures, many problems go into a reasons
' list instead of throwing, and any collected reason stops the document from posting. After
' SilaInvoiceEntryService saves or replaces the draft, tagging, due date, maintenance history,
' offline completion and auto-purchase run against the saved IDs, and the shared
' desktopRequestActive flag relaxes many checks throughout.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Security.Cryptography
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

#Region " Header fields "

#End Region

#Region " Shared stock-document core "

    ''' <summary>
    ''' Three modes: online create (request and edit both Nothing), offline create (request given,
    ''' edit Nothing) and edit (edit given). Returns the saved document's Outcome, or an earlier
    ''' Outcome when the offline capture turns out to be a duplicate.
    ''' </summary>
    Private Shared Function SaveStockDocument(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject, kind As Integer, Optional request As DataRow = Nothing, Optional edit As DocTarget = Nothing, Optional editPost As Boolean = False) As Outcome
        ' kindRule decides the account rule, pricing mode, discount and stock checks, stop-pay
        ' handling and web approval for this kind.
        Dim kindRule As StockKind = StockKindOf(kind)
        Dim inTransit As Boolean? = ReadInTransit(body, kind)
        ' A request row together with an edit target counts as an edit, not an offline create.
        Dim offlineCreate As Boolean = request IsNot Nothing AndAlso edit Is Nothing
        ' The top-level field whitelist is applied only when creating; edits skip it here.
        If edit Is Nothing Then
            Dim allowed As String()
            If Not offlineCreate Then
                allowed = StockCreateFields
            Else
                Dim extra As IEnumerable(Of String)
                ' Without a desktop request, offline creates may add only the offline and
                ' account_ref fields.
                If Not desktopRequestActive Then
                    extra = New String() {"offline", "account_ref"}
                Else
                    Dim desktopExtra As IEnumerable(Of String) = (New String() {"offline", "account_ref", "rate", "approve", "party_ref"}).Concat(DesktopBranchFields)
                    ' The marble field is allowed only for kinds 5 and 17.
                    Dim marbleFields As String() = If(kind = 5 OrElse kind = 17, New String() {"marble"}, New String() {})
                    extra = desktopExtra.Concat(marbleFields)
                End If
                allowed = StockCreateFields.Concat(extra).ToArray()
            End If
            Allow(body, "", allowed)
        End If
        ' A kind with no create permission key is rejected even when editing, before any other
        ' check runs.
        Dim createKey As String = SilaPermissionCatalog.DocumentPermissionKey(kind, "create")
        If createKey = "" Then
            Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "kind")
        End If
        ' The create permission is demanded only for new documents, but the kind's entry key below
        ' is demanded in every mode.
        If edit Is Nothing Then
            DemandKind(user, createKey)
        End If
        If kindRule.EntryKey <> "" Then
            DemandKind(user, kindRule.EntryKey)
        End If
        ' capture is non-Nothing only for offline creates, and many later branches depend on that.
        Dim capture As OfflineCapture = If(offlineCreate, OfflineOf(body), Nothing)
        ' desktopLines turns on the serials, expiry and branch line fields and the desktop
        ' stock-line handling.
        Dim desktopLines As Boolean = (capture IsNot Nothing AndAlso IsDesktopRow(request)) OrElse (edit IsNot Nothing AndAlso desktopRequestActive)
        If capture IsNot Nothing Then
            ' The capture is stamped before the duplicate lookup, and a duplicate returns its
            ' existing Outcome without saving anything.
            StampOffline(c, tx, request, capture)
            Dim duplicate As Outcome = OfflineDuplicate(c, tx, request, capture, LockFamilyInvoice, kind)
            If duplicate IsNot Nothing Then
                Return duplicate
            End If
        End If
        ' Both header references are resolved before any id field is read from the body below.
        ResolveHeaderRef(c, tx, request, body, capture, "account_ref")
        ResolveHeaderRef(c, tx, request, body, capture, "party_ref")
        Dim reasons As New List(Of SilaWebRejection)
        ' Marble data is read only for desktop offline creates of kinds 5 and 17, and its presence
        ' later forces the document to stay unposted.
        Dim marbleData As JObject = If(desktopRequestActive AndAlso offlineCreate AndAlso (kind = 5 OrElse kind = 17), ReadDesktopMarble(body, kind), Nothing)
        Dim sheetID As Integer = Id(body, "sheet_id", "sheet_id", edit IsNot Nothing)
        ' An edit may not move the document to another sheet; the body's sheet_id must equal the
        ' target's SheetID.
        If edit IsNot Nothing AndAlso sheetID <> edit.SheetID Then
            Throw New SilaWebRejection("WEB_SHEET_NOT_ALLOWED", "sheet_id")
        End If
        Dim bookRow As DataRow = Sheet(c, tx, user, sheetID, kind)
        Dim bookSheetID As Integer = CInt(bookRow("SheetID"))
        Dim accountID As Integer = Id(body, "account_id", "account_id", False)
        ' AccountRule "required" demands a positive account_id, "none" forbids one, and any other
        ' value leaves it optional.
        If kindRule.AccountRule = "required" AndAlso accountID <= 0 Then
            Throw New SilaWebRejection("WEB_ACCOUNT_REQUIRED", "account_id")
        End If
        If kindRule.AccountRule = "none" AndAlso accountID > 0 Then
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "account_id")
        End If
        Dim currencyID As Integer = Id(body, "currency_id", "currency_id", True)
        ' Desktop requests take the rate from DocumentRate; other requests use the currency's own
        ' rate.
        Dim docRate As Decimal = If(desktopRequestActive, DocumentRate(c, tx, user, body, currencyID, 0, 0D), Currency(c, tx, currencyID, False))
        ' When an edit keeps the stored currency and the header holds a positive CurrSarf, that
        ' stored rate replaces the one just looked up.
        If edit IsNot Nothing AndAlso currencyID = CInt(NumberOf(edit.Header, "CurrID")) AndAlso NumberOf(edit.Header, "CurrSarf") > 0D Then
            docRate = NumberOf(edit.Header, "CurrSarf")
        End If
        RequireBookCurrency(c, tx, CInt(NumberOf(bookRow, "FatoraCurrID")), currencyID)
        Dim accountRow As DataRow = Nothing
        If accountID > 0 Then
            ' Accounts that DesktopAccountAccepted rejects go through one check. If the book has
            ' tree roots, or the kind's root column on the book is positive, the account must be a
            ' leaf under those roots. Otherwise, if the kind names a root, it must be a card under
            ' that root. Failing both, it need only be a postable leaf.
            If Not DesktopAccountAccepted(c, tx, accountID, "account_id") Then
                If CInt(NumberOf(bookRow, "TreeID_FatoraTree")) > 0 OrElse CInt(NumberOf(bookRow, "TreeID_FatoraTree2")) > 0 OrElse (kindRule.AccountRoot <> "" AndAlso CInt(NumberOf(bookRow, kindRule.AccountRoot)) > 0) Then
                    RequireLeafUnderBookRoots(c, tx, user, bookRow, kind, accountID, "account_id", kindRule.AccountRoot)
                ElseIf kindRule.AccountRoot <> "" Then
                    RequireDocumentCardUnderRoot(c, tx, accountID, kindRule.AccountRoot, "account_id", 0, 0)
                Else
                    RequirePostableLeaf(c, tx, accountID, "account_id")
                End If
            End If
            ' The OUTER APPLY picks the group row with the highest CustomerGroupID, so an account
            ' with no group still returns a row whose group columns are null.
            accountRow = VelratoStoreRepository.Table(c, tx, "SELECT ISNULL(t.TreeCurrID,0) TreeCurrID,cg.FatoraSarType,cg.FatoraAddSarNisba,cg.CustomerGroupID FROM dbo.TblTree t OUTER APPLY(SELECT TOP(1) g.FatoraSarType,g.FatoraAddSarNisba,g.CustomerGroupID FROM dbo.TblCustomerGroupTree gt JOIN dbo.TblCustomerGroup g ON gt.CustomerGroupID=g.CustomerGroupID WHERE gt.TreeID=t.TreeID ORDER BY gt.CustomerGroupID DESC) cg WHERE t.TreeID=@a", New Object() {"@a", accountID}).Rows.Cast(Of DataRow)().FirstOrDefault()
            ' On desktop a missing account row is tolerated, and accountRow stays Nothing for the
            ' price rule below.
            If accountRow Is Nothing AndAlso Not desktopRequestActive Then
                Throw New SilaWebRejection("WEB_ACCOUNT_UNAVAILABLE", "account_id")
            End If
            ' An account currency of 0 means it is not tied to a currency. For example, account
            ' currency 2 with document currency 1 is rejected on the web and accepted on desktop.
            Dim accountCurrency As Integer = If(accountRow Is Nothing, 0, Convert.ToInt32(accountRow("TreeCurrID")))
            If accountCurrency > 0 AndAlso accountCurrency <> currencyID AndAlso Not desktopRequestActive Then
                Throw New SilaWebRejection("WEB_CURRENCY_MISMATCH", "currency_id")
            End If
        End If
        ' Store precedence: the book's store, else the user's store, then a positive store on the
        ' edited header overrides both. A different store_id in the body then needs the
        ' change-store permission and must lie in the user's branch.
        Dim storeID As Integer = CInt(NumberOf(bookRow, "FatoraStoreID"))
        If storeID <= 0 Then
            storeID = user.StoreID
        End If
        If edit IsNot Nothing AndAlso NumberOf(edit.Header, "StoreID") > 0D Then
            storeID = CInt(NumberOf(edit.Header, "StoreID"))
        End If
        Dim requestedStore As Integer = Id(body, "store_id", "store_id", False)
        ' A body store equal to the current choice needs no permission. For example, header store
        ' 7 with body store 7 skips the demand.
        If requestedStore > 0 AndAlso requestedStore <> storeID Then
            Demand(user, "inventory.changestore.access", "store_id")
            storeID = requestedStore
            RequireStoreInBranch(c, tx, user, storeID, "store_id")
        End If
        ' Whichever store was chosen must exist, whatever its source.
        RequireStore(c, tx, storeID, "store_id")
        Dim toStoreID As Integer = 0
        ' Only kind 10 takes a destination store; it is required and must differ from the source.
        ' Every other kind rejects the field if it is present at all.
        If kind = 10 Then
            toStoreID = Id(body, "to_store_id", "to_store_id", True)
            RequireStore(c, tx, toStoreID, "to_store_id")
            If toStoreID = storeID Then
                Throw New SilaWebRejection("WEB_TRANSFER_SAME_STORE", "to_store_id")
            End If
        ElseIf body("to_store_id") IsNot Nothing Then
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "to_store_id")
        End If
        ' For edits the header's TreeCostID always wins, even when it is 0, replacing the book or
        ' user value.
        Dim costCenterID As Integer = CInt(NumberOf(bookRow, "FatoraTreeCostID"))
        If costCenterID <= 0 Then
            costCenterID = user.TreeCostID
        End If
        If edit IsNot Nothing Then
            costCenterID = CInt(NumberOf(edit.Header, "TreeCostID"))
        End If
        ' RequireCostCenter receives only whether the chosen id is non-positive, not the id
        ' itself.
        RequireCostCenter(c, tx, user, costCenterID <= 0, "sheet_id")
        RequireOrderLink(c, tx, user, kind, OrderLinkKept(body, If(edit IsNot Nothing, edit.Header, Nothing)))
        Dim rounding As Boolean = TaqreepOn(c, tx, user)
        Dim priceRule As DesktopPriceRule = ResolveDesktopPriceRule(kindRule.Pricing, kind, bookRow, user, accountRow)
        Dim priceType As Integer = priceRule.PriceType
        Dim bookItemScope As Boolean = NumberOf(bookRow, "AllowFatoraItemGroupSheet") <> 0D
        Dim scopeViewExists As Boolean = bookItemScope AndAlso ObjectExists(c, tx, "dbo.ViewItemEffectiveSheetScope")
        ' allowRepeat comes from the program settings row; when it is off, seenItems catches
        ' repeated item and unit pairs in the loop below.
        Dim allowRepeat As Boolean = NumberOf(ProgRow(c, tx, user), "AlowRepeateItem") <> 0D
        Dim seenItems As New HashSet(Of String)(StringComparer.Ordinal)
        Dim discount As Decimal = Amount(body, "discount", "discount", False)
        ' A positive discount on a kind that disallows discounts is rejected except on desktop
        ' requests.
        If discount > 0D AndAlso Not kindRule.AllowDiscount AndAlso Not desktopRequestActive Then
            Throw New SilaWebRejection("WEB_DISCOUNT_NOT_ALLOWED", "discount")
        End If
        Dim draft As New VelratoInvoiceEntryDraft() With {
            .MainFormType = kind,
            .SheetId = bookSheetID,
            .StoreId = storeID,
            .AccountId = accountID,
            .CurrID = currencyID,
            .CurrSarf = docRate,
            .CostCenterId = costCenterID,
            .FatoraSarType = If(kindRule.Pricing = "sale" OrElse kindRule.Pricing = "stock", priceType, 0),
            .Discount = discount,
            .Note = Text(body, "note", 500, "note")}
        Dim lineArray As JArray = TryCast(body("lines"), JArray)
        ' Between 1 and MaxLinesOf(ImportMaxDocumentRows) lines are accepted; a missing, non-array
        ' or empty lines value is rejected the same way.
        If lineArray Is Nothing OrElse lineArray.Count < 1 OrElse lineArray.Count > MaxLinesOf(ImportMaxDocumentRows) Then
            Throw New SilaWebRejection("WEB_LINES_REQUIRED", "lines")
        End If
        ' Users without the change-price permission get screen price context for sale and stock
        ' pricing, and cost context for purchase and stock pricing; stock pricing loads both.
        If kindRule.Pricing = "sale" OrElse kindRule.Pricing = "stock" Then
            If Not user.Can("sales.changeprice.access") Then
                LoadScreenPriceContext(c, tx, priceRule, lineArray, accountID, currencyID, DesktopCapturedUtc(request))
            End If
        End If
        ' The capture time is stamped on the rule in every pricing mode, including modes that
        ' skipped the screen price load.
        priceRule.CapturedUtc = DesktopCapturedUtc(request)
        If kindRule.Pricing = "purchase" OrElse kindRule.Pricing = "stock" Then
            If Not user.Can("sales.changeprice.access") Then
                LoadDesktopCostContext(c, tx, priceRule, lineArray)
            End If
        End If
        ' Cost-priced kinds take no price or expense_percent on a line, because the price is
        ' derived from the item cost.
        Dim lineFields As String() = If(kindRule.Pricing = "cost",
            New String() {"line_id", "item_id", "unit_id", "quantity", "note"},
            New String() {"line_id", "item_id", "unit_id", "quantity", "price", "note", "expense_percent"})
        ' native_line_id is accepted only on edits whose body carries an invoice-entry intent.
        Dim nativeLines As Boolean = edit IsNot Nothing AndAlso ReadInvoiceEntryIntent(body).HasValue
        If nativeLines Then
            lineFields = lineFields.Concat(New String() {"native_line_id"}).ToArray()
        End If
        If desktopLines Then
            lineFields = lineFields.Concat(New String() {"serials", "expiry"}).Concat(DesktopBranchLineFields).ToArray()
        End If
        ' nativeLineIDs must stay parallel to draft.Items: each accepted line adds one entry, each
        ' skipped line removes its entry, and the invariant is checked after maintenance.
        Dim nativeLineIDs As New List(Of Long)
        Dim seenNative As New HashSet(Of Long)
        Dim seenLineIDs As New HashSet(Of String)(StringComparer.Ordinal)
        Dim stockLines As New DesktopStockLines()
        Dim lineIndex As Integer = -1
        For Each lineToken As JToken In lineArray
            lineIndex += 1
            ' The prefix scopes rejection paths; for example, the third line's quantity is
            ' reported as "lines[2].quantity".
            Dim prefix As String = "lines[" & lineIndex.ToString(CultureInfo.InvariantCulture) & "]."
            Dim lineObject As JObject = TryCast(lineToken, JObject)
            If lineObject Is Nothing Then
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "lines")
            End If
            ' Offline captures may also send line reference fields, which ResolveLineItemRef
            ' resolves before item_id is read.
            Allow(lineObject, prefix, If(capture IsNot Nothing, lineFields.Concat(LineRefFields), lineFields))
            If capture IsNot Nothing Then
                ResolveLineItemRef(c, tx, request, lineObject, capture, prefix)
            End If
            Dim nativeLineID As Long = If(nativeLines, NativeLineIdOf(lineObject, prefix), 0L)
            ' Only positive native IDs are checked for duplicates; 0 marks a new line and may
            ' repeat.
            If nativeLineID > 0L AndAlso Not seenNative.Add(nativeLineID) Then
                Throw New SilaWebRejection("WEB_DUPLICATE_LINE", prefix & "native_line_id")
            End If
            nativeLineIDs.Add(nativeLineID)
            Dim lineID As String = Text(lineObject, "line_id", 40, prefix & "line_id")
            ' line_id is mandatory and unique by ordinal comparison, so "A" and "a" count as
            ' different lines.
            If lineID = "" OrElse Not seenLineIDs.Add(lineID) Then
                Throw New SilaWebRejection("WEB_DUPLICATE_LINE", prefix & "line_id")
            End If
            Dim itemID As Integer = Id(lineObject, "item_id", prefix & "item_id", True)
            Dim unitID As Integer = Id(lineObject, "unit_id", prefix & "unit_id", True)
            Dim lineQuantity As Decimal = DesktopLineAmount(lineObject, "quantity", prefix & "quantity")
            ' A quantity that DesktopNegativeLine accepts skips the line entirely, and the native
            ' ID just added is removed to keep the lists aligned.
            If DesktopNegativeLine(prefix & "quantity", lineQuantity) Then
                nativeLineIDs.RemoveAt(nativeLineIDs.Count - 1)
            Else
                If lineQuantity <= 0D Then
                    Throw New SilaWebRejection("WEB_QUANTITY_REQUIRED", prefix & "quantity")
                End If
                ' The item must not be deleted, and the unit must belong to it with a positive
                ' UnitKmia; anything other than exactly one row is rejected.
                Dim itemTable As DataTable = VelratoStoreRepository.Table(c, tx, "SELECT i.ItemName,ISNULL(i.ItemCost,0) ItemCost,ISNULL(i.ItemType,N'') ItemType,ISNULL(i.ItemHasSerialNumber,0) HasSerial,ISNULL(i.ItemHasSlahia,0) HasExpiry,ISNULL(i.ItemStopPay,0) StopPay,ISNULL(i.ItemStopHaraka,0) StopMovement,u.UnitKmia,ISNULL(u.UnitSar,0) UnitSar,ISNULL(i.ItemSarJ,0) ItemSarJ,ISNULL(i.ItemSarJJ,0) ItemSarJJ,i.ItemCurrID,(SELECT TOP(1) cr.CurrSarf FROM dbo.TblCurrency cr WHERE cr.CurrID=i.ItemCurrID) ItemCurrRate FROM dbo.TblItem i JOIN dbo.TblUnity u ON u.ItemID=i.ItemID WHERE i.ItemID=@i AND u.UnitID=@u AND ISNULL(i.Del,0)=0 AND u.UnitKmia>0", New Object() {"@i", itemID, "@u", unitID})
                If itemTable.Rows.Count <> 1 Then
                    Throw New SilaWebRejection("WEB_ITEM_OR_UNIT_UNAVAILABLE", prefix & "item_id")
                End If
                Dim itemRow As DataRow = itemTable.Rows(0)
                ' Here and in the later checks, a True result from DesktopWaits lets the line
                ' continue instead of throwing.
                If Convert.ToInt64(itemRow("StopMovement")) = 1L AndAlso Not DesktopWaits("WEB_ITEM_MOVEMENT_STOPPED", prefix & "item_id") Then
                    Throw New SilaWebRejection("WEB_ITEM_MOVEMENT_STOPPED", prefix & "item_id")
                End If
                Dim lineExpiry As Date? = Nothing
                Dim lineSerials As List(Of String) = Nothing
                ' Desktop lines collect expiry and serials through DesktopStockLine's out
                ' arguments; without desktop lines, serial-tracked or expiry-tracked items cannot
                ' be entered at all.
                If desktopLines Then
                    DesktopStockLine(c, tx, kind, storeID, lineObject, prefix, itemID, itemRow, lineQuantity, stockLines, lineExpiry, lineSerials)
                ElseIf Convert.ToInt64(itemRow("HasSerial")) <> 0L OrElse Convert.ToInt64(itemRow("HasExpiry")) <> 0L Then
                    Throw New SilaWebRejection("WEB_SERIAL_OR_EXPIRY_REQUIRED", prefix & "item_id")
                End If
                ' The stop-pay flag is enforced only for kinds whose rule sets StopPay.
                If kindRule.StopPay AndAlso Convert.ToInt64(itemRow("StopPay")) <> 0L AndAlso Not DesktopWaits("WEB_ITEM_SALE_STOPPED", prefix & "item_id") Then
                    Throw New SilaWebRejection("WEB_ITEM_SALE_STOPPED", prefix & "item_id")
                End If
                If bookItemScope Then
                    ' If the scope view does not exist, every item counts as outside the book.
                    If Not scopeViewExists OrElse CountOf(c, tx, "SELECT COUNT(*) FROM dbo.ViewItemEffectiveSheetScope cs WHERE cs.SheetID=@s AND cs.ItemID=@i", New Object() {"@s", bookSheetID, "@i", itemID}) = 0 Then
                        If Not DesktopWaits("WEB_ITEM_OUTSIDE_BOOK", prefix & "item_id") Then
                            Throw New SilaWebRejection("WEB_ITEM_OUTSIDE_BOOK", prefix & "item_id")
                        End If
                    End If
                End If
                ' Items of ItemType "1" are exempt. The key is item:unit, with ":yyyy-MM-dd"
                ' appended when an expiry is known, so item 12 in unit 3 gives "12:3", and the
                ' same item with two different expiries counts as two distinct entries.
                If Not allowRepeat AndAlso Convert.ToString(itemRow("ItemType")) <> "1" Then
                    If Not seenItems.Add(itemID.ToString(CultureInfo.InvariantCulture) & ":" & unitID.ToString(CultureInfo.InvariantCulture) & If(lineExpiry.HasValue, ":" & lineExpiry.Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture), "")) AndAlso Not DesktopWaits("WEB_ITEM_REPEATED", prefix & "item_id") Then
                        Throw New SilaWebRejection("WEB_ITEM_REPEATED", prefix & "item_id")
                    End If
                End If
                Dim unitFactor As Decimal = Convert.ToDecimal(itemRow("UnitKmia"))
                Dim itemCost As Decimal = Convert.ToDecimal(itemRow("ItemCost"))
                Dim unitPrice As Decimal
                Dim lineCost As Decimal
                ' Cost pricing computes round(itemCost / docRate * unitFactor, 3). For example,
                ' cost 10, rate 2 and factor 6 give 30.000.
                If kindRule.Pricing = "cost" Then
                    unitPrice = Decimal.Round(itemCost / docRate * unitFactor, 3)
                ElseIf lineObject("price") Is Nothing AndAlso Not user.Can("sales.showprice.access") AndAlso Not PriceIsFree(user, itemRow) Then
                    If Not priceRule.Supported Then
                        Throw New SilaWebRejection("WEB_PRICE_TYPE_UNSUPPORTED", prefix & "price")
                    End If
                    Dim expectedPrice As Decimal? = ExpectedUnitPrice(c, tx, kind, priceRule, itemRow, itemID, unitID, unitFactor, currencyID, docRate, rounding)
                    ' A missing expected price on a screen-priced line is reported as an
                    ' unsupported price type rather than as a required price.
                    If Not expectedPrice.HasValue AndAlso ScreenPricedLine(kind, priceRule, itemRow, currencyID, docRate) Then
                        Throw New SilaWebRejection("WEB_PRICE_TYPE_UNSUPPORTED", prefix & "price")
                    End If
                    ' An expected price of 0 or less is accepted only on desktop requests.
                    If Not expectedPrice.HasValue OrElse (expectedPrice.Value <= 0D AndAlso Not desktopRequestActive) Then
                        Throw New SilaWebRejection("WEB_PRICE_REQUIRED", prefix & "price")
                    End If
                    unitPrice = expectedPrice.Value
                Else
                    ' An explicit price, or a user allowed to see prices, takes the sent price,
                    ' which is then checked against the rule.
                    unitPrice = DesktopLineAmount(lineObject, "price", prefix & "price")
                    If DesktopNegativeLine(prefix & "price", unitPrice) Then
                        nativeLineIDs.RemoveAt(nativeLineIDs.Count - 1)
                        Continue For
                    End If
                    ' Off desktop, a zero price is allowed only when KeptZeroPriceLine confirms it
                    ' for this native line and item.
                    Dim keptZero As Boolean = unitPrice = 0D AndAlso KeptZeroPriceLine(c, tx, nativeLineID, itemID)
                    If unitPrice <= 0D AndAlso Not keptZero AndAlso Not desktopRequestActive Then
                        Throw New SilaWebRejection("WEB_PRICE_REQUIRED", prefix & "price")
                    End If
                    If Not keptZero AndAlso Not PriceIsFree(user, itemRow) Then
                        If Not priceRule.Supported Then
                            Throw New SilaWebRejection("WEB_PRICE_TYPE_UNSUPPORTED", prefix & "price")
                        End If
                        Dim allowedPrice As Decimal? = ExpectedUnitPrice(c, tx, kind, priceRule, itemRow, itemID, unitID, unitFactor, currencyID, docRate, rounding)
                        If Not allowedPrice.HasValue Then
                            Throw New SilaWebRejection("WEB_PRICE_TYPE_UNSUPPORTED", prefix & "price")
                        End If
                        ' A mismatch is accepted when the allowed price is 0 and the user may see
                        ' prices. Otherwise the web rejects it, while desktop offline rows keep
                        ' the sent price and record a reason that later blocks posting.
                        If unitPrice <> allowedPrice.Value Then
                            If allowedPrice.Value <> 0D OrElse Not user.Can("sales.showprice.access") Then
                                If capture Is Nothing OrElse Not IsDesktopRow(request) Then
                                    Throw New SilaWebRejection("WEB_PRICE_NOT_ALLOWED", prefix & "price")
                                End If
                                reasons.Add(New SilaWebRejection("WEB_PRICE_NOT_ALLOWED", prefix & "price"))
                            End If
                        End If
                    End If
                End If
                ' Kinds costed from price convert the unit price through the rate and factor to a
                ' base-unit cost rounded to 6 places; other kinds use the item's stored cost.
                lineCost = If(kindRule.CostFromPrice, Decimal.Round(SilaItemCostService.ConvertToBaseUnitCost(unitPrice, docRate, unitFactor), 6), itemCost)
                ' Kmia is the quantity times the unit factor. For example, 2.5 at factor 12 gives
                ' 30, and a price of 1.2345 gives LineTotal 3.086 after banker's rounding to 3
                ' places.
                draft.Items.Add(New VelratoInvoiceEntryLineDraft() With {
                    .ItemId = itemID,
                    .ItemName = CStr(itemRow("ItemName")),
                    .UnitID = unitID,
                    .UnitKmia = unitFactor,
                    .FatoraKmia = lineQuantity,
                    .Kmia = lineQuantity * unitFactor,
                    .Price = unitPrice,
                    .LineTotal = Decimal.Round(unitPrice * lineQuantity, 3),
                    .ItemCost = lineCost,
                    .Note = Text(lineObject, "note", 300, prefix & "note"),
                    .ExpiryDate = lineExpiry,
                    .Serials = lineSerials})
                ' Branch line fields are applied to the draft line just added.
                DesktopBranchLine(c, tx, lineObject, prefix, draft.Items(draft.Items.Count - 1))
            End If
        Next
        ' A request whose every line was skipped as negative is rejected as a whole.
        If draft.Items.Count = 0 AndAlso lineArray.Count > 0 Then
            Throw New SilaWebRejection(DesktopNegativeLineCode, "lines")
        End If
        RequireWebSafeLines(c, tx, user, bookRow, draft, Id(body, "document_id", "document_id", False), bookSheetID)
        AddWebGiftLines(c, tx, user, kind, bookRow, draft, nativeLineIDs, storeID, edit Is Nothing, nativeLines)
        Dim expenses As SilaInvoiceEntryService.WebInvoiceExpenses = ReadWebExpenses(c, tx, user, body, kind, lineArray)
        ' Discount checks run on the rounded sum of line totals, so gift lines added above are
        ' included.
        Dim linesTotal As Decimal = Decimal.Round(draft.Items.Sum(Function(l) l.LineTotal), 3)
        If draft.Discount > linesTotal AndAlso Not DesktopWaits("WEB_DISCOUNT_EXCEEDS_LIMIT", "discount") Then
            Throw New SilaWebRejection("WEB_DISCOUNT_EXCEEDS_LIMIT", "discount")
        End If
        ' The percentage cap applies only to kinds with DiscountLimit, and a MaxDiscountPercent of
        ' 100 means no cap. For example, a 30 discount on a 200 total is 15%, which is rejected
        ' when the cap is 10.
        If kindRule.DiscountLimit AndAlso draft.Discount > 0D AndAlso draft.Discount <= linesTotal AndAlso user.MaxDiscountPercent <> 100D AndAlso linesTotal > 0D AndAlso draft.Discount / linesTotal * 100D > user.MaxDiscountPercent AndAlso Not DesktopWaits("WEB_DISCOUNT_EXCEEDS_LIMIT", "discount") Then
            Throw New SilaWebRejection("WEB_DISCOUNT_EXCEEDS_LIMIT", "discount")
        End If
        If kindRule.CheckStock Then
            ' Stock shortfalls become reasons only for offline captures; other requests pass
            ' Nothing.
            RequireStock(c, tx, user, bookRow, draft, storeID, If(capture IsNot Nothing, reasons, Nothing))
        End If
        ' A review supplies the effective date, the shift and any extra reasons; without one, the
        ' date stays unset and the shift is opened at save time.
        Dim review As DesktopReview = ReviewDesktopDocument(c, tx, request, body)
        Dim shiftID As Long = 0L
        Dim effectiveDate As Date? = Nothing
        If review IsNot Nothing Then
            effectiveDate = review.EffectiveDate
            shiftID = OpenShift(c, tx, user, review)
            If desktopLines Then
                DesktopSerialReview(c, tx, kind, draft, review)
            End If
            reasons.AddRange(review.Reasons)
        End If
        Dim approveKey As String = SilaPermissionCatalog.DocumentPermissionKey(kind, "approve")
        Dim post As Boolean
        ' Edits use the caller's editPost. New documents post on an explicit request only when the
        ' user holds the approve permission, the book allows web posting and no reasons were
        ' gathered. Without a request, they post when there is no intent, the kind approves from
        ' the web, the user can approve and no reasons were gathered.
        If edit IsNot Nothing Then
            post = editPost
        Else
            Dim intent As Boolean? = ReadInvoiceEntryIntent(body)
            Dim postRequested As Boolean = InvoicePostRequested(body)
            Dim postField As String = If(intent.HasValue, "intent", "post")
            If postRequested Then
                Demand(user, approveKey, postField)
                If Not CanPostFromWeb(c, tx, kind, bookSheetID) Then
                    Throw New SilaWebRejection("WEB_APPROVE_IN_DESKTOP", postField)
                End If
                post = reasons.Count = 0
            Else
                post = Not intent.HasValue AndAlso kindRule.ApproveFromWeb AndAlso user.Can(approveKey) AndAlso reasons.Count = 0
            End If
        End If
        ' Marble documents are always saved unposted.
        If marbleData IsNot Nothing Then
            post = False
        End If
        Dim editDims As DocDims = If(edit IsNot Nothing, DocDimsOf(edit.Header), Nothing)
        Dim dims As DocDims = ResolveDimensions(c, tx, user, body, "", editDims)
        Dim maintenance As WebMaintenance = ReadMaintenance(body, bookRow)
        ' Maintenance may alter the draft lines, so the native ID alignment is checked after it
        ' runs.
        ApplyMaintenance(c, tx, maintenance, draft, nativeLineIDs)
        If nativeLineIDs.Count <> draft.Items.Count Then
            Throw New InvalidOperationException("WEB_LINE_IDENTITY_ALIGNMENT")
        End If
        Dim header As InvoiceHeaderPatch = ReadInvoiceHeaderV2(c, tx, user, body, kind, bookRow, If(edit IsNot Nothing, edit.Header, Nothing))
        ' The branch patch applies only to new documents; it can override the price type, the cash
        ' box column and any extra header columns.
        Dim branchPatch As DesktopBranchPatch = If(edit Is Nothing, ReadDesktopBranchPatch(c, tx, user, body, kind, bookRow), Nothing)
        If branchPatch IsNot Nothing Then
            If branchPatch.PriceType.HasValue Then
                draft.FatoraSarType = branchPatch.PriceType.Value
            End If
            If branchPatch.CashBox > 0 Then
                header.Columns("TreeID_Khazena") = branchPatch.CashBox
            End If
            For Each column As KeyValuePair(Of String, Object) In branchPatch.Columns
                header.Columns(column.Key) = column.Value
            Next
            Dim laneReasons As New List(Of SilaWebRejection)
            TakeDesktopLaneReasons(laneReasons)
            ' Any lane reason joins the reasons list and cancels posting.
            If laneReasons.Count > 0 Then
                reasons.AddRange(laneReasons)
                post = False
            End If
        End If
        If edit Is Nothing Then
            ' The default expense account is filled only when creating.
            DefaultExpenseAccount(bookRow, kind, header)
        End If
        ApplyHeaderCostCenter(c, tx, user, header, draft)
        ' Without an explicit in-transit value, an edit keeps in-transit when its header's
        ' FatoraType is 3; a new document defaults to False.
        Dim inTransitFlag As Boolean = If(inTransit.HasValue, inTransit.Value, edit IsNot Nothing AndAlso NumberOf(edit.Header, "FatoraType") = 3D)
        ' Shortages are computed from the draft before saving and applied once the saved IDs
        ' exist.
        Dim shortages As List(Of AutoPurchaseShortage) = AutoPurchaseShortages(c, tx, user, kind, bookRow, draft)
        Dim saved As VelratoInvoiceEntrySaveResult
        If edit IsNot Nothing Then
            ' Native line IDs are passed only when the edit carried them, so that replaced lines
            ' can be matched.
            saved = SilaInvoiceEntryService.ReplaceWebStockDocument(c, tx, edit.SheetID, edit.DocumentID, draft, CInt(user.UserNo), toStoreID, post, user.KhazenaID, header.Columns, If(nativeLines, nativeLineIDs, Nothing), expenses, inTransitFlag)
            TagInvoice(c, tx, saved.DocumentType, saved.FatoraID, dims, Not editDims.IsEmpty)
        Else
            ' A new document reuses the review's shift when one exists, otherwise it opens a shift
            ' now.
            Dim saveShift As Long = If(review IsNot Nothing, shiftID, OpenShift(c, tx, user, Nothing))
            saved = SilaInvoiceEntryService.SaveWebStockDocument(c, tx, draft, CInt(user.UserNo), saveShift, toStoreID, post, user.KhazenaID, header.Columns, expenses, inTransitFlag, effectiveDate, If(branchPatch IsNot Nothing, branchPatch.Asserted, Nothing))
            TagInvoice(c, tx, saved.DocumentType, saved.FatoraID, dims, False)
        End If
        If marbleData IsNot Nothing Then
            WriteDesktopMarble(c, tx, request, capture, marbleData, body, saved, reasons)
        End If
        Dim assertedExtra As JObject = DesktopAssertedExtra(saved)
        ' A totals mismatch adds a reason and, through the result below, marks the document as not
        ' posted.
        If saved.TotalsDiffer IsNot Nothing Then
            reasons.Add(New SilaWebRejection(DesktopTotalsDifferCode, "asserted_totals"))
        End If
        ' A refused posting adds its reason and clears post, so the Outcome and offline record
        ' report it as unposted.
        If saved.PostingRefused IsNot Nothing Then
            reasons.Add(New SilaWebRejection(DesktopPostingRefusedCode, saved.PostingRefused))
            post = False
        End If
        ' Kinds 13 and 18 also update the car state for the saved document.
        If kind = 13 OrElse kind = 18 Then
            SilaInvoiceEntryService.ApplyWebCarStateForDocument(c, tx, CInt(user.UserNo), saved.DocumentType, saved.FatoraID, SilaInvoiceEntryService.WebCarStateMode.Saved)
        End If
        ' The due date is derived only when the header did not set EstehqaqDate explicitly.
        If Not header.Has("EstehqaqDate") Then
            ApplyDueDate(c, tx, user, bookRow, kind, saved.DocumentType, saved.FatoraID, accountID)
        End If
        WriteMaintenanceHistory(c, tx, user, bookRow, saved, maintenance)
        Dim result As New Outcome() With {
            .SheetID = saved.DocumentType,
            .DocumentID = saved.FatoraID,
            .DocumentNo = saved.DocumentNo,
            .QaidID = saved.QaidID,
            .Posted = post AndAlso saved.TotalsDiffer Is Nothing}
        ' Offline captures record the saved IDs, every collected reason, the result and the
        ' asserted totals so the capture can be completed.
        If capture IsNot Nothing Then
            CompleteOffline(c, tx, capture, "TblFatora", "FatoraID", saved.FatoraID, saved.DocumentType, reasons, result, DesktopAssertedJson(review, assertedExtra))
        End If
        ' Auto-purchase runs last, using the shortages computed before saving, and may add to the
        ' returned result.
        ApplyAutoPurchase(c, tx, user, body, shortages, saved.DocumentType, saved.FatoraID, result)
        Return result
    End Function

#End Region

End Class
