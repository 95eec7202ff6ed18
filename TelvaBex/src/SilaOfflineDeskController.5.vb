' Rebuilds an editable desk document from a stored offline entry's JSON payload. It also saves an
' edited document as a replacement for an entry that is still pending, and keeps in-memory lists
' of customer, supplier, item and category cards captured on this device that the snapshot does
' not yet hold. DocumentOf derives a mode from the entry and reads only the fields that mode uses.
' SaveEdit gives the store a builder for the new body, then moves the per-day totals and refreshes
' the snapshot's captured view. LoadPendingCards rebuilds _pendingParties, _pendingItems and
' _pendingCategories, which DocumentOf, the category and item searches and CheckCard's
' duplicate-name test all read.
Imports System.IO
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaOfflineDeskController

#Region "حالة الجهاز والمستخدم"

#End Region

#Region "تحويل حدث محلي إلى مستند"

    ''' <summary>يعيد مستند الواجهة من حدث محلي.</summary>
    Private Function DocumentOf(entry As SilaOfflineEntry, notes As List(Of String)) As SilaDeskDocument
        Dim body As JObject
        ' Dates are left as raw strings with DateParseHandling.None, so a field such as expiry
        ' reaches TextOf and the exact yyyy-MM-dd parse further down as the text that was written,
        ' not as a converted DateTime.
        Using reader = New JsonTextReader(New StringReader(entry.Payload)) With {.DateParseHandling = DateParseHandling.None}
            body = JObject.Load(reader)
        End Using

        ' The mode comes from the entry kind together with the body. Every branch below returns
        ' early, so the order of the checks decides which fields are read, and item documents are
        ' whatever falls through all of them.
        Dim mode = ModeOfKind(entry.Kind, body)
        Dim doc As New SilaDeskDocument With {.Mode = mode}

        ' For a shift open, Amount holds the opening cash and Remaining holds the opening bank.
        ' For the other shift modes, the same two fields hold counted cash and counted bank taken
        ' from the accounts array.
        If IsShiftMode(mode) Then
            doc.Note = TextOf(body, "note")
            If mode = SilaDeskMode.ShiftOpen Then
                doc.Amount = ParseDecimal(body("opening_cash"))
                doc.Remaining = ParseDecimal(body("opening_bank"))
            Else
                Dim accounts = TryCast(body("accounts"), JArray)
                If accounts IsNot Nothing Then
                    For Each row As JToken In accounts
                        Dim obj = TryCast(row, JObject)
                        If obj Is Nothing Then Continue For
                        ' Any account row whose type is not bank counts as cash. If several rows
                        ' share a type, the last one wins because each row overwrites the field.
                        If TextOf(obj, "type") = "bank" Then
                            doc.Remaining = ParseDecimal(obj("counted"))
                        Else
                            doc.Amount = ParseDecimal(obj("counted"))
                        End If
                    Next
                End If
            End If
            Return doc
        End If

        If IsCardMode(mode) Then
            ' Card payloads carry no currency, so the snapshot's base currency is used.
            doc.CurrencyId = _snapshot.Settings.BaseCurrencyId
            doc.CardName = TextOf(body, "name")
            doc.Note = TextOf(body, "note")
            Select Case mode
                Case SilaDeskMode.SupplierCard, SilaDeskMode.CustomerCard
                    doc.CardMobile = TextOf(body, "mobile")
                    doc.CardAddress = TextOf(body, "address")
                Case SilaDeskMode.ItemCard
                    doc.CardCode = TextOf(body, "code")
                    doc.CardUnit = TextOf(body, "unit_name")
                    doc.CardIsService = TextOf(body, "item_type") = "service"
                    doc.CardPrice = ParseDecimal(body("price1"))
                    doc.CardCategoryRef = TextOf(body, "category_ref")
                    ' A category that is itself still pending is referred to by CardCategoryRef.
                    ' CategoryNameOf and BuildCardBody prefer that ref over the numeric id.
                    doc.CardCategoryId = CLng(ParseDecimal(body("category_id")))
                ' Any other card mode is read as a category card. Its parent is kept in the same
                ' CardCategoryRef and CardCategoryId fields that an item card uses for its
                ' category.
                Case Else
                    doc.CardCategoryRef = TextOf(body, "parent_category_ref")
                    doc.CardCategoryId = CLng(ParseDecimal(body("parent_category_id")))
            End Select
            Return doc
        End If

        ' These header fields are shared by every document that is neither a shift nor a card, so
        ' they are read once before the mode-specific branches.
        doc.SheetId = CLng(ParseDecimal(body("sheet_id")))
        doc.CurrencyId = CInt(ParseDecimal(body("currency_id")))
        doc.Note = TextOf(body, "note")
        doc.AccountId = CLng(ParseDecimal(body("account_id")))
        doc.AccountRef = TextOf(body, "account_ref")
        ' Classification is taken only when the token is a JSON integer with value 1 or 2. A
        ' string "1" or an integer 3 leaves the document's own value in place.
        If body("document_classification") IsNot Nothing AndAlso body("document_classification").Type = JTokenType.Integer Then
            Dim classification = CInt(ParseDecimal(body("document_classification")))
            If classification >= 1 AndAlso classification <= 2 Then doc.Classification = classification
        End If
        ' The book is used only later, to pick a default store for item documents.
        Dim book = FindBook(doc.SheetId)

        If IsSettlementMode(mode) Then
            doc.Amount = ParseDecimal(body("delivered"))
            doc.Remaining = ParseDecimal(body("remaining"))
            Return doc
        End If

        If mode = SilaDeskMode.Transfer Then
            ' The transfer's source account overwrites the AccountId read above. A missing or zero
            ' to_account_id falls back to the user's own cash box.
            doc.AccountId = CLng(ParseDecimal(body("from_account_id")))
            doc.Amount = ParseDecimal(body("amount"))
            doc.Discount = ParseDecimal(body("discount"))
            Dim toBox = CLng(ParseDecimal(body("to_account_id")))
            doc.CashBoxId = If(toBox > 0, toBox, _snapshot.User.CashBoxId)
            Return doc
        End If

        If IsReceiptMode(mode) Then
            doc.Amount = ParseDecimal(body("amount"))
            doc.Discount = ParseDecimal(body("discount"))
            Dim box = CLng(ParseDecimal(body("cashbox_id")))
            ' A cashbox_id of 0 or less means the user's cash box, so a receipt saved without a
            ' box reopens on that box.
            doc.CashBoxId = If(box > 0, box, _snapshot.User.CashBoxId)
            Return doc
        End If

        If IsCurrencyMode(mode) Then
            ' In a currency sale the sold side is the credit object and the held cash is the debit
            ' object. The other currency modes swap them, so one path fills both cases.
            Dim sold = TryCast(body(If(mode = SilaDeskMode.CurrencySale, "credit", "debit")), JObject)
            Dim held = TryCast(body(If(mode = SilaDeskMode.CurrencySale, "debit", "credit")), JObject)
            If sold IsNot Nothing Then
                SetCurrencyAccount(doc, CLng(ParseDecimal(sold("account_id"))))
                doc.Amount = ParseDecimal(sold("amount"))
                ' Rate is set only when the sold side carries one; otherwise the document keeps
                ' its own rate.
                If sold("rate") IsNot Nothing Then doc.Rate = ParseDecimal(sold("rate"))
            End If
            ' With no held side the box is 0, which also falls back to the user's cash box.
            Dim box = If(held Is Nothing, 0, CLng(ParseDecimal(held("account_id"))))
            doc.CashBoxId = If(box > 0, box, _snapshot.User.CashBoxId)
            Return doc
        End If

        If mode = SilaDeskMode.Journal OrElse mode = SilaDeskMode.Voucher Then
            ' Only a voucher carries a header account; a journal keeps only its lines.
            If mode = SilaDeskMode.Voucher Then doc.HeaderAccountId = CLng(ParseDecimal(body("header_account_id")))
            Dim lines = TryCast(body("lines"), JArray)
            If lines IsNot Nothing Then
                For Each row As JToken In lines
                    Dim obj = TryCast(row, JObject)
                    If obj Is Nothing Then Continue For
                    ' Rows that are not objects are skipped. The account name is looked up from
                    ' the id when the document is loaded, not taken from the payload.
                    Dim accountId = CLng(ParseDecimal(obj("account_id")))
                    doc.JournalLines.Add(New SilaDeskJournalLine With {
                        .LineId = TextOf(obj, "line_id"),
                        .AccountId = accountId,
                        .AccountName = AccountName(accountId),
                        .Debit = ParseDecimal(obj("debit")),
                        .Credit = ParseDecimal(obj("credit")),
                        .Note = TextOf(obj, "note")
                    })
                Next
            End If
            Return doc
        End If

        If TakesDiscount(mode) Then doc.Discount = ParseDecimal(body("discount"))
        Dim storeId = CInt(ParseDecimal(body("store_id")))
        ' A store_id of 0 or less in the payload means the book's default store.
        doc.StoreId = If(storeId > 0, storeId, DefaultStoreId(book))
        doc.ToStoreId = CInt(ParseDecimal(body("to_store_id")))
        ' in_transit and approve are honoured only when they are JSON booleans, so a string "true"
        ' is ignored and the flag stays as it was.
        If body("in_transit") IsNot Nothing AndAlso body("in_transit").Type = JTokenType.Boolean Then doc.InTransit = CBool(body("in_transit"))
        If mode = SilaDeskMode.StockCount Then doc.ApproveOnArrival = body("approve") IsNot Nothing AndAlso body("approve").Type = JTokenType.Boolean AndAlso CBool(body("approve"))

        Dim payment = TryCast(body("payment"), JObject)
        ' A sale with no payment object reads as credit. A sale return is cash only when the mode
        ' is exactly "cash"; anything else becomes credit.
        If mode = SilaDeskMode.Sale Then
            doc.Payment = If(payment Is Nothing, "credit", TextOf(payment, "mode"))
        ElseIf mode = SilaDeskMode.SaleReturn Then
            ' المردود نقدي أو آجل فقط.
            doc.Payment = If(payment IsNot Nothing AndAlso TextOf(payment, "mode") = "cash", "cash", "credit")
        End If

        Dim itemLines = TryCast(body("lines"), JArray)
        ' With no lines array, the header-only document is returned and no notes are added.
        If itemLines Is Nothing Then Return doc

        Dim itemGone = False
        Dim unitGone = False
        For Each row As JToken In itemLines
            Dim obj = TryCast(row, JObject)
            If obj Is Nothing Then Continue For

            ' الصنف الذي ينتظر اعتماده يُحفظ بمرجعه لا برقمه.
            Dim item As SilaSnapItem = Nothing
            Dim pending As SilaDeskPendingItem = Nothing
            Dim itemRef = TextOf(obj, "item_ref")
            ' A line carrying item_ref points at a pending item by its request id, not by its
            ' temporary number. If no pending entry has that id, the line counts as gone.
            If itemRef.Length > 0 Then
                pending = _pendingItems.FirstOrDefault(Function(p) p.RequestId = itemRef)
                If pending IsNot Nothing Then item = pending.Item
            Else
                item = _snapshot.FindItem(CInt(ParseDecimal(obj("item_id"))))
            End If

            If item Is Nothing Then
                itemGone = True
                Continue For
            End If

            ' A pending item has a single synthetic unit, built in AddPendingFromEntry, so unit 0
            ' is taken without reading unit_id.
            Dim unit = If(pending IsNot Nothing, item.Units(0), item.UnitById(CInt(ParseDecimal(obj("unit_id")))))
            Dim unitKept = unit IsNot Nothing
            ' A unit that cannot be found falls back to the item's default unit, then to its first
            ' unit. An item with no units at all is dropped as gone. unitKept stays False after a
            ' fallback, and that later blocks restoring the saved price.
            If unit Is Nothing Then
                unitGone = True
                For Each candidate In item.Units
                    If candidate.IsDefault Then unit = candidate : Exit For
                Next
                If unit Is Nothing AndAlso item.Units.Length > 0 Then unit = item.Units(0)
                If unit Is Nothing Then itemGone = True : Continue For
            End If

            Dim line As New SilaDeskLine With {
                .LineId = TextOf(obj, "line_id"),
                .Item = item,
                .Unit = unit,
                .Quantity = If(mode = SilaDeskMode.ItemStocktake, ParseDecimal(obj("counted")), ParseDecimal(obj("quantity")))
            }
            If mode = SilaDeskMode.StockCount Then line.AutoZero = obj("auto") IsNot Nothing AndAlso obj("auto").Type = JTokenType.Boolean AndAlso CBool(obj("auto"))

            Dim serials = TryCast(obj("serials"), JArray)
            If serials IsNot Nothing Then
                For Each serialRow As JToken In serials
                    ' Serials are cleaned and blank results dropped. Each serial is also recorded
                    ' on the document keyed by item, so item 42 with serial AB1 adds 42|AB1, and
                    ' the same serial under two items stays distinct.
                    Dim serial = VelratoOfflineSerials.Clean(CStr(serialRow))
                    If serial.Length = 0 Then Continue For
                    line.Serials.Add(serial)
                    doc.EditSerials.Add(item.Id.ToString(Globalization.CultureInfo.InvariantCulture) & "|" & serial)
                Next
            End If

            Dim expiryText = TextOf(obj, "expiry")
            If expiryText.Length > 0 Then
                Dim expiry As DateTime
                ' Only yyyy-MM-dd in invariant culture is accepted; any other form leaves Expiry
                ' unset without a note.
                If DateTime.TryParseExact(expiryText, "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, expiry) Then
                    line.Expiry = expiry.Date
                End If
            End If

            If obj("price") IsNot Nothing Then
                ' The saved price is restored and kept only when the original unit was found.
                ' After a unit fallback it was the price of another unit, so the line is priced
                ' afresh.
                If unitKept Then
                    line.Price = ParseDecimal(obj("price"))
                    line.KeepPrice = True
                End If
            End If

            If pending IsNot Nothing Then
                line.ItemRef = pending.RequestId
                ' An empty unit_line_id becomes "default".
                line.UnitLineId = If(TextOf(obj, "unit_line_id").Length > 0, TextOf(obj, "unit_line_id"), "default")
                line.Hidden = Not SeesPrices
                ' The price stays editable with the change-price permission, for a service, or
                ' when the pending card has no positive price. For example, a pending item with no
                ' price or a price of 0 is always editable.
                line.FreePrice = _snapshot.Can("sales.changeprice.access") OrElse item.IsService OrElse Not pending.Price.HasValue OrElse pending.Price.Value <= 0
                line.ListPrice = pending.Price
            End If

            ' Pricing runs after every field read from the payload, including KeepPrice, ListPrice
            ' and FreePrice, has been set on the line.
            PriceLineOf(doc, line)

            doc.Lines.Add(line)
        Next

        ' Each note is added at most once per document, however many lines were dropped or had
        ' their unit replaced.
        If itemGone Then notes.Add(EditItemGoneLine)
        If unitGone Then notes.Add(EditUnitGoneLine)

        Return doc
    End Function

#End Region

#Region "تعديل مستند محفوظ"

    ''' <summary>
    ''' يحفظ المستند تعديلاً يحل محل حدث محفوظ على هذا الجهاز.
    ''' </summary>
    Private Sub SaveEdit(doc As SilaDeskDocument, store As VelratoOfflineStore, localDate As String, result As SilaDeskSaveResult, approve As Boolean)
        ' The refusal check runs only while the prior entry is still pending and not voided. Other
        ' states are settled by the status that Replace returns below.
        Dim prior = store.ReadEntry(doc.EditOfSeq)
        If prior IsNot Nothing AndAlso prior.Entry IsNot Nothing AndAlso Not prior.State.Voided AndAlso prior.State.State = "pending" Then
            Dim refusal = EditRefusal(store, prior)
            If refusal.Length > 0 Then
                RefuseEdit(result, refusal)
                Return
            End If
        End If

        Dim box = store.Device.DeviceCode
        ' The store supplies the sequence and time for the new body; the device code follows the sequence in its
        ' ref, "seq-device", as for a new capture.
        Dim replaced = store.Replace(doc.EditOfSeq, KindText(doc.Mode), Function(seq, time) BuildBodyCore(doc, seq.ToString(Globalization.CultureInfo.InvariantCulture) & "-" & box, time, localDate, approve), CInt(_userNo), CInt(_snapshot.BranchId), localDate, _appVersion)

        Dim entry As SilaOfflineEntry = Nothing
        ' Ok takes the new entry. NotPending means the original has already left the pending
        ' state. AlreadyVoided means a replacement already exists, and its stored entry becomes
        ' the result instead of writing another. Any other status is refused as missing.
        Select Case replaced.Status
            Case VelratoOfflineReplaceStatus.Ok
                entry = replaced.Entry
                result.ClockAdjusted = replaced.ClockAdjusted
            Case VelratoOfflineReplaceStatus.NotPending
                RefuseEdit(result, EditOriginalSentLine)
                Return
            Case VelratoOfflineReplaceStatus.AlreadyVoided
                Dim redone = store.FindReplacement(doc.EditOfSeq)
                Dim stored = If(redone Is Nothing, Nothing, store.ReadEntry(redone.Seq))
                If stored Is Nothing OrElse stored.Entry Is Nothing Then
                    RefuseEdit(result, EditVoidedLine)
                    Return
                End If
                ' الحدث الذي حل محله موجود أصلاً، فلا يُطرح الأصل من يومه مرة أخرى.
                entry = stored.Entry
                prior = Nothing
            Case Else
                RefuseEdit(result, VoidMissingLine)
                Return
        End Select

        result.Entry = entry
        result.Number = entry.Ref
        result.Status = SilaDeskSaveStatus.Saved
        result.Message = String.Format(Globalization.CultureInfo.InvariantCulture, EditSavedFormat, entry.Ref, doc.EditOfRef)
        ' OwnerApprovedOf reads the stored payload, so this note reflects what was actually
        ' written, not the approve argument.
        If VelratoOfflineStore.OwnerApprovedOf(entry.Payload) Then result.Message &= " اعتمدتَه هنا، وسيُعتمد تلقائيًا عند وصوله إلى الشركة."
        ' The replaced entry is subtracted from its day and the new one added. After AlreadyVoided
        ' neither adjustment runs, because prior is Nothing and the second call is skipped.
        If prior IsNot Nothing AndAlso prior.Entry IsNot Nothing Then AddToDay(prior.Entry, -1)
        If replaced.Status <> VelratoOfflineReplaceStatus.AlreadyVoided Then AddToDay(entry, 1)
        ' Passing 0 rebuilds the captured view with nothing excluded. A card edit also reloads the
        ' pending lists so searches show the edited card.
        _snapshot.RefreshCaptured(store, 0)
        If IsCardMode(doc.Mode) Then LoadPendingCards(store)
    End Sub

    ''' <summary>يفحص المستند المعدَّل من دون الحدث الذي يعدّله، فلا يُحسب في الأرصدة مرتين.</summary>
    Private Function CheckEdited(doc As SilaDeskDocument) As SilaDeskCheck
        Dim store = AcquireStore()
        ' Without a store, the check runs against the snapshot as it stands.
        If store Is Nothing Then Return CheckDocument(doc)
        Try
            ' Leaving out the edited sequence keeps its amounts from being counted twice. Finally
            ' restores the full view and releases the store even if CheckDocument throws.
            _snapshot.RefreshCaptured(store, doc.EditOfSeq)
            Return CheckDocument(doc)
        Finally
            _snapshot.RefreshCaptured(store, 0)
            ReleaseSoon()
        End Try
    End Function

    ''' <summary>
    ''' Marks the result as refused and makes the given line its only refusal, creating the check if
    ''' none is attached, so earlier refusals never mix with the edit refusal.
    ''' </summary>
    Private Shared Sub RefuseEdit(result As SilaDeskSaveResult, line As String)
        result.Status = SilaDeskSaveStatus.Refused
        result.Message = line
        If result.Check Is Nothing Then result.Check = New SilaDeskCheck()
        result.Check.Refusals.Clear()
        result.Check.Refusals.Add(line)
    End Sub

#End Region

#Region "بطاقات ما يزال ينتظر اعتماده"

    ''' <summary>اسم الفئة المختارة: من انتظاره إن انتظرت، ومن لقطته إن عُرفت، وفارغ إن تُركت للجذر.</summary>
    Public Function CategoryNameOf(doc As SilaDeskDocument) As String
        If doc Is Nothing Then Return String.Empty

        ' A pending ref takes precedence over the id. An unknown ref returns empty rather than
        ' falling back to the id.
        If doc.CardCategoryRef.Length > 0 Then
            For Each category In _pendingCategories
                If category.RequestId = doc.CardCategoryRef Then Return category.Name
            Next
            Return String.Empty
        End If

        If doc.CardCategoryId > 0 AndAlso _snapshot IsNot Nothing Then
            For Each category In _snapshot.Categories
                ' The full path is preferred over the bare name when the snapshot has one.
                If category.Id = doc.CardCategoryId Then Return If(String.IsNullOrEmpty(category.Path), category.Name, category.Path)
            Next
        End If

        Return String.Empty
    End Function

    ''' <summary>الأصناف التي ما زالت تنتظر اعتمادها.</summary>
    Public Function PendingItems() As List(Of SilaDeskPendingItem)
        ' These return the live lists. LoadPendingCards replaces them with new lists, so a caller
        ' holding an older reference keeps the previous set.
        Return _pendingItems
    End Function

    ''' <summary>الفئات التي ما زالت تنتظر اعتمادها.</summary>
    Public Function PendingCategories() As List(Of SilaDeskPendingCategory)
        Return _pendingCategories
    End Function

    ''' <summary>هل الصنف ما زال ينتظر اعتماده؟</summary>
    Public Function IsPendingItem(item As SilaSnapItem) As Boolean
        ' Pending items are numbered upward from PendingItemBase, so any id at or above it marks a
        ' pending item.
        Return item IsNot Nothing AndAlso item.Id >= PendingItemBase
    End Function

    ''' <summary>الصف المنتظر الذي عليه الصنف.</summary>
    Private Function PendingItemOf(item As SilaSnapItem) As SilaDeskPendingItem
        If item Is Nothing Then Return Nothing
        For Each pending In _pendingItems
            ' Matches by temporary id, which is unique only within the current list.
            If pending.Item.Id = item.Id Then Return pending
        Next
        Return Nothing
    End Function

    ''' <summary>البطاقات المحفوظة على هذا الجهاز التي لم تصل إلى اللقطة بعد.</summary>
    Private Sub LoadPendingCards(store As VelratoOfflineStore)
        ' All three lists are recreated, so cards voided or approved since the last load
        ' disappear.
        _pendingParties = New List(Of SilaDeskParty)()
        _pendingItems = New List(Of SilaDeskPendingItem)()
        _pendingCategories = New List(Of SilaDeskPendingCategory)()
        For Each state In store.ListStates()
            ' Only cards of the current user that are not voided are kept, and only the three card
            ' kinds.
            If state.Voided OrElse state.UserNo <> _userNo Then Continue For
            If state.Kind <> "account.create" AndAlso state.Kind <> "item.create" AndAlso state.Kind <> "category.create" Then Continue For
            ' بطاقة اعتُمدت بعد بناء اللقطة لم تصل إليها بعد.
            Dim unseen = (state.State = "pending" OrElse state.State = "deposited" OrElse state.State = "waiting") OrElse
                         (state.State = "done" AndAlso state.CapturedUtc > _snapshot.BuiltUtc)
            If Not unseen Then Continue For
            Dim entry = store.ReadEntry(state.Seq)
            If entry Is Nothing OrElse entry.Entry Is Nothing Then Continue For
            ' A done card is flagged as confirmed so it can be told apart from cards still
            ' waiting.
            AddPendingFromEntry(entry.Entry, state.State = "done")
        Next
    End Sub

    ''' <summary>يضيف بطاقة من حدث محلي.</summary>
    Private Sub AddPendingFromEntry(entry As SilaOfflineEntry, confirmed As Boolean)
        Try
            ' A payload that fails to parse is passed over by the catch below, so one bad card
            ' does not stop the rest from loading.
            Dim body = JObject.Parse(entry.Payload)
            Dim cardName = If(body("name") Is Nothing, String.Empty, CStr(body("name")))
            If entry.Kind = "account.create" Then
                _pendingParties.Add(New SilaDeskParty With {
                    .Id = 0,
                    .Name = cardName,
                    .Mobile = If(body("mobile") Is Nothing, String.Empty, CStr(body("mobile"))),
                    .Ref = entry.RequestId,
                    .Pending = True,
                    .Supplier = body("account_kind") IsNot Nothing AndAlso CStr(body("account_kind")) = "supplier"})
            ElseIf entry.Kind = "category.create" Then
                _pendingCategories.Add(New SilaDeskPendingCategory With {.RequestId = entry.RequestId, .Name = cardName})
            ElseIf entry.Kind = "item.create" Then
                ' With no unit_name, the unit gets a fixed default base-unit label.
                Dim baseUnit = If(body("unit_name") Is Nothing, "الوحدة الأساسية", CStr(body("unit_name")))
                Dim price As Nullable(Of Decimal)
                If body("price1") IsNot Nothing Then price = ParseDecimal(body("price1"))
                ' يُعطى الصنف رقماً مؤقتاً ليُختار قبل اعتماده.
                Dim pendingId = PendingItemBase + _pendingItems.Count + 1
                Dim item As New SilaSnapItem With {
                    .Id = pendingId,
                    .Code = If(body("code") Is Nothing, String.Empty, CStr(body("code"))),
                    .Name = cardName,
                    .ItemType = If(body("item_type") IsNot Nothing AndAlso CStr(body("item_type")) = "service", "1", "0"),
                    .CurrencyId = _snapshot.Settings.BaseCurrencyId
                }
                ' وحدتها الأساسية، بسعرها إن ذُكر.
                item.Units = {New SilaSnapUnit With {
                    .UnitId = pendingId, .Name = baseUnit, .Factor = 1, .IsDefault = True, .UnitPrice = price}}
                _pendingItems.Add(New SilaDeskPendingItem With {.RequestId = entry.RequestId, .Name = cardName, .Price = price, .Item = item, .Confirmed = confirmed})
            End If
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
        End Try
    End Sub

    ''' <summary>البطاقة المحفوظة تُضاف إلى ما ينتظر اعتماده.</summary>
    Private Sub RememberCard(doc As SilaDeskDocument, entry As SilaOfflineEntry)
        ' The card is added at once with confirmed False, without waiting for the next
        ' LoadPendingCards.
        AddPendingFromEntry(entry, False)
    End Sub

    ''' <summary>الفئات التي يطابقها النص، ومعها التي تنتظر اعتمادها.</summary>
    Public Function FindCategories(text As String, limit As Integer) As List(Of SilaDeskCategoryChoice)
        Dim result As New List(Of SilaDeskCategoryChoice)()
        ' The text is folded, then split on spaces with empty parts dropped.
        Dim words = VelratoOfflineSnapshot.Fold(text).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)

        ' Pending categories come first and ignore the limit; snapshot categories stop once the
        ' result reaches the limit. With limit 10 and 3 pending matches, at most 7 snapshot
        ' categories follow, and with 10 pending matches none do.
        For Each category In _pendingCategories
            If MatchesWords(words, category.Name) Then
                result.Add(New SilaDeskCategoryChoice With {.Id = 0, .Ref = category.RequestId, .Name = category.Name, .Path = category.Name, .Pending = True})
            End If
        Next

        If _snapshot IsNot Nothing Then
            For Each category In _snapshot.Categories
                If result.Count >= limit Then Exit For
                ' Snapshot categories are matched on name, path and code together.
                If MatchesWords(words, category.Name & " " & category.Path & " " & category.Code) Then
                    result.Add(New SilaDeskCategoryChoice With {
                        .Id = category.Id, .Name = category.Name,
                        .Path = If(String.IsNullOrEmpty(category.Path), category.Name, category.Path)})
                End If
            Next
        End If
        Return result
    End Function

    ''' <summary>الأصناف التي تنتظر اعتمادها ويطابقها النص.</summary>
    Private Function PendingItemMatches(text As String) As List(Of SilaSnapItem)
        Dim result As New List(Of SilaSnapItem)()
        Dim words = VelratoOfflineSnapshot.Fold(text).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        For Each pending In _pendingItems
            ' Pending items are matched on name and code together.
            If MatchesWords(words, pending.Name & " " & pending.Item.Code) Then result.Add(pending.Item)
        Next
        Return result
    End Function

    ''' <summary>يفحص البطاقة، ويحذّر إن وُجدت بطاقة بالاسم نفسه.</summary>
    Private Sub CheckCard(doc As SilaDeskDocument, check As SilaDeskCheck)
        ' A missing name or an overlong field is a refusal; a duplicate name is only a warning.
        If doc.CardName.Length = 0 Then check.Refusals.Add(CardNameLine)

        ' تحجب الشركة المستند إن طال واحد من حقوله، فليُحجب هنا لا عند الإرسال.
        Dim limit = If(doc.Mode = SilaDeskMode.ItemCard, 300, 200)
        ' Item names may run to 300 characters and other card names to 200, so a 250-character
        ' customer name is refused while a 250-character item name passes.
        If doc.CardName.Length > limit Then check.Refusals.Add(CardLongLine)
        If doc.CardMobile.Length > 20 OrElse doc.CardCode.Length > 50 OrElse
           doc.CardUnit.Length > 50 OrElse doc.CardAddress.Length > 500 OrElse doc.Note.Length > 500 Then
            check.Refusals.Add(CardLongLine)
        End If

        ' The duplicate search runs only when the card would otherwise pass.
        If check.Refusals.Count > 0 Then Return

        Dim folded = VelratoOfflineSnapshot.Fold(doc.CardName)
        Dim exists = False
        If doc.Mode = SilaDeskMode.ItemCard Then
            ' Only the first 20 search hits are compared, by exact equality after folding.
            For Each item In _snapshot.SearchItems(doc.CardName, 20)
                If VelratoOfflineSnapshot.Fold(item.Name) = folded Then exists = True : Exit For
            Next
            ' صنف ينتظر اعتماده ويحمل الاسم نفسه يُعدّ موجوداً.
            If PendingItemMatches(doc.CardName).Any(Function(p) VelratoOfflineSnapshot.Fold(p.Name) = folded) Then exists = True
        ElseIf doc.Mode = SilaDeskMode.CategoryCard Then
            ' Categories are compared against the snapshot only, not against pending categories.
            For Each category In _snapshot.Categories
                If VelratoOfflineSnapshot.Fold(category.Name) = folded Then exists = True : Exit For
            Next
        Else
            For Each account In _snapshot.Accounts
                If VelratoOfflineSnapshot.Fold(account.Name) = folded Then
                    ' A match counts only on the card's own side: bit 2 for a supplier card, bit 1
                    ' otherwise. An account with KindMask 3 therefore warns for both kinds of
                    ' card.
                    If (account.KindMask And If(doc.Mode = SilaDeskMode.SupplierCard, 2, 1)) <> 0 Then exists = True : Exit For
                End If
            Next
        End If

        If exists Then check.Warnings.Add(CardExistsLine)
    End Sub

    ''' <summary>يبني نصّ البطاقة بحسب نمطها.</summary>
    Private Function BuildCardBody(doc As SilaDeskDocument, ref As String, capturedUtc As DateTime, localDate As String) As String
        Select Case doc.Mode
            Case SilaDeskMode.SupplierCard, SilaDeskMode.CustomerCard
                Return SilaOfflinePayloads.BuildAccountCard(New SilaOfflineAccountCardCapture With {
                    .AccountKind = If(doc.Mode = SilaDeskMode.SupplierCard, "supplier", "customer"),
                    .Name = doc.CardName,
                    .Mobile = doc.CardMobile,
                    .Address = doc.CardAddress,
                    .Note = doc.Note,
                    .Ref = ref,
                    .Device = _device,
                    .CapturedUtc = capturedUtc,
                    .LocalDate = localDate})
            ' A non-positive price is sent as an empty string, as it is for users who cannot see
            ' prices.
            Case SilaDeskMode.ItemCard
                ' لا يُرسل السعر ممن لا يراه.
                Dim itemCapture As New SilaOfflineItemCardCapture With {
                    .Name = doc.CardName,
                    .Code = doc.CardCode,
                    .ItemType = If(doc.CardIsService, "service", "item"),
                    .UnitName = doc.CardUnit,
                    .CanSeePrice = SeesPrices,
                    .Price1 = If(SeesPrices AndAlso doc.CardPrice > 0, Money(doc.CardPrice), String.Empty),
                    .Ref = ref,
                    .Device = _device,
                    .CapturedUtc = capturedUtc,
                    .LocalDate = localDate}
                ' A pending category ref takes precedence; otherwise the id is sent, narrowed to
                ' Integer.
                If doc.CardCategoryRef.Length > 0 Then itemCapture.CategoryRef = doc.CardCategoryRef Else itemCapture.CategoryId = CInt(doc.CardCategoryId)
                Return SilaOfflinePayloads.BuildItemCard(itemCapture)
            Case Else
                Dim categoryCapture As New SilaOfflineCategoryCapture With {
                    .Name = doc.CardName,
                    .Ref = ref,
                    .Device = _device,
                    .CapturedUtc = capturedUtc,
                    .LocalDate = localDate}
                ' Parents follow the same rule: a pending ref wins, and otherwise the narrowed id
                ' is used.
                If doc.CardCategoryRef.Length > 0 Then categoryCapture.ParentRef = doc.CardCategoryRef Else categoryCapture.ParentId = CInt(doc.CardCategoryId)
                Return SilaOfflinePayloads.BuildCategory(categoryCapture)
        End Select
    End Function

#End Region

End Class
