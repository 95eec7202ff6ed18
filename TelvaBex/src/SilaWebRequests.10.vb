' Works out which price rule an invoice line should be checked against, loads the per-item data
' that rule needs, computes the expected unit price, and inserts free gift lines into a draft.
' ResolveDesktopPriceRule builds a rule from the sheet, the user's sale class and the account,
' then compares it with the screen rule from ScreenPriceRuleOf and returns whichever applies. The
' two Load subs fill the rule's per-item dictionaries once each, guarded by flags on the rule.
' They need to run before ExpectedUnitPrice, or last-sale pricing finds no entry and falls back to
' the shelf price. ExpectedUnitPrice then sends each line either to the screen pricing here or to
' DesktopUnitPriceAt.
Imports System.Data.SqlClient
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

#Region "Item Price"

    Private Shared Function ResolveDesktopPriceRule(site As String, kind As Integer, sh As DataRow,
                                                    user As WebUser, accountRow As DataRow) As DesktopPriceRule
        ' The markup always comes from the sheet; only the price type and Supported flag vary by
        ' site. A stored sheet type is one-based, so 0 means "not set" (sheet type 2 gives price
        ' type 1), while the account's type is used as stored.
        Dim r As New DesktopPriceRule With {.Markup = BookMarkupOf(sh)}
        Dim sheetType = CInt(NumberOf(sh, "FatoraSarType"))
        ' An account counts as having its own additional percent only when the column is non-null
        ' and not blank after trimming; a missing account row yields False and type -1.
        Dim accountSar = accountRow IsNot Nothing AndAlso Not IsDBNull(accountRow("FatoraAddSarNisba")) AndAlso CStr(accountRow("FatoraAddSarNisba")).Trim() <> ""
        Dim accountType = If(accountRow IsNot Nothing AndAlso Not IsDBNull(accountRow("FatoraSarType")), CInt(accountRow("FatoraSarType")), -1)
        ' Priority here is sheet type, then the user's sale class, then the account type; an
        ' account percent with no sheet markup makes the rule unsupported.
        If site = LockFamilyInvoice Then
            If sheetType <> 0 Then
                r.PriceType = sheetType - 1
            ElseIf user.UserSarType <> 0 Then
                r.PriceType = user.UserSarType - 1
            ElseIf accountType >= 0 Then
                r.PriceType = accountType
                If r.Markup = 0 AndAlso accountSar Then r.Supported = False
            End If
            ' For kind 2 the price type is not range-checked; support depends only on there being
            ' a sheet markup or no account percent. Other kinds accept types 0 to 2.
            If kind = 2 Then
                r.Supported = r.Markup <> 0 OrElse Not accountSar
            ElseIf r.PriceType < 0 OrElse r.PriceType > 2 Then
                r.Supported = False
            End If
        ElseIf site = "sale" OrElse site = "stock" Then
            ' saved sale: sheet kind set, else account class
            If sheetType <> 0 Then
                r.PriceType = sheetType - 1
            ElseIf site = "stock" Then
                ' saved sale from stock mode: the mode is the override
                r.PriceType = If(accountType >= 0, accountType, 3)
                If accountType >= 0 AndAlso accountSar AndAlso r.Markup = 0 Then r.Supported = False
            ElseIf user.UserSarType <> 0 Then
                ' saved sale with a departmental sale class
                r.PriceType = user.UserSarType - 1
            ElseIf accountType >= 0 Then
                r.PriceType = accountType
                If accountSar AndAlso r.Markup = 0 Then r.Supported = False
            End If
            ' Sale and stock sites also accept type 3, which the stock fallback assigns when the
            ' account has no type.
            If r.PriceType < 0 OrElse r.PriceType > 3 Then r.Supported = False
        ElseIf site = "purchase" Then
            If accountSar AndAlso r.Markup = 0 Then r.Supported = False
        End If
        ' Cost rules skip the screen comparison entirely and keep the derived rule as is.
        If site = "cost" Then Return r
        ' Saved rows inside a screen window: the screen is the reference.
        Dim screen = ScreenPriceRuleOf(site, kind, sh, user, accountRow, r.Markup, sheetType, accountType)
        ' An unsupported derived rule defers to the screen rule, which may itself be unsupported.
        If Not r.Supported Then Return screen
        If screen.Supported Then
            ' For purchase and kind 2 only a markup difference matters; the screen rule is
            ' returned but carries the derived price type. Example: derived markup 5, screen
            ' markup 0 gives the screen rule with the derived type.
            If site = "purchase" OrElse kind = 2 Then
                If screen.Markup <> r.Markup Then
                    screen.PriceType = r.PriceType
                    Return screen
                End If
            ElseIf screen.PriceType <> r.PriceType OrElse screen.Markup <> r.Markup Then
                Return screen
            End If
        End If
        ' Reached when the screen rule is unsupported or agrees with the derived one.
        Return r
    End Function

    Private Shared Function ScreenPriceRuleOf(site As String, kind As Integer, sh As DataRow,
                                              user As WebUser, accountRow As DataRow,
                                              bookMarkup As Decimal, sheetType As Integer, groupPriceType As Integer) As DesktopPriceRule
        ' Screen rules start from the same book markup and are always flagged Screen, which makes
        ' ScreenPricedLine send their lines to ScreenUnitPrice.
        Dim r As New DesktopPriceRule With {.Screen = True, .Markup = bookMarkup}
        ' Kinds 14, 15 and 16 are treated as stock kinds, which default to price type 3 and let
        ' the customer group override it.
        Dim stockKind = kind = 14 OrElse kind = 15 OrElse kind = 16
        ' autoApply records whether the type was defaulted rather than chosen by the sheet or the
        ' user; only then, or on a sheet without its own percent, does the customer group take
        ' over.
        Dim autoApply As Boolean
        If sheetType <> 0 Then
            r.PriceType = sheetType - 1
            autoApply = False
        ElseIf stockKind Then
            r.PriceType = 3
            autoApply = True
        ElseIf user.UserSarType <> 0 Then
            r.PriceType = user.UserSarType - 1
            autoApply = False
        Else
            r.PriceType = 0
            autoApply = True
        End If
        Dim sheetNoSar = TextOf(sh, "FatoraAddSarNisba").Trim() = ""
        ' the customer group applies to an auto-applied type or a sheet without an additional percent
        If accountRow IsNot Nothing AndAlso accountRow.Table.Columns.Contains("CustomerGroupID") AndAlso
           Not IsDBNull(accountRow("CustomerGroupID")) Then
            If autoApply OrElse sheetNoSar Then
                ' The caller passes the account's price type here; when the account has none (-1)
                ' the group falls back to type 0. A group markup, if present, replaces the book
                ' markup.
                r.PriceType = If(groupPriceType >= 0, groupPriceType, 0)
                Dim groupPercent = GroupMarkupOf(accountRow)
                If groupPercent.HasValue Then r.Markup = groupPercent.Value
            End If
        End If
        If site <> "purchase" Then
            If kind <> 2 OrElse site <> LockFamilyInvoice Then
                ' Outside purchase, and outside kind 2 on LockFamilyInvoice, type 3 is
                ' unsupported, so a stock kind stays unsupported unless the customer group
                ' replaced its type.
                If r.PriceType < 0 OrElse r.PriceType > 4 OrElse r.PriceType = 3 Then r.Supported = False
            End If
        End If
        Return r
    End Function

    Private Shared Sub LoadScreenPriceContext(c As SqlConnection, tx As SqlTransaction, rule As DesktopPriceRule,
                                              lines As JArray, account As Integer, currencyId As Integer,
                                              capturedUtc As Date?)
        ' Runs once per screen rule; the flag is set before querying, so a later call with other
        ' lines does not reload.
        If rule Is Nothing OrElse Not rule.Screen OrElse rule.ContextLoaded OrElse lines Is Nothing Then Return
        rule.ContextLoaded = True
        ' last sale: the item's latest sale line to this account in this currency
        If rule.PriceType = 4 AndAlso account > 0 Then
            Dim ids As New List(Of Integer)
            ' Item ids are accepted only as plain positive digits within Integer range
            ' (NumberStyles.None rejects signs and spaces); duplicates are dropped, so each item
            ' appears once in the VALUES list.
            For Each line As JToken In lines
                Dim j = TryCast(line, JObject)
                Dim iv As Long
                If j IsNot Nothing AndAlso j("item_id") IsNot Nothing AndAlso
                   Long.TryParse(Convert.ToString(j("item_id"), Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.None, Globalization.CultureInfo.InvariantCulture, iv) AndAlso iv > 0 AndAlso iv <= Integer.MaxValue AndAlso
                   Not ids.Contains(CInt(iv)) Then ids.Add(CInt(iv))
            Next
            If ids.Count <> 0 Then
                Dim values = String.Join(",", ids.Select(Function(i) "(" & i.ToString(Globalization.CultureInfo.InvariantCulture) & ")"))
                Dim withSale = rule.PriceType = 4 AndAlso account > 0
                Dim sql As New Text.StringBuilder
                ' Items without a last sale still return a row with a null LastSale, because the
                ' sale lookup is an OUTER APPLY over the item list.
                sql.Append("SELECT x.i ItemID,d.CurrSarf ItemRate,").Append(If(withSale, "ls.P", "CONVERT(decimal(28,12),NULL)")).Append(" LastSale FROM (VALUES ").Append(values).Append(") x(i) ")
                sql.Append("JOIN dbo.TblItem i ON i.ItemID=x.i LEFT JOIN dbo.TblCurrency d ON i.ItemCurrID=d.CurrID ")
                If withSale Then
                    ' Per-unit price of the latest line: CurrSar when nonzero, else Sar divided by
                    ' CurrSarf, then divided by UnitKmia, with zeros replaced by 1. Example:
                    ' CurrSar 0, Sar 120, CurrSarf 1.2, UnitKmia 10 gives 100 / 10 = 10.
                    sql.Append("OUTER APPLY(SELECT TOP(1) CONVERT(decimal(28,12),ISNULL(NULLIF(a.CurrSar,0),a.Sar/ISNULL(NULLIF(a.CurrSarf,0),1))/ISNULL(NULLIF(a.UnitKmia,0),1)) P FROM dbo.TblFatoraHaraka a ")
                    sql.Append("JOIN dbo.TblFatora b ON a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType JOIN dbo.TblSheet s ON a.DocumentType=s.SheetID ")
                    If capturedUtc.HasValue Then sql.Append(DesktopCaptureApplySql)
                    ' Only sales to this account in this currency on sheets of document type 1
                    ' count, excluding FatoraType 2, waiting and deleted invoices.
                    sql.Append("WHERE a.ItemID=x.i AND b.TreeID=@t AND a.CurrID=@c AND s.DocumentType=1 AND (b.FatoraType IS NULL OR b.FatoraType<>2) AND b.DocumentWait<>1 AND b.Del<>1 ")
                    ' With a capture time, the capture filter limits candidates so the result
                    ' reflects what the desktop saw at capture.
                    If capturedUtc.HasValue Then sql.Append("AND ").Append(DesktopCaptureBeforeSql)
                    ' Ties on date are broken by invoice id and then line number, so the newest
                    ' line wins deterministically.
                    sql.Append("ORDER BY b.DocumentDate DESC,b.FatoraID DESC,a.IDNumber DESC) ls")
                End If
                Dim tableData = If(capturedUtc.HasValue,
                    VelratoStoreRepository.Table(c, tx, sql.ToString(), "@t", account, "@c", currencyId, "@cap", capturedUtc.Value),
                    VelratoStoreRepository.Table(c, tx, sql.ToString(), "@t", account, "@c", currencyId))
                For Each saleRow As DataRow In tableData.Rows
                    Dim item = CInt(saleRow("ItemID"))
                    ' Database nulls are kept as Nothing entries rather than skipped, so a present
                    ' key can still hold no value.
                    rule.ItemRates(item) = If(IsDBNull(saleRow("ItemRate")), CType(Nothing, Decimal?), CDec(saleRow("ItemRate")))
                    rule.LastSale(item) = If(IsDBNull(saleRow("LastSale")), CType(Nothing, Decimal?), CDec(saleRow("LastSale")))
                Next
            End If
        End If
    End Sub

    Private Shared Sub LoadDesktopCostContext(c As SqlConnection, tx As SqlTransaction, rule As DesktopPriceRule,
                                              lines As JArray)
        ' Only rules that carry a capture time load cost context, and only once per rule.
        If rule Is Nothing OrElse Not rule.CapturedUtc.HasValue OrElse rule.CostContextLoaded OrElse lines Is Nothing Then Return
        rule.CostContextLoaded = True
        Dim ids As New List(Of Integer)
        For Each line As JToken In lines
            Dim j = TryCast(line, JObject)
            Dim iv As Long
            If j IsNot Nothing AndAlso j("item_id") IsNot Nothing AndAlso
               Long.TryParse(Convert.ToString(j("item_id"), Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.None, Globalization.CultureInfo.InvariantCulture, iv) AndAlso iv > 0 AndAlso iv <= Integer.MaxValue AndAlso
               Not ids.Contains(CInt(iv)) Then ids.Add(CInt(iv))
        Next
        If ids.Count = 0 Then Return
        ' Finds the requested items that have stock-receiving lines (KmiaShra > 0, no KmiaPay)
        ' which the capture filter does not place before the capture time; a null DocumentWait
        ' counts as waiting and is excluded.
        Dim sql = "SELECT DISTINCT CONVERT(bigint,a.ItemID) ItemID FROM dbo.TblFatoraHaraka a JOIN dbo.TblFatora b ON a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType JOIN dbo.TblSheet s ON a.DocumentType=s.SheetID OUTER APPLY(SELECT TOP(1) r.CapturedUtc FROM sila_web.Request r WHERE r.Origin='desktop' AND r.SheetID=b.DocumentType AND r.DocumentID=b.FatoraID AND r.CapturedUtc IS NOT NULL) dr WHERE a.ItemID IN(" & String.Join(",", ids.Select(Function(i) i.ToString(Globalization.CultureInfo.InvariantCulture))) & ") AND s.DocumentType IN(2,3,6,14,16) AND a.KmiaShra>0 AND ISNULL(a.KmiaPay,0)=0 AND ISNULL(b.Del,0)<>1 AND ISNULL(b.DocumentWait,1)<>1 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND NOT(" & DesktopCaptureBeforeSql & ")"
        Dim tableData = VelratoStoreRepository.Table(c, tx, sql, "@cap", rule.CapturedUtc.Value)
        ' If no such line exists the current cost already matches the captured one, so CostBefore
        ' stays empty.
        If tableData.Rows.Count = 0 Then Return
        For Each item In SilaInvoiceEntryService.DesktopCostsBeforeCapture(c, tx,
                          tableData.Rows.Cast(Of DataRow)().Select(Function(r) Convert.ToInt64(r("ItemID"), Globalization.CultureInfo.InvariantCulture)),
                          rule.CapturedUtc.Value)
            ' CostBefore is filled only for items with such later lines; other items keep using
            ' their current cost.
            rule.CostBefore(CInt(item.Key)) = item.Value
        Next
    End Sub

    ''' <summary>
    ''' Midpoint values round away from zero: 2.5 at 0 digits gives 3, -2.5 gives -3.
    ''' </summary>
    Private Shared Function RoundAway(value As Decimal, digits As Integer) As Decimal
        Return Decimal.Round(value, digits, MidpointRounding.AwayFromZero)
    End Function

    ' One invoice line priced by the screen rules.
    Private Shared Function ScreenUnitPrice(c As SqlConnection, tx As SqlTransaction, kind As Integer,
                                            rule As DesktopPriceRule, cat As DataRow, item As Integer,
                                            unit As Integer, factor As Decimal, currencyId As Integer,
                                            rate As Decimal, rounding As Boolean) As Decimal?
        Select Case kind
            Case 2, 4, 6, 13
                ' these kinds take the default purchase price
                Dim price = DefaultPriceTable(c, tx, item, unit, currencyId, rule)
                If price.Rows.Count <> 1 OrElse IsDBNull(price.Rows(0)("PurchasePrice6")) Then Return Nothing
                Return ScreenRuleFinish(CDec(price.Rows(0)("PurchasePrice6")), rule.Markup, rounding)
        End Select
        ' Without a stored item rate or with a non-positive invoice rate, no screen price can be
        ' computed.
        If Not cat.Table.Columns.Contains("ItemCurrRate") OrElse IsDBNull(cat("ItemCurrRate")) OrElse rate <= 0 Then Return Nothing
        Dim currRate = ScreenItemRate(CDec(cat("ItemCurrRate")))
        Dim itemCurrency = Not IsDBNull(cat("ItemCurrID")) AndAlso CLng(cat("ItemCurrID")) = currencyId
        Dim shelfBasePrice As Func(Of Decimal?) = Function() ShelfPriceOf(cat, currencyId, rate)
        Dim unitPrice As Decimal
        Select Case rule.PriceType
            Case 0 : unitPrice = shelfBasePrice().Value
            Case 1, 2
                Dim classPrice = CDec(cat(If(rule.PriceType = 1, "ItemSarJ", "ItemSarJJ")))
                ' In the item's own currency the class price is only scaled by the unit factor,
                ' rounded to 3 places. Otherwise it is converted, for example class price 10, item
                ' rate 3.75, invoice rate 1, factor 12 gives 450.
                unitPrice = If(itemCurrency, If(factor <> 1D, Decimal.Round(classPrice * factor, 3), classPrice), RoundAway(classPrice * currRate / rate * factor, 6))
            Case 4
                Dim lastSale As Decimal? = Nothing
                rule.LastSale.TryGetValue(item, lastSale)
                ' Last-sale prices from LoadScreenPriceContext are per base unit and scaled by the
                ' unit factor; an item with no entry or a null entry falls back to the shelf
                ' price.
                unitPrice = If(lastSale.HasValue, RoundAway(lastSale.Value * factor, 6), shelfBasePrice().Value)
            ' Type 3 and any other type have no screen price.
            Case Else : Return Nothing
        End Select
        Return ScreenRuleFinish(unitPrice, rule.Markup, rounding)
    End Function

    ''' <summary>
    ''' Both currency paths in this file read the catalogue rate through this function, which
    ''' returns the stored value unchanged.
    ''' </summary>
    Friend Shared Function ScreenItemRate(storedRate As Decimal) As Decimal
        Return storedRate
    End Function

    Private Shared Function ConvertsItemCurrency(kind As Integer, rule As DesktopPriceRule, cat As DataRow,
                                                 currencyId As Integer, rate As Decimal) As Boolean
        Select Case kind
            ' Kinds priced from the purchase table or by kind 10 never take the conversion path.
            Case 2, 4, 6, 10, 13
                Return False
        End Select
        If rule.PriceType < 0 OrElse rule.PriceType > 2 Then Return False
        If Not cat.Table.Columns.Contains("ItemCurrRate") OrElse IsDBNull(cat("ItemCurrRate")) OrElse
           IsDBNull(cat("ItemCurrID")) Then Return False
        Dim catRate = ScreenItemRate(CDec(cat("ItemCurrRate")))
        Dim itemCurrency = CLng(cat("ItemCurrID")) = currencyId
        ' AndAlso binds tighter than OrElse: true when the catalogue rate is not 1, or when the
        ' item is in the invoice currency and the invoice rate is not 1. Rate 1, same currency,
        ' invoice rate 1 gives False.
        Return catRate <> 1D OrElse itemCurrency AndAlso rate <> 1D
    End Function

    Private Shared Function ExpectedUnitPrice(c As SqlConnection, tx As SqlTransaction, kind As Integer,
                                              rule As DesktopPriceRule, cat As DataRow, item As Integer,
                                              unit As Integer, factor As Decimal, currencyId As Integer,
                                              rate As Decimal, rounding As Boolean) As Decimal?
        If Not rule.Supported Then Return Nothing
        If ScreenPricedLine(kind, rule, cat, currencyId, rate) Then
            Return ScreenUnitPrice(c, tx, kind, rule, cat, item, unit, factor, currencyId, rate, rounding)
        End If
        ' Non-screen lines go to the desktop calculation; kind 2 always uses price type 0 there.
        Return DesktopUnitPriceAt(c, tx, kind, If(kind = 2, 0, rule.PriceType), cat, item, unit, factor, currencyId, rate, rule.Markup, rounding, rule)
    End Function

    Private Shared Function ScreenPricedLine(kind As Integer, rule As DesktopPriceRule, cat As DataRow,
                                             currencyId As Integer, rate As Decimal) As Boolean
        Return rule.Screen OrElse ConvertsItemCurrency(kind, rule, cat, currencyId, rate)
    End Function

    Private Shared Function DesktopCapturedUtc(request As DataRow) As Date?
        If Not IsDesktopRow(request) OrElse Not request.Table.Columns.Contains("CapturedUtc") OrElse IsDBNull(request("CapturedUtc")) Then Return Nothing
        ' The stored value is relabelled as UTC without conversion; non-desktop rows and missing
        ' or null values give Nothing.
        Return DateTime.SpecifyKind(CDate(request("CapturedUtc")), DateTimeKind.Utc)
    End Function

    Private Shared Function AddWebGiftLines(c As SqlConnection, tx As SqlTransaction, user As WebUser,
                                            kind As Integer, sh As DataRow, draft As VelratoInvoiceEntryDraft,
                                            nativeIds As List(Of Long), store As Integer,
                                            newDocument As Boolean, identityEdit As Boolean) As HashSet(Of VelratoInvoiceEntryLineDraft)
        Dim addedLines As New HashSet(Of VelratoInvoiceEntryLineDraft)
        ' Gifts apply only to kinds 1 and 5, on new documents or identity edits, when the program
        ' row's AllowGift setting is 1 and the gift table exists.
        If kind <> 1 AndAlso kind <> 5 Then Return addedLines
        If Not (newDocument OrElse identityEdit) OrElse
           NumberOf(ProgRow(c, tx, user), "AllowGift") <> 1 OrElse
           Not ObjectExists(c, tx, "dbo.TblItemGift") Then Return addedLines
        ' When this is True the store balance is not checked: always for kind 5, or when the sheet
        ' or the user's permission skips the balance check.
        Dim limitedStock = kind <> 1 OrElse NumberOf(sh, "SkipCheackItemMelsavel") <> 0 OrElse user.Can("inventory.skipitembalance.access")
        Dim i = 0
        Do While i < draft.Items.Count
            Dim line = draft.Items(i)
            Dim index = i + 1
            ' Only lines with native id 0 that were not added here act as gift sources; nativeIds
            ' is kept parallel to draft.Items by inserting into both.
            If nativeIds(i) = 0 AndAlso Not addedLines.Contains(line) Then
                ' Quantities and thresholds round half to even before integer division, so a
                ' quantity of 2.5 counts as 2.
                Dim lineKmia = CLng(Math.Round(line.Kmia, MidpointRounding.ToEven))
                Dim gifts = VelratoStoreRepository.Table(c, tx, "SELECT ISNULL(g.ItemKmiaToGift,0) Threshold,ISNULL(g.ItemKmiaGift,0) GiftQty,g.ItemIDGift,gi.ItemName,ISNULL(gi.ItemCost,0) ItemCost,ISNULL(gi.ItemType,N'') ItemType,u.UnitID,ISNULL((SELECT TOP(1) StoreMelsavel FROM dbo.TblStoreItem WHERE ItemID=g.ItemIDGift AND StoreID=@s),0) StoreMelsavel FROM dbo.TblItemGift g JOIN dbo.TblItem gi ON gi.ItemID=g.ItemIDGift OUTER APPLY(SELECT TOP(1) UnitID FROM dbo.TblUnity WHERE ItemID=g.ItemIDGift AND UnitDefult=1) u WHERE g.ItemID=@i",
                                                      "@i", line.ItemId, "@s", store)
                For Each r As DataRow In gifts.Rows
                    Dim threshold = CLng(Math.Round(CDec(r("Threshold")), MidpointRounding.ToEven))
                    If threshold <= 0 OrElse IsDBNull(r("UnitID")) Then Continue For
                    Dim giftQty = CLng(Math.Round(CDec(r("GiftQty")), MidpointRounding.ToEven))
                    If giftQty <= 0 Then giftQty = 1
                    ' Gifts come in whole multiples: quantity 25, threshold 10, gift quantity 2
                    ' gives (25 \ 10) * 2 = 4. A zero gift quantity counts as 1.
                    Dim gift = (lineKmia \ threshold) * giftQty
                    ' With the balance checked, a gift is dropped when its item type is not "1"
                    ' and the store holds less than the gift quantity.
                    If gift <= 0 OrElse Not limitedStock AndAlso Convert.ToString(r("ItemType"), Globalization.CultureInfo.InvariantCulture) <> "1" AndAlso CDec(r("StoreMelsavel")) < gift Then Continue For
                    Dim giftLine As New VelratoInvoiceEntryLineDraft With {
                        .ItemId = CInt(r("ItemIDGift")),
                        .ItemName = Convert.ToString(r("ItemName"), Globalization.CultureInfo.InvariantCulture),
                        .UnitID = CInt(r("UnitID")),
                        .UnitKmia = 1D,
                        .FatoraKmia = CDec(gift),
                        .Kmia = CDec(gift),
                        .Price = 0D,
                        .LineTotal = 0D,
                        .ItemCost = CDec(r("ItemCost")),
                        .Note = ""}
                    ' Each gift goes directly after its source line, or after the previous gift,
                    ' at price 0.
                    draft.Items.Insert(index, giftLine)
                    nativeIds.Insert(index, 0L)
                    addedLines.Add(giftLine)
                    index += 1
                Next
            End If
            ' Jumping past the inserted gifts stops them from being used as sources in this loop.
            i = index
        Loop
        ' The returned set tells the caller which draft lines were created here.
        Return addedLines
    End Function

#End Region

End Class
