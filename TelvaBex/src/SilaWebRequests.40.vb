' Handles requests marked as coming from the desktop client. It re-applies invoice links to
' receipts that are still awaiting approval, and it accepts extra journal-line fields while the
' shared desktopRequestActive flag is set; with the flag off, those helpers fall back to plain
' behaviour. DesktopTransfer saves a form-type-12 receipt. It validates the request, records the
' offline capture and checks for duplicates before any lookups, then collects soft reasons that
' decide whether the saved receipt posts or waits. The card helpers turn database values and
' client JSON into the same canonical text. CardChanges and CardDecide compare that text, and
' CardColumnValue turns it back into column values.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    '   صلاحية مخطط الحسابات.

    '   عَلَمَّة «ضمن طلب سطح المكتب».

    Friend Shared Sub CompleteWaitingDesktopReceiptLinks(c As SqlConnection, tx As SqlTransaction, esalId As Integer, sheetId As Integer)
        ' The query runs only when sila_web.Request and its Origin column exist; running it as
        ' dynamic SQL keeps the batch valid when the column is absent. It picks the newest desktop
        ' collection or payment request awaiting approval whose receipt row is not deleted, is
        ' still waiting, and has no invoice or expense invoice linked yet.
        Dim rows As DataTable = VelratoStoreRepository.Table(c, tx, "IF OBJECT_ID(N'sila_web.Request',N'U') IS NOT NULL AND COL_LENGTH(N'sila_web.Request',N'Origin') IS NOT NULL EXEC sys.sp_executesql N'SELECT TOP(1) r.Payload,r.OfflineDevice FROM sila_web.Request r JOIN dbo.TblEsal e ON e.EsalID=r.DocumentID AND e.DocumentType=r.SheetID WHERE r.SheetID=@s AND r.DocumentID=@e AND r.Origin=''desktop'' AND r.Kind IN(''receipt.collection'',''receipt.payment'') AND r.State=''awaiting_approval'' AND ISNULL(e.Del,0)=0 AND ISNULL(e.DocumentWait,0)=1 AND ISNULL(e.FatoraID,0)=0 AND ISNULL(e.FatoraMasrofID,0)=0 ORDER BY r.ReceivedUtc DESC',N'@s bigint,@e bigint',@s=@s,@e=@e", New Object() {"@s", sheetId, "@e", esalId})
        Dim payload As JObject = Nothing
        Dim replay As SilaReceiptReplayFields
        Dim hasInvoice As Boolean, hasExpense As Boolean
        ' TOP(1) yields zero or one row, so an empty result or a null payload leaves the receipt
        ' untouched.
        If rows.Rows.Count = 1 AndAlso Not IsDBNull(rows.Rows(0)("Payload")) Then
            Try
                ' MaxDepth 8 bounds nesting, and DateParseHandling.None keeps date strings as
                ' plain strings instead of converting them.
                Using reader As New JsonTextReader(New StringReader(Convert.ToString(rows.Rows(0)("Payload"), CultureInfo.InvariantCulture))) With {.MaxDepth = 8, .DateParseHandling = DateParseHandling.None}
                    payload = JObject.Load(reader)
                End Using
            Catch ex As JsonException
                ' A malformed stored payload only skips the linking; it does not fail the caller's
                ' transaction.
                Return
            End Try
            ' Linking is attempted only when the payload carries at least one invoice key;
            ' otherwise there is nothing to replay.
            If (New String() {"invoice_ref", "invoice_id", "expense_invoice_ref", "expense_invoice_id", "invoice_links"}).Any(Function(k) Present(payload, k)) Then
                Try
                    ' A rejection means the stored links no longer resolve, so the sub returns
                    ' without writing anything.
                    replay = DesktopReceiptLinks(c, tx, Convert.ToString(rows.Rows(0)("OfflineDevice"), CultureInfo.InvariantCulture), payload, False, hasInvoice, hasExpense)
                Catch ex As SilaWebRejection
                    Return
                End Try
                ' Writes the resolved invoice sheet, invoice, expense invoice and link list onto
                ' the receipt identified by esalId and sheetId.
                SilaReceiptEntryService.WriteReceiptInvoiceLinks(c, tx, esalId, sheetId, replay.InvoiceSheetId, replay.InvoiceId, replay.ExpenseInvoiceId, replay.InvoiceLinks)
            End If
        End If
    End Sub

    ''' <summary>
    ''' While the desktop flag is off, only the given names are returned; while it is on, four extra
    ''' journal-line keys are appended.
    ''' </summary>
    Private Shared Function WithDesktopJournalLineFields(names As String()) As IEnumerable(Of String)
        If Not desktopRequestActive Then
            Return names
        End If
        Return names.Concat(New String() {"work_order_type", "currency_id", "rate", "local_amount"})
    End Function

    ''' <summary>
    ''' Fills the currency, rate and local amount of a journal line draft, but only for desktop
    ''' requests; other requests leave target unchanged.
    ''' </summary>
    Private Shared Sub DesktopJournalLineMoney(c As SqlConnection, tx As SqlTransaction, line As JObject, path As String, target As SilaJournalEntryLineDraft)
        If desktopRequestActive Then
            If Present(line, "currency_id") Then
                Dim currencyId As Integer = Id(line, "currency_id", path & "currency_id", True)
                ' The currency must be positive and match exactly one non-deleted TblCurrency row.
                If currencyId <= 0 OrElse CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblCurrency WHERE CurrID=@id AND ISNULL(Del,0)=0", New Object() {"@id", currencyId}) <> 1 Then
                    Throw New SilaWebRejection("WEB_ID_INVALID", path & "currency_id")
                End If
                target.CurrencyId = currencyId
                Dim rate As Decimal
                If Present(line, "rate") Then
                    Dim token As JToken = line("rate")
                    ' The rate must be a JSON string, not a number, and parse with only a decimal
                    ' point allowed (no sign or thousands separator). It must lie between 0 and
                    ' 99999999 and have at most four decimals. For example, "1.2345" passes, while
                    ' "1.23456" fails because rounding gives 1.2346.
                    If token.Type <> JTokenType.String OrElse Not Decimal.TryParse(CStr(token), NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, rate) OrElse rate < 0D OrElse rate > 99999999D OrElse rate <> Decimal.Round(rate, 4) Then
                        Throw New SilaWebRejection("WEB_AMOUNT_INVALID", path & "rate")
                    End If
                Else
                    ' With no explicit rate, the rate returned by Currency for that currency is
                    ' used.
                    rate = Currency(c, tx, currencyId, True)
                End If
                target.CurrencyRate = rate
            ElseIf Present(line, "rate") Then
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", path & "rate")
            End If
            If Present(line, "local_amount") Then
                ' local_amount is accepted on its own, with or without a currency.
                target.LocalAmount = Amount(line, "local_amount", path & "local_amount", True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' True only for a desktop line that carries a value solely in local_amount. Debit and credit
    ''' must both be zero, exactly one of the debit and credit keys must be present, and
    ''' local_amount must be positive. For example, {"debit":"0","local_amount":"50"} gives True,
    ''' and adding a "credit" key makes it False.
    ''' </summary>
    Private Shared Function DesktopValueOnlyLine(line As JObject, debit As Decimal, credit As Decimal) As Boolean
        If Not desktopRequestActive OrElse debit <> 0D OrElse credit <> 0D OrElse Not Present(line, "local_amount") Then
            Return False
        ElseIf Present(line, "debit") = Present(line, "credit") Then
            Return False
        Else
            Return Amount(line, "local_amount", "lines.local_amount", True) > 0D
        End If
    End Function

    ''' <summary>
    ''' Raw debit and credit totals are compared unless this is a desktop request with at least one
    ''' line carrying a currency or a local amount. In that case each line's local value from
    ''' WebJournalLineLocal, using the draft's CurrSarf, is summed per side.
    ''' </summary>
    Private Shared Function JournalBalanced(draft As SilaJournalEntryDraft, debit As Decimal, credit As Decimal) As Boolean
        If Not desktopRequestActive OrElse Not draft.Lines.Any(Function(l) l.CurrencyId.HasValue OrElse l.LocalAmount.HasValue) Then
            Return debit = credit
        End If
        Dim localDebit As Decimal = 0D
        Dim localCredit As Decimal = 0D
        For Each entryLine As SilaJournalEntryLineDraft In draft.Lines
            Dim lineLocal As Decimal = VelratoJournalEntryService.WebJournalLineLocal(entryLine, draft.CurrSarf)
            ' The side comparison ignores case, and any side other than "debit" counts toward
            ' credit.
            If String.Equals(entryLine.Side, "debit", StringComparison.OrdinalIgnoreCase) Then
                localDebit += lineLocal
            Else
                localCredit += lineLocal
            End If
        Next
        Return localDebit = localCredit
    End Function

    ''' <summary>
    ''' A missing or null token yields Nothing. Otherwise an integer or numeric string from -1 to 3
    ''' is accepted. For example, "2" and "-1" pass, while "4" or a float token is rejected.
    ''' </summary>
    Private Shared Function DesktopWorkOrderType(line As JObject, path As String) As Integer?
        If Not desktopRequestActive Then
            Return Nothing
        End If
        Dim token As JToken = line("work_order_type")
        If token Is Nothing OrElse token.Type = JTokenType.Null Then
            Return Nothing
        End If
        Dim value As Integer
        If (token.Type <> JTokenType.Integer AndAlso token.Type <> JTokenType.String) OrElse Not Integer.TryParse(CStr(token), NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, value) OrElse value < -1 OrElse value > 3 Then
            Throw New SilaWebRejection("WEB_ID_INVALID", path & "work_order_type")
        End If
        Return value
    End Function

    ''' <summary>
    ''' Sets ReminderTime from reminder.time for desktop requests only. The result is True only when
    ''' a time is given without a date; the draft is untouched when False comes from the first
    ''' check.
    ''' </summary>
    Private Shared Function DesktopJournalReminderTime(reminder As JObject, draft As SilaJournalEntryDraft) As Boolean
        If Not desktopRequestActive OrElse Not Present(reminder, "time") Then
            Return False
        End If
        draft.ReminderTime = DesktopReminderTime(reminder, "reminder.time")
        Return Not Present(reminder, "date")
    End Function

    ''' <summary>
    ''' Checks run in a fixed order: allowed keys, create permission for form 12, approval right,
    ''' then the offline capture is required and stamped. The duplicate check happens before any
    ''' account lookup or save.
    ''' </summary>
    Private Shared Function DesktopTransfer(c As SqlConnection, tx As SqlTransaction, request As DataRow, user As WebUser, body As JObject) As Outcome
        Allow(body, "", DesktopTransferFields)
        Dim permission As String = SilaPermissionCatalog.ReceiptPermissionKey(12L, "create")
        ' An empty permission key means nothing is mapped for form 12, which is treated as denial.
        If permission = "" Then
            Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        End If
        Demand(user, permission, "kind")
        DemandReceiptApprove(user, 12)
        Dim offline As OfflineCapture = OfflineOf(body)
        If offline Is Nothing Then
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "offline")
        End If
        StampOffline(c, tx, request, offline)
        ' A replayed offline capture returns the earlier outcome instead of saving a second
        ' receipt.
        Dim duplicate As Outcome = OfflineDuplicate(c, tx, request, offline, LockFamilyReceipt, 12)
        If duplicate IsNot Nothing Then
            Return duplicate
        End If
        Dim sheetRow As DataRow = Sheet(c, tx, user, Id(body, "sheet_id", "sheet_id", False), 12)
        Dim sheetId As Integer = CInt(sheetRow("SheetID"))
        Dim reasons As New List(Of SilaWebRejection)()
        ' A non-positive to_account_id falls back to the user's KhazenaID; if that is also
        ' non-positive, the request is refused.
        Dim toAccount As Integer = Id(body, "to_account_id", "to_account_id", False)
        If toAccount <= 0 Then
            toAccount = user.KhazenaID
        End If
        If toAccount <= 0 Then
            Throw New SilaWebRejection("WEB_CASHBOX_NOT_ALLOWED", "to_account_id")
        End If
        ' Any box other than the user's own KhazenaID or card box also needs the change-cashbox
        ' permission.
        If toAccount <> user.KhazenaID AndAlso toAccount <> UserCardBox(c, tx, user) Then
            Demand(user, "receipts.changecashbox.access", "to_account_id")
        End If
        DesktopAccountAccepted(c, tx, toAccount, "to_account_id")
        Dim fromAccount As Integer = Id(body, "from_account_id", "from_account_id", True)
        If fromAccount <= 0 Then
            Throw New SilaWebRejection("WEB_ACCOUNT_REQUIRED", "from_account_id")
        End If
        DesktopAccountAccepted(c, tx, fromAccount, "from_account_id")
        ' The currency must agree with the sheet's EsalCurrID through RequireBookCurrency.
        Dim currencyId As Integer = Id(body, "currency_id", "currency_id", True)
        RequireBookCurrency(c, tx, Convert.ToInt32(NumberOf(sheetRow, "EsalCurrID")), currencyId)
        Dim rate As Decimal = DocumentRate(c, tx, user, body, currencyId, 0, 0D)
        Dim amountValue As Decimal = Amount(body, "amount", "amount", True)
        Dim discount As Decimal = Amount(body, "discount", "discount", False)
        ' At least one of amount and discount must be positive, so a zero amount with a positive
        ' discount is accepted.
        If amountValue <= 0D AndAlso discount <= 0D Then
            Throw New SilaWebRejection("WEB_AMOUNT_REQUIRED", "amount")
        End If
        ' Cost centers come from the sheet's debit (_ma) and credit (_da) columns, fall back to
        ' the user's TreeCostID when not positive, and may then be overridden by
        ' ResolveSideCostCenters from the body.
        Dim debitCost As Integer = Convert.ToInt32(NumberOf(sheetRow, "EsalTreeCostID_ma"))
        Dim creditCost As Integer = Convert.ToInt32(NumberOf(sheetRow, "EsalTreeCostID_da"))
        If debitCost <= 0 Then
            debitCost = user.TreeCostID
        End If
        If creditCost <= 0 Then
            creditCost = user.TreeCostID
        End If
        ResolveSideCostCenters(c, tx, user, body, debitCost, creditCost)
        ' The same account on both sides with the same cost center is passed to DesktopWaits with
        ' DesktopSameAccountCode.
        If fromAccount = toAccount AndAlso debitCost = creditCost Then
            DesktopWaits(DesktopSameAccountCode, "from_account_id")
        End If
        ' The flag passed is true when either side still lacks a positive cost center.
        RequireCostCenter(c, tx, user, debitCost <= 0 OrElse Not creditCost > 0, "sheet_id")
        RequireAccountNature(c, tx, user, toAccount, "to_account_id", fromAccount, "from_account_id", reasons)
        TakeDesktopLaneReasons(reasons)
        ' The to-account is the debit side and the from-account the credit side; CostCenterId
        ' mirrors the debit cost center.
        Dim draft As New VelratoReceiptEntryDraft() With {
            .SheetId = sheetId,
            .SheetName = CStr(sheetRow("SheetName")),
            .SheetTblNoName = Convert.ToString(sheetRow("TblNoName"), CultureInfo.InvariantCulture),
            .FormTypeNumber = 12,
            .DebitAccountId = toAccount,
            .CreditAccountId = fromAccount,
            .Amount = amountValue,
            .Discount = discount,
            .CurrID = currencyId,
            .CurrSarf = rate,
            .CostCenterId = debitCost,
            .DebitCostCenterId = debitCost,
            .CreditCostCenterId = creditCost,
            .Note = Text(body, "note", 500, "note")}
        ' The reasons list is passed in here as well, so replay checks can add to it before the
        ' waiting decision.
        Dim replay As SilaReceiptReplayFields = DesktopReceiptReplay(c, tx, request, body, draft, reasons)
        Dim dims As DocDims = ResolveDimensions(c, tx, user, body, "", Nothing)
        DemandRequiredProject(user, dims, "project_id", New Integer() {toAccount, fromAccount})
        ' The budget alert uses only the amount converted at the rate and rounded to three
        ' decimals; for example, 100 at 3.75 gives 375.000, and the discount is left out.
        MarkBudgetAlerts(c, tx, New VelratoProjectBudgetAlert() {BudgetAlert(user, dims, "project_item_id", toAccount, fromAccount, Decimal.Round(amountValue * rate, 3), 0D)})
        Dim review As DesktopReview = ReviewDesktopDocument(c, tx, request, body)
        Dim effectiveDate As Date? = Nothing
        ' The reviewed date is used only when present, not corrected and not in a locked period;
        ' otherwise Nothing is passed to SaveWebReceipt.
        If review IsNot Nothing AndAlso review.EffectiveDate.HasValue AndAlso Not review.DateCorrected AndAlso Not review.PeriodLocked Then
            effectiveDate = review.EffectiveDate
        End If
        ' This is decided after every reason is collected. Any reason means the receipt is saved
        ' but reported with Posted false.
        Dim waiting As Boolean = reasons.Count > 0
        Dim shiftId As Long = OpenShift(c, tx, user, Nothing)
        Dim saved As VelratoReceiptEntrySaveResult = SilaReceiptEntryService.SaveWebReceipt(c, tx, draft, CInt(user.UserNo), shiftId, effectiveDate, True, replay)
        TagReceipt(c, tx, saved.DocumentType, saved.EsalID, saved.QaidID, dims, False)
        Dim settlements As New List(Of SilaReceiptCurrencySettlement)()
        ApplyReceiptCurrency(c, tx, draft, saved, settlements)
        If waiting Then
            PreserveReceiptDraft(c, tx, saved.DocumentType, saved.EsalID, saved.QaidID, BaseCurrency(c, tx))
        End If
        Dim result As New Outcome() With {
            .SheetID = saved.DocumentType,
            .DocumentID = saved.EsalID,
            .DocumentNo = saved.DocumentNo,
            .QaidID = saved.QaidID,
            .Posted = Not waiting,
            .Family = LockFamilyReceipt}
        ' Records the outcome against the TblEsal row, together with the reasons and the currency
        ' settlements as JSON.
        CompleteOffline(c, tx, offline, "TblEsal", "EsalID", saved.EsalID, saved.DocumentType, reasons, result, DesktopSettlementJson(settlements))
        Return result
    End Function

    ''' <summary>
    ''' Renders a stored column value in the same text form that CardTokenText produces, so the two
    ''' can be compared as strings. Numbers get three decimals (12.5 becomes "12.500", null becomes
    ''' "0.000"). Flags become "1" when nonzero, integers turn null into "0", dates use yyyy-MM-dd
    ''' or empty text, and other text loses trailing spaces.
    ''' </summary>
    Private Shared Function CardStoredText(field As CardField, value As Object) As String
        Dim isEmpty As Boolean = value Is Nothing OrElse IsDBNull(value)
        Select Case field.Type
            Case "n"c
                Return Decimal.Round(If(isEmpty, 0D, Convert.ToDecimal(value, CultureInfo.InvariantCulture)), 3).ToString("0.000", CultureInfo.InvariantCulture)
            Case "f"c
                Return If(Not isEmpty AndAlso Convert.ToDecimal(value, CultureInfo.InvariantCulture) <> 0D, "1", "0")
            Case "i"c
                Return If(isEmpty, 0L, Convert.ToInt64(value, CultureInfo.InvariantCulture)).ToString(CultureInfo.InvariantCulture)
            Case "d"c
                Return If(isEmpty, "", Convert.ToDateTime(value, CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
            Case Else
                Return If(isEmpty, "", Convert.ToString(value, CultureInfo.InvariantCulture)).TrimEnd()
        End Select
    End Function

    ''' <summary>
    ''' Validates a client JSON token and normalizes it to the same canonical text as
    ''' CardStoredText, refusing anything that does not fit the field type.
    ''' </summary>
    Private Shared Function CardTokenText(field As CardField, token As JToken, path As String) As String
        Dim isEmpty As Boolean = token Is Nothing OrElse token.Type = JTokenType.Null
        Select Case field.Type
            Case "n"c
                If isEmpty Then
                    Return "0.000"
                End If
                Dim number As Decimal
                If token.Type = JTokenType.String Then
                    ' Numeric strings allow only a decimal point, with no sign or exponent;
                    ' together with the range check, 0 to 999999999999 is accepted, and "12.3456"
                    ' becomes "12.346".
                    If Not Decimal.TryParse(CStr(token), NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, number) Then
                        Throw New SilaWebRejection("WEB_AMOUNT_INVALID", path)
                    End If
                ElseIf token.Type = JTokenType.Integer OrElse token.Type = JTokenType.Float Then
                    number = token.Value(Of Decimal)()
                Else
                    Throw New SilaWebRejection("WEB_AMOUNT_INVALID", path)
                End If
                If number < 0D OrElse number > 999999999999D Then
                    Throw New SilaWebRejection("WEB_AMOUNT_INVALID", path)
                End If
                Return Decimal.Round(number, 3).ToString("0.000", CultureInfo.InvariantCulture)
            Case "f"c
                If isEmpty Then
                    Return "0"
                End If
                ' Flags accept only a boolean or the integers 0 and 1; a string such as "true" is
                ' refused.
                If token.Type = JTokenType.Boolean Then
                    Return If(CBool(token), "1", "0")
                End If
                If token.Type = JTokenType.Integer AndAlso (CLng(token) = 0L OrElse CLng(token) = 1L) Then
                    Return CLng(token).ToString(CultureInfo.InvariantCulture)
                End If
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", path)
            Case "i"c
                If isEmpty Then
                    Return "0"
                End If
                Dim whole As Long
                ' NumberStyles.None allows digits only, so "-5", "1.5" or a boolean token is
                ' refused.
                If Not Long.TryParse(CStr(token), NumberStyles.None, CultureInfo.InvariantCulture, whole) Then
                    Throw New SilaWebRejection("WEB_ID_INVALID", path)
                End If
                Return whole.ToString(CultureInfo.InvariantCulture)
            Case "d"c
                ' An empty string counts as no date; any other value must be a yyyy-MM-dd string.
                If isEmpty OrElse token.Type = JTokenType.String AndAlso CStr(token) = "" Then
                    Return ""
                End If
                Dim parsedDate As Date
                If token.Type <> JTokenType.String OrElse Not Date.TryParseExact(CStr(token), "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, parsedDate) Then
                    Throw New SilaWebRejection("WEB_DATE_INVALID", path)
                End If
                Return parsedDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            Case Else
                If isEmpty Then
                    Return ""
                End If
                ' Length is checked against MaxLength before trailing spaces are trimmed.
                If token.Type <> JTokenType.String OrElse CStr(token).Length > field.MaxLength Then
                    Throw New SilaWebRejection("WEB_TEXT_INVALID", path)
                End If
                Return CStr(token).TrimEnd()
        End Select
    End Function

    ''' <summary>
    ''' Expects text in the canonical form above, and parsing throws otherwise. An integer of "0"
    ''' and an empty date both become DBNull, so sending zero clears the column; flags become 1 or
    ''' 0.
    ''' </summary>
    Private Shared Function CardColumnValue(field As CardField, text As String) As Object
        Select Case field.Type
            Case "n"c
                Return Decimal.Parse(text, CultureInfo.InvariantCulture)
            Case "f"c
                Return If(text = "1", 1, 0)
            Case "i"c
                Return If(text = "0", DBNull.Value, CObj(Long.Parse(text, CultureInfo.InvariantCulture)))
            Case "d"c
                Return If(text = "", DBNull.Value, CObj(Date.ParseExact(text, "yyyy-MM-dd", CultureInfo.InvariantCulture)))
            Case Else
                Return text
        End Select
    End Function

    ''' <summary>
    ''' Returns 0 when the current value already equals the new one. It returns 1 to apply when
    ''' force is set or the current value still equals the client's old value, and 2 when the value
    ''' changed after the client read it. For example, with current "5.000", old "5.000" and new
    ''' "6.000" the result is 1, but a current "7.000" gives 2 unless force is set.
    ''' </summary>
    Private Shared Function CardDecide(current As String, oldText As String, newText As String, force As Boolean) As Integer
        If String.Equals(current, newText, StringComparison.Ordinal) Then
            Return 0
        ElseIf force OrElse String.Equals(current, oldText, StringComparison.Ordinal) Then
            Return 1
        Else
            Return 2
        End If
    End Function

    ''' <summary>
    ''' A missing or null entry gives an empty list. Otherwise it must be an array of at most
    ''' ImportMaxDocumentRows objects, each with only field, old and new keys, and new must be
    ''' present, even if null.
    ''' </summary>
    Private Shared Function CardChanges(holder As JObject, name As String, path As String, fields As IEnumerable(Of CardField), extraKeys As String()) As List(Of CardChange)
        Dim changes As New List(Of CardChange)()
        Dim token As JToken = holder(name)
        If token Is Nothing OrElse token.Type = JTokenType.Null Then
            Return changes
        End If
        Dim rows As JArray = TryCast(token, JArray)
        If rows Is Nothing OrElse rows.Count > ImportMaxDocumentRows Then
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", path & name)
        End If
        Dim seen As New HashSet(Of String)(StringComparer.Ordinal)
        For index As Integer = 0 To rows.Count - 1
            Dim fieldName As String
            Dim rowPath As String = path & name & "[" & index.ToString(CultureInfo.InvariantCulture) & "]."
            Dim row As JObject = TryCast(rows(index), JObject)
            If row Is Nothing Then
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", path & name)
            End If
            Allow(row, rowPath, New String() {"field", "old", "new"})
            ' A non-string field becomes empty text, which the next check refuses.
            fieldName = If(row("field") IsNot Nothing AndAlso row("field").Type = JTokenType.String, CStr(row("field")), "")
            ' seen.Add returns False for a repeated field name, so each field may appear only
            ' once.
            If fieldName = "" OrElse Not seen.Add(fieldName) OrElse row("new") Is Nothing Then
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", rowPath & "field")
            End If
            Dim field As CardField = fields.FirstOrDefault(Function(f) f.Key = fieldName)
            If field Is Nothing Then
                ' An unknown field is accepted only when listed in extraKeys. It gets a
                ' placeholder field of type "x" and its raw text is kept without CardTokenText
                ' validation.
                If extraKeys Is Nothing OrElse Not extraKeys.Contains(fieldName) Then
                    Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", rowPath & "field")
                End If
                changes.Add(New CardChange() With {
                    .Field = New CardField(fieldName, "", "", "x"c, 0),
                    .OldText = If(row("old") Is Nothing OrElse row("old").Type = JTokenType.Null, "", CStr(row("old"))),
                    .NewText = If(row("new").Type = JTokenType.Null, "", CStr(row("new"))),
                    .NewToken = row("new")})
            Else
                changes.Add(New CardChange() With {
                    .Field = field,
                    .OldText = CardTokenText(field, row("old"), rowPath & "old"),
                    .NewText = CardTokenText(field, row("new"), rowPath & "new"),
                    .NewToken = row("new")})
            End If
        Next
        Return changes
    End Function

    ''' <summary>
    ''' Administrators always pass; other users need a group with a nonzero ChEditHaraka, matched by
    ''' exactly one row.
    ''' </summary>
    Private Shared Function CardEditRight(c As SqlConnection, tx As SqlTransaction, user As WebUser) As Boolean
        If SilaOfflineActor.IsSilaAdministrator(user.UserNo) Then
            Return True
        End If
        Return CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblUser u JOIN dbo.TblSecurity g ON g.GroupNo=u.GroupNo WHERE u.UserNo=@u AND ISNULL(g.ChEditHaraka,0)<>0", New Object() {"@u", user.UserNo}) = 1
    End Function

    ''' <summary>
    ''' The item kind needs only the inventory permission; every other kind gets the chart
    ''' permission plus each card kind's permission.
    ''' </summary>
    Friend Shared Function CardFamilyKeys(kind As String) As String()
        If kind = CardItemKind Then
            Return New String() {"inventory.item.access"}
        End If
        Return (New String() {ChartPermission}).Concat(CardKinds.Select(Function(k) k.Permission)).ToArray()
    End Function

    ''' <summary>
    ''' Whether TblUserHitory exists is checked once per run and cached on run. If the table is
    ''' absent, history is skipped without error; otherwise date and time are stored separately and
    ''' the time is also appended to the text.
    ''' </summary>
    Private Shared Sub CardHistory(c As SqlConnection, tx As SqlTransaction, run As CardRun, userNo As Long, action As String, text As String)
        If Not run.HistoryChecked Then
            run.HistoryThere = Not IsDBNull(VelratoStoreRepository.Scalar(c, tx, "SELECT OBJECT_ID('dbo.TblUserHitory')", New Object() {}))
            run.HistoryChecked = True
        End If
        If run.HistoryThere Then
            Dim moment As Date = Date.Now
            VelratoStoreRepository.Exec(c, tx, "INSERT dbo.TblUserHitory(DocumentType,DocumentID,HarakaType,EventDate,EventTime,HarakaWasf,UserNo,ComputerName) VALUES(0,0,@h,@date,@time,@w,@u,N'SilaWeb')", New Object() {"@h", action, "@date", moment.Date, "@time", moment.TimeOfDay, "@w", text & "  عند الساعة: " & moment.ToString(CultureInfo.CurrentCulture) & " ", "@u", userNo})
        End If
    End Sub

    ''' <summary>
    ''' An absent or null value means False; any non-boolean token, including the string "true", is
    ''' refused.
    ''' </summary>
    Private Shared Function CardStoppedBefore(body As JObject) As Boolean
        Dim token As JToken = body("stopped_before")
        If token Is Nothing OrElse token.Type = JTokenType.Null Then
            Return False
        End If
        If token.Type <> JTokenType.Boolean Then
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "stopped_before")
        End If
        Return CBool(token)
    End Function

    ''' <summary>
    ''' Adds at most one reason for changed rows and one for refused rows, each with duplicate names
    ''' removed and joined by an Arabic comma.
    ''' </summary>
    Private Shared Sub CardCloseReasons(run As CardRun)
        If run.Changed.Count > 0 Then
            run.Reasons.Add(New SilaWebRejection(DesktopCardChangedCode, String.Join("، ", run.Changed.Distinct())))
        End If
        If run.Refused.Count > 0 Then
            run.Reasons.Add(New SilaWebRejection(DesktopCardRowRefusedCode, String.Join("، ", run.Refused.Distinct())))
        End If
    End Sub

End Class
