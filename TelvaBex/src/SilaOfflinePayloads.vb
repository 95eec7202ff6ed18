' Checks captured offline documents and turns them into request bodies: invoices, receipts, stock
' documents, journals, currency purchases and sales, financial documents, counts, jard lines,
' settlements, cash shifts, account, item and category cards, and manufacturing. Validators return
' lists of "field:CODE" strings, and an empty list means no problem was found. The body methods
' build a Newtonsoft JObject. Each Build method passes that body to
' VelratoOfflineCanonicalJson.Write: the plain Build variants call the body method with
' withOffline True, and the Online variants call it with False, which leaves out the offline block
' and the other offline-only members. Amounts are parsed by TryMinor into whole thousandths and
' rendered by Decimal3 with three decimals, and rates are parsed by TryRate4 and rendered by
' RateText with four. ForWebOffline and WithDocumentNo reparse written text to drop or add members
' of the offline block.
Option Strict On
Option Explicit On
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' The deterministic side of the offline contract. A captured document is
''' validated and reduced to its request body, which is then written as
''' canonical JSON text together with its offline block (ref, device and
''' capture time).
''' </summary>
Public NotInheritable Class SilaOfflinePayloads

    ''' <summary>
    ''' Kinds an invoice capture may carry. ValidateInvoice reports kind:WEB_INVALID_ENVELOPE for
    ''' any kind outside this list, using an exact, case-sensitive match. InvoiceBody does not
    ''' consult the list, so an unlisted kind still yields a body when validation is skipped.
    ''' </summary>
    Public Shared ReadOnly InvoiceKinds As String() = {
        "sale.invoice", "sale.return", "purchase.invoice", "sale.quotation", "sale.supplyorder",
        "purchase.return", "purchase.quotation", "purchase.order"}

    ''' <summary>
    ''' Kinds that need a positive AccountId when ValidateInvoice does not treat the document as
    ''' taking a payment. A sale.return with ReturnPayment set goes through the payment checks
    ''' instead. A purchase.invoice or purchase.return always lands in this check.
    ''' </summary>
    Private Shared ReadOnly AccountRequiredKinds As String() = {"sale.return", "purchase.invoice", "purchase.return"}

    ''' <summary>
    ''' Limit in UTF-16 characters for header notes. It also limits the account card address and
    ''' note and each financial line note. Document validators compare the untrimmed length; the
    ''' account card validator trims first.
    ''' </summary>
    Public Const MaxNote As Integer = 500
    ''' <summary>
    ''' Limit for line notes and shift account notes. ValidateItemCard also applies it to the
    ''' trimmed item name.
    ''' </summary>
    Public Const MaxLineNote As Integer = 300
    ''' <summary>
    ''' Accepts an optional leading minus, one or more digits, and an optional dot followed by one
    ''' or more digits. A plus sign, an exponent, a grouping separator or a bare dot is rejected, so
    ''' ".5" and "5." both fail. TryMinor removes commas and maps digits before testing against this
    ''' pattern.
    ''' </summary>
    Private Shared ReadOnly DecimalRule As New Regex("^-?[0-9]+(\.[0-9]+)?$", RegexOptions.CultureInvariant)

    ''' <summary>
    ''' The private constructor keeps the class from being instantiated; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Renders a decimal input with exactly three decimals; a value that does
    ''' not parse renders as zero.
    ''' </summary>
    Public Shared Function Decimal3(value As String) As String
        ' Works in integer thousandths, so no floating-point rounding occurs. For "-12.5", minor
        ' is -12500; the sign is taken off, 12500 \ 1000 = 12 and 12500 Mod 1000 = 500, which
        ' gives "-12.500". Nothing, blank, malformed input and input with more than three decimals
        ' all come out as "0.000", so a caller that must tell these apart has to validate first.
        Dim minor As Long
        If Not TryMinor(value, minor) Then minor = 0
        ' The sign is rendered on its own because Mod on a negative Long gives a negative
        ' remainder, which the "000" format would print with its own minus. For -500 the whole
        ' part -500 \ 1000 is 0, which would lose the sign entirely.
        Dim neg As String = If(minor < 0, "-", "")
        Dim m As Long = Math.Abs(minor)
        Return neg & (m \ 1000).ToString(CultureInfo.InvariantCulture) & "." & (m Mod 1000).ToString("000", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Parses a decimal input into thousandths; more than three decimals are rejected.</summary>
    Public Shared Function TryMinor(value As String, ByRef minor As Long) As Boolean
        ' minor is reset first, so every False return leaves it at 0. A caller that reads it after
        ' a failed parse sees 0 rather than an earlier value.
        minor = 0
        If value Is Nothing Then Return False
        ' Arabic-Indic digits become ASCII, the outer whitespace is removed, and every comma is
        ' removed wherever it sits. So "1,234.5" and "12,34.5" both become "1234.5"; a comma is
        ' never read as a decimal separator.
        Dim s As String = WesternDigits(value). _
            Trim().Replace(",", "")
        If s.Length = 0 OrElse Not DecimalRule.IsMatch(s) Then Return False
        ' The sign is recorded and then stripped so the digit parts can parse with
        ' NumberStyles.None. TrimStart removes only the single minus the pattern allows.
        Dim neg As Boolean = s.StartsWith("-", StringComparison.Ordinal)
        Dim parts As String() = s.TrimStart("-"c).Split("."c)
        Dim frac As String = If(parts.Length > 1, parts(1), "")
        ' More than three fraction digits is a failure, not a rounding. "1.2345" returns False
        ' rather than 1.234, so an amount never silently loses precision.
        If frac.Length > 3 Then Return False
        Dim whole As Long
        ' NumberStyles.None allows digits only. Since the pattern has already passed, this parse
        ' fails only when the whole part overflows Long.
        If Not Long.TryParse(parts(0), NumberStyles.None, CultureInfo.InvariantCulture, whole) Then Return False
        ' Any whole part above this bound is rejected, which keeps whole * 1000 plus the fraction
        ' inside the Long range on the next line.
        If whole > 9007199254740L Then Return False
        ' The fraction is right-padded to three digits so that it reads as thousandths. "1234.5"
        ' gives 1234 * 1000 + 500 = 1234500. "-0.25" gives z = 250 and then minor = -250.
        Dim z As Long = whole * 1000 + Long.Parse(frac.PadRight(3, "0"c), CultureInfo.InvariantCulture)
        minor = If(neg, -z, z)
        Return True
    End Function

    ''' <summary>Maps Arabic-Indic digits onto Western ones before parsing.</summary>
    Private Shared Function WesternDigits(text As String) As String
        ' Only the two ten-digit blocks U+0660–U+0669 and U+06F0–U+06F9 are mapped. Subtracting
        ' the block start and adding 48 lands on '0'–'9', so U+0663 becomes '3'. Every other
        ' character, including Arabic punctuation and separators, is copied unchanged.
        Dim sb As New System.Text.StringBuilder(text.Length)
        For Each ch As Char In text
            Dim c As Integer = AscW(ch)
            If c >= &H660 AndAlso c <= &H669 Then
                sb.Append(ChrW(c - &H660 + 48))
            ElseIf c >= &H6F0 AndAlso c <= &H6F9 Then
                sb.Append(ChrW(c - &H6F0 + 48))
            Else
                sb.Append(ch)
            End If
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' The card, bank and mixed modes count as card payments. ValidateInvoice forbids them an
    ''' account and checks their card amount, and InvoiceBody writes card_amount and card_account_id
    ''' only for them. The match is exact and case-sensitive.
    ''' </summary>
    Private Shared Function IsCard(mode As String) As Boolean
        Return mode = "card" OrElse mode = "bank" OrElse mode = "mixed"
    End Function

    ''' <summary>
    ''' Collects every problem rather than stopping at the first. Each problem is "field:CODE", and
    ''' line fields carry a "lines[i]." prefix. An unknown kind is reported, but the remaining
    ''' checks still run.
    ''' </summary>
    Public Shared Function ValidateInvoice(model As SilaOfflineInvoiceCapture) As List(Of String)
        Dim problems As New List(Of String)()
        ' Only a sale invoice, or a sale return that returns a payment, is checked here as taking
        ' a payment. InvoiceBody also counts a purchase invoice in paid or in_transit mode; this
        ' validator sends such a document to the AccountRequiredKinds check below instead.
        Dim takesPayment As Boolean = model.Kind = "sale.invoice" OrElse
                                      (model.Kind = "sale.return" AndAlso model.ReturnPayment)
        If Array.IndexOf(InvoiceKinds, model.Kind) < 0 Then problems.Add("kind:WEB_INVALID_ENVELOPE")
        If takesPayment Then
            Dim cardSale As Boolean = IsCard(model.PaymentMode)
            ' Credit mode needs a positive account. A mode other than credit, cash or the card set
            ' gets neither this requirement nor a prohibition.
            If model.PaymentMode = "credit" AndAlso model.AccountId <= 0 Then
                problems.Add("account_id:WEB_ACCOUNT_REQUIRED")
            End If
            ' a cash sale names no account
            If model.PaymentMode = "cash" AndAlso model.AccountId > 0 Then
                problems.Add("account_id:WEB_CASH_SALE_WITHOUT_ACCOUNT_ONLY")
            End If
            ' a card sale names no account either
            If cardSale AndAlso model.AccountId > 0 Then
                problems.Add("account_id:WEB_CARD_SALE_WITHOUT_ACCOUNT_ONLY")
            End If
            ' a stated card amount must parse and be positive; a mixed payment requires it
            Dim cardMinor As Long
            ' A card or bank payment may leave the amount blank. A stated amount is parsed to
            ' thousandths: a negative or unparseable value gives WEB_AMOUNT_INVALID, and an exact
            ' zero such as "0.000" gives WEB_CARD_AMOUNT_INVALID.
            If cardSale AndAlso Not String.IsNullOrWhiteSpace(model.CardAmount) Then
                If Not TryMinor(model.CardAmount, cardMinor) OrElse cardMinor < 0 Then
                    problems.Add("payment.card_amount:WEB_AMOUNT_INVALID")
                ElseIf cardMinor = 0 Then
                    problems.Add("payment.card_amount:WEB_CARD_AMOUNT_INVALID")
                End If
            ElseIf model.PaymentMode = "mixed" Then
                problems.Add("payment.card_amount:WEB_AMOUNT_REQUIRED")
            End If
        ElseIf model.AccountId <= 0 AndAlso Array.IndexOf(AccountRequiredKinds, model.Kind) >= 0 Then
            problems.Add("account_id:WEB_ACCOUNT_REQUIRED")
        End If
        If model.CurrencyId <= 0 Then problems.Add("currency_id:WEB_ID_REQUIRED")
        Dim discountMinor As Long
        ' A blank discount is accepted, and InvoiceBody writes it as "0.000". A stated discount
        ' must parse and be non-negative; zero is allowed.
        If Not String.IsNullOrWhiteSpace(model.Discount) Then
            If Not TryMinor(model.Discount, discountMinor) OrElse discountMinor < 0 Then _
                problems.Add("discount:WEB_AMOUNT_INVALID")
        End If
        ' The note length is checked untrimmed, while InvoiceBody writes the trimmed note, so
        ' surrounding spaces count against MaxNote.
        If (If(model.Note, "")).Length > MaxNote Then problems.Add("note:WEB_TEXT_INVALID")
        ' An empty line list is reported once, and the loop below then does nothing.
        If model.Lines.Count = 0 Then problems.Add("lines:WEB_LINES_REQUIRED")
        For i As Integer = 0 To model.Lines.Count - 1
            Dim line As SilaOfflineCaptureLine = model.Lines(i)
            ' The index is the position in model.Lines, so a quantity problem on the first line
            ' reads "lines[0].quantity:...".
            Dim prefix As String = "lines[" & i.ToString(CultureInfo.InvariantCulture) & "]."
            If line.ItemId <= 0 Then problems.Add(prefix & "item_id:WEB_ID_REQUIRED")
            If line.UnitId <= 0 Then problems.Add(prefix & "unit_id:WEB_ID_REQUIRED")
            Dim qMinor As Long, pMinor As Long
            ' A blank quantity and a zero quantity share WEB_QUANTITY_REQUIRED, while a malformed
            ' or negative one gets WEB_AMOUNT_INVALID. "0" and "0.000" both parse to 0 and land in
            ' the last branch.
            If String.IsNullOrWhiteSpace(line.Quantity) Then
                problems.Add(prefix & "quantity:WEB_QUANTITY_REQUIRED")
            ElseIf Not TryMinor(line.Quantity, qMinor) OrElse qMinor < 0 Then
                problems.Add(prefix & "quantity:WEB_AMOUNT_INVALID")
            ElseIf qMinor = 0 Then
                problems.Add(prefix & "quantity:WEB_QUANTITY_REQUIRED")
            End If
            ' a hidden-price document may leave the price empty -- a stated price still must parse
            If Not model.PriceHidden OrElse Not String.IsNullOrWhiteSpace(line.Price) Then
                ' Prices use the same three-way split as quantities: blank or zero needs a price,
                ' and malformed or negative is invalid.
                If String.IsNullOrWhiteSpace(line.Price) Then
                    problems.Add(prefix & "price:WEB_PRICE_REQUIRED")
                ElseIf Not TryMinor(line.Price, pMinor) OrElse pMinor < 0 Then
                    problems.Add(prefix & "price:WEB_AMOUNT_INVALID")
                ElseIf pMinor = 0 Then
                    problems.Add(prefix & "price:WEB_PRICE_REQUIRED")
                End If
            End If
            If (If(line.Note, "")).Length > MaxLineNote Then problems.Add(prefix & "note:WEB_TEXT_INVALID")
        Next
        ' A new list is returned on each call. Its order follows the checks above, with all header
        ' problems before any line problem.
        Return problems
    End Function

    ''' <summary>A line whose item is referenced by ref carries zero ids and
    ''' the ref with its unit line id instead.</summary>
    Private Shared Sub BindItemRef(o As JObject, line As SilaOfflineCaptureLine)
        ' Runs after the ids have been written, so the zeros replace them. An empty ref leaves the
        ' binding untouched.
        If String.IsNullOrEmpty(line.ItemRef) Then Return
        o("item_id") = 0
        o("unit_id") = 0
        o("item_ref") = line.ItemRef
        o("unit_line_id") = line.UnitLineId
    End Sub

    ''' <summary>
    ''' Builds the offline member for every body built with withOffline True. ToUniversalTime
    ''' converts a Local or Unspecified value to UTC, treating an Unspecified value as local time,
    ''' and leaves a Utc value as it is. The format keeps whole seconds only and appends a literal
    ''' Z, so 09:15:30.750 UTC is written as "...T09:15:30Z".
    ''' </summary>
    Private Shared Function OfflineBlock(ref As String, device As String,
                                         capturedUtc As Date, localDate As String,
                                         withLocalDate As Boolean) As JObject
        Dim b As New JObject()
        b("ref") = ref
        b("device") = device
        b("captured_utc") = capturedUtc.ToUniversalTime().ToString(
            "yyyy-MM-dd'T'HH:mm:ss'Z'", CultureInfo.InvariantCulture)
        ' Every caller in this class passes True, so local_date appears whenever LocalDate is not
        ' empty. ForWebOffline removes it again from written text.
        If withLocalDate AndAlso Not String.IsNullOrEmpty(localDate) Then b("local_date") = localDate
        Return b
    End Function

    ''' <summary>The optional per-line fields: serving store, hidden flag, notes,
    ''' price inputs, extras text and the expense share.</summary>
    Private Shared Sub BranchLineValues(o As JObject, line As SilaOfflineCaptureLine)
        ' Each field is written only when set: a store id above zero, a Hidden flag that is True
        ' (False and Nothing are both omitted), and any text that is not blank. All texts are
        ' trimmed except extras_text, which is copied as given.
        If line.StoreId > 0 Then o("store_id") = line.StoreId
        If line.Hidden.HasValue AndAlso line.Hidden.Value Then o("hidden") = True
        If Not String.IsNullOrWhiteSpace(line.RecNote) Then o("rec_note") = line.RecNote.Trim()
        If Not String.IsNullOrWhiteSpace(line.PriceExact) Then o("price_exact") = line.PriceExact.Trim()
        If Not String.IsNullOrWhiteSpace(line.LocalPrice) Then o("local_price") = line.LocalPrice.Trim()
        If Not String.IsNullOrWhiteSpace(line.LineAmount) Then o("line_amount") = line.LineAmount.Trim()
        If Not String.IsNullOrWhiteSpace(line.ExtrasText) Then o("extras_text") = line.ExtrasText
        If Not String.IsNullOrWhiteSpace(line.ExpensePercent) Then o("expense_percent") = line.ExpensePercent.Trim()
    End Sub

    ''' <summary>The order and source document links; a ref takes precedence
    ''' over the sheet and document ids.</summary>
    Private Shared Sub BranchLinkValues(body As JObject, links As SilaOfflineLinks)
        ' A null links object writes nothing. The order link needs a positive OrderKind and either
        ' a document id or a ref. With a ref, order_sheet_id and order_document_id are left out
        ' even when set. Without one, OrderSheetId is written unchecked and may be 0.
        If links Is Nothing Then Return
        If links.OrderKind > 0 AndAlso (links.OrderDocumentId > 0 OrElse
                                        Not String.IsNullOrWhiteSpace(links.OrderDocumentRef)) Then
            body("order_kind") = links.OrderKind
            If Not String.IsNullOrWhiteSpace(links.OrderDocumentRef) Then
                body("order_document_ref") = links.OrderDocumentRef.Trim()
            Else
                body("order_sheet_id") = links.OrderSheetId
                body("order_document_id") = links.OrderDocumentId
            End If
        End If
        ' The source link has no kind. A blank ref together with SourceDocumentId 0 writes no
        ' source member at all.
        If Not String.IsNullOrWhiteSpace(links.SourceDocumentRef) Then
            body("source_document_ref") = links.SourceDocumentRef.Trim()
        ElseIf links.SourceDocumentId > 0 Then
            body("source_sheet_id") = links.SourceSheetId
            body("source_document_id") = links.SourceDocumentId
        End If
    End Sub

    ''' <summary>The hotel booking block and the expense lines.</summary>
    Private Shared Sub BranchHotelExpenseValues(body As JObject, model As SilaOfflineInvoiceCapture)
        ' The hotel block exists only for a positive room id. check_in and check_out are copied
        ' without trimming or checks. room_status is written whenever it has a value, so 0 is
        ' written but Nothing is not.
        If model.Hotel IsNot Nothing AndAlso model.Hotel.RoomId > 0 Then
            Dim hotel As New JObject()
            hotel("room_id") = model.Hotel.RoomId
            hotel("check_in") = model.Hotel.CheckIn
            hotel("check_out") = model.Hotel.CheckOut
            If model.Hotel.RoomStatus.HasValue Then hotel("room_status") = model.Hotel.RoomStatus.Value
            If Not String.IsNullOrWhiteSpace(model.Hotel.BookingRef) Then
                hotel("booking_ref") = model.Hotel.BookingRef.Trim()
            ElseIf model.Hotel.BookingId > 0 Then
                hotel("booking_sheet_id") = model.Hotel.BookingSheetId
                hotel("booking_document_id") = model.Hotel.BookingId
            End If
            body("hotel") = hotel
        End If
        ' A non-null expense list always writes both expenses and expense_mode, even with no rows,
        ' which gives an empty array. Each amount goes through Decimal3, and nothing here
        ' validates expense rows, so a malformed amount becomes "0.000".
        If model.Expenses IsNot Nothing Then
            Dim exp As New JArray()
            For Each e As SilaOfflineExpenseRow In model.Expenses
                Dim eb As New JObject(New JProperty("account_id", e.AccountId),
                                      New JProperty("currency_id", e.CurrencyId),
                                      New JProperty("amount", Decimal3(e.Amount)))
                If Not String.IsNullOrWhiteSpace(e.Rate) Then eb("rate") = e.Rate.Trim()
                If Not String.IsNullOrWhiteSpace(e.Note) Then eb("note") = e.Note.Trim()
                exp.Add(eb)
            Next
            body("expenses") = exp
            body("expense_mode") = model.ExpenseMode
        End If
    End Sub

    ''' <summary>
    ''' Shared helper for optional text. Nothing, empty and whitespace-only values write no member;
    ''' any other value is written trimmed.
    ''' </summary>
    Private Shared Sub BranchText(o As JObject, name As String, value As String)
        If Not String.IsNullOrWhiteSpace(value) Then o(name) = value.Trim()
    End Sub

    ''' <summary>The optional header-level fields of an invoice.</summary>
    Private Shared Sub BranchBodyValues(body As JObject, model As SilaOfflineInvoiceCapture)
        ' Header extras written after the invoice's own members. cash_box_id and
        ' expense_account_id accept 0 and skip only a missing or negative value. card_account_id
        ' needs a positive id.
        If model.PriceType.HasValue Then body("price_type") = model.PriceType.Value
        BranchText(body, "markup_text", model.MarkupText)
        If model.CashBoxId.HasValue AndAlso model.CashBoxId.Value >= 0 Then body("cash_box_id") = model.CashBoxId.Value
        If model.HeaderCardAccountId > 0 Then body("card_account_id") = model.HeaderCardAccountId
        If model.ExpenseAccountId.HasValue AndAlso model.ExpenseAccountId.Value >= 0 Then _
            body("expense_account_id") = model.ExpenseAccountId.Value
        ' Invoices pass their per-item commission rows here. BranchStockBodyValues passes Nothing,
        ' so a stock body never carries rep_commission_rows.
        BranchRepValues(body, model.RepAccountId, model.RepCommission, model.RepRows)
        BranchHeaderValues(body, model.DueDate, model.GridNote, model.ReminderTime,
                           model.ShippingCompany, model.ShippingCustomerName,
                           model.ShippingCustomerMobile, model.ShippingAddress, model.ShippingDetails,
                           model.ShippingQuantity, model.ShippingReturn, model.ShippingNote,
                           model.OrderPathId)
        ' Each helper adds member names that no other step of the invoice body uses, so the call
        ' order here changes only the member order within the JObject.
        WriteAssertedTotals(body, model.Asserted)
        BranchLinkValues(body, model.Links)
        ' hotel booking block and expense lines
        BranchHotelExpenseValues(body, model)
    End Sub

    Private Shared Sub BranchStockBodyValues(body As JObject, model As SilaOfflineStockCapture)
        ' The stock version of the header extras. discount is written as trimmed text rather than
        ' through Decimal3, and there are no card or expense account fields. rate and
        ' header_store_id are added at the end.
        BranchText(body, "discount", model.Discount)
        If model.PriceType.HasValue Then body("price_type") = model.PriceType.Value
        BranchText(body, "markup_text", model.MarkupText)
        If model.CashBoxId.HasValue AndAlso model.CashBoxId.Value >= 0 Then body("cash_box_id") = model.CashBoxId.Value
        BranchRepValues(body, model.RepAccountId, model.RepCommission, Nothing)
        BranchHeaderValues(body, model.DueDate, model.GridNote, model.ReminderTime,
                           model.ShippingCompany, model.ShippingCustomerName,
                           model.ShippingCustomerMobile, model.ShippingAddress, model.ShippingDetails,
                           model.ShippingQuantity, model.ShippingReturn, model.ShippingNote,
                           model.OrderPathId)
        WriteAssertedTotals(body, model.Asserted)
        BranchLinkValues(body, model.Links)
        If Not String.IsNullOrWhiteSpace(model.Rate) Then body("rate") = model.Rate.Trim()
        If model.HeaderStoreId > 0 Then body("header_store_id") = model.HeaderStoreId
    End Sub

    ''' <summary>
    ''' Writes rep_account_id when positive and the commission text when not blank. Each commission
    ''' row always writes account_id, rule and note; rule and note are trimmed, with Nothing written
    ''' as an empty string. item_id, item_rule_id and line_id appear only when set.
    ''' </summary>
    Private Shared Sub BranchRepValues(body As JObject, repAccount As Long, repCommission As String, repRows As List(Of SilaOfflineCommissionRow))
        If repAccount > 0 Then body("rep_account_id") = repAccount
        BranchText(body, "rep_commission", repCommission)
        ' per-item commission rows ride beside the header value
        If repRows IsNot Nothing Then
            Dim out As New JArray()
            For Each r As SilaOfflineCommissionRow In repRows
                Dim ob As New JObject(New JProperty("account_id", r.AccountId),
                                      New JProperty("rule", If(r.Rule, "").Trim()),
                                      New JProperty("note", If(r.Note, "").Trim()))
                If r.ItemId > 0 Then ob("item_id") = r.ItemId
                If r.ItemRuleId > 0 Then ob("item_rule_id") = r.ItemRuleId
                If Not String.IsNullOrWhiteSpace(r.LineId) Then ob("line_id") = r.LineId.Trim()
                out.Add(ob)
            Next
            body("rep_commission_rows") = out
        End If
    End Sub

    ''' <summary>
    ''' Shared by invoice and stock bodies. The due date, grid note, reminder time and shipping
    ''' texts go through BranchText. The shipping company and order path ids are written only when
    ''' positive. No date or time is parsed or checked.
    ''' </summary>
    Private Shared Sub BranchHeaderValues(body As JObject, dueDate As String, gridNote As String,
                                          reminderTime As String, shippingCompany As Long, shippingName As String,
                                          shippingMobile As String, shippingAddress As String,
                                          shippingDetails As String, shippingQuantity As String, shippingReturn As String, shippingNote As String, orderPathId As Long)
        BranchText(body, "due_date", dueDate)
        BranchText(body, "grid_note", gridNote)
        BranchText(body, "reminder_time", reminderTime)
        If shippingCompany > 0 Then body("shipping_company_id") = shippingCompany
        BranchText(body, "shipping_customer_name", shippingName)
        BranchText(body, "shipping_customer_mobile", shippingMobile)
        BranchText(body, "shipping_address", shippingAddress)
        BranchText(body, "shipping_details", shippingDetails)
        BranchText(body, "shipping_quantity", shippingQuantity)
        BranchText(body, "shipping_return", shippingReturn)
        BranchText(body, "shipping_note", shippingNote)
        If orderPathId > 0 Then body("order_path_id") = orderPathId
    End Sub

    ''' <summary>
    ''' Totals are copied as trimmed text rather than normalized through Decimal3, so "10.5" stays
    ''' "10.5".
    ''' </summary>
    Private Shared Sub WriteAssertedTotals(body As JObject, asserted As SilaOfflineAssertedTotals)
        If asserted Is Nothing Then Exit Sub
        Dim t As New JObject()
        BranchText(t, "total", asserted.Total)
        BranchText(t, "discount", asserted.Discount)
        BranchText(t, "net", asserted.Net)
        BranchText(t, "paid", asserted.Paid)
        BranchText(t, "remaining", asserted.Remaining)
        ' the net per account, written when there are legs or they were stated
        If asserted.JournalNet.Count > 0 OrElse asserted.JournalStated Then
            ' JournalStated forces journal_net even when there are no legs, which writes an empty
            ' array. Each leg's net is trimmed text, with Nothing written as "".
            Dim legs As New JArray()
            For Each leg As SilaOfflineAssertedLeg In asserted.JournalNet
                legs.Add(New JObject(New JProperty("account_id", leg.AccountId),
                                     New JProperty("net", If(leg.Net, "").Trim())))
            Next
            t("journal_net") = legs
        End If
        ' the block is written only when at least one field was set
        If t.Properties().Any() Then body("asserted_totals") = t
    End Sub

    ''' <summary>
    ''' The request body for an invoice of this kind. A sale that takes a cash
    ''' or card payment sends account id 0.
    ''' </summary>
    Public Shared Function InvoiceBody(model As SilaOfflineInvoiceCapture, withOffline As Boolean) As JObject
        ' This check is wider than the one in ValidateInvoice. For example, purchase.invoice in
        ' mode "paid" gives takesPayment True and sendsAccount False, so both the real account id
        ' and a payment block with mode "paid" are written.
        Dim takesPayment As Boolean = model.Kind = "sale.invoice" OrElse
                                      (model.Kind = "sale.return" AndAlso model.ReturnPayment) OrElse
                                      (model.Kind = "purchase.invoice" AndAlso
                                       (model.PaymentMode = "paid" OrElse model.PaymentMode = "in_transit"))
        ' sendsAccount is True for a payment-taking document whose mode is anything other than
        ' credit, paid or in_transit, such as cash, card, bank or mixed. Such a body writes
        ' account_id 0 in place of the captured account. A credit sale keeps its account id.
        Dim sendsAccount As Boolean = takesPayment AndAlso
                                      model.PaymentMode <> "credit" AndAlso
                                      model.PaymentMode <> "paid" AndAlso
                                      model.PaymentMode <> "in_transit"
        Dim body As New JObject()
        body("version") = "1"
        If sendsAccount Then
            body("account_id") = 0
        Else
            ' Outside that case, a zero or negative AccountId writes no account_id member at all.
            If model.AccountId > 0 Then body("account_id") = model.AccountId
        End If
        ' an account or party not synced yet is referenced by ref
        If Not String.IsNullOrEmpty(model.AccountRef) Then
            body("account_id") = 0
            body("account_ref") = model.AccountRef
        End If
        If Not String.IsNullOrEmpty(model.PartyRef) Then
            body("account_id") = 0
            body("party_ref") = model.PartyRef
        End If
        ' currency_id is written even when zero; ValidateInvoice is what rejects it.
        body("currency_id") = model.CurrencyId
        ' A blank discount becomes "0" and then "0.000". A malformed discount also renders as
        ' "0.000" through Decimal3.
        body("discount") = Decimal3(If(String.IsNullOrWhiteSpace(model.Discount), "0", model.Discount))
        body("note") = If(model.Note, "").Trim()
        Dim lines As New JArray()
        ' Each line writes line_id, the ids and the quantity first. BindItemRef may then set the
        ' ids to 0 for a line known by ref, and BranchLineValues adds the optional members last.
        For Each line As SilaOfflineCaptureLine In model.Lines
            Dim binding As New JObject()
            binding("line_id") = line.LineId
            binding("item_id") = line.ItemId
            binding("unit_id") = line.UnitId
            binding("quantity") = Decimal3(line.Quantity)
            BindItemRef(binding, line)
            ' Mirrors the validator: only a hidden-price document with a blank price omits price.
            ' In every other case even a blank price is written, as "0.000".
            If Not model.PriceHidden OrElse Not String.IsNullOrWhiteSpace(line.Price) Then _
                binding("price") = Decimal3(line.Price)
            If Not String.IsNullOrWhiteSpace(line.Note) Then binding("note") = line.Note.Trim()
            ' Serials are kept one per entry and trimmed, with a Nothing entry written as an empty
            ' string, so the array length matches the list.
            If line.Serials IsNot Nothing AndAlso line.Serials.Count > 0 Then
                Dim sn As New JArray()
                For Each code As String In line.Serials
                    sn.Add((If(code, String.Empty)).Trim())
                Next
                binding("serials") = sn
            End If
            ' Expiry is copied untrimmed whenever it is not empty.
            If Not String.IsNullOrEmpty(line.Expiry) Then binding("expiry") = line.Expiry
            BranchLineValues(binding, line)
            lines.Add(binding)
        Next
        body("lines") = lines
        ' a refreshed draft already carries its document's own sheet
        If model.SheetId > 0 Then body("sheet_id") = model.SheetId
        If model.StoreId > 0 Then body("store_id") = model.StoreId
        ' the delivery time is written for a sale invoice only
        If model.Kind = "sale.invoice" AndAlso Not String.IsNullOrWhiteSpace(model.DeliveryAt) Then body("delivery_at") = model.DeliveryAt.Trim()
        ' the in-transit flag: purchase quotation and order only
        If model.InTransit.HasValue AndAlso (model.Kind = "purchase.quotation" OrElse model.Kind = "purchase.order") Then
            body("in_transit") = model.InTransit.Value
        End If
        ' The payment block carries the mode as given. card_amount is normalized through Decimal3
        ' and appears only for card, bank or mixed modes with a stated amount, so a credit or cash
        ' payment block holds the mode alone.
        If takesPayment Then
            Dim payment As New JObject()
            payment("mode") = model.PaymentMode
            If IsCard(model.PaymentMode) Then
                ' the card amount of a split payment and the card account
                If Not String.IsNullOrWhiteSpace(model.CardAmount) Then
                    payment("card_amount") = Decimal3(model.CardAmount)
                End If
                If model.CardAccountId > 0 Then payment("card_account_id") = model.CardAccountId
            End If
            body("payment") = payment
        End If
        ' rate is copied as given, without trimming or RateText normalization.
        If Not String.IsNullOrWhiteSpace(model.Rate) Then body("rate") = model.Rate
        ' BranchBodyValues runs after the core members and adds the header extras, asserted
        ' totals, links, hotel block and expenses.
        BranchBodyValues(body, model)
        ' the classification rides only the offline body
        If withOffline Then ClassificationMember(body, model.Classification)
        ' The offline-only members come last: approve only when True, then the offline block.
        If withOffline Then
            ' an approved draft goes out approved
            If model.Approve Then body("approve") = True
            body("offline") = OfflineBlock(model.Ref, model.Device, model.CapturedUtc, model.LocalDate, True)
        End If
        Return body
    End Function

    ''' <summary>The request body of a receipt.</summary>
    Public Shared Function ReceiptBody(model As SilaOfflineReceiptCapture, withOffline As Boolean) As JObject
        ' account_id is always written here, as 0 when none was captured, and a ref replaces it
        ' with 0 afterwards. amount, discount and local_amount go through Decimal3, so a blank
        ' discount becomes "0.000".
        Dim body As New JObject()
        body("version") = "1"
        body("account_id") = model.AccountId
        ' an account or party not synced yet is referenced by ref
        If Not String.IsNullOrEmpty(model.AccountRef) Then
            body("account_id") = 0
            body("account_ref") = model.AccountRef
        End If
        If Not String.IsNullOrEmpty(model.PartyRef) Then
            body("account_id") = 0
            body("party_ref") = model.PartyRef
        End If
        body("currency_id") = model.CurrencyId
        body("amount") = Decimal3(model.Amount)
        body("discount") = Decimal3(If(String.IsNullOrWhiteSpace(model.Discount), "0", model.Discount))
        body("note") = If(model.Note, "").Trim()
        If model.SheetId > 0 Then body("sheet_id") = model.SheetId
        ' Written as cashbox_id, and only for a positive id.
        If model.CashBoxId > 0 Then body("cashbox_id") = model.CashBoxId
        If Not String.IsNullOrWhiteSpace(model.Rate) Then body("rate") = model.Rate
        ' The credit account name is written whenever it is not Nothing, even when empty, and is
        ' not trimmed.
        If model.CreditAccountName IsNot Nothing Then body("credit_account_name") = model.CreditAccountName
        ' ReminderBlock returns Nothing only when there is nothing to write, and only then is the
        ' reminder member skipped.
        Dim reminderBody As JObject = ReminderBlock(model.ReminderDate, model.ReminderTime, model.ReminderNote)
        If reminderBody IsNot Nothing Then body("reminder") = reminderBody
        ' the local-currency amount of a foreign payment
        If Not String.IsNullOrWhiteSpace(model.LocalAmount) Then body("local_amount") = Decimal3(model.LocalAmount)
        ' the linked invoice: a ref takes precedence over the id
        If model.InvoiceSheetId > 0 Then body("invoice_sheet_id") = model.InvoiceSheetId
        If Not String.IsNullOrEmpty(model.InvoiceRef) Then
            body("invoice_ref") = model.InvoiceRef
        ElseIf model.InvoiceId > 0 Then
            body("invoice_id") = model.InvoiceId
        End If
        ' The expense invoice follows the same rule: a non-empty ref wins, and the id is written
        ' only without a ref and only when positive.
        If Not String.IsNullOrEmpty(model.ExpenseInvoiceRef) Then
            body("expense_invoice_ref") = model.ExpenseInvoiceRef
        ElseIf model.ExpenseInvoiceId > 0 Then
            body("expense_invoice_id") = model.ExpenseInvoiceId
        End If
        ' additional linked invoices
        If model.InvoiceLinks IsNot Nothing Then
            Dim invoices As New JArray()
            For Each link As SilaOfflineInvoiceLink In model.InvoiceLinks
                Dim ib As New JObject()
                If link.SheetId > 0 Then ib("sheet_id") = link.SheetId
                If Not String.IsNullOrEmpty(link.Ref) Then
                    ib("ref") = link.Ref
                Else
                    ib("id") = link.Id
                End If
                invoices.Add(ib)
            Next
            body("invoice_links") = invoices
        End If
        ' the debit and credit cost centers
        If model.DebitCostCenterId.HasValue Then body("debit_cost_center_id") = model.DebitCostCenterId.Value
        If model.CreditCostCenterId.HasValue Then body("credit_cost_center_id") = model.CreditCostCenterId.Value
        If model.BranchId > 0 Then body("branch_id") = model.BranchId
        ' project_item_id is written only together with a positive project id.
        If model.ProjectId > 0 Then
            body("project_id") = model.ProjectId
            If model.ProjectItemId > 0 Then body("project_item_id") = model.ProjectItemId
        End If
        ' the classification rides only the offline body
        If withOffline Then ClassificationMember(body, model.Classification)
        ' the driver and the reservation settled by this payment
        If model.DriverId > 0 Then body("driver_id") = model.DriverId
        ' The reservation follows the invoice-link rule: the ref when present, otherwise the id
        ' even when 0, and the sheet id only when positive.
        If model.DriverReservation IsNot Nothing Then
            Dim rb As New JObject()
            If model.DriverReservation.SheetId > 0 Then rb("sheet_id") = model.DriverReservation.SheetId
            If Not String.IsNullOrEmpty(model.DriverReservation.Ref) Then
                rb("ref") = model.DriverReservation.Ref
            Else
                rb("id") = model.DriverReservation.Id
            End If
            body("driver_reservation") = rb
        End If
        If withOffline Then body("offline") = OfflineBlock(model.Ref, model.Device, model.CapturedUtc, model.LocalDate, True)
        Return body
    End Function

    ''' <summary>
    ''' Writes the document classification into a body; only levels 1 and 2 are written.
    ''' </summary>
    Friend Shared Sub ClassificationMember(body As JObject, level As Integer)
        ' A null body is tolerated and nothing is written. Level 0, negative levels and levels
        ' above 2 are dropped.
        If body Is Nothing OrElse level < 1 OrElse level > 2 Then Return
        body("document_classification") = level
    End Sub

    ''' <summary>The reminder block; nothing when no date, time or note is given.</summary>
    Private Shared Function ReminderBlock(dateText As String, timeText As String, note As String) As JObject
        ' The note is tested against Nothing rather than against blank, so an empty note alone
        ' still yields a block holding note "". Empty date and time strings are never written.
        If String.IsNullOrEmpty(dateText) AndAlso String.IsNullOrEmpty(timeText) AndAlso note Is Nothing Then Return Nothing
        Dim b As New JObject()
        If Not String.IsNullOrEmpty(dateText) Then b("date") = dateText
        If Not String.IsNullOrEmpty(timeText) Then b("time") = timeText
        If note IsNot Nothing Then b("note") = note
        Return b
    End Function

    ''' <summary>
    ''' Builds the body with withOffline True and passes it to VelratoOfflineCanonicalJson.Write.
    ''' ForWebOffline and WithDocumentNo read back text of this kind.
    ''' </summary>
    Public Shared Function BuildInvoice(model As SilaOfflineInvoiceCapture) As String
        Return VelratoOfflineCanonicalJson.Write(InvoiceBody(model, True))
    End Function

    Public Shared Function BuildReceipt(model As SilaOfflineReceiptCapture) As String
        Return VelratoOfflineCanonicalJson.Write(ReceiptBody(model, True))
    End Function

    ''' <summary>
    ''' The canonical body for a submit with connectivity: no offline block.
    ''' </summary>
    Public Shared Function BuildInvoiceOnline(model As SilaOfflineInvoiceCapture) As String
        Return VelratoOfflineCanonicalJson.Write(InvoiceBody(model, False))
    End Function

    Public Shared Function BuildReceiptOnline(model As SilaOfflineReceiptCapture) As String
        Return VelratoOfflineCanonicalJson.Write(ReceiptBody(model, False))
    End Function

    ''' <summary>Stock document kinds: transfer, issue, receipt, opening. Only
    ''' issue and receipt carry an account.</summary>
    Public Shared ReadOnly StockKinds As String() = {"stock.transfer", "stock.issue", "stock.receipt", "stock.opening"}
    ''' <summary>
    ''' Up to eight digits, then optionally a dot and one to four digits. A sign, a comma or an
    ''' Arabic-Indic digit is not accepted, unlike TryMinor with DecimalRule.
    ''' </summary>
    Private Shared ReadOnly RateRule As New Regex("^[0-9]{1,8}(\.[0-9]{1,4})?$", RegexOptions.CultureInvariant)

    ''' <summary>
    ''' Used by StockBody: only these two kinds write account_id, account_ref and party_ref, so a
    ''' transfer or opening drops any captured account.
    ''' </summary>
    Private Shared Function StockTakesAccount(kind As String) As Boolean
        Return kind = "stock.issue" OrElse kind = "stock.receipt"
    End Function

    ''' <summary>A transfer carries no prices; every other stock kind does.</summary>
    Private Shared Function StockCarriesPrice(kind As String) As Boolean
        Return kind <> "stock.transfer"
    End Function

    ''' <summary>Parses a rate of up to eight whole digits and at most four
    ''' decimals into ten-thousandths.</summary>
    Public Shared Function TryRate4(value As String, ByRef rate4 As Long) As Boolean
        ' The input is only trimmed, then parsed in ten-thousandths: "3.75" gives 3 * 10000 + 7500
        ' = 37500. rate4 stays 0 on failure.
        rate4 = 0
        Dim s As String = (If(value, "")).Trim()
        If Not RateRule.IsMatch(s) Then Return False
        Dim parts As String() = s.Split("."c)
        rate4 = Long.Parse(parts(0), CultureInfo.InvariantCulture) * 10000 +
                Long.Parse((If(parts.Length > 1, parts(1), "")).PadRight(4, "0"c), CultureInfo.InvariantCulture)
        Return True
    End Function

    ''' <summary>The rate text with exactly four decimals; a value that does not
    ''' parse passes through trimmed.</summary>
    Public Shared Function RateText(value As String) As String
        Dim r4 As Long
        ' With 37500 this yields "3" and "7500", so "3.75" becomes "3.7500", and "01.5" becomes
        ' "1.5000" because the whole part is reparsed. Text that fails, such as "1.23456" or "-2",
        ' is returned trimmed rather than zeroed, unlike Decimal3.
        If Not TryRate4(value, r4) Then Return (If(value, "")).Trim()
        Return (r4 \ 10000).ToString(CultureInfo.InvariantCulture) & "." & (r4 Mod 10000).ToString("0000", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Validates a stock document: kind, target store of a transfer,
    ''' currency, note and lines; priced kinds need a positive price per line.</summary>
    Public Shared Function ValidateStock(model As SilaOfflineStockCapture) As List(Of String)
        ' Applies the same line rules as ValidateInvoice but has no payment, account or discount
        ' checks.
        Dim problems As New List(Of String)()
        If Array.IndexOf(StockKinds, model.Kind) < 0 Then problems.Add("kind:WEB_INVALID_ENVELOPE")
        ' Only a transfer needs a target store. It may not equal the source store, but that
        ' comparison is skipped when no source store is set.
        If model.Kind = "stock.transfer" Then
            If model.ToStoreId <= 0 Then
                problems.Add("to_store_id:WEB_STORE_NOT_ALLOWED")
            ElseIf model.StoreId > 0 AndAlso model.ToStoreId = model.StoreId Then
                problems.Add("to_store_id:WEB_TRANSFER_SAME_STORE")
            End If
        End If
        If model.CurrencyId <= 0 Then problems.Add("currency_id:WEB_ID_REQUIRED")
        If (If(model.Note, "")).Length > MaxNote Then problems.Add("note:WEB_TEXT_INVALID")
        If model.Lines.Count = 0 Then problems.Add("lines:WEB_LINES_REQUIRED")
        For i As Integer = 0 To model.Lines.Count - 1
            Dim line As SilaOfflineCaptureLine = model.Lines(i)
            Dim prefix As String = "lines[" & i.ToString(CultureInfo.InvariantCulture) & "]."
            If line.ItemId <= 0 Then problems.Add(prefix & "item_id:WEB_ID_REQUIRED")
            If line.UnitId <= 0 Then problems.Add(prefix & "unit_id:WEB_ID_REQUIRED")
            Dim qMinor As Long
            If String.IsNullOrWhiteSpace(line.Quantity) Then
                problems.Add(prefix & "quantity:WEB_QUANTITY_REQUIRED")
            ElseIf Not TryMinor(line.Quantity, qMinor) OrElse qMinor < 0 Then
                problems.Add(prefix & "quantity:WEB_AMOUNT_INVALID")
            ElseIf qMinor = 0 Then
                problems.Add(prefix & "quantity:WEB_QUANTITY_REQUIRED")
            End If
            Dim pMinor As Long
            ' a hidden-price document may leave the line price empty
            Dim hiddenPriceEmpty As Boolean = model.PriceHidden AndAlso String.IsNullOrWhiteSpace(line.Price)
            ' A transfer skips the price checks entirely. Every other kind skips them only for a
            ' blank price on a hidden-price document.
            If StockCarriesPrice(model.Kind) AndAlso Not hiddenPriceEmpty Then
                If String.IsNullOrWhiteSpace(line.Price) Then
                    problems.Add(prefix & "price:WEB_PRICE_REQUIRED")
                ElseIf Not TryMinor(line.Price, pMinor) OrElse pMinor < 0 Then
                    problems.Add(prefix & "price:WEB_AMOUNT_INVALID")
                ElseIf pMinor = 0 Then
                    problems.Add(prefix & "price:WEB_PRICE_REQUIRED")
                End If
            End If
            If (If(line.Note, "")).Length > MaxLineNote Then problems.Add(prefix & "note:WEB_TEXT_INVALID")
        Next
        Return problems
    End Function

    ''' <summary>
    ''' The request body of a stock document.
    ''' </summary>
    Public Shared Function StockBody(model As SilaOfflineStockCapture, withOffline As Boolean) As JObject
        ' Built in the same order as InvoiceBody: the core members and lines, then ids, accounts
        ' and header extras, with the offline-only members last.
        Dim body As New JObject()
        body("version") = "1"
        body("currency_id") = model.CurrencyId
        body("note") = If(model.Note, "").Trim()
        Dim lines As New JArray()
        For Each line As SilaOfflineCaptureLine In model.Lines
            Dim binding As New JObject()
            binding("line_id") = line.LineId
            binding("item_id") = line.ItemId
            binding("unit_id") = line.UnitId
            binding("quantity") = Decimal3(line.Quantity)
            BindItemRef(binding, line)
            ' the transfer carries no prices; a hidden-price document omits an
            ' unstated price
            If StockCarriesPrice(model.Kind) Then
                If Not model.PriceHidden OrElse Not String.IsNullOrWhiteSpace(line.Price) Then _
                    binding("price") = Decimal3(line.Price)
            End If
            If Not String.IsNullOrWhiteSpace(line.Note) Then binding("note") = line.Note.Trim()
            If line.Serials IsNot Nothing AndAlso line.Serials.Count > 0 Then
                Dim sn As New JArray()
                For Each code As String In line.Serials
                    sn.Add((If(code, String.Empty)).Trim())
                Next
                binding("serials") = sn
            End If
            If Not String.IsNullOrEmpty(line.Expiry) Then binding("expiry") = line.Expiry
            BranchLineValues(binding, line)
            lines.Add(binding)
        Next
        body("lines") = lines
        ' a refreshed draft already carries its document's own sheet
        If model.SheetId > 0 Then body("sheet_id") = model.SheetId
        If model.StoreId > 0 Then body("store_id") = model.StoreId
        ' to_store_id is written only for a transfer, so a target store captured on any other kind
        ' is dropped.
        If model.Kind = "stock.transfer" AndAlso model.ToStoreId > 0 Then body("to_store_id") = model.ToStoreId
        ' Account members apply only to stock.issue and stock.receipt. A ref then overwrites the
        ' id with 0, as in InvoiceBody.
        If StockTakesAccount(model.Kind) AndAlso model.AccountId > 0 Then body("account_id") = model.AccountId
        ' an account or party not synced yet is referenced by ref
        If StockTakesAccount(model.Kind) AndAlso Not String.IsNullOrEmpty(model.AccountRef) Then
            body("account_id") = 0
            body("account_ref") = model.AccountRef
        End If
        If StockTakesAccount(model.Kind) AndAlso Not String.IsNullOrEmpty(model.PartyRef) Then
            body("account_id") = 0
            body("party_ref") = model.PartyRef
        End If
        BranchStockBodyValues(body, model)
        ' the classification rides only the offline body
        If withOffline Then ClassificationMember(body, model.Classification)
        If withOffline Then
            If model.Approve Then body("approve") = True
            body("offline") = OfflineBlock(model.Ref, model.Device, model.CapturedUtc, model.LocalDate, True)
        End If
        Return body
    End Function

    Public Shared Function BuildStock(model As SilaOfflineStockCapture) As String
        Return VelratoOfflineCanonicalJson.Write(StockBody(model, True))
    End Function

    Public Shared Function BuildStockOnline(model As SilaOfflineStockCapture) As String
        Return VelratoOfflineCanonicalJson.Write(StockBody(model, False))
    End Function

    ''' <summary>
    ''' Validates a journal: at least two lines, each carrying its amount on
    ''' exactly one side, and total debit equal to total credit.
    ''' </summary>
    Public Shared Function ValidateJournal(model As SilaOfflineJournalCapture) As List(Of String)
        ' Requires at least two lines, checks each line, and checks the balance last.
        Dim problems As New List(Of String)()
        If model.CurrencyId <= 0 Then problems.Add("currency_id:WEB_ID_REQUIRED")
        If (If(model.Note, "")).Length > MaxNote Then problems.Add("note:WEB_TEXT_INVALID")
        If model.Lines.Count < 2 Then problems.Add("lines:WEB_LINES_REQUIRED")
        Dim debitTotal As Long = 0, creditTotal As Long = 0
        For i As Integer = 0 To model.Lines.Count - 1
            Dim line As SilaOfflineJournalLine = model.Lines(i)
            Dim prefix As String = "lines[" & i.ToString(CultureInfo.InvariantCulture) & "]."
            If line.AccountId <= 0 Then problems.Add(prefix & "account_id:WEB_ID_REQUIRED")
            ' every line carries the amount on exactly one side
            Dim debitMinor As Long = 0, creditMinor As Long = 0
            ' A blank side counts as 0. A malformed or negative side is reported and reset to 0,
            ' which then also triggers the side rule below unless the other side is positive.
            If Not String.IsNullOrWhiteSpace(line.Debit) Then
                If Not TryMinor(line.Debit, debitMinor) OrElse debitMinor < 0 Then
                    problems.Add(prefix & "debit:WEB_AMOUNT_INVALID")
                    debitMinor = 0
                End If
            End If
            If Not String.IsNullOrWhiteSpace(line.Credit) Then
                If Not TryMinor(line.Credit, creditMinor) OrElse creditMinor < 0 Then
                    problems.Add(prefix & "credit:WEB_AMOUNT_INVALID")
                    creditMinor = 0
                End If
            End If
            ' Comparing the two Booleans catches both a line with no positive side and a line with
            ' both sides positive. Each is reported as WEB_JOURNAL_LINE_SIDE on the debit field.
            If (debitMinor > 0) = (creditMinor > 0) Then problems.Add(prefix & "debit:WEB_JOURNAL_LINE_SIDE")
            If (If(line.Note, "")).Length > MaxLineNote Then problems.Add(prefix & "note:WEB_TEXT_INVALID")
            ' Totals are kept in thousandths, so the balance test is an exact integer comparison:
            ' a debit of "100.5" and a credit of "100.500" both add 100500.
            debitTotal += debitMinor
            creditTotal += creditMinor
        Next
        ' The balance is checked only when no other problem was found, so an unbalanced journal
        ' with a bad line reports the line and not the imbalance.
        If problems.Count = 0 AndAlso debitTotal <> creditTotal Then problems.Add("lines:WEB_JOURNAL_NOT_BALANCED")
        Return problems
    End Function

    ''' <summary>
    ''' The request body of a journal.
    ''' </summary>
    Public Shared Function JournalBody(model As SilaOfflineJournalCapture, withOffline As Boolean) As JObject
        Dim body As New JObject()
        body("version") = "1"
        body("currency_id") = model.CurrencyId
        body("note") = If(model.Note, "").Trim()
        Dim lines As New JArray()
        ' Each side is parsed again here. A malformed side, a zero and a negative value are all
        ' left out, and a positive value is rendered through Decimal3.
        For Each line As SilaOfflineJournalLine In model.Lines
            Dim binding As New JObject()
            binding("line_id") = line.LineId
            binding("account_id") = line.AccountId
            Dim debitMinor As Long = 0, creditMinor As Long = 0
            If Not TryMinor(line.Debit, debitMinor) Then debitMinor = 0
            If Not TryMinor(line.Credit, creditMinor) Then creditMinor = 0
            If debitMinor > 0 Then binding("debit") = Decimal3(line.Debit)
            If creditMinor > 0 Then binding("credit") = Decimal3(line.Credit)
            ' a line known only by its local amount writes its side as "0.000"
            If debitMinor = 0 AndAlso creditMinor = 0 AndAlso Not String.IsNullOrWhiteSpace(line.LocalAmount) Then
                ' When both sides parse to zero but a local amount exists, the side the user
                ' filled in is kept as "0.000". Debit takes precedence when both sides were
                ' filled.
                If Not String.IsNullOrWhiteSpace(line.Debit) Then
                    binding("debit") = "0.000"
                ElseIf Not String.IsNullOrWhiteSpace(line.Credit) Then
                    binding("credit") = "0.000"
                End If
            End If
            If Not String.IsNullOrWhiteSpace(line.Note) Then binding("note") = line.Note.Trim()
            If line.ProjectId > 0 Then
                binding("project_id") = line.ProjectId
                If line.ProjectItemId > 0 Then binding("project_item_id") = line.ProjectItemId
            End If
            If line.WorkOrderType.HasValue Then binding("work_order_type") = line.WorkOrderType.Value
            ' A line rate is copied as given, and only under a positive line currency.
            If line.CurrencyId > 0 Then
                binding("currency_id") = line.CurrencyId
                If Not String.IsNullOrWhiteSpace(line.CurrencyRate) Then binding("rate") = line.CurrencyRate
            End If
            If Not String.IsNullOrWhiteSpace(line.LocalAmount) Then binding("local_amount") = Decimal3(line.LocalAmount)
            lines.Add(binding)
        Next
        body("lines") = lines
        ' a refreshed draft already carries its document's own sheet
        If model.SheetId > 0 Then body("sheet_id") = model.SheetId
        If Not String.IsNullOrWhiteSpace(model.Rate) Then body("rate") = model.Rate
        ' The document date is copied untrimmed whenever it is not empty.
        If Not String.IsNullOrEmpty(model.DocumentDate) Then body("document_date") = model.DocumentDate
        ' the classification rides only the offline body
        If withOffline Then ClassificationMember(body, model.Classification)
        Dim reminderBody As JObject = ReminderBlock(model.ReminderDate, model.ReminderTime, model.ReminderNote)
        If reminderBody IsNot Nothing Then body("reminder") = reminderBody
        If model.BranchId > 0 Then body("branch_id") = model.BranchId
        If withOffline Then
            If model.Approve Then body("approve") = True
            body("offline") = OfflineBlock(model.Ref, model.Device, model.CapturedUtc, model.LocalDate, True)
        End If
        Return body
    End Function

    Public Shared Function BuildJournal(model As SilaOfflineJournalCapture) As String
        Return VelratoOfflineCanonicalJson.Write(JournalBody(model, True))
    End Function

    Public Shared Function BuildJournalOnline(model As SilaOfflineJournalCapture) As String
        Return VelratoOfflineCanonicalJson.Write(JournalBody(model, False))
    End Function

    ''' <summary>
    ''' Validates a currency purchase: the currency account, a positive amount
    ''' and, with a currency account, a positive rate.
    ''' </summary>
    Public Shared Function ValidateCurrencyPurchase(model As SilaOfflineCurrencyCapture) As List(Of String)
        Dim problems As New List(Of String)()
        ' Field names use the debit side because the purchase body puts the currency account on
        ' the debit side; ValidateCurrencySale renames them.
        If model.CurrencyAccountId <= 0 Then problems.Add("debit.account_id:WEB_ACCOUNT_REQUIRED")
        Dim amount As Long
        If String.IsNullOrWhiteSpace(model.Amount) Then
            problems.Add("debit.amount:WEB_AMOUNT_REQUIRED")
        ElseIf Not TryMinor(model.Amount, amount) OrElse amount < 0 Then
            problems.Add("debit.amount:WEB_AMOUNT_INVALID")
        ElseIf amount = 0 Then
            problems.Add("debit.amount:WEB_AMOUNT_REQUIRED")
        End If
        Dim rate As Long
        ' The rate is checked only when a currency account was given. It must pass TryRate4 and be
        ' above zero, so "0.0" fails, and "1.23456" fails for having five decimals.
        If model.CurrencyAccountId > 0 Then
            If String.IsNullOrWhiteSpace(model.Rate) Then
                problems.Add("debit.rate:WEB_CURRENCY_RATE_MISSING")
            ElseIf Not TryRate4(model.Rate, rate) OrElse rate <= 0 Then
                problems.Add("debit.rate:WEB_AMOUNT_INVALID")
            End If
        End If
        If (If(model.Note, "")).Length > MaxNote Then problems.Add("note:WEB_TEXT_INVALID")
        Return problems
    End Function

    ''' <summary>Both directions validate alike; the sale names the credit side.</summary>
    Public Shared Function ValidateCurrencySale(model As SilaOfflineCurrencyCapture) As List(Of String)
        ' Replace changes every "debit." in a message. "debit.rate:WEB_CURRENCY_RATE_MISSING"
        ' becomes "credit.rate:WEB_CURRENCY_RATE_MISSING", while "note:WEB_TEXT_INVALID" is
        ' unchanged.
        Dim problems As List(Of String) = ValidateCurrencyPurchase(model)
        Return New List(Of String)(problems.Select(Function(m) m.Replace("debit.", "credit.")))
    End Function

    ''' <summary>
    ''' The debit side holds the currency account with the amount and rate, and the credit side
    ''' holds only the cash account. A zero account id leaves its side as an empty object, which is
    ''' still written. The rate goes through RateText, so a valid rate gets four decimals.
    ''' </summary>
    Public Shared Function CurrencyPurchaseBody(model As SilaOfflineCurrencyCapture, withOffline As Boolean) As JObject
        Dim body As New JObject()
        body("version") = "1"
        Dim debit As New JObject()
        If model.CurrencyAccountId > 0 Then debit("account_id") = model.CurrencyAccountId
        debit("amount") = Decimal3(model.Amount)
        If Not String.IsNullOrWhiteSpace(model.Rate) Then debit("rate") = RateText(model.Rate)
        ' the classification rides only the offline body
        If withOffline Then ClassificationMember(body, model.Classification)
        body("debit") = debit
        Dim credit As New JObject()
        If model.CashAccountId > 0 Then credit("account_id") = model.CashAccountId
        body("credit") = credit
        body("note") = If(model.Note, "").Trim()
        ' a refreshed draft already carries its document's own sheet id
        If model.SheetId > 0 Then body("sheet_id") = model.SheetId
        If withOffline Then
            If model.Approve Then body("approve") = True
            body("offline") = OfflineBlock(model.Ref, model.Device, model.CapturedUtc, model.LocalDate, True)
        End If
        Return body
    End Function

    Public Shared Function BuildCurrencyPurchase(model As SilaOfflineCurrencyCapture) As String
        Return VelratoOfflineCanonicalJson.Write(CurrencyPurchaseBody(model, True))
    End Function

    ''' <summary>The online variant: no offline block.</summary>
    Public Shared Function BuildCurrencyPurchaseOnline(model As SilaOfflineCurrencyCapture) As String
        Return VelratoOfflineCanonicalJson.Write(CurrencyPurchaseBody(model, False))
    End Function

    ''' <summary>The sale direction: the cash account is debited and the currency
    ''' account credited with the amount.</summary>
    Public Shared Function CurrencySaleBody(model As SilaOfflineCurrencyCapture, withOffline As Boolean) As JObject
        ' Mirrors CurrencyPurchaseBody, with the amount and rate on the credit side next to the
        ' currency account. sheet_id follows the same positive-id rule.
        Dim body As New JObject()
        body("version") = "1"
        ' debit = cash, credit = currency
        Dim debit As New JObject()
        If model.CashAccountId > 0 Then debit("account_id") = model.CashAccountId
        body("debit") = debit
        Dim credit As New JObject()
        If model.CurrencyAccountId > 0 Then credit("account_id") = model.CurrencyAccountId
        credit("amount") = Decimal3(model.Amount)
        If Not String.IsNullOrWhiteSpace(model.Rate) Then credit("rate") = RateText(model.Rate)
        ' the classification rides only the offline body
        If withOffline Then ClassificationMember(body, model.Classification)
        body("credit") = credit
        body("note") = If(model.Note, "").Trim()
        If model.SheetId > 0 Then body("sheet_id") = model.SheetId
        If withOffline Then
            If model.Approve Then body("approve") = True
            body("offline") = OfflineBlock(model.Ref, model.Device, model.CapturedUtc, model.LocalDate, True)
        End If
        Return body
    End Function

    Public Shared Function BuildCurrencySale(model As SilaOfflineCurrencyCapture) As String
        Return VelratoOfflineCanonicalJson.Write(CurrencySaleBody(model, True))
    End Function

    Public Shared Function BuildCurrencySaleOnline(model As SilaOfflineCurrencyCapture) As String
        Return VelratoOfflineCanonicalJson.Write(CurrencySaleBody(model, False))
    End Function

    ''' <summary>
    ''' Validates a financial document: a header account, a currency and at
    ''' least one line; each line carries its amount on exactly one side and
    ''' may not use the header account. No balance check.
    ''' </summary>
    Public Shared Function ValidateFinancial(model As SilaOfflineFinancialCapture) As List(Of String)
        ' Shares the journal side rule but needs only one line and has no balance check. It also
        ' rejects a line posted to the header account, and measures line notes against MaxNote
        ' rather than MaxLineNote.
        Dim problems As New List(Of String)()
        If model.HeaderAccountId <= 0 Then problems.Add("header_account_id:WEB_ID_REQUIRED")
        If model.CurrencyId <= 0 Then problems.Add("currency_id:WEB_ID_REQUIRED")
        If (If(model.Note, "")).Length > MaxNote Then problems.Add("note:WEB_TEXT_INVALID")
        If model.Lines.Count < 1 Then problems.Add("lines:WEB_LINES_REQUIRED")
        For i As Integer = 0 To model.Lines.Count - 1
            Dim line As SilaOfflineFinancialLine = model.Lines(i)
            Dim prefix As String = "lines[" & i.ToString(CultureInfo.InvariantCulture) & "]."
            If line.AccountId <= 0 Then problems.Add(prefix & "account_id:WEB_ID_REQUIRED")
            ' Runs only for a positive header account, so a missing header is reported once at
            ' header level rather than again on every line whose account is also 0.
            If model.HeaderAccountId > 0 AndAlso line.AccountId = model.HeaderAccountId Then _
                problems.Add(prefix & "account_id:WEB_FINANCIALTXN_HEADER_LINE")
            Dim debitMinor As Long = 0, creditMinor As Long = 0
            If Not String.IsNullOrWhiteSpace(line.Debit) Then
                If Not TryMinor(line.Debit, debitMinor) OrElse debitMinor < 0 Then
                    problems.Add(prefix & "debit:WEB_AMOUNT_INVALID")
                    debitMinor = 0
                End If
            End If
            If Not String.IsNullOrWhiteSpace(line.Credit) Then
                If Not TryMinor(line.Credit, creditMinor) OrElse creditMinor < 0 Then
                    problems.Add(prefix & "credit:WEB_AMOUNT_INVALID")
                    creditMinor = 0
                End If
            End If
            If (debitMinor > 0) = (creditMinor > 0) Then problems.Add(prefix & "debit:WEB_JOURNAL_LINE_SIDE")
            If (If(line.Note, "")).Length > MaxNote Then problems.Add(prefix & "note:WEB_TEXT_INVALID")
        Next
        Return problems
    End Function

    ''' <summary>The request body of a financial document.</summary>
    Public Shared Function FinancialBody(model As SilaOfflineFinancialCapture, withOffline As Boolean) As JObject
        ' header_account_id and currency_id are written even when zero.
        Dim body As New JObject()
        body("version") = "1"
        body("header_account_id") = model.HeaderAccountId
        body("currency_id") = model.CurrencyId
        body("note") = If(model.Note, "").Trim()
        ' approve is always present in this body: True only for an offline body with Approve set,
        ' and False in every online body.
        body("approve") = withOffline AndAlso model.Approve
        Dim lines As New JArray()
        For Each line As SilaOfflineFinancialLine In model.Lines
            Dim binding As New JObject()
            binding("line_id") = line.LineId
            binding("account_id") = line.AccountId
            Dim debitMinor As Long = 0, creditMinor As Long = 0
            If Not TryMinor(line.Debit, debitMinor) Then debitMinor = 0
            If Not TryMinor(line.Credit, creditMinor) Then creditMinor = 0
            If debitMinor > 0 Then binding("debit") = Decimal3(line.Debit)
            If creditMinor > 0 Then binding("credit") = Decimal3(line.Credit)
            If Not String.IsNullOrWhiteSpace(line.Note) Then binding("note") = line.Note.Trim()
            lines.Add(binding)
        Next
        body("lines") = lines
        ' a refreshed draft already carries its document's own sheet
        If model.SheetId > 0 Then body("sheet_id") = model.SheetId
        ' Rate is skipped only when Nothing or empty, so a whitespace-only rate is written as it
        ' is.
        If Not String.IsNullOrEmpty(model.Rate) Then body("rate") = model.Rate
        ' the classification rides only the offline body
        If withOffline Then ClassificationMember(body, model.Classification)
        If withOffline Then body("offline") = OfflineBlock(model.Ref, model.Device, model.CapturedUtc, model.LocalDate, True)
        Return body
    End Function

    Public Shared Function BuildFinancial(model As SilaOfflineFinancialCapture) As String
        Return VelratoOfflineCanonicalJson.Write(FinancialBody(model, True))
    End Function

    Public Shared Function BuildFinancialOnline(model As SilaOfflineFinancialCapture) As String
        Return VelratoOfflineCanonicalJson.Write(FinancialBody(model, False))
    End Function

    ''' <summary>
    ''' Validates a stock count: note length and lines with item, unit and a
    ''' non-negative quantity.
    ''' </summary>
    Public Shared Function ValidateCount(model As SilaOfflineCountCapture) As List(Of String)
        ' Unlike invoice and stock validation, a quantity of zero is accepted; only a blank,
        ' malformed or negative quantity is reported. A line with an ItemRef still needs positive
        ' item and unit ids here.
        Dim problems As New List(Of String)()
        If (If(model.Note, "")).Length > MaxNote Then problems.Add("note:WEB_TEXT_INVALID")
        If model.Lines.Count = 0 Then problems.Add("lines:WEB_LINES_REQUIRED")
        For i As Integer = 0 To model.Lines.Count - 1
            Dim line As SilaOfflineCaptureLine = model.Lines(i)
            Dim prefix As String = "lines[" & i.ToString(CultureInfo.InvariantCulture) & "]."
            If line.ItemId <= 0 Then problems.Add(prefix & "item_id:WEB_ID_REQUIRED")
            If line.UnitId <= 0 Then problems.Add(prefix & "unit_id:WEB_ID_REQUIRED")
            Dim qMinor As Long
            If String.IsNullOrWhiteSpace(line.Quantity) Then
                problems.Add(prefix & "quantity:WEB_QUANTITY_REQUIRED")
            ElseIf Not TryMinor(line.Quantity, qMinor) OrElse qMinor < 0 Then
                problems.Add(prefix & "quantity:WEB_AMOUNT_INVALID")
            End If
            If (If(line.Note, "")).Length > MaxLineNote Then problems.Add(prefix & "note:WEB_TEXT_INVALID")
        Next
        Return problems
    End Function

    ''' <summary>
    ''' More members are offline-only here than in other bodies: the per-line auto flag, count
    ''' moment and book balance, and the approval date, time and book balances all appear only when
    ''' withOffline is True.
    ''' </summary>
    Public Shared Function CountBody(model As SilaOfflineCountCapture, withOffline As Boolean) As JObject
        Dim body As New JObject()
        body("version") = "1"
        If model.SheetId > 0 Then body("sheet_id") = model.SheetId
        If model.StoreId > 0 Then body("store_id") = model.StoreId
        If Not String.IsNullOrWhiteSpace(model.Note) Then body("note") = model.Note.Trim()
        If model.Approve Then If withOffline Then body("approve") = True
        ' the classification rides only the offline body
        If withOffline Then ClassificationMember(body, model.Classification)
        Dim lines As New JArray()
        For Each line As SilaOfflineCaptureLine In model.Lines
            Dim binding As New JObject()
            binding("line_id") = line.LineId
            ' A ref line writes item_ref and unit_line_id in place of the ids, rather than beside
            ' zeroed ids as BindItemRef does.
            If Not String.IsNullOrEmpty(line.ItemRef) Then
                binding("item_ref") = line.ItemRef
                binding("unit_line_id") = line.UnitLineId
            Else
                binding("item_id") = line.ItemId
                binding("unit_id") = line.UnitId
            End If
            binding("quantity") = Decimal3(line.Quantity)
            If Not String.IsNullOrWhiteSpace(line.Expiry) Then binding("expiry") = line.Expiry.Trim()
            If line.Auto Then If withOffline Then binding("auto") = True
            If Not String.IsNullOrWhiteSpace(line.Note) Then binding("note") = line.Note.Trim()
            ' the moment and book balance of the line's capture ride only the offline body
            If withOffline AndAlso Not String.IsNullOrEmpty(line.CountMoment) Then binding("count_moment") = line.CountMoment
            ' The book balance is rendered through Decimal3, so malformed text becomes "0.000".
            ' The count moment is copied as given.
            If withOffline AndAlso Not String.IsNullOrEmpty(line.BranchBook) Then binding("branch_book") = Decimal3(line.BranchBook)
            lines.Add(binding)
        Next
        body("lines") = lines
        ' the approval moment and the book balances at approval ride only the offline body
        If withOffline Then
            If Not String.IsNullOrEmpty(model.BranchApprovedDate) Then body("approved_date") = model.BranchApprovedDate
            If Not String.IsNullOrEmpty(model.BranchApprovedTime) Then body("approved_time") = model.BranchApprovedTime
            ' Each book entry names its item by ref when present and otherwise by id, with the
            ' expiry trimmed and the balance normalized. A null or empty list writes no member.
            If model.BranchBooks IsNot Nothing AndAlso model.BranchBooks.Count > 0 Then
                Dim books As New JArray()
                For Each b As SilaOfflineCountBook In model.BranchBooks
                    Dim bb As New JObject()
                    If Not String.IsNullOrEmpty(b.ItemRef) Then
                        bb("item_ref") = b.ItemRef
                    Else
                        bb("item_id") = b.ItemId
                    End If
                    ' the expiry the book balance belongs to
                    If Not String.IsNullOrWhiteSpace(b.Expiry) Then bb("expiry") = b.Expiry.Trim()
                    bb("book") = Decimal3(b.Book)
                    books.Add(bb)
                Next
                body("branch_book_at_approval") = books
            End If
        End If
        If withOffline Then body("offline") = OfflineBlock(model.Ref, model.Device, model.CapturedUtc, model.LocalDate, True)
        Return body
    End Function

    Public Shared Function BuildCount(model As SilaOfflineCountCapture) As String
        Return VelratoOfflineCanonicalJson.Write(CountBody(model, True))
    End Function

    ''' <summary>
    ''' Validates an inventory document: at least one line, each with item,
    ''' unit and a non-negative counted quantity.
    ''' </summary>
    Public Shared Function ValidateJard(model As SilaOfflineJardCapture) As List(Of String)
        ' Checks only item, unit and counted quantity, and a counted quantity of zero is allowed.
        ' There is no note, header or ref check.
        Dim problems As New List(Of String)()
        If model.Lines.Count = 0 Then problems.Add("lines:WEB_LINES_REQUIRED")
        For i As Integer = 0 To model.Lines.Count - 1
            Dim line As SilaOfflineJardLine = model.Lines(i)
            Dim prefix As String = "lines[" & i.ToString(CultureInfo.InvariantCulture) & "]."
            If line.ItemId <= 0 Then problems.Add(prefix & "item_id:WEB_ID_REQUIRED")
            If line.UnitId <= 0 Then problems.Add(prefix & "unit_id:WEB_ID_REQUIRED")
            Dim counted As Long
            If String.IsNullOrWhiteSpace(line.Counted) Then
                problems.Add(prefix & "counted:WEB_QUANTITY_REQUIRED")
            ElseIf Not TryMinor(line.Counted, counted) OrElse counted < 0 Then
                problems.Add(prefix & "counted:WEB_AMOUNT_INVALID")
            End If
        Next
        Return problems
    End Function

    ''' <summary>
    ''' Lines always write the item and unit ids, the counted quantity through Decimal3, and a
    ''' trimmed expiry. The only offline-only members are the per-line book balance and the offline
    ''' block; no approve flag or classification is written.
    ''' </summary>
    Public Shared Function JardBody(model As SilaOfflineJardCapture, withOffline As Boolean) As JObject
        Dim body As New JObject()
        body("version") = "1"
        If model.SheetId > 0 Then body("sheet_id") = model.SheetId
        If model.StoreId > 0 Then body("store_id") = model.StoreId
        If Not String.IsNullOrWhiteSpace(model.CountDate) Then body("count_date") = model.CountDate.Trim()
        Dim lines As New JArray()
        For Each line As SilaOfflineJardLine In model.Lines
            Dim binding As New JObject()
            binding("line_id") = line.LineId
            binding("item_id") = line.ItemId
            binding("unit_id") = line.UnitId
            binding("counted") = Decimal3(line.Counted)
            If Not String.IsNullOrWhiteSpace(line.Expiry) Then binding("expiry") = line.Expiry.Trim()
            ' the book balance rides only the offline body
            If withOffline AndAlso Not String.IsNullOrEmpty(line.BranchBook) Then binding("branch_book") = Decimal3(line.BranchBook)
            lines.Add(binding)
        Next
        body("lines") = lines
        If withOffline Then body("offline") = OfflineBlock(model.Ref, model.Device, model.CapturedUtc, model.LocalDate, True)
        Return body
    End Function

    Public Shared Function BuildJard(model As SilaOfflineJardCapture) As String
        Return VelratoOfflineCanonicalJson.Write(JardBody(model, True))
    End Function

    ''' <summary>
    ''' Validates a settlement: a positive delivered amount and an optional
    ''' non-negative remaining amount.
    ''' </summary>
    Public Shared Function ValidateSettlement(model As SilaOfflineSettlementCapture) As List(Of String)
        Dim problems As New List(Of String)()
        Dim delivered As Long
        If String.IsNullOrWhiteSpace(model.Delivered) Then
            problems.Add("delivered:WEB_AMOUNT_REQUIRED")
        ElseIf Not TryMinor(model.Delivered, delivered) OrElse delivered < 0 Then
            problems.Add("delivered:WEB_AMOUNT_INVALID")
        ElseIf delivered = 0 Then
            problems.Add("delivered:WEB_AMOUNT_REQUIRED")
        End If
        Dim remaining As Long
        ' Remaining is optional and zero passes; SettlementBody writes a blank remaining as
        ' "0.000".
        If Not String.IsNullOrWhiteSpace(model.Remaining) AndAlso
           (Not TryMinor(model.Remaining, remaining) OrElse remaining < 0) Then _
            problems.Add("remaining:WEB_AMOUNT_INVALID")
        If (If(model.Note, "")).Length > MaxNote Then problems.Add("note:WEB_TEXT_INVALID")
        Return problems
    End Function

    Public Shared Function SettlementBody(model As SilaOfflineSettlementCapture, withOffline As Boolean) As JObject
        ' delivered and remaining are always written through Decimal3. The note is written only
        ' when not blank, and trimmed.
        Dim body As New JObject()
        body("version") = "1"
        body("delivered") = Decimal3(model.Delivered)
        body("remaining") = Decimal3(If(String.IsNullOrWhiteSpace(model.Remaining), "0", model.Remaining))
        If model.SheetId > 0 Then body("sheet_id") = model.SheetId
        If Not String.IsNullOrWhiteSpace(model.Note) Then body("note") = model.Note.Trim()
        If withOffline Then
            If model.Approve Then body("approve") = True
            body("offline") = OfflineBlock(model.Ref, model.Device, model.CapturedUtc, model.LocalDate, True)
        End If
        Return body
    End Function

    Public Shared Function BuildSettlement(model As SilaOfflineSettlementCapture) As String
        Return VelratoOfflineCanonicalJson.Write(SettlementBody(model, True))
    End Function

    Public Shared Function BuildSettlementOnline(model As SilaOfflineSettlementCapture) As String
        Return VelratoOfflineCanonicalJson.Write(SettlementBody(model, False))
    End Function

    ''' <summary>
    ''' Validates opening a cash shift.
    ''' </summary>
    Public Shared Function ValidateShiftOpen(model As SilaOfflineShiftOpenCapture) As List(Of String)
        ' Opening cash must be present but may be zero, while opening bank is optional. The same
        ' minor variable is reused for both parses because only the result of each test matters.
        Dim problems As New List(Of String)()
        Dim minor As Long
        If String.IsNullOrWhiteSpace(model.OpeningCash) Then
            problems.Add("opening_cash:WEB_AMOUNT_REQUIRED")
        ElseIf Not TryMinor(model.OpeningCash, minor) OrElse minor < 0 Then
            problems.Add("opening_cash:WEB_AMOUNT_INVALID")
        End If
        If Not String.IsNullOrWhiteSpace(model.OpeningBank) AndAlso
           (Not TryMinor(model.OpeningBank, minor) OrElse minor < 0) Then _
            problems.Add("opening_bank:WEB_AMOUNT_INVALID")
        If (If(model.Note, "")).Length > MaxNote Then problems.Add("note:WEB_TEXT_INVALID")
        Return problems
    End Function

    ''' <summary>
    ''' Writes only the amounts, the note and the offline block; a shift opening has no approve flag
    ''' or classification.
    ''' </summary>
    Public Shared Function ShiftOpenBody(model As SilaOfflineShiftOpenCapture, withOffline As Boolean) As JObject
        Dim body As New JObject()
        body("version") = "1"
        body("opening_cash") = Decimal3(model.OpeningCash)
        If Not String.IsNullOrWhiteSpace(model.OpeningBank) Then body("opening_bank") = Decimal3(model.OpeningBank)
        If Not String.IsNullOrWhiteSpace(model.Note) Then body("note") = model.Note.Trim()
        If withOffline Then body("offline") = OfflineBlock(model.Ref, model.Device, model.CapturedUtc, model.LocalDate, True)
        Return body
    End Function

    Public Shared Function BuildShiftOpen(model As SilaOfflineShiftOpenCapture) As String
        Return VelratoOfflineCanonicalJson.Write(ShiftOpenBody(model, True))
    End Function

    ''' <summary>
    ''' Validates closing a cash shift: the shift, and the counted cash and bank
    ''' accounts, each once.
    ''' </summary>
    Public Shared Function ValidateShiftClose(model As SilaOfflineShiftCloseCapture) As List(Of String)
        Dim problems As New List(Of String)()
        ' A shift can be named by its opening ref instead of an id, so only having neither is an
        ' error.
        If model.ShiftId <= 0 AndAlso String.IsNullOrWhiteSpace(model.OpenRef) Then _
            problems.Add("shift_id:WEB_ID_REQUIRED")
        If model.Accounts.Count = 0 Then problems.Add("accounts:WEB_SHIFT_COUNT_REQUIRED")
        ' Duplicates are keyed on type and account id together. A second "cash|7" entry is
        ' flagged, while cash 7 and bank 7 are both accepted. An entry with a bad type or missing
        ' id still goes into the set.
        Dim seen As New HashSet(Of String)(StringComparer.Ordinal)
        For i As Integer = 0 To model.Accounts.Count - 1
            Dim acct As SilaOfflineShiftCount = model.Accounts(i)
            Dim prefix As String = "accounts[" & i.ToString(CultureInfo.InvariantCulture) & "]."
            If acct.Type <> "cash" AndAlso acct.Type <> "bank" Then problems.Add(prefix & "type:WEB_INVALID_ENVELOPE")
            If acct.AccountId <= 0 Then problems.Add(prefix & "account_id:WEB_ID_REQUIRED")
            If Not seen.Add(acct.Type & "|" & acct.AccountId.ToString(CultureInfo.InvariantCulture)) Then _
                problems.Add(prefix & "account_id:WEB_DUPLICATE_LINE")
            Dim minor As Long
            If String.IsNullOrWhiteSpace(acct.Counted) Then
                problems.Add(prefix & "counted:WEB_AMOUNT_REQUIRED")
            ElseIf Not TryMinor(acct.Counted, minor) OrElse minor < 0 Then
                problems.Add(prefix & "counted:WEB_AMOUNT_INVALID")
            End If
            If (If(acct.Note, "")).Length > MaxLineNote Then problems.Add(prefix & "note:WEB_TEXT_INVALID")
        Next
        If (If(model.Note, "")).Length > MaxNote Then problems.Add("note:WEB_TEXT_INVALID")
        Return problems
    End Function

    Public Shared Function ShiftCloseBody(model As SilaOfflineShiftCloseCapture, withOffline As Boolean) As JObject
        Dim body As New JObject()
        body("version") = "1"
        ' A positive shift id wins. The open ref is used only in the offline body, so an online
        ' body without a shift id carries neither.
        If model.ShiftId > 0 Then
            body("shift_id") = model.ShiftId
        ElseIf withOffline AndAlso Not String.IsNullOrWhiteSpace(model.OpenRef) Then
            body("open_ref") = model.OpenRef.Trim()
        End If
        Dim accounts As New JArray()
        For Each acct As SilaOfflineShiftCount In model.Accounts
            Dim ab As New JObject()
            ab("type") = acct.Type
            ab("account_id") = acct.AccountId
            ' The counted amount is normalized through Decimal3, while type and account id are
            ' written as given.
            ab("counted") = Decimal3(acct.Counted)
            If Not String.IsNullOrWhiteSpace(acct.Note) Then ab("note") = acct.Note.Trim()
            accounts.Add(ab)
        Next
        body("accounts") = accounts
        If Not String.IsNullOrWhiteSpace(model.Note) Then body("note") = model.Note.Trim()
        If withOffline Then body("offline") = OfflineBlock(model.Ref, model.Device, model.CapturedUtc, model.LocalDate, True)
        Return body
    End Function

    Public Shared Function BuildShiftClose(model As SilaOfflineShiftCloseCapture) As String
        Return VelratoOfflineCanonicalJson.Write(ShiftCloseBody(model, True))
    End Function

    ''' <summary>Amounts on cards render like every other decimal.</summary>
    Private Shared Function Amount3(value As String) As String
        Return Decimal3(value)
    End Function

    ''' <summary>
    ''' Validates an account card: name and text lengths; a customer group
    ''' applies to customers only.
    ''' </summary>
    Public Shared Function ValidateAccountCard(model As SilaOfflineAccountCardCapture) As List(Of String)
        ' Lengths are measured after trimming, with fixed limits of 200 for the name, 20 for the
        ' mobile and 10 for the country code.
        Dim problems As New List(Of String)()
        If String.IsNullOrWhiteSpace(model.Name) Then problems.Add("name:WEB_ACCOUNT_NAME_REQUIRED")
        If (If(model.Name, "")).Trim().Length > 200 Then problems.Add("name:WEB_TEXT_INVALID")
        If (If(model.Mobile, "")).Trim().Length > 20 Then problems.Add("mobile:WEB_TEXT_INVALID")
        If (If(model.CountryCode, "")).Trim().Length > 10 Then problems.Add("country_code:WEB_TEXT_INVALID")
        If (If(model.Address, "")).Trim().Length > MaxNote Then problems.Add("address:WEB_TEXT_INVALID")
        If (If(model.Note, "")).Trim().Length > MaxNote Then problems.Add("note:WEB_TEXT_INVALID")
        ' a group applies to customers only
        If model.CustomerGroupId > 0 AndAlso model.AccountKind <> "customer" Then _
            problems.Add("customer_group_id:WEB_CUSTOMER_GROUP_UNAVAILABLE")
        Return problems
    End Function

    Public Shared Function AccountCardBody(model As SilaOfflineAccountCardCapture, withOffline As Boolean) As JObject
        Dim body As New JObject()
        body("version") = "1"
        ' account_kind and name are always written, the name trimmed and empty when Nothing. The
        ' other texts are written only when not blank.
        body("account_kind") = model.AccountKind
        body("name") = (If(model.Name, "")).Trim()
        If Not String.IsNullOrWhiteSpace(model.Mobile) Then body("mobile") = model.Mobile.Trim()
        If Not String.IsNullOrWhiteSpace(model.CountryCode) Then body("country_code") = model.CountryCode.Trim()
        If Not String.IsNullOrWhiteSpace(model.Address) Then body("address") = model.Address.Trim()
        If Not String.IsNullOrWhiteSpace(model.Note) Then body("note") = model.Note.Trim()
        If model.CurrencyId > 0 Then body("currency_id") = model.CurrencyId
        If model.CostCenterId > 0 Then body("cost_center_id") = model.CostCenterId
        ' the customer group is written for customers only
        If model.CustomerGroupId > 0 AndAlso model.AccountKind = "customer" Then _
            body("customer_group_id") = model.CustomerGroupId
        If withOffline Then body("offline") = OfflineBlock(model.Ref, model.Device, model.CapturedUtc, model.LocalDate, True)
        Return body
    End Function

    Public Shared Function BuildAccountCard(model As SilaOfflineAccountCardCapture) As String
        Return VelratoOfflineCanonicalJson.Write(AccountCardBody(model, True))
    End Function

    Public Shared Function BuildAccountCardOnline(model As SilaOfflineAccountCardCapture) As String
        Return VelratoOfflineCanonicalJson.Write(AccountCardBody(model, False))
    End Function

    ''' <summary>
    ''' Validates an item card. Barcodes must be unique across the item's
    ''' barcodes and the units' barcodes.
    ''' </summary>
    Public Shared Function ValidateItemCard(model As SilaOfflineItemCardCapture) As List(Of String)
        Dim problems As New List(Of String)()
        If String.IsNullOrWhiteSpace(model.Name) Then problems.Add("name:WEB_ITEM_NAME_REQUIRED")
        If (If(model.Name, "")).Trim().Length > MaxLineNote Then problems.Add("name:WEB_TEXT_INVALID")
        If (If(model.Code, "")).Trim().Length > 50 Then problems.Add("code:WEB_TEXT_INVALID")
        If (If(model.UnitName, "")).Trim().Length > 50 Then problems.Add("unit_name:WEB_TEXT_INVALID")
        Dim minor As Long
        ' Each optional amount is checked under its own field name, and a blank value passes.
        ' AndAlso binds tighter than OrElse, so the condition reads as (stated and unparseable) or
        ' (stated and negative). A failed TryMinor resets minor to 0, so the second test never
        ' sees an earlier value.
        For Each p In {Tuple.Create("price1", model.Price1), Tuple.Create("price2", model.Price2),
                       Tuple.Create("price3", model.Price3), Tuple.Create("reorder_level", model.ReorderLevel)}
            If Not String.IsNullOrWhiteSpace(p.Item2) AndAlso Not TryMinor(p.Item2, minor) OrElse
               Not String.IsNullOrWhiteSpace(p.Item2) AndAlso minor < 0 Then _
                problems.Add(p.Item1 & ":WEB_AMOUNT_INVALID")
        Next
        ' More than ten barcodes, or more than ten units, is reported once, but every entry is
        ' still checked below.
        If model.Barcodes.Count > 10 Then problems.Add("barcodes:WEB_INVALID_ENVELOPE")
        If model.Units.Count > 10 Then problems.Add("units:WEB_INVALID_ENVELOPE")
        ' One ordinal set covers the item barcodes and then the unit barcodes, so a unit barcode
        ' equal to an item barcode is flagged on the unit. Each code is added even when it was
        ' reported. A blank item barcode is reported as invalid, not as a duplicate.
        Dim codes As New HashSet(Of String)(StringComparer.Ordinal)
        For i As Integer = 0 To model.Barcodes.Count - 1
            Dim code As String = (If(model.Barcodes(i), "")).Trim()
            Dim path As String = "barcodes[" & i.ToString(CultureInfo.InvariantCulture) & "]"
            If code.Length = 0 OrElse code.Length > 100 Then
                problems.Add(path & ":WEB_TEXT_INVALID")
            ElseIf codes.Contains(code) Then
                problems.Add(path & ":WEB_BARCODE_DUPLICATE")
            End If
            codes.Add(code)
        Next
        ' unit names must differ from the default unit and from each other
        Dim unitNames As New HashSet(Of String)(StringComparer.CurrentCultureIgnoreCase)
        ' Names compare ignoring case under the current culture, and the default unit name seeds
        ' the set. With UnitName "Box", a unit named "box" gets WEB_ITEM_UNIT_INVALID.
        If Not String.IsNullOrWhiteSpace(model.UnitName) Then unitNames.Add(model.UnitName.Trim())
        For i As Integer = 0 To model.Units.Count - 1
            Dim unit As SilaOfflineItemUnit = model.Units(i)
            Dim path As String = "units[" & i.ToString(CultureInfo.InvariantCulture) & "]."
            Dim uname As String = (If(unit.Name, "")).Trim()
            If uname.Length = 0 Then
                problems.Add(path & "name:WEB_ITEM_UNIT_REQUIRED")
            ElseIf unitNames.Contains(uname) Then
                problems.Add(path & "name:WEB_ITEM_UNIT_INVALID")
            ElseIf uname.Length > 50 Then
                problems.Add(path & "name:WEB_TEXT_INVALID")
            End If
            unitNames.Add(uname)
            ' the factor must be a positive amount
            Dim factorMinor As Long
            ' A blank, malformed, zero or negative factor all give the same code; "0.5" passes as
            ' 500 thousandths.
            If String.IsNullOrWhiteSpace(unit.Factor) OrElse Not TryMinor(unit.Factor, factorMinor) OrElse factorMinor <= 0 Then _
                problems.Add(path & "factor:WEB_ITEM_UNIT_INVALID")
            If Not String.IsNullOrWhiteSpace(unit.Price) AndAlso
               (Not TryMinor(unit.Price, minor) OrElse minor < 0) Then
                problems.Add(path & "price:WEB_AMOUNT_INVALID")
            End If
            Dim barcode As String = (If(unit.Barcode, "")).Trim()
            If barcode.Length > 0 Then
                If barcode.Length > 100 Then
                    problems.Add(path & "barcode:WEB_TEXT_INVALID")
                ElseIf codes.Contains(barcode) Then
                    problems.Add(path & "barcode:WEB_BARCODE_DUPLICATE")
                End If
                codes.Add(barcode)
            End If
        Next
        Return problems
    End Function

    Public Shared Function ItemCardBody(model As SilaOfflineItemCardCapture, withOffline As Boolean) As JObject
        Dim body As New JObject()
        body("version") = "1"
        body("name") = (If(model.Name, "")).Trim()
        If Not String.IsNullOrWhiteSpace(model.Code) Then body("code") = model.Code.Trim()
        If Not String.IsNullOrEmpty(model.CategoryRef) Then
            body("category_ref") = model.CategoryRef
        ElseIf model.CategoryId > 0 Then
            body("category_id") = model.CategoryId
        End If
        If Not String.IsNullOrEmpty(model.ItemType) Then body("item_type") = model.ItemType
        If Not String.IsNullOrWhiteSpace(model.UnitName) Then body("unit_name") = model.UnitName.Trim()
        ' Without CanSeePrice, no price member is written for the item or its units, even when one
        ' was captured. The reorder level does not depend on this flag.
        If model.CanSeePrice Then
            If Not String.IsNullOrWhiteSpace(model.Price1) Then body("price1") = Amount3(model.Price1)
            If Not String.IsNullOrWhiteSpace(model.Price2) Then body("price2") = Amount3(model.Price2)
            If Not String.IsNullOrWhiteSpace(model.Price3) Then body("price3") = Amount3(model.Price3)
        End If
        If Not String.IsNullOrWhiteSpace(model.ReorderLevel) Then body("reorder_level") = Amount3(model.ReorderLevel)
        If model.Barcodes.Count > 0 Then
            Dim bcs As New JArray()
            For Each code As String In model.Barcodes
                ' Barcodes are written trimmed and in capture order, with Nothing written as "". A
                ' unit barcode, by contrast, is written only when not blank.
                bcs.Add((If(code, "")).Trim())
            Next
            body("barcodes") = bcs
        End If
        If model.Units.Count > 0 Then
            Dim units As New JArray()
            For Each unit As SilaOfflineItemUnit In model.Units
                Dim ub As New JObject()
                ub("line_id") = unit.LineId
                ub("name") = (If(unit.Name, "")).Trim()
                ' The factor always goes through Decimal3, so a malformed factor becomes "0.000"
                ' here.
                ub("factor") = Amount3(unit.Factor)
                If model.CanSeePrice AndAlso Not String.IsNullOrWhiteSpace(unit.Price) Then ub("price") = Amount3(unit.Price)
                If Not String.IsNullOrWhiteSpace(unit.Barcode) Then ub("barcode") = unit.Barcode.Trim()
                units.Add(ub)
            Next
            body("units") = units
        End If
        If withOffline Then body("offline") = OfflineBlock(model.Ref, model.Device, model.CapturedUtc, model.LocalDate, True)
        Return body
    End Function

    Public Shared Function BuildItemCard(model As SilaOfflineItemCardCapture) As String
        Return VelratoOfflineCanonicalJson.Write(ItemCardBody(model, True))
    End Function

    Public Shared Function BuildItemCardOnline(model As SilaOfflineItemCardCapture) As String
        Return VelratoOfflineCanonicalJson.Write(ItemCardBody(model, False))
    End Function

    ''' <summary>
    ''' Validates a category: a name of at most 200 characters.
    ''' </summary>
    Public Shared Function ValidateCategory(model As SilaOfflineCategoryCapture) As List(Of String)
        Dim problems As New List(Of String)()
        If String.IsNullOrWhiteSpace(model.Name) Then problems.Add("name:WEB_CATEGORY_NAME_REQUIRED")
        If (If(model.Name, "")).Trim().Length > 200 Then problems.Add("name:WEB_TEXT_INVALID")
        Return problems
    End Function

    Public Shared Function CategoryBody(model As SilaOfflineCategoryCapture, withOffline As Boolean) As JObject
        Dim body As New JObject()
        body("version") = "1"
        body("name") = (If(model.Name, "")).Trim()
        ' A parent ref wins over the parent id. A zero id with no ref writes neither member.
        If Not String.IsNullOrEmpty(model.ParentRef) Then
            body("parent_category_ref") = model.ParentRef
        ElseIf model.ParentId > 0 Then
            body("parent_category_id") = model.ParentId
        End If
        If withOffline Then body("offline") = OfflineBlock(model.Ref, model.Device, model.CapturedUtc, model.LocalDate, True)
        Return body
    End Function

    Public Shared Function BuildCategory(model As SilaOfflineCategoryCapture) As String
        Return VelratoOfflineCanonicalJson.Write(CategoryBody(model, True))
    End Function

    Public Shared Function BuildCategoryOnline(model As SilaOfflineCategoryCapture) As String
        Return VelratoOfflineCanonicalJson.Write(CategoryBody(model, False))
    End Function

    ''' <summary>
    ''' The canonical text without the local date and the document number in
    ''' its offline block.
    ''' </summary>
    Public Shared Function ForWebOffline(canonicalText As String) As String
        ' The text is reparsed with DateParseHandling.None so that strings such as captured_utc
        ' stay strings and are written back unchanged rather than read as dates. Removing a key
        ' that is not there has no effect, and text without an offline object comes back with
        ' unchanged content.
        Dim body As JObject
        Using reader As New JsonTextReader(New StringReader(canonicalText))
            reader.DateParseHandling = DateParseHandling.None
            body = JObject.Load(reader)
        End Using
        Dim meta As JObject = TryCast(body("offline"), JObject)
        If meta IsNot Nothing Then meta.Remove("local_date")
        If meta IsNot Nothing Then meta.Remove("document_no")
        Return VelratoOfflineCanonicalJson.Write(body)
    End Function

    ''' <summary>
    ''' Writes the document number into the offline block. A blank number, or
    ''' a text without an offline block, is returned unchanged.
    ''' </summary>
    Public Shared Function WithDocumentNo(canonicalText As String, documentNo As String) As String
        ' The number is trimmed first, and an existing document_no is overwritten. The result is
        ' written again by VelratoOfflineCanonicalJson.Write, the same writer the Build methods
        ' use.
        Dim no As String = If(documentNo, String.Empty).Trim()
        If no.Length = 0 Then Return canonicalText
        Dim body As JObject
        Using reader As New JsonTextReader(New StringReader(canonicalText))
            reader.DateParseHandling = DateParseHandling.None
            body = JObject.Load(reader)
        End Using
        Dim meta As JObject = TryCast(body("offline"), JObject)
        If meta Is Nothing Then Return canonicalText
        meta("document_no") = no
        Return VelratoOfflineCanonicalJson.Write(body)
    End Function

    ''' <summary>
    ''' Validates a manufacturing document. Output and raw lines share one
    ''' line-id uniqueness check; a line referenced by ref needs no item or
    ''' unit id.
    ''' </summary>
    Public Shared Function ValidateManufacturing(model As VelratoOfflineManufacturingCapture) As List(Of String)
        ' sheet_id is required here, while the other bodies write a sheet id only when positive.
        ' The allocation mode must be 0, 1 or 2.
        Dim problems As New List(Of String)()
        If model.SheetId <= 0 Then problems.Add("sheet_id:WEB_ID_REQUIRED")
        If model.CurrencyId <= 0 Then problems.Add("currency_id:WEB_ID_REQUIRED")
        If model.AllocationMode < 0 OrElse model.AllocationMode > 2 Then problems.Add("allocation_mode:WEB_INVALID_ENVELOPE")
        If (If(model.Note, "")).Length > MaxNote Then problems.Add("note:WEB_TEXT_INVALID")
        If model.Outputs.Count = 0 Then problems.Add("outputs:WEB_LINES_REQUIRED")
        Dim seen As New HashSet(Of String)(StringComparer.Ordinal)
        ' The lambda closes over problems and seen, so outputs and raws share one line-id set.
        ' Outputs are checked first, so a raw that reuses an output's line id is reported at the
        ' raw's path. An empty line id is also reported as a duplicate. The quantity must parse
        ' and be positive, and a blank one fails TryMinor.
        Dim lineProblems = Sub(path As String, lineId As String, item As Integer, unit As Integer, quantity As String, hasRef As Boolean)
                               If String.IsNullOrEmpty(lineId) OrElse Not seen.Add(lineId) Then _
                                   problems.Add(path & "line_id:WEB_DUPLICATE_LINE")
                               If item <= 0 AndAlso Not hasRef Then problems.Add(path & "item_id:WEB_ID_REQUIRED")
                               If unit <= 0 AndAlso Not hasRef Then problems.Add(path & "unit_id:WEB_ID_REQUIRED")
                               Dim qMinor As Long
                               If Not TryMinor(quantity, qMinor) OrElse qMinor <= 0 Then _
                                   problems.Add(path & "quantity:WEB_QUANTITY_REQUIRED")
                           End Sub
        For i As Integer = 0 To model.Outputs.Count - 1
            Dim out As VelratoOfflineManufacturingOutput = model.Outputs(i)
            lineProblems("outputs[" & i.ToString(CultureInfo.InvariantCulture) & "].",
                         out.LineId, out.ItemId, out.UnitId, out.Quantity, Not String.IsNullOrEmpty(out.ItemRef))
        Next
        For i As Integer = 0 To model.Raws.Count - 1
            Dim raw As VelratoOfflineManufacturingRaw = model.Raws(i)
            lineProblems("raws[" & i.ToString(CultureInfo.InvariantCulture) & "].",
                         raw.LineId, raw.ItemId, raw.UnitId, raw.Quantity, Not String.IsNullOrEmpty(raw.ItemRef))
        Next
        Return problems
    End Function

    Public Shared Function ManufacturingBody(model As VelratoOfflineManufacturingCapture, withOffline As Boolean) As JObject
        Dim body As New JObject()
        body("version") = "1"
        ' sheet_id and currency_id are always written. allocation_mode is written only when above
        ' 0, so mode 0 is expressed by its absence.
        body("sheet_id") = model.SheetId
        body("currency_id") = model.CurrencyId
        If Not String.IsNullOrWhiteSpace(model.Rate) Then body("rate") = RateText(model.Rate)
        If model.StoreId > 0 Then body("store_id") = model.StoreId
        If model.CostCenterId > 0 Then body("cost_center_id") = model.CostCenterId
        If Not String.IsNullOrWhiteSpace(model.Note) Then body("note") = model.Note.Trim()
        If model.AllocationMode > 0 Then body("allocation_mode") = model.AllocationMode
        If Not String.IsNullOrWhiteSpace(model.Discount) Then body("discount") = Decimal3(model.Discount)
        If model.Relative Then body("relative") = True
        If model.Approve Then If withOffline Then body("approve") = True
        Dim outputs As New JArray()
        For i As Integer = 0 To model.Outputs.Count - 1
            Dim out As VelratoOfflineManufacturingOutput = model.Outputs(i)
            Dim ob As New JObject()
            ob("line_id") = out.LineId
            ob("item_id") = out.ItemId
            ob("unit_id") = out.UnitId
            ob("quantity") = Decimal3(out.Quantity)
            ' an output may name its own store
            If out.StoreId > 0 Then ob("store_id") = out.StoreId
            If Not String.IsNullOrWhiteSpace(out.Expiry) Then ob("expiry") = out.Expiry.Trim()
            If Not String.IsNullOrWhiteSpace(out.OverheadPercent) Then ob("overhead_percent") = Decimal3(out.OverheadPercent)
            If Not String.IsNullOrWhiteSpace(out.OverheadAmount) Then ob("overhead_amount") = Decimal3(out.OverheadAmount)
            If Not String.IsNullOrWhiteSpace(out.EstimatedPrice) Then ob("estimated_price") = Decimal3(out.EstimatedPrice)
            If out.Sort.HasValue Then ob("sort") = out.Sort.Value
            ' Serials and the item ref come last. WriteItemRef overwrites the ids written above
            ' with 0 when the output is known by ref.
            WriteSerials(ob, out.Serials)
            WriteItemRef(ob, out.ItemRef, out.UnitLineId)
            outputs.Add(ob)
        Next
        body("outputs") = outputs
        ' Raws, contributions, expenses and demand links are each written only when their list is
        ' not empty, while the outputs array is always present.
        If model.Raws.Count > 0 Then
            Dim raws As New JArray()
            For i As Integer = 0 To model.Raws.Count - 1
                Dim raw As VelratoOfflineManufacturingRaw = model.Raws(i)
                Dim rb As New JObject()
                rb("line_id") = raw.LineId
                rb("item_id") = raw.ItemId
                rb("unit_id") = raw.UnitId
                rb("quantity") = Decimal3(raw.Quantity)
                ' a raw may name its own source store
                If raw.StoreId > 0 Then rb("store_id") = raw.StoreId
                If Not String.IsNullOrWhiteSpace(raw.Expiry) Then rb("expiry") = raw.Expiry.Trim()
                ' the output line this raw is tied to
                If Not String.IsNullOrEmpty(raw.OutputLineId) Then rb("output_line_id") = raw.OutputLineId
                WriteSerials(rb, raw.Serials)
                If Not String.IsNullOrWhiteSpace(raw.Note) Then rb("note") = raw.Note.Trim()
                WriteItemRef(rb, raw.ItemRef, raw.UnitLineId)
                raws.Add(rb)
            Next
            body("raws") = raws
        End If
        If model.Contributions.Count > 0 Then
            Dim contributions As New JArray()
            For Each c As VelratoOfflineManufacturingContribution In model.Contributions
                ' A contribution ties a raw line to an output line by line id and carries a
                ' normalized quantity. The ids are copied without checking that they exist among
                ' the lines.
                contributions.Add(New JObject(New JProperty("output_line_id", c.OutputLineId),
                                              New JProperty("raw_line_id", c.RawLineId),
                                              New JProperty("quantity", Decimal3(c.Quantity))))
            Next
            body("contributions") = contributions
        End If
        If model.Expenses.Count > 0 Then
            Dim expenses As New JArray()
            For Each ex As VelratoOfflineManufacturingExpense In model.Expenses
                Dim eb As New JObject()
                eb("account_id") = ex.AccountId
                eb("currency_id") = ex.CurrencyId
                ' Expense rates go through RateText, as the body rate does, and amounts go through
                ' Decimal3.
                If Not String.IsNullOrWhiteSpace(ex.Rate) Then eb("rate") = RateText(ex.Rate)
                eb("amount") = Decimal3(ex.Amount)
                If Not String.IsNullOrWhiteSpace(ex.Note) Then eb("note") = ex.Note.Trim()
                expenses.Add(eb)
            Next
            body("expenses") = expenses
        End If
        If model.DemandLinks.Count > 0 Then
            Dim links As New JArray()
            For Each link As VelratoOfflineManufacturingDemand In model.DemandLinks
                Dim lb As New JObject()
                lb("output_line_id") = link.OutputLineId
                ' A demand link without a ref writes its sheet and source ids even when 0. Source
                ' line and item ids are written only when positive.
                If Not String.IsNullOrEmpty(link.SourceRef) Then
                    lb("source_ref") = link.SourceRef
                Else
                    lb("source_sheet_id") = link.SourceSheetId
                    lb("source_id") = link.SourceId
                End If
                If link.SourceLineId > 0 Then lb("source_line_id") = link.SourceLineId
                If link.SourceItemId > 0 Then lb("source_item_id") = link.SourceItemId
                lb("quantity") = Decimal3(link.Quantity)
                links.Add(lb)
            Next
            body("demand_links") = links
        End If
        If model.ExpenseReceipts > 0 Then body("expense_receipts") = model.ExpenseReceipts
        If withOffline Then body("offline") = OfflineBlock(model.Ref, model.Device, model.CapturedUtc, model.LocalDate, True)
        Return body
    End Function

    ''' <summary>
    ''' Blank serials are dropped here, and when none remain no serials member is written.
    ''' </summary>
    Private Shared Sub WriteSerials(j As JObject, serials As List(Of String))
        If serials Is Nothing OrElse serials.Count = 0 Then Return
        Dim sa As New JArray()
        For Each s As String In serials
            If Not String.IsNullOrWhiteSpace(s) Then sa.Add(s.Trim())
        Next
        If sa.Count > 0 Then j("serials") = sa
    End Sub

    ''' <summary>
    ''' Does the same overwrite as BindItemRef but takes the ref and unit line id as values, so it
    ''' serves both output and raw lines.
    ''' </summary>
    Private Shared Sub WriteItemRef(j As JObject, itemRef As String, unitLineId As String)
        If String.IsNullOrEmpty(itemRef) Then Return
        j("item_id") = 0
        j("unit_id") = 0
        j("item_ref") = itemRef
        j("unit_line_id") = unitLineId
    End Sub

    Public Shared Function BuildManufacturing(model As VelratoOfflineManufacturingCapture) As String
        Return VelratoOfflineCanonicalJson.Write(ManufacturingBody(model, True))
    End Function

End Class
