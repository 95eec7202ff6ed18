' Prints locally saved sale, return and collection entries, keeps running totals for the current
' user's documents on this device for the current day, and turns stored codes into display text.
' Day totals live in the shared fields _day, _daySeqs and _dayDate. TodayTotals rebuilds them
' through BuildDay whenever they are missing or the local date has changed. BuildDay feeds each
' summarised entry to AddToDay, which gets the entry's net and cash amounts from SummaryOf.
' _daySeqs lets each sequence number count once, so adding and removing entries stays balanced.
Imports System.Globalization
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaOfflineDeskController
    Implements IDisposable

    ''' <summary>طباعة مستند محفوظ محليًا على طابعات قناة الفاتورة والمطبخ.</summary>
    Public Function PrintEntry(entry As SilaOfflineEntry, officialNo As String, reprint As Boolean) As SilaDeskPrintOutcome
        ' The outcome starts empty, so every early return below leaves Requested false and tells
        ' the caller that no print was attempted.
        Dim res As New SilaDeskPrintOutcome
        If entry Is Nothing OrElse _snapshot Is Nothing Then Return res

        ' مستندات الشراء والحركة والأصول والمخزون تُحفظ محليًا لكنها لا تُطبع
        If entry.Kind <> "sale.invoice" AndAlso entry.Kind <> "sale.return" AndAlso entry.Kind <> "receipt.collection" Then Return res
        ' المطبخ على الفاتورة فقط؛ الورق حسب إعداد طباعة الإيصال
        Dim paper = _snapshot.Kitchen.AllowReceiptPrint
        ' Paper follows the receipt-print setting for all three printable kinds, while the kitchen
        ' channel applies only to sale invoices and needs both the kitchen switch and its print
        ' permission.
        Dim kitchen = (entry.Kind = "sale.invoice" AndAlso _snapshot.Kitchen.Enabled AndAlso _snapshot.Kitchen.AllowKitchenPrint)
        If Not paper AndAlso Not kitchen Then Return res

        ' Requested is set only once at least one channel is on, so it separates "nothing to
        ' print" from a print that was tried.
        res.Requested = True
        Try
            Dim options As New SilaOfflinePrintOptions With {
                .Paper = paper,
                .Kitchen = kitchen,
                .Reprint = reprint,
                .OfficialNumber = If(officialNo, String.Empty)}
            Dim r = SilaOfflinePrinting.Print(entry, _snapshot, options)
            ' Success needs at least one job and zero failures; two jobs with one failed gives
            ' false.
            res.Printed = (r.Jobs.Count > 0 AndAlso r.FailedCount = 0)
            If r.Jobs.Count = 0 AndAlso r.NumberUsed = "ARGS" Then res.Printed = False
            ' Only the first failed job names the printer in the message; a job with a blank
            ' printer name is reported under the system default printer name.
            For Each j In r.Jobs
                If Not j.Printed Then
                    res.FailedPrinter = If(String.IsNullOrWhiteSpace(j.Printer), DefaultPrinterName(), j.Printer)
                    Exit For
                End If
            Next
            ' لا وظائف موجّهة ولا فشل = المستند ليس له شيء يُطبع — لا يُعدّ فشلًا
            If r.Jobs.Count = 0 AndAlso res.FailedPrinter.Length = 0 Then res.Printed = True
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ' خطأ غير متوقع عند الطباعة لا يُحسب نجاحًا — الرسالة الاحتياطية تصف الطباعة على الطابعة الافتراضية للنظام
            res.Printed = False
            res.FailedPrinter = DefaultPrinterName()
        End Try

        If Not res.Printed Then
            ' The failure line is built only when printing did not succeed, from the entry
            ' reference and the printer name, using invariant culture.
            res.Line = String.Format(CultureInfo.InvariantCulture, PrintFailedFormat, entry.Ref, res.FailedPrinter)
        End If
        Return res
    End Function

    ''' <summary>اسم الطابعة الافتراضية للاستخدام في رسالة «لا تعمل طابعة».</summary>
    Private Shared Function DefaultPrinterName() As String
        ' Reading the system default printer can throw on machines without a print subsystem; any
        ' such error is swallowed and the fixed fallback name is used instead.
        Try
            Dim n = New System.Drawing.Printing.PrinterSettings().PrinterName
            If Not String.IsNullOrWhiteSpace(n) Then Return n
        Catch
        End Try
        Return PrintDefaultPrinterName
    End Function

    Private Sub BuildDay(store As VelratoOfflineStore)
        ' HasAmounts copies SeesPrices so DayLine can decide whether sums may be shown.
        _day = New SilaDeskDayTotals With {.HasAmounts = SeesPrices}
        _daySeqs = New HashSet(Of Long)
        ' The date is captured once here; TodayTotals compares against it to detect a new day.
        _dayDate = LocalNow.Invoke().Date
        ' This text must match the year-month-day format of stored LocalDate values, because
        ' states are filtered by plain string equality.
        Dim dayText = _dayDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        Dim n = 0
        For Each st In store.ListStates()
            ' Only this user's non-voided states saved on the current local date are considered.
            If st.Voided OrElse st.UserNo <> _userNo OrElse st.LocalDate <> dayText Then Continue For
            ' مستندات البيع والمرتجع والقبض تُقرَأ تفاصيلها من الحمولة للملخصات؛ الباقي عدادها فقط — مع حدّ أعلى للملخصات
            If st.Kind <> "sale.invoice" AndAlso st.Kind <> "sale.return" AndAlso st.Kind <> "receipt.collection" Then
                ' Other desk kinds add to the count once per sequence number, because HashSet.Add
                ' returns False for a repeat; shift kinds and unknown kinds are never counted.
                If IsDeskKind(st.Kind) AndAlso Not IsShiftKind(st.Kind) AndAlso _daySeqs.Add(st.Seq) Then _day.OtherCount += 1
                Continue For
            End If
            ' n counts only the three summarised kinds, so the cap limits payload reads, not
            ' other-kind counting.
            n += 1
            ' Past the cap only summaries are skipped, so later other-kind states are still
            ' counted.
            If n > MaxDaySummaries Then Continue For
            Dim sp = store.ReadEntry(st.Seq)
            ' When the payload cannot be read, the entry is skipped and contributes neither a
            ' count nor an amount.
            If sp IsNot Nothing AndAlso sp.Entry IsNot Nothing Then AddToDay(sp.Entry)
        Next
    End Sub

    ' الفاتورة/المرتجع/سند القبض يُجمَّد إجماليهم عند الحفظ من الحمولة لا تتبع أسعار الصنف لاحقًا.
    Private Sub AddToDay(entry As SilaOfflineEntry, Optional sign As Integer = 1)
        ' Entries dated on another day, or arriving before any totals exist, are ignored, using
        ' the same date text format as BuildDay.
        If _day Is Nothing OrElse entry.LocalDate <> _dayDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) Then Return
        ' A positive sign adds an entry only if its sequence is new, and a negative sign subtracts
        ' only an entry that was counted, so each sequence affects the totals at most once.
        If sign > 0 AndAlso Not _daySeqs.Add(entry.Seq) Then Return
        If sign < 0 AndAlso Not _daySeqs.Remove(entry.Seq) Then Return
        Dim net = 0D
        Dim cash = 0D
        Dim has = False
        SummaryOf(entry.Kind, entry.Payload, net, cash, has)
        If entry.Kind = "sale.invoice" Then
            ' For example, an invoice with net 25 paid by card adds one sale, 25 to the sales sum
            ' and 25 to cash collected.
            _day.SaleCount += sign : _day.SaleSum += sign * net : _day.CashCollected += sign * cash
        ElseIf entry.Kind = "sale.return" Then
            ' المرتجع يُخصم من المقبوض
            _day.ReturnCount += sign : _day.ReturnSum += sign * net : _day.CashCollected -= sign * cash
        ElseIf entry.Kind = "receipt.collection" Then
            ' سند القبض مقبوض نقدي مباشر
            _day.CollectionCount += sign : _day.CollectionSum += sign * net : _day.CashCollected += sign * net
        ElseIf IsDeskKind(entry.Kind) AndAlso Not IsShiftKind(entry.Kind) Then
            ' Reached only for desk kinds outside the three summarised ones; a negative sign
            ' reverses the count.
            _day.OtherCount += sign
        End If
    End Sub

    ''' <summary>صافي المستند المالي وما هو مقبوض نقدًا فيه، من حمولته.
    ''' صافي الفاتورة أو المرتجع = المجموع − الخصم، مقرّبًا لثلاث منازل عشرية.</summary>
    ''' <remarks>المقبوض نقدًا يساوي الصافي لطرق الدفع cash وcard وbank، وصفر للآجل. وسند القبض صافيه مبلغه.</remarks>
    Public Shared Sub SummaryOf(kind As String, payload As String, ByRef net As Decimal, ByRef cash As Decimal, ByRef hasAmount As Boolean)
        ' Outputs are cleared first, so a parse error or an unpriced document leaves zero amounts
        ' and hasAmount false.
        net = 0D : cash = 0D : hasAmount = False
        Try
            Dim root = Newtonsoft.Json.Linq.JObject.Parse(payload)
            If kind = "receipt.collection" Then
                ' A collection's net is its amount and its cash stays zero here; AddToDay adds the
                ' net itself to cash collected.
                net = ParseDecimal(root("amount"))
                hasAmount = True
                Return
            End If
            Dim lines = TryCast(root("lines"), JArray)
            ' Amounts are only produced when lines is a non-empty array; a missing or empty array
            ' leaves the summary absent.
            Dim gross As Decimal = 0D, priced = (lines IsNot Nothing AndAlso lines.Count > 0)
            If lines IsNot Nothing Then
                For Each line As JToken In lines
                    Dim l = TryCast(line, JObject)
                    ' Non-object items are skipped without marking the document unpriced.
                    If l Is Nothing Then Continue For
                    ' لا يُجمع على سعر مفقود — فيبقى الملخص غائبًا لا مائلاً.
                    If l("price") Is Nothing Then
                        priced = False
                    Else
                        ' Each line is rounded to three decimals before summing: price 0.3333
                        ' times quantity 3 gives 0.9999, stored as 1.000. A missing quantity
                        ' parses as 0, so that line adds nothing.
                        gross += Decimal.Round(ParseDecimal(l("price")) * ParseDecimal(l("quantity")), 3)
                    End If
                Next
            End If
            If Not priced Then Return
            ' A missing discount counts as 0; gross 10.5 with discount 0.25 gives net 10.25.
            net = Decimal.Round(Decimal.Round(gross, 3) - ParseDecimal(root("discount")), 3)
            hasAmount = True
            Dim pay = TryCast(root("payment"), JObject)
            ' A missing payment object or mode is treated as credit, leaving cash at 0; any mode
            ' other than cash, card or bank behaves the same way.
            Select Case If(pay Is Nothing OrElse pay("mode") Is Nothing, "credit", CStr(pay("mode")))
                Case "cash", "card", "bank" : cash = net
            End Select
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
        End Try
    End Sub

    Private Shared Function ParseDecimal(token As JToken) As Decimal
        ' Missing tokens, JSON nulls and text that fails invariant parsing all yield 0 instead of
        ' an error.
        If token Is Nothing OrElse token.Type = JTokenType.Null Then Return 0D
        Dim v As Decimal
        ' NumberStyles.Number accepts a sign, decimal point and thousands separators but not an
        ' exponent, so "1,250.5" parses as 1250.5 and "1e3" gives 0.
        If Decimal.TryParse(CStr(token), Globalization.NumberStyles.Number, CultureInfo.InvariantCulture, v) Then Return v
        Return 0D
    End Function

    ''' <summary>سطر ملخص اليوم على هذا الجهاز.</summary>
    Public Function DayLine() As String
        ' Calling TodayTotals may first rebuild the day from the store when the date has changed.
        Dim t = TodayTotals()
        Dim inv = CultureInfo.InvariantCulture
        ' The other-documents segment is appended only when its count is above zero.
        Dim other = If(t.OtherCount > 0, "   •   مستندات أخرى " & t.OtherCount.ToString(inv), String.Empty)
        ' Sums and cash collected appear only when amounts are allowed; otherwise the line shows
        ' counts alone.
        If t.HasAmounts Then
            Return "اليوم على هذا الجهاز:   مبيعات " & t.SaleCount.ToString(inv) & " (" & FormatMoney(t.SaleSum) & ")   •   مرتجعات " & t.ReturnCount.ToString(inv) & " (" & FormatMoney(t.ReturnSum) & ")   •   مقبوضات " & t.CollectionCount.ToString(inv) & " (" & FormatMoney(t.CollectionSum) & ")   •   المقبوض نقدًا: " & FormatMoney(t.CashCollected) & other
        Else
            Return "اليوم على هذا الجهاز:   مبيعات " & t.SaleCount.ToString(inv) & "   •   مرتجعات " & t.ReturnCount.ToString(inv) & "   •   مقبوضات " & t.CollectionCount.ToString(inv) & other
        End If
    End Function

    ''' <summary>إجماليات اليوم، تُبنى من جديد عند تغيّر التاريخ.</summary>
    Public Function TodayTotals() As SilaDeskDayTotals
        ' Totals are rebuilt on the first call and after the local date rolls over; otherwise the
        ' cached object is returned as is.
        If _day Is Nothing OrElse _dayDate <> LocalNow.Invoke().Date Then
            Dim store = AcquireStore()
            Try
                If store IsNot Nothing Then
                    BuildDay(store)
                Else
                    ' Without a store the totals start empty, but _dayDate is left as it was, so a
                    ' later call retries the rebuild unless that field already holds today's date.
                    _day = New SilaDeskDayTotals With {.HasAmounts = SeesPrices}
                End If
            Finally
                ' Finally releases the store even when BuildDay throws or no store was obtained.
                ReleaseSoon()
            End Try
        End If
        Return _day
    End Function

    ''' <summary>الاسم المعروض لنوع المستند؛ النوع المجهول يُعاد كما هو.</summary>
    Public Shared Function KindName(kind As String) As String
        ' The journal and account kinds use fixed text; every other known kind takes its mode
        ' caption.
        Select Case kind
            Case "sale.invoice" : Return ModeCaption(SilaDeskMode.Sale)
            Case "sale.return" : Return ModeCaption(SilaDeskMode.SaleReturn)
            Case "receipt.collection" : Return ModeCaption(SilaDeskMode.Collection)
            Case "receipt.payment" : Return ModeCaption(SilaDeskMode.Payment)
            Case "purchase.invoice" : Return ModeCaption(SilaDeskMode.PurchaseInvoice)
            Case "purchase.return" : Return ModeCaption(SilaDeskMode.PurchaseReturn)
            Case "purchase.quotation" : Return ModeCaption(SilaDeskMode.PurchaseQuotation)
            Case "purchase.order" : Return ModeCaption(SilaDeskMode.PurchaseOrder)
            Case "sale.quotation" : Return ModeCaption(SilaDeskMode.SaleQuotation)
            Case "sale.supplyorder" : Return ModeCaption(SilaDeskMode.SupplyOrder)
            Case "stock.transfer" : Return ModeCaption(SilaDeskMode.StockTransfer)
            Case "stock.issue" : Return ModeCaption(SilaDeskMode.StockIssue)
            Case "stock.receipt" : Return ModeCaption(SilaDeskMode.StockReceipt)
            Case "stock.opening" : Return ModeCaption(SilaDeskMode.StockOpening)
            Case "journal.entry" : Return "قيد مالي"
            Case "account.create" : Return "بطاقة حساب جديدة"
            Case "item.create" : Return ModeCaption(SilaDeskMode.ItemCard)
            Case "category.create" : Return ModeCaption(SilaDeskMode.CategoryCard)
            Case "currency.purchase" : Return ModeCaption(SilaDeskMode.CurrencyPurchase)
            Case "currency.sale" : Return ModeCaption(SilaDeskMode.CurrencySale)
            Case "financialtxn.entry" : Return ModeCaption(SilaDeskMode.Voucher)
            Case "stock.count.submit" : Return ModeCaption(SilaDeskMode.StockCount)
            Case "stock.jard" : Return ModeCaption(SilaDeskMode.ItemStocktake)
            Case "settlement.cash" : Return ModeCaption(SilaDeskMode.CashSettlement)
            Case "settlement.card" : Return ModeCaption(SilaDeskMode.CardSettlement)
            Case "shift.open" : Return ModeCaption(SilaDeskMode.ShiftOpen)
            Case "shift.close" : Return ModeCaption(SilaDeskMode.ShiftClose)
            Case "receipt.transfer" : Return ModeCaption(SilaDeskMode.Transfer)
        End Select
        ' Any kind not listed above is returned unchanged for display.
        Return kind
    End Function

    ''' <summary>هل النوع من الأنواع التي ينشئها المكتب نفسه.</summary>
    Public Shared Function IsDeskKind(kind As String) As Boolean
        ' These are the same kinds that KindName maps to captions; any other value returns False.
        Select Case kind
            Case "sale.invoice", "sale.return", "receipt.collection", "receipt.payment", "purchase.invoice",
                 "purchase.return", "purchase.quotation", "purchase.order", "sale.quotation", "sale.supplyorder",
                 "stock.transfer", "stock.issue", "stock.receipt", "stock.opening", "journal.entry", "account.create",
                 "item.create", "category.create", "currency.purchase", "currency.sale", "financialtxn.entry",
                 "stock.count.submit", "stock.jard", "settlement.cash", "settlement.card", "shift.open", "shift.close",
                 "receipt.transfer"
                Return True
        End Select
        Return False
    End Function

    ''' <summary>الاسم المعروض لحالة المستند في الطابور.</summary>
    Public Shared Function StateName(state As String, voided As Boolean) As String
        ' A voided entry shows as cancelled regardless of its queue state.
        If voided Then Return "ملغى"
        Select Case state
            Case "pending" : Return "بانتظار الإرسال"
            Case "deposited" : Return "أُرسل وينتظر الحفظ"
            Case "done" : Return "تم الحفظ"
            Case "waiting" : Return "محفوظ بانتظار المراجعة"
            Case "failed" : Return "لم يُحفظ"
        End Select
        ' An unrecognised state is shown as its raw code.
        Return state
    End Function

    ''' <summary>نص سبب تعذّر الحفظ المعروض للمستخدم.</summary>
    Public Shared Function ReasonText(code As String) As String
        ' A blank code means there is no reason to show, so the result is empty.
        If String.IsNullOrWhiteSpace(code) Then Return String.Empty
        Dim text As String = Nothing
        ' The lookup uses the trimmed code, while the prefix check below uses the code as passed,
        ' with an ordinal comparison.
        If ReasonTexts.TryGetValue(code.Trim(), text) Then Return text
        If code.StartsWith("WEB_IMPORT_", StringComparison.Ordinal) Then Return "تعذّر حفظ المستند في سيلا لسبب فني. راجع المحاسب."
        ' Any other unmatched code falls back to a generic message.
        Return "تعذّر حفظ المستند. راجع المحاسب."
    End Function
End Class
