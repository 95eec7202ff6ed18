''' <summary>
''' Offline unit pricing. Every path returns a VelratoOfflinePrice; when a price cannot be decided, the
''' status is Unknown with a short reason code instead of a guessed price.
''' </summary>
Public NotInheritable Class SilaOfflinePricing

    ''' <summary>
    ''' Private so that no instance can be made; every member is Shared and is called through the
    ''' class.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Builds an Unknown result that carries a reason code. free sets AcceptsAnyPrice so the line
    ''' can still take a typed price. hidden is passed True only when the user may not see prices.
    ''' </summary>
    Private Shared Function Unknown(reason As String,
                                     Optional free As Boolean = False,
                                     Optional hidden As Boolean = False) As VelratoOfflinePrice
        Return New VelratoOfflinePrice With {
            .Status = SilaOfflinePriceStatus.Unknown,
            .Reason = reason,
            .AcceptsAnyPrice = free,
            .Hidden = hidden
        }
    End Function

    ''' <summary>
    ''' Reads the number before the first '%' with invariant culture, allowing only a leading sign
    ''' and a decimal point. "12.5 %" gives 12.5 and "-3%" gives -3. Null text, text without '%',
    ''' and text such as "1,000%" or "abc%" all give 0, so callers that must tell blank text from a
    ''' zero markup check the raw text separately.
    ''' </summary>
    Public Shared Function BookMarkup(text As String) As Decimal
        If text Is Nothing OrElse
           Not text.Contains("%") Then Return 0D

        Dim amount As Decimal
        If Decimal.TryParse(text.Split("%"c)(0).Trim(),
                            Globalization.NumberStyles.AllowLeadingSign Or Globalization.NumberStyles.AllowDecimalPoint,
                            Globalization.CultureInfo.InvariantCulture,
                            amount) Then
            Return amount
        End If

        Return 0D
    End Function

    ''' <summary>
    ''' Returns the rate for the document currency, or Nothing to reject it. The base currency is
    ''' always 1, and any other typed value rejects it. Otherwise the stored rate is rounded to four
    ''' places away from zero, so 3.75005 becomes 3.7501, and a result of zero or less rejects. A
    ''' typed rate equal to that value is accepted. A different typed rate is returned as typed only
    ''' for users with the currency-rate permission.
    ''' </summary>
    Public Shared Function DocumentRate(snapshot As VelratoOfflineSnapshot,
                                        currencyId As Integer,
                                        typedRate As Decimal?) As Decimal?
        Dim source = snapshot.FindCurrency(currencyId)
        If source Is Nothing Then Return Nothing

        If currencyId = snapshot.Settings.BaseCurrencyId Then
            If typedRate IsNot Nothing AndAlso typedRate.Value <> 1D Then
                Return Nothing
            End If
            Return 1D
        End If

        Dim current = Decimal.Round(source.Rate, 4, MidpointRounding.AwayFromZero)
        If current <= 0D Then Return Nothing
        If typedRate Is Nothing OrElse typedRate.Value = current Then Return current
        If snapshot.Can("receipts.currency.rates.access") Then Return typedRate

        Return Nothing
    End Function

    ''' <summary>
    ''' Prices the purchase and stock kinds routed from UnitPrice. Checks run in a fixed order
    ''' (item, unit, kind 10, price visibility, book, rate, customer), so the first failure names
    ''' the reason. It then works out two rules, a candidate from the book alone and an effective
    ''' one that lets a customer's price group override, and picks between them.
    ''' </summary>
    Private Shared Function PurchaseOrStockPrice(snapshot As VelratoOfflineSnapshot,
                                                 kind As Integer,
                                                 sheetId As Long,
                                                 customerId As Long,
                                                 itemId As Integer,
                                                 unitId As Integer,
                                                 currencyId As Integer,
                                                 typedRate As Decimal?) As VelratoOfflinePrice
        Dim item = snapshot.FindItem(itemId)
        If item Is Nothing Then Return Unknown("item")

        Dim unit = item.UnitById(unitId)
        If unit Is Nothing OrElse unit.Factor <= 0D Then Return Unknown("unit")
        ' Kind 10 never gets a price. Returning before free is computed leaves AcceptsAnyPrice
        ' False.
        If kind = 10 Then Return Unknown("no_price")

        ' Service items, and users with the change-price permission, accept any price. This flag
        ' rides on every later result, Known or Unknown.
        Dim free = item.IsService OrElse snapshot.Can("sales.changeprice.access")
        If Not snapshot.User.CanSeePrice Then Return Unknown("no_price_right", free, True)

        Dim book = snapshot.FindBook(sheetId)
        If book Is Nothing OrElse book.Kind <> kind Then Return Unknown("book", free)

        Dim rate = DocumentRate(snapshot, currencyId, typedRate)
        If rate Is Nothing Then Return Unknown("rate", free)

        Dim customer As SilaSnapAccount = Nothing
        ' A customer id of zero or less means no customer. A positive id that is not in the
        ' snapshot stops pricing.
        If customerId > 0 Then
            customer = snapshot.FindAccount(customerId)
            If customer Is Nothing Then Return Unknown("customer", free)
        End If

        ' Kinds 15 and 16 price from cost; every other kind here prices from purchase data or item
        ' prices.
        Dim costMode = kind = 15 OrElse kind = 16
        Dim baseMarkup = BookMarkup(book.AddSarNisbaText)
        Dim bookType = book.PriceTypeLocked
        ' Looks only at GroupMarkupText, not HasGroup, so markup text on an account without a
        ' group still counts here.
        Dim hasGroupMarkup = customer IsNot Nothing AndAlso customer.GroupMarkupText.Trim() <> ""
        Dim groupType = If(customer Is Nothing, -1, customer.GroupPriceType)

        ' Candidate rule. In cost mode the type is the locked book type minus one, else the
        ' customer's group type, else 3 when there is no customer or the group type is negative.
        ' It is rejected when a group type comes with group markup text while the book markup is
        ' zero, or when the type falls outside 0 to 3. Outside cost mode the type stays 0 and is
        ' rejected only when a zero book markup meets group markup text.
        Dim candidateType = 0
        Dim candidateAllowed = True
        If costMode Then
            If bookType <> 0 Then
                candidateType = bookType - 1
            Else
                candidateType = If(groupType >= 0, groupType, 3)
                If groupType >= 0 Then
                    If hasGroupMarkup AndAlso baseMarkup = 0D Then
                        candidateAllowed = False
                    End If
                End If
            End If
            If candidateType < 0 OrElse candidateType > 3 Then candidateAllowed = False
        Else
            candidateAllowed = baseMarkup <> 0D OrElse Not hasGroupMarkup
        End If

        ' Effective rule, matching ScreenTypeAndMarkup except that cost mode without a locked book
        ' takes type 3 locally and never consults the user's type.
        Dim effectiveType As Integer
        Dim locally As Boolean
        If bookType <> 0 Then
            effectiveType = bookType - 1
            locally = False
        ElseIf costMode Then
            effectiveType = 3
            locally = True
        ElseIf snapshot.User.UserSarType <> 0 Then
            effectiveType = snapshot.User.UserSarType - 1
            locally = False
        Else
            effectiveType = 0
            locally = True
        End If

        Dim effectiveMarkup = baseMarkup
        ' A grouped customer overrides only when the type was chosen locally or the book markup
        ' text is blank. A negative group type falls back to 0, and group markup replaces the
        ' book's only when it contains '%'.
        If customer IsNot Nothing AndAlso customer.HasGroup Then
            If locally OrElse book.AddSarNisbaText.Trim() = "" Then
                effectiveType = If(groupType >= 0, groupType, 0)
                If customer.GroupMarkupText.Contains("%") Then
                    effectiveMarkup = BookMarkup(customer.GroupMarkupText)
                End If
            End If
        End If

        ' Cost mode accepts effective types 0, 1, 2 and 4 but not 3, while the candidate accepted
        ' 0 to 3; other kinds accept any effective type.
        Dim effectiveAllowed = Not costMode OrElse
                               (effectiveType >= 0 AndAlso effectiveType <= 4 AndAlso effectiveType <> 3)

        ' screenRule marks that the effective rule won. It wins when the candidate was rejected
        ' (pricing stops if the effective rule is rejected too), when a non-cost markup differs,
        ' or when a cost-mode type or markup differs. Example: a cost kind with no locked book and
        ' no customer gives candidate 3 and effective 3; the effective 3 is rejected, so the
        ' candidate stands with type 3.
        Dim screenRule = False
        Dim priceType = candidateType
        Dim markup = baseMarkup
        If Not candidateAllowed Then
            If Not effectiveAllowed Then Return Unknown("price_type", free)
            screenRule = True
            priceType = effectiveType
            markup = effectiveMarkup
        ElseIf effectiveAllowed AndAlso Not costMode AndAlso effectiveMarkup <> baseMarkup Then
            screenRule = True
            markup = effectiveMarkup
        ElseIf effectiveAllowed AndAlso costMode AndAlso
               (effectiveType <> candidateType OrElse effectiveMarkup <> baseMarkup) Then
            screenRule = True
            priceType = effectiveType
            markup = effectiveMarkup
        End If

        ' Cost mode with a type other than 3 prices from item or unit prices. Types above 4 stop
        ' here, as do types above 2 when the candidate rule stands. Under the candidate rule, an
        ' item whose currency needs no conversion uses OldSaleArithmetic; every other case uses
        ' ScreenArithmetic.
        If costMode AndAlso priceType <> 3 Then
            If priceType > 4 OrElse (Not screenRule AndAlso priceType > 2) Then
                Return Unknown("price_type", free)
            End If
            If Not screenRule Then
                Dim itemCurrency = ConvertsItemCurrency(snapshot, item, currencyId, rate.Value)
                If itemCurrency Is Nothing Then Return Unknown("item_currency", free)
                If Not itemCurrency.Value Then
                    Return OldSaleArithmetic(snapshot, priceType, markup, item, unit, rate.Value, free)
                End If
            End If
            Return ScreenArithmetic(snapshot, priceType, markup, customerId, item, unit,
                                    currencyId, rate.Value, free)
        End If

        ' Only non-cost kinds and cost-mode type 3 reach here, and both need purchase data the
        ' snapshot reports as exact.
        If Not snapshot.PurchaseTypesExact Then
            Return Unknown("purchase_data", free)
        End If

        ' Column name handed to DefaultPriceTwin: the cost column for cost mode, the screen-rule
        ' purchase column when the effective rule won, and the plain purchase column otherwise.
        Dim column = If(costMode, "CostPrice",
                        If(screenRule, "PurchasePrice6", "PurchasePrice"))
        Dim lastPrice As Decimal? = Nothing
        If Not costMode Then
            Dim purchase As SilaSnapLastPurchase = Nothing
            ' False means history could not be read, and pricing stops. True with Nothing means no
            ' earlier purchase, so lastPrice stays Nothing and cost is used.
            If Not snapshot.TryLastPurchase(item.Id, currencyId, purchase) Then
                Return Unknown("purchase_history", free)
            End If
            If purchase IsNot Nothing Then lastPrice = purchase.UnitPrice
        End If

        ' The currency's stored Rate is passed below, not the rounded or typed document rate held
        ' in rate.
        Dim target = snapshot.FindCurrency(currencyId)
        If target Is Nothing Then Return Unknown("rate", free)

        Dim costBase As Decimal? = Nothing
        ' Cost is needed in cost mode or when there is no usable last price (none, or zero). It
        ' must exist and be current. Items listed in NullCostItems pass Nothing as the cost base
        ' even when Cost holds a value.
        If costMode OrElse lastPrice Is Nothing OrElse lastPrice.Value = 0D Then
            If item.Cost Is Nothing OrElse Not snapshot.CostIsCurrent(item.Id) Then Return Unknown("cost", free)
            costBase = If(snapshot.NullCostItems.Contains(item.Id), CType(Nothing, Decimal?), item.Cost.Value)
        End If

        Dim price = SilaWebRequests.DefaultPriceTwin(column, lastPrice, costBase,
                                                     target.Rate, unit.Factor)
        If price Is Nothing Then Return Unknown("no_price_data", free)

        ' The finish step follows the chosen rule. A finished price of 0 lets the line take any
        ' price.
        Dim finished = If(screenRule,
                          SilaWebRequests.ScreenRuleFinish(price.Value, markup, snapshot.Settings.AllowTaqreep),
                          SilaWebRequests.OldRuleFinish(price.Value, markup, snapshot.Settings.AllowTaqreep))
        If finished = 0D Then free = True

        ' The reported type is 3 in cost mode because only cost-mode type 3 reaches this point.
        Return New VelratoOfflinePrice With {
            .Status = SilaOfflinePriceStatus.Known,
            .Price = finished,
            .PriceType = If(costMode, 3, priceType),
            .AcceptsAnyPrice = free,
            .Rate = rate.Value,
            .ScreenRule = screenRule
        }
    End Function

    ''' <summary>
    ''' Older sale arithmetic for types 0 to 2. Type 0 takes the unit's own price. Type 1 scales
    ''' item SarJ by Factor, and any other type scales SarJJ the same way. The value is divided by
    ''' the document rate and rounded to three places before the markup finish: SarJ 10, Factor 12
    ''' and rate 3.75 give 120 / 3.75 = 32. Missing source prices give Unknown, and ScreenRule is
    ''' left unset.
    ''' </summary>
    Private Shared Function OldSaleArithmetic(snapshot As VelratoOfflineSnapshot,
                                              priceType As Integer,
                                              markup As Decimal,
                                              item As SilaSnapItem,
                                              unit As SilaSnapUnit,
                                              rate As Decimal,
                                              free As Boolean) As VelratoOfflinePrice
        Dim baseValue As Decimal

        If priceType = 0 Then
            If unit.UnitPrice Is Nothing Then Return Unknown("no_price_data", free)
            baseValue = unit.UnitPrice.Value
        Else
            Dim source = If(priceType = 1, item.SarJ, item.SarJJ)
            If source Is Nothing Then Return Unknown("no_price_data", free)
            baseValue = source.Value * unit.Factor
        End If

        ' Decimal.Round without a mode rounds halves to even, unlike RoundAway, so 1.2345 becomes
        ' 1.234.
        Dim price = SilaWebRequests.OldRuleFinish(Decimal.Round(baseValue / rate, 3),
                                                  markup, snapshot.Settings.AllowTaqreep)
        If price = 0D Then free = True

        Return New VelratoOfflinePrice With {
            .Status = SilaOfflinePriceStatus.Known,
            .Price = price,
            .PriceType = priceType,
            .AcceptsAnyPrice = free,
            .Rate = rate
        }
    End Function

    ''' <summary>
    ''' Rounds halves away from zero, so 2.0005 to three places is 2.001.
    ''' </summary>
    Private Shared Function RoundAway(value As Decimal,
                                      digits As Integer) As Decimal
        Return Decimal.Round(value, digits, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' Screen-rule pricing for sale kinds when UnitPrice's local rule does not apply. The customer
    ''' must exist when an id is given. Type and markup are then resolved as in ScreenTypeAndMarkup,
    ''' and types outside 0 to 4, or equal to 3, give Unknown price_type before ScreenArithmetic
    ''' runs.
    ''' </summary>
    Private Shared Function ScreenPrice(snapshot As VelratoOfflineSnapshot,
                                        kind As Integer,
                                        book As SilaSnapBook,
                                        customerId As Long,
                                        item As SilaSnapItem,
                                        unit As SilaSnapUnit,
                                        currencyId As Integer,
                                        rate As Decimal,
                                        free As Boolean) As VelratoOfflinePrice
        Dim customer As SilaSnapAccount = Nothing
        If customerId > 0 Then
            customer = snapshot.FindAccount(customerId)
            If customer Is Nothing Then Return Unknown("customer", free)
        End If

        Dim type As Integer
        Dim markup As Decimal
        Dim locally As Boolean

        If book.PriceTypeLocked <> 0 Then
            type = book.PriceTypeLocked - 1
            locally = False
        ElseIf snapshot.User.UserSarType <> 0 Then
            type = snapshot.User.UserSarType - 1
            locally = False
        Else
            type = 0
            locally = True
        End If

        markup = BookMarkup(book.AddSarNisbaText)
        Dim emptyMarkup = book.AddSarNisbaText.Trim() = ""

        If customer IsNot Nothing AndAlso customer.HasGroup Then
            If locally OrElse emptyMarkup Then
                type = If(customer.GroupPriceType >= 0, customer.GroupPriceType, 0)
                If customer.GroupMarkupText.Contains("%") Then
                    markup = BookMarkup(customer.GroupMarkupText)
                End If
            End If
        End If

        If type < 0 OrElse type > 4 OrElse type = 3 Then Return Unknown("price_type", free)

        Return ScreenArithmetic(snapshot, type, markup, customerId, item, unit,
                                currencyId, rate, free)
    End Function

    ''' <summary>
    ''' Resolves the screen-rule type and markup into the ByRef arguments and returns whether the
    ''' type is usable (0, 1, 2 or 4). Both outputs are written even when it returns False. The type
    ''' comes from the locked book type minus one, then the user's type minus one, then 0. A grouped
    ''' account overrides as in ScreenPrice, and account may be Nothing.
    ''' </summary>
    Private Shared Function ScreenTypeAndMarkup(snapshot As VelratoOfflineSnapshot,
                                                book As SilaSnapBook,
                                                account As SilaSnapAccount,
                                                ByRef priceType As Integer,
                                                ByRef markup As Decimal) As Boolean
        Dim locally As Boolean
        If book.PriceTypeLocked <> 0 Then
            priceType = book.PriceTypeLocked - 1
            locally = False
        ElseIf snapshot.User.UserSarType <> 0 Then
            priceType = snapshot.User.UserSarType - 1
            locally = False
        Else
            priceType = 0
            locally = True
        End If

        markup = BookMarkup(book.AddSarNisbaText)

        If account IsNot Nothing AndAlso account.HasGroup Then
            If locally OrElse book.AddSarNisbaText.Trim() = "" Then
                priceType = If(account.GroupPriceType >= 0, account.GroupPriceType, 0)
                If account.GroupMarkupText.Contains("%") Then markup = BookMarkup(account.GroupMarkupText)
            End If
        End If

        Return priceType >= 0 AndAlso priceType <= 4 AndAlso priceType <> 3
    End Function

    ''' <summary>
    ''' Three-way answer. False means the item has no currency id. Nothing means its currency is not
    ''' in the snapshot, and callers then return Unknown item_currency. True means the item
    ''' currency's screen rate is not 1, or it is the document currency at a rate other than 1;
    ''' callers send True to ScreenArithmetic.
    ''' </summary>
    Private Shared Function ConvertsItemCurrency(snapshot As VelratoOfflineSnapshot,
                                                 item As SilaSnapItem,
                                                 currencyId As Integer,
                                                 rate As Decimal) As Boolean?
        If item.CurrencyId <= 0 Then Return False

        Dim source = snapshot.FindCurrency(item.CurrencyId)
        If source Is Nothing Then Return Nothing

        Return SilaWebRequests.ScreenItemRate(source.Rate) <> 1D OrElse
               (item.CurrencyId = currencyId AndAlso rate <> 1D)
    End Function

    ''' <summary>
    ''' Screen-rule arithmetic shared by both pricing paths. The unit price is converted from the
    ''' item currency unless it is already the document currency. The type then picks a base value,
    ''' the markup is added and the result is rounded to three places. ScreenRule is always True on
    ''' its result.
    ''' </summary>
    Private Shared Function ScreenArithmetic(snapshot As VelratoOfflineSnapshot,
                                             priceType As Integer,
                                             markup As Decimal,
                                             customerId As Long,
                                             item As SilaSnapItem,
                                             unit As SilaSnapUnit,
                                             currencyId As Integer,
                                             rate As Decimal,
                                             free As Boolean) As VelratoOfflinePrice
        Dim itemCurrency = snapshot.FindCurrency(item.CurrencyId)
        If itemCurrency Is Nothing OrElse rate <= 0D Then Return Unknown("rate", free)

        Dim live = SilaWebRequests.ScreenItemRate(itemCurrency.Rate)
        Dim sameCurrency = item.CurrencyId > 0 AndAlso item.CurrencyId = currencyId
        ' The unit price is required even for types that end up not using it. Example of
        ' conversion: unit price 10, live rate 1 and document rate 3.75 give 10 / 3.75 =
        ' 2.6666..., rounded to 2.667.
        If unit.UnitPrice Is Nothing Then Return Unknown("no_price_data", free)

        Dim oldUnit As Decimal
        If sameCurrency Then
            oldUnit = unit.UnitPrice.Value
        Else
            oldUnit = RoundAway(unit.UnitPrice.Value * live / rate, 3)
        End If

        Dim baseValue As Decimal
        Select Case priceType
            Case 0
                baseValue = oldUnit
            ' Types 1 and 2 scale the item's base price by Factor. In the same currency it is
            ' rounded to three places with halves to even, and only when Factor is not 1.
            ' Otherwise it is converted and rounded away from zero to six places.
            Case 1, 2
                Dim itemPrice = If(priceType = 1, item.SarJ, item.SarJJ)
                If itemPrice Is Nothing Then Return Unknown("no_price_data", free)
                If sameCurrency Then
                    baseValue = If(unit.Factor <> 1D,
                                   Decimal.Round(itemPrice.Value * unit.Factor, 3),
                                   itemPrice.Value)
                Else
                    baseValue = RoundAway(itemPrice.Value * live / rate * unit.Factor, 6)
                End If
            ' Type 4 uses the last sale to this customer in this currency, scaled by Factor
            ' without conversion. False from TryLastSale stops pricing. No sale, or a sale without
            ' a price, falls back to the converted unit price.
            Case Else
                Dim lastSale As SilaSnapLastSale = Nothing
                If Not snapshot.TryLastSale(customerId, item.Id, currencyId, lastSale) Then
                    Return Unknown("last_sale", free)
                End If
                If lastSale IsNot Nothing AndAlso lastSale.UnitPrice IsNot Nothing Then
                    baseValue = RoundAway(lastSale.UnitPrice.Value * unit.Factor, 6)
                Else
                    baseValue = oldUnit
                End If
        End Select

        ' The markup amount is a percentage of the base, rounded to three places with halves to
        ' even, then added: base 80 with markup 12.5 adds 10 to give 90.
        If markup <> 0D Then
            baseValue = RoundAway(baseValue +
                                  Math.Round(markup / 100D * baseValue, 3), 3)
        End If

        ' Taqreep runs only when the setting is on. The value is then rounded again to three
        ' places, and a zero result accepts any price.
        If snapshot.Settings.AllowTaqreep Then
            baseValue = RoundAway(SilaWebRequests.Taqreep(baseValue), 3)
        End If
        baseValue = RoundAway(baseValue, 3)
        If baseValue = 0D Then free = True

        Return New VelratoOfflinePrice With {
            .Status = SilaOfflinePriceStatus.Known,
            .Price = baseValue,
            .PriceType = priceType,
            .AcceptsAnyPrice = free,
            .Rate = rate,
            .ScreenRule = True
        }
    End Function

    ''' <summary>
    ''' Public entry point. Kinds 2, 4, 6, 10, 13, 15 and 16 go to PurchaseOrStockPrice, kinds 1, 3,
    ''' 5, 17 and 18 are priced here, and any other kind is Unknown. Here, failures before free is
    ''' computed (snapshot, book, item, unit) leave AcceptsAnyPrice False.
    ''' </summary>
    Public Shared Function UnitPrice(snapshot As VelratoOfflineSnapshot,
                                     kind As Integer,
                                     sheetId As Long,
                                     customerId As Long,
                                     itemId As Integer,
                                     unitId As Integer,
                                     quantity As Decimal,
                                     localDate As Date,
                                     currencyId As Integer,
                                     Optional typedRate As Decimal? = Nothing) As VelratoOfflinePrice
        If snapshot Is Nothing Then Return Unknown("snapshot")

        Select Case kind
            Case 2, 4, 6, 10, 13, 15, 16
                Return PurchaseOrStockPrice(snapshot, kind, sheetId, customerId, itemId, unitId,
                                            currencyId, typedRate)
            Case 1, 3, 5, 17, 18
            Case Else
                Return Unknown("kind")
        End Select

        Dim book = snapshot.FindBook(sheetId)
        If book Is Nothing OrElse book.Kind <> kind Then Return Unknown("book")

        Dim item = snapshot.FindItem(itemId)
        If item Is Nothing Then Return Unknown("item")

        Dim unit = item.UnitById(unitId)
        If unit Is Nothing OrElse unit.Factor <= 0D Then Return Unknown("unit")
        Dim free = item.IsService OrElse snapshot.Can("sales.changeprice.access")
        If Not snapshot.User.CanSeePrice Then Return Unknown("no_price_right", free, True)

        Dim rate = DocumentRate(snapshot, currencyId, typedRate)
        If rate Is Nothing Then Return Unknown("rate", free)

        ' Screen decides whether the book has an explicit type and customer price group.
        Dim type = 0
        ' locally True keeps the older per-type arithmetic in play. It turns False when a customer
        ' group with markup text meets a zero book markup, or when the type is out of range for
        ' the kind.
        Dim locally = True
        Dim markup = BookMarkup(book.AddSarNisbaText)
        Dim customer As SilaSnapAccount = Nothing

        ' The type comes from the locked book type, then the user type (each minus one), then the
        ' customer's group type. The customer is looked up only in that last case.
        If book.PriceTypeLocked <> 0 Then
            type = book.PriceTypeLocked - 1
        ElseIf snapshot.User.UserSarType <> 0 Then
            type = snapshot.User.UserSarType - 1
        ElseIf customerId > 0 Then
            customer = snapshot.FindAccount(customerId)
            If customer Is Nothing Then Return Unknown("customer", free)
            If customer.HasGroup AndAlso customer.GroupPriceType >= 0 Then
                type = customer.GroupPriceType
                If markup = 0D AndAlso customer.GroupMarkupText.Trim() <> "" Then
                    locally = False
                End If
            End If
        End If

        ' Kinds 1 and 3 allow types 0 to 2; kinds 5, 17 and 18 allow 0 to 3. A group type of 3 on
        ' kind 1 therefore goes to ScreenPrice.
        Dim maximumType = If(kind = 1 OrElse kind = 3, 2, 3)
        If type < 0 OrElse type > maximumType Then locally = False

        If Not locally Then
            Return ScreenPrice(snapshot, kind, book, customerId, item, unit,
                               currencyId, rate.Value, free)
        End If

        ' Looked up again because the earlier lookup runs only when neither the book nor the user
        ' sets a type.
        Dim screenCustomer = If(customerId > 0,
                                snapshot.FindAccount(customerId),
                                CType(Nothing, SilaSnapAccount))
        If customerId > 0 AndAlso screenCustomer Is Nothing Then Return Unknown("customer", free)

        Dim screenType As Integer
        Dim screenMarkup As Decimal
        ' If the screen rule resolves to a usable type and differs in type or markup, it takes
        ' over. Example: no locked or user type, book markup "2%" and customer group type 1 with
        ' "5%". The local rule has type 1 and markup 2, and the screen rule has type 1 and markup
        ' 5, so ScreenArithmetic runs with 5.
        If ScreenTypeAndMarkup(snapshot, book, screenCustomer, screenType, screenMarkup) Then
            If screenType <> type OrElse screenMarkup <> markup Then
                Return ScreenArithmetic(snapshot, screenType, screenMarkup, customerId, item, unit,
                                        currencyId, rate.Value, free)
            End If
        End If

        ' Types 0 to 2 switch to ScreenArithmetic when the item's currency needs conversion,
        ' keeping the local type and markup.
        If type <= 2 Then
            Dim itemCurrency = ConvertsItemCurrency(snapshot, item, currencyId, rate.Value)
            If itemCurrency Is Nothing Then Return Unknown("item_currency", free)
            If itemCurrency.Value Then
                Return ScreenArithmetic(snapshot, type, markup, customerId, item, unit,
                                        currencyId, rate.Value, free)
            End If
        End If

        ' Type 3, reachable only for kinds 5, 17 and 18, has no older arithmetic and stops here.
        If type > 2 Then Return Unknown("price_type", free)
        Return OldSaleArithmetic(snapshot, type, markup, item, unit, rate.Value, free)
    End Function

End Class
