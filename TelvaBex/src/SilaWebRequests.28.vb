' Handles web requests that create and edit currency documents of kinds 19 and 20, and that open
' phone-upload sessions for attachments. SaveCurrencyDocumentV2 and UpdateCurrencyDocument check
' allowed fields and permissions, then call PrepareCurrencyV2, which turns the debit and credit
' objects into a draft through the side helpers for account, currency, rate, cost and cost center.
' The draft then passes dimension resolution, the required-project check and budget alert marking
' before the receipt entry service saves or replaces it. Every query runs on the caller's
' connection and transaction, c and tx.
Imports System.Data.SqlClient
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    Private Shared Function SaveCurrencyDocumentV2(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject, kind As Integer, Optional request As DataRow = Nothing) As Outcome
        ' With a request row the body may also carry "offline", and desktop rows may add "approve"
        ' and "charges"; without a request only CurrencyV2Fields are accepted.
        Allow(body, "", If(request IsNot Nothing, CurrencyV2Fields.Concat(If(IsDesktopRow(request), {"offline", "approve", "charges"}, {"offline"})).ToArray(), CurrencyV2Fields))
        Dim permission = SilaPermissionCatalog.ReceiptPermissionKey(kind, "create")
        ' An empty key means the kind has no create permission mapped, so it is rejected before
        ' Demand runs.
        If permission = "" Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "kind")
        Demand(user, permission, "kind")
        ' Offline handling only applies when a request row exists.
        Dim offline = If(request Is Nothing, Nothing, OfflineOf(body))
        If offline IsNot Nothing Then
            ' The offline stamp is recorded before the duplicate lookup; a non-Nothing duplicate
            ' outcome is returned before any draft is prepared or saved.
            StampOffline(c, tx, request, offline)
            Dim duplicate = OfflineDuplicate(c, tx, request, offline, LockFamilyReceipt, kind)
            If duplicate IsNot Nothing Then Return duplicate
        End If
        ' The desktop review goes into PrepareCurrencyV2 so that rate mismatches are added to its
        ' Reasons list instead of being thrown (see CurrencySideRate).
        Dim desktop As DesktopReview = ReviewDesktopDocument(c, tx, request, body)
        Dim draft = PrepareCurrencyV2(c, tx, user, body, kind, Nothing, desktop)
        ' Charges are computed only for desktop rows, and only after the draft exists because they
        ' take it as input.
        Dim desktopCharges As SilaCurrencyEsalCharges = If(IsDesktopRow(request), DesktopCurrencyCharges(c, tx, body, kind, user, draft), Nothing)
        Dim dims = ResolveDimensions(c, tx, user, body, "", Nothing)
        DemandRequiredProject(user, dims, "project_id", {draft.DebitAccountId, draft.CreditAccountId})
        ' For a new document the existing project-item amount passed to BudgetAlert is 0.
        MarkBudgetAlerts(c, tx, {BudgetAlert(user, dims, "project_item_id", draft.DebitAccountId, draft.CreditAccountId, draft.DebitLocal, 0D)})
        ' Desktop documents leave here through SaveCurrencyDesktop, so they skip the shift, the
        ' direct save and offline completion below.
        If desktop IsNot Nothing Then Return SaveCurrencyDesktop(c, tx, user, draft, dims, kind, offline, desktop, desktopCharges)
        Dim shiftId = OpenShift(c, tx, user, Nothing)
        Dim r = SilaReceiptEntryService.SaveWebCurrencyEsal(c, tx, draft, CInt(user.UserNo), shiftId, Nothing, False, Nothing)
        TagReceipt(c, tx, r.DocumentType, r.EsalID, r.QaidID, dims, False)
        Dim o = New Outcome With {.SheetID = r.DocumentType, .DocumentID = r.EsalID, .DocumentNo = r.DocumentNo, .QaidID = r.QaidID, .Posted = True}
        ' Offline completion gets an empty rejection list because the document was saved and
        ' posted directly.
        If offline IsNot Nothing Then CompleteOffline(c, tx, offline, "TblEsal", "EsalID", r.EsalID, r.DocumentType, New List(Of SilaWebRejection), o, Nothing)
        Return o
    End Function

    ''' <summary>
    ''' Returns True only when sheet_id holds plain digits (NumberStyles.None rejects signs, spaces
    ''' and separators, so "12" passes but "+12" and " 12" fail), is positive, and names a sheet
    ''' whose DocumentType is 19 or 20.
    ''' </summary>
    Private Shared Function IsCurrencyTarget(c As SqlConnection, tx As SqlTransaction, body As JObject) As Boolean
        Dim token = body("sheet_id")
        Dim sheetId As Integer
        If token Is Nothing OrElse token.Type = JTokenType.Null OrElse Not Integer.TryParse(CStr(token), Globalization.NumberStyles.None, Globalization.CultureInfo.InvariantCulture, sheetId) OrElse sheetId <= 0 Then Return False
        Return CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblSheet WHERE SheetID=@s AND DocumentType IN(19,20)", "@s", sheetId) > 0
    End Function

    Private Shared Function UpdateCurrencyDocument(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject) As Outcome
        ' An empty extra list means only the currency fields plus the target fields are accepted.
        Allow(body, "", WithTarget(CurrencyV2Fields, New String() {}))
        Dim t = LoadReceiptTarget(c, tx, user, body, "edit")
        DemandClassifiedEditTarget(user, t)
        ' Only kinds 19 and 20 may be edited through this path, whatever the target loader
        ' accepts.
        If t.Kind <> 19 AndAlso t.Kind <> 20 Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "document_id")
        DemandReceiptMutable(c, tx, t, True)
        ' The stamp check runs before any draft work, so a stale body is rejected before the
        ' document is changed.
        DemandStamp(c, tx, "v1_core_receipt_stamp", t.SheetID, t.DocumentID, body)
        ' Passing the target makes PrepareCurrencyV2 reuse header values (accounts, currencies,
        ' saved rates, costs, cost centers) wherever the body omits them.
        Dim draft = PrepareCurrencyV2(c, tx, user, body, t.Kind, t, Nothing)
        Dim current = DocDimsOf(t.Header)
        Dim dims = ResolveDimensions(c, tx, user, body, "", current)
        DemandRequiredProject(user, dims, "project_id", {draft.DebitAccountId, draft.CreditAccountId})
        ' The amount already booked on the project item for this document is passed to BudgetAlert
        ' next to the new debit local amount; with no project item it is 0.
        Dim currentAmount = If(dims.ProjectItemID > 0, SilaProjectItemService.DocumentItemAmount(user.ConnectionString, t.SheetID, t.DocumentID, dims.ProjectItemID), 0D)
        MarkBudgetAlerts(c, tx, {BudgetAlert(user, dims, "project_item_id", draft.DebitAccountId, draft.CreditAccountId, draft.DebitLocal, currentAmount)})
        Dim r = SilaReceiptEntryService.ReplaceWebCurrencyEsal(c, tx, t.DocumentID, draft, CInt(user.UserNo))
        ' The last argument tells TagReceipt whether the document already had dimensions before
        ' this edit.
        TagReceipt(c, tx, t.SheetID, t.DocumentID, r.QaidID, dims, Not current.IsEmpty)
        PreserveReceiptDraft(c, tx, t.SheetID, t.DocumentID, r.QaidID, BaseCurrency(c, tx))
        ' Edits report Posted = False, unlike the direct save path.
        Return New Outcome With {.SheetID = t.SheetID, .DocumentID = t.DocumentID, .DocumentNo = r.DocumentNo, .QaidID = r.QaidID, .Posted = False}
    End Function

    Private Shared Function PrepareCurrencyV2(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject, kind As Integer, t As DocTarget, Optional desktop As DesktopReview = Nothing) As SilaCurrencyEsalDraft
        ' Kind 19 is the buy case; any other kind follows the sale rules below.
        Dim buy = kind = 19
        Dim h = If(t Is Nothing, Nothing, t.Header)
        ' The last argument is True only when editing, and an edited document must stay on its own
        ' sheet.
        Dim s = Id(body, "sheet_id", "sheet_id", t IsNot Nothing)
        If t IsNot Nothing AndAlso s <> t.SheetID Then Throw New SilaWebRejection("WEB_SHEET_NOT_ALLOWED", "sheet_id")
        Dim sh = If(t Is Nothing, Sheet(c, tx, user, s, kind), t.SheetRow)
        Dim base = BaseCurrency(c, tx)
        Dim canRate = user.Can("receipts.currency.rates.access")
        ' These fields are only read for sales, so a buy body that carries any of them is
        ' rejected.
        If buy Then
            For Each field In {"cost", "direct", "customer_id"}
                If Present(body, field) Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", field)
            Next
        End If
        Dim debit = CurrencySideOf(body, "debit", "ma")
        Dim credit = CurrencySideOf(body, "credit", "da")
        ' For a buy the debit side is the cash side and the credit side is the counter account;
        ' for a sale they swap.
        Dim cash = If(buy, debit, credit)
        Dim account = If(buy, credit, debit)
        ' The counter account's local amount is always copied from the cash side, so the client
        ' may not send it.
        If Present(account.Body, "local") Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", account.Name & ".local")
        cash.Account = Id(cash.Body, "account_id", cash.Name & ".account_id", True)
        account.Account = Id(account.Body, "account_id", account.Name & ".account_id", False)
        ' A missing counter account falls back to the user's KhazenaID on create, or to the
        ' header's TreeID_<code> column on edit.
        If account.Account <= 0 Then account.Account = If(h Is Nothing, user.KhazenaID, Convert.ToInt32(NumberOf(h, "TreeID_" & account.Code)))
        If account.Account <= 0 Then Throw New SilaWebRejection("WEB_ACCOUNT_REQUIRED", account.Name & ".account_id")
        ' Accounts must be checked first because RequireCurrencySideAccount sets TreeCurrID, which
        ' LoadSideCurrency uses to choose the fallback currency.
        RequireCurrencySideAccount(c, tx, user, sh, cash, False, h)
        RequireCurrencySideAccount(c, tx, user, sh, account, True, h)
        LoadSideCurrency(c, tx, sh, cash, base, h)
        LoadSideCurrency(c, tx, sh, account, base, h)
        cash.Amount = Amount(cash.Body, "amount", cash.Name & ".amount", True)
        If cash.Amount <= 0 Then Throw New SilaWebRejection("WEB_AMOUNT_REQUIRED", cash.Name & ".amount")
        Dim hasCashLocal = Present(cash.Body, "local")
        ' When the client sends a local amount the rate is derived from it; for example amount 3
        ' and local 10 give rate 3.333. A base-currency side must have local equal to amount.
        If hasCashLocal Then
            cash.Local = Amount(cash.Body, "local", cash.Name & ".local", True)
            If cash.Local <= 0 Then Throw New SilaWebRejection("WEB_AMOUNT_REQUIRED", cash.Name & ".local")
            If cash.IsBase Then
                If cash.Local <> cash.Amount Then Throw New SilaWebRejection("WEB_RATE_CHANGED", cash.Name & ".local")
                cash.Rate = 1
            Else
                ' Setting a non-base local amount sets the rate indirectly, so it needs the rate
                ' permission.
                If Not canRate Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", cash.Name & ".local")
                cash.Rate = ScreenRound(cash.Local / cash.Amount, 3)
                If cash.Rate <= 0 Then Throw New SilaWebRejection("WEB_AMOUNT_INVALID", cash.Name & ".local")
            End If
        Else
            ' Without a local amount the rate is resolved and local = amount × rate at 3 decimals;
            ' for example 100 × 3.6512 = 365.120.
            cash.Rate = CurrencySideRate(user, cash, canRate, h, desktop)
            cash.Local = ScreenRound(cash.Amount * cash.Rate, 3)
        End If
        If cash.Local <= 0 Then Throw New SilaWebRejection("WEB_AMOUNT_REQUIRED", cash.Name & ".amount")
        ' Both sides carry the same local value, which keeps the entry balanced in base currency.
        account.Local = cash.Local
        If Present(account.Body, "amount") Then
            account.Amount = Amount(account.Body, "amount", account.Name & ".amount", True)
            If account.Amount <= 0 Then Throw New SilaWebRejection("WEB_AMOUNT_REQUIRED", account.Name & ".amount")
            If account.IsBase Then
                If account.Amount <> account.Local Then Throw New SilaWebRejection("WEB_RATE_CHANGED", account.Name & ".amount")
                account.Rate = 1
            Else
                If Not canRate Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", account.Name & ".amount")
                ' A sent counter amount fixes the counter rate as local / amount at 3 decimals.
                account.Rate = ScreenRound(account.Local / account.Amount, 3)
                If account.Rate <= 0 Then Throw New SilaWebRejection("WEB_AMOUNT_INVALID", account.Name & ".amount")
            End If
        Else
            account.Rate = CurrencySideRate(user, account, canRate, h, desktop)
            ' Otherwise the counter amount is local / rate; for example 365.12 / 3.65 = 100.0329,
            ' rounded to 100.033. A result that rounds to zero is rejected.
            account.Amount = ScreenRound(account.Local / account.Rate, 3)
            If account.Amount <= 0 Then Throw New SilaWebRejection("WEB_AMOUNT_INVALID", account.Name & ".rate")
        End If
        ' Buy costs: the cash cost is 1 for base, local/amount at 4 decimals when local was sent
        ' (3 and 10 give 3.3333 while the rate is 3.333), otherwise the rate. The counter cost is
        ' 1 or its rate.
        If buy Then
            cash.Cost = If(cash.IsBase, 1D, If(hasCashLocal, ScreenRound(cash.Local / cash.Amount, 4), cash.Rate))
            account.Cost = If(account.IsBase, 1D, account.Rate)
        Else
            ' Sale costs: the cash cost comes from CurrencySaleCost; the counter cost prefers the
            ' header's saved cost for the same currency, then the stored currency cost at 4
            ' decimals, and finally the rate when those are not positive.
            cash.Cost = CurrencySaleCost(body, cash, h)
            account.Cost = If(account.IsBase, 1D, OriginalCost(h, account, ScreenRound(account.StoredCost, 4)))
            If account.Cost <= 0 Then account.Cost = account.Rate
        End If
        Dim debitCC = CurrencySideCostCenter(c, tx, user, sh, debit, h)
        Dim creditCC = CurrencySideCostCenter(c, tx, user, sh, credit, h)
        ' When one side explicitly picked a positive cost center and the other has none, the other
        ' side takes it too.
        If debitCC AndAlso credit.CostCenter <= 0 Then credit.CostCenter = debit.CostCenter
        If creditCC AndAlso debit.CostCenter <= 0 Then debit.CostCenter = credit.CostCenter
        ' The first argument says whether any side still lacks a cost center; the field reported
        ' is the debit side's if it is missing, otherwise the credit side's.
        RequireCostCenter(c, tx, user, debit.CostCenter <= 0 OrElse credit.CostCenter <= 0, If(debit.CostCenter <= 0, "debit.cost_center_id", "credit.cost_center_id"))
        ' These defaults are what a buy sends: no customer, direct True, no profit or loss
        ' accounts.
        Dim customer As Integer = 0, direct As Boolean = True, profit As Integer = 0, loss As Integer = 0
        If Not buy Then
            customer = Id(body, "customer_id", "customer_id", False)
            If customer > 0 Then RequireCurrencyCustomer(c, tx, user, customer, h)
            ' Direct comes from the body first, then from the header's IsReEnterQema_ma column
            ' when it exists and is not null, otherwise it stays True.
            If Present(body, "direct") Then
                direct = OptionalBool(body, "direct", "direct")
            ElseIf h IsNot Nothing AndAlso h.Table.Columns.Contains("IsReEnterQema_ma") AndAlso Not IsDBNull(h("IsReEnterQema_ma")) Then
                direct = NumberOf(h, "IsReEnterQema_ma") <> 0
            End If
            ' Profit and loss accounts come from the first TblTreeStatic row by IDNumber; both
            ' must be nonzero or the sale is refused with WEB_CURRENCY_SETUP.
            Dim accounts = VelratoStoreRepository.Table(c, tx, "SELECT TOP(1) ISNULL(TreeID_CurrencyRebah,0) Rebah,ISNULL(TreeID_CurrencyKhasara,0) Khasara FROM dbo.TblTreeStatic ORDER BY IDNumber")
            If accounts.Rows.Count = 0 OrElse NumberOf(accounts.Rows(0), "Rebah") = 0 OrElse NumberOf(accounts.Rows(0), "Khasara") = 0 Then Throw New SilaWebRejection("WEB_CURRENCY_SETUP", "kind")
            profit = Convert.ToInt32(NumberOf(accounts.Rows(0), "Rebah"))
            loss = Convert.ToInt32(NumberOf(accounts.Rows(0), "Khasara"))
        End If
        Dim note = Text(body, "note", 500, "note")
        ' An empty note is replaced by a generated one: a prefix chosen by buy or sale, the cash
        ' amount at 3 decimals, the currency name with the rate at 4 decimals, and the counter
        ' account's display text; for example amount 100 and rate 3.65 show "100.000" and
        ' "3.6500".
        If note = "" Then
            Dim currency = (cash.CurrName & " - " & cash.Rate.ToString("#,##0.0000", Globalization.CultureInfo.InvariantCulture)).Trim()
            note = If(buy, "شراء: ", "بيع: ") & cash.Amount.ToString("0.000", Globalization.CultureInfo.InvariantCulture) & " | " & currency & "  لصالح: " & account.Display
        End If
        ' Commas and apostrophes in the note are replaced with spaces and the note is trimmed
        ' before it goes into the draft.
        Return New SilaCurrencyEsalDraft With {.Kind = kind, .SheetId = CInt(sh("SheetID")), .SheetName = CStr(sh("SheetName")), .NumberTable = Convert.ToString(sh("TblNoName"), Globalization.CultureInfo.InvariantCulture), .BaseCurrencyId = base, .DebitAccountId = debit.Account, .DebitCostCenterId = debit.CostCenter, .DebitCurrID = debit.CurrID, .DebitRate = debit.Rate, .DebitCost = debit.Cost, .DebitCurrAmount = debit.Amount, .DebitLocal = debit.Local, .CreditAccountId = credit.Account, .CreditCostCenterId = credit.CostCenter, .CreditCurrID = credit.CurrID, .CreditRate = credit.Rate, .CreditCost = credit.Cost, .CreditCurrAmount = credit.Amount, .CreditLocal = credit.Local, .CreditAccountName = credit.Display, .ProfitAccountId = profit, .LossAccountId = loss, .CustomerAccountId = customer, .DirectValue = direct, .Note = note.Trim().Replace(",", " ").Replace("'", " ")}
    End Function

    ''' <summary>
    ''' Each side must be a JSON object; its keys are checked against CurrencySideFields, and the
    ''' side name is used as the prefix in error field paths.
    ''' </summary>
    Private Shared Function CurrencySideOf(body As JObject, name As String, code As String) As CurrencySide
        Dim node = TryCast(body(name), JObject)
        If node Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", name)
        Allow(node, name & ".", CurrencySideFields)
        Return New CurrencySide With {.Name = name, .Code = code, .Body = node}
    End Function

    Private Shared Sub RequireCurrencySideAccount(c As SqlConnection, tx As SqlTransaction, user As WebUser, sh As DataRow, side As CurrencySide, isCash As Boolean, h As DataRow)
        Dim field = side.Name & ".account_id"
        ' The query only finds an account that is not deleted and has no live child accounts, so
        ' only leaf accounts pass.
        Dim r = VelratoStoreRepository.Table(c, tx, "SELECT ISNULL(t.TreeParentID,0) ParentID,ISNULL(t.HideTree,0) HideTree,ISNULL(t.TreeCurrID,0) TreeCurrID,ISNULL(t.TreeNum,N'')+N'-'+ISNULL(t.TreeName,N'') DisplayName FROM dbo.TblTree t WHERE t.TreeID=@a AND ISNULL(t.Del,0)=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblTree k WHERE k.TreeParentID=t.TreeID AND ISNULL(k.Del,0)=0)", "@a", side.Account)
        If r.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_ACCOUNT_UNAVAILABLE", field)
        Dim a = r.Rows(0)
        If NumberOf(a, "HideTree") = 1 AndAlso Not SeesHiddenAccounts(user) Then
            Throw New SilaWebRejection("WEB_ACCOUNT_UNAVAILABLE", field)
        End If
        ' Display and TreeCurrID are set before the early returns below, so later steps always
        ' have them.
        side.Display = CStr(a("DisplayName"))
        side.TreeCurrID = Convert.ToInt32(NumberOf(a, "TreeCurrID"))
        ' On edit, keeping the header's account skips the cash-box and book-parent checks.
        If h IsNot Nothing AndAlso side.Account = Convert.ToInt32(NumberOf(h, "TreeID_" & side.Code)) Then Return
        ' Without the change-cash-box permission the cash side may only be the user's KhazenaID or
        ' card box, and the parent check is skipped.
        If isCash AndAlso Not user.Can("receipts.changecashbox.access") Then
            If side.Account <> user.KhazenaID AndAlso side.Account <> UserCardBox(c, tx, user) Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", field)
            Return
        End If
        ' A positive EsalTreeID_<code> on the sheet requires the account's direct parent to equal
        ' it.
        Dim allowedParent = NumberOf(sh, "EsalTreeID_" & side.Code)
        If allowedParent > 0 AndAlso NumberOf(a, "ParentID") <> allowedParent Then Throw New SilaWebRejection("WEB_ACCOUNT_OUTSIDE_BOOK", field)
    End Sub

    Private Shared Sub LoadSideCurrency(c As SqlConnection, tx As SqlTransaction, sh As DataRow, side As CurrencySide, baseCurr As Integer, h As DataRow)
        Dim field = side.Name & ".currency_id"
        Dim sheetCurr = Convert.ToInt32(NumberOf(sh, "EsalCurrID"))
        Dim saved = If(h Is Nothing, 0, Convert.ToInt32(NumberOf(h, "CurrID_" & side.Code)))
        ' The fallback currency is the account's currency, then the sheet's, then the base
        ' currency.
        Dim fallback = If(side.TreeCurrID > 0, side.TreeCurrID, If(sheetCurr > 0, sheetCurr, baseCurr))
        Dim hasBody = Present(side.Body, "currency_id")
        If hasBody Then
            side.CurrID = Id(side.Body, "currency_id", field, True)
            ' When the sheet has a currency, a currency sent in the body must equal the saved one
            ' or the fallback; for example with sheet currency 2, account currency 5 and nothing
            ' saved, only 5 is accepted.
            If sheetCurr <> 0 AndAlso side.CurrID <> saved AndAlso side.CurrID <> fallback Then
                Throw New SilaWebRejection("WEB_BOOK_CURRENCY_LOCKED", field)
            End If
        ElseIf h IsNot Nothing AndAlso saved > 0 Then
            side.CurrID = saved
        Else
            side.CurrID = fallback
        End If
        ' IsBase decides later whether a rate is forced to 1.
        side.IsBase = side.CurrID = baseCurr
        Dim c2 = VelratoStoreRepository.Table(c, tx, "SELECT ISNULL(CurrName,N'') CurrName,ISNULL(CurrSarf,0) CurrSarf,ISNULL(CurrCost,0) CurrCost FROM dbo.TblCurrency WHERE CurrID=@c AND ISNULL(Del,0)=0", "@c", side.CurrID)
        ' A deleted currency is read again without the Del filter only when it is the one saved on
        ' the header, so existing documents keep their currency.
        If c2.Rows.Count <> 1 AndAlso h IsNot Nothing AndAlso saved > 0 AndAlso side.CurrID = saved Then
            c2 = VelratoStoreRepository.Table(c, tx, "SELECT ISNULL(CurrName,N'') CurrName,ISNULL(CurrSarf,0) CurrSarf,ISNULL(CurrCost,0) CurrCost FROM dbo.TblCurrency WHERE CurrID=@c", "@c", side.CurrID)
        End If
        If c2.Rows.Count <> 1 Then
            ' The error depends on whether the client chose the currency or it was derived.
            If hasBody Then Throw New SilaWebRejection("WEB_CURRENCY_MISMATCH", field)
            Throw New SilaWebRejection("WEB_CURRENCY_RATE_MISSING", side.Name & ".rate")
        End If
        side.CurrName = CStr(c2.Rows(0)("CurrName")).Trim()
        side.StoredRate = NumberOf(c2.Rows(0), "CurrSarf")
        side.StoredCost = NumberOf(c2.Rows(0), "CurrCost")
    End Sub

    ''' <summary>
    ''' Returns the rate for one side. Base currency always gives 1, and any sent rate must be
    ''' exactly 1. Users with the rate permission get the requested rate unchanged.
    ''' </summary>
    Private Shared Function CurrencySideRate(user As WebUser, side As CurrencySide, canRate As Boolean, h As DataRow, Optional desktop As DesktopReview = Nothing) As Decimal
        Dim field = side.Name & ".rate"
        If side.IsBase Then
            If Present(side.Body, "rate") AndAlso RateValue(side.Body, "rate", field) <> 1D Then Throw New SilaWebRejection("WEB_RATE_CHANGED", field)
            Return 1D
        End If
        Dim requested = RateValue(side.Body, "rate", field)
        If canRate Then Return requested
        ' On edit, a rate equal to the header's saved rate (4 decimals) for the same currency is
        ' still accepted after the stored rate has moved.
        If h IsNot Nothing AndAlso Convert.ToInt32(NumberOf(h, "CurrID_" & side.Code)) = side.CurrID AndAlso requested = ScreenRound(NumberOf(h, "CurrSarf_" & side.Code), 4) Then
            Return requested
        End If
        ' Otherwise the request must match the stored rate at 4 decimals; for example stored
        ' 3.65123 becomes 3.6512, so 3.6512 passes and 3.65 is refused.
        Dim stored = ScreenRound(side.StoredRate, 4)
        If desktop IsNot Nothing Then
            ' During a desktop review a missing or mismatched rate is recorded as a reason and the
            ' requested rate is kept instead of throwing.
            If stored <= 0 OrElse requested <> stored Then desktop.Reasons.Add(New SilaWebRejection("WEB_RATE_CHANGED", field)) : Return requested
        End If
        If stored <= 0 Then Throw New SilaWebRejection("WEB_CURRENCY_RATE_MISSING", field)
        If requested <> stored Then Throw New SilaWebRejection("WEB_RATE_CHANGED", field)
        Return stored
    End Function

    ''' <summary>
    ''' Sale cash cost: 1 for base, with any sent cost required to be 1; otherwise the body's cost,
    ''' then the header's saved cost, then the stored cost at 3 decimals, and the rate when none of
    ''' these is positive.
    ''' </summary>
    Private Shared Function CurrencySaleCost(body As JObject, side As CurrencySide, h As DataRow) As Decimal
        If side.IsBase Then
            If Present(body, "cost") AndAlso RateValue(body, "cost", "cost") <> 1D Then Throw New SilaWebRejection("WEB_RATE_CHANGED", "cost")
            Return 1D
        End If
        If Present(body, "cost") Then Return RateValue(body, "cost", "cost")
        Dim original = OriginalCost(h, side, ScreenRound(side.StoredCost, 3))
        Return If(original > 0, original, side.Rate)
    End Function

    Private Shared Function OriginalCost(h As DataRow, side As CurrencySide, fallback As Decimal) As Decimal
        ' The header's saved cost is used only on edit, for the same currency, and when it is
        ' positive; in every other case the caller's fallback is returned.
        Return If(h IsNot Nothing AndAlso Convert.ToInt32(NumberOf(h, "CurrID_" & side.Code)) = side.CurrID AndAlso NumberOf(h, "CurrCost_" & side.Code) > 0, NumberOf(h, "CurrCost_" & side.Code), fallback)
    End Function

    ''' <summary>
    ''' The default cost center comes from the header on edit, otherwise from the sheet's
    ''' EsalTreeCostID_&lt;code&gt;, then the user's TreeCostID. Returns True only when the body
    ''' picks a different positive center.
    ''' </summary>
    Private Shared Function CurrencySideCostCenter(c As SqlConnection, tx As SqlTransaction, user As WebUser, sh As DataRow, side As CurrencySide, h As DataRow) As Boolean
        Dim field = side.Name & ".cost_center_id"
        If h IsNot Nothing Then
            side.CostCenter = Convert.ToInt32(NumberOf(h, "TreeCostID_" & side.Code))
        Else
            side.CostCenter = Convert.ToInt32(NumberOf(sh, "EsalTreeCostID_" & side.Code))
            If side.CostCenter <= 0 Then side.CostCenter = user.TreeCostID
        End If
        If Not Present(side.Body, "cost_center_id") Then Return False
        Dim selected = Id(side.Body, "cost_center_id", field, False)
        ' Sending the current value needs no permission and is treated as not chosen.
        If selected = side.CostCenter Then Return False
        Demand(user, "accounting.changecostcenter.access", field)
        If selected > 0 Then
            ' A cost center must be not deleted, and hidden ones are allowed only with the
            ' show-cost-centers permission.
            Dim ok = CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblTreeCost WHERE TreeCostID=@t AND ISNULL(Del,0)<>1 AND (ISNULL(HideTreeCost,0)=0 OR @h=1)", "@t", selected, "@h", If(user.Can("accounting.showcostcenters.access"), 1, 0))
            If ok <> 1 Then Throw New SilaWebRejection("WEB_COST_CENTER_UNAVAILABLE", field)
        End If
        ' Selecting 0 clears the side's cost center and returns False, so it is not copied to the
        ' other side.
        side.CostCenter = selected
        Return selected > 0
    End Function

    Private Shared Sub RequireCurrencyCustomer(c As SqlConnection, tx As SqlTransaction, user As WebUser, customer As Integer, h As DataRow)
        ' Fetches the customer's parent from the CardParentRows edges, the customer root from the
        ' first TblTreeStatic row, and whether the account has no live children in those edges;
        ' the account must also be a live leaf in TblTree.
        Dim r = VelratoStoreRepository.Table(c, tx, "WITH edges AS (" & CardParentRows(c, tx, False) & ") SELECT ISNULL(e.ParentID,0) ParentID,ISNULL(t.HideTree,0) HideTree,ISNULL((SELECT TOP(1) ISNULL(s.TreeID_Customer,0) FROM dbo.TblTreeStatic s ORDER BY s.IDNumber),0) Root, CASE WHEN EXISTS(SELECT 1 FROM edges k WHERE k.ParentID=t.TreeID AND ISNULL(k.Del,0)=0) THEN 0 ELSE 1 END CardLeaf FROM dbo.TblTree t JOIN edges e ON e.TreeID=t.TreeID WHERE t.TreeID=@a AND ISNULL(t.Del,0)=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblTree k WHERE k.TreeParentID=t.TreeID AND ISNULL(k.Del,0)=0)", "@a", customer)
        If r.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_ACCOUNT_UNAVAILABLE", "customer_id")
        Dim a = r.Rows(0)
        If NumberOf(a, "HideTree") = 1 AndAlso Not SeesHiddenAccounts(user) Then Throw New SilaWebRejection("WEB_ACCOUNT_UNAVAILABLE", "customer_id")
        ' An edit that keeps the header's customer skips the card-root checks.
        If h IsNot Nothing AndAlso customer = Convert.ToInt32(NumberOf(h, "TreeID_Customer")) Then Return
        ' A new customer must be a card leaf whose parent in the edges is the configured positive
        ' root.
        If NumberOf(a, "CardLeaf") = 0 OrElse NumberOf(a, "Root") <= 0 OrElse NumberOf(a, "ParentID") <> NumberOf(a, "Root") Then
            Throw New SilaWebRejection("WEB_ACCOUNT_UNAVAILABLE", "customer_id")
        End If
    End Sub

    Private Shared Function AttachmentBegin(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject) As Outcome
        Allow(body, "", {"version", "client_time", "family", "sheet_id", "document_id"})
        Dim target = AttachmentRecordOf(c, tx, user, body)
        DemandAttachmentWrite(user, target, "archive.file.create")
        ' Uploads are refused when the token table does not exist in the database.
        If Not ObjectExists(c, tx, "sila_web.ArchiveUploadToken") Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "kind")
        ' Item1 is returned to the client while Item2 is stored in TokenHash as 32 bytes.
        Dim token = SilaArchivePhoneUpload.NewToken()
        Dim expires = DateTime.UtcNow.AddMinutes(15)
        ' The title is cut to ImportMaxDocumentRows characters before it is stored.
        Dim label = If(target.Title.Length > ImportMaxDocumentRows, target.Title.Substring(0, ImportMaxDocumentRows), target.Title)
        Using command = VelratoStoreRepository.Cmd(c, tx, "INSERT sila_web.ArchiveUploadToken(TokenHash,UserNo,DocumentType,DocumentID,SourceKey,Title,ExpiresUtc,MaxFiles) VALUES(@h,@u,@t,@d,@s,@title,@e,@m)", "@u", user.UserNo, "@t", target.ArchiveType, "@d", target.ArchiveID, "@s", target.SourceKey, "@title", label, "@m", 20)
            ' The hash and expiry parameters are added with explicit types, binary(32) and
            ' datetime2, rather than through the helper's value list.
            command.Parameters.Add("@h", SqlDbType.Binary, 32).Value = token.Item2
            command.Parameters.Add("@e", SqlDbType.DateTime2).Value = expires
            command.ExecuteNonQuery()
        End Using
        ' The expiry is sent as UTC ISO text ending in Z, and max_files repeats the MaxFiles value
        ' stored with the token.
        Dim data = New JObject(New JProperty("token", token.Item1), New JProperty("expires_at", expires.ToString("yyyy-MM-dd'T'HH:mm:ss'Z'", Globalization.CultureInfo.InvariantCulture)), New JProperty("max_files", 20))
        Return New Outcome With {.State = "done", .Posted = True, .NoSideEffects = True, .ResultCode = "attachment.token", .ResultJson = data.ToString(Newtonsoft.Json.Formatting.None)}
    End Function

End Class
