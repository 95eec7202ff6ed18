' Validates JSON web requests that save receipts and computes the rights and licence switches that
' receipt and account-transaction requests depend on. Every helper uses the caller's SqlConnection
' and SqlTransaction. SaveReceipt drives the main path: it checks permissions, replays offline
' duplicates, has PrepareReceipt validate the body into a draft, checks dimensions and budget,
' saves through SilaReceiptEntryService and applies currency. Desktop review reasons gathered
' along the way decide whether the saved receipt is posted or held open as a draft.
Imports System.Data.SqlClient
Imports System.Globalization
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Reads the UseItemExpiryDates column when it exists, from the first TblProgSetting row by
    ''' IDNumber whose ProgGroupNo is null or 0. A null or empty value gives False. Only when the
    ''' column is absent does it fall back to the named FormAccess check, and an exception from that
    ''' check also gives False.
    ''' </summary>
    Private Shared Function ExpiryDatesEnabled(c As SqlConnection, tx As SqlTransaction) As Boolean
        ' COL_LENGTH is NULL for a missing column, so this probe returns 0 and the SELECT on the
        ' column is never run against a schema that lacks it.
        If CountOf(c, tx, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblProgSetting',N'UseItemExpiryDates') IS NULL THEN 0 ELSE 1 END") = 1 Then
            Dim flag = VelratoStoreRepository.Scalar(c, tx, "SELECT TOP(1) UseItemExpiryDates FROM TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber")
            Dim settingText = If(flag Is Nothing OrElse Convert.IsDBNull(flag), "", Convert.ToString(flag, CultureInfo.InvariantCulture))
            ' When the column exists but holds blank text, the result is False and FormAccess is
            ' not consulted.
            Return If(settingText <> "", SilaExpiryDateSettings.IsOn(settingText), False)
        End If
        Try
            Return GlobalVariables.FormAccess("تواريخ الصلاحية", False)
        Catch
            Return False
        End Try
    End Function

    Private Shared Function NearestExpiry(c As SqlConnection, tx As SqlTransaction, item As Integer, store As Integer) As Date?
        ' Checking that the table exists first stops the query from failing on databases that do
        ' not have it.
        If Not ObjectExists(c, tx, "dbo.TblSlahiaDate") Then Return Nothing
        Dim value = VelratoStoreRepository.Scalar(c, tx,
            "SELECT TOP(1) SlahiaDate FROM dbo.TblSlahiaDate WHERE ItemID=@i AND StoreID=@s AND SlahiaMelsavel>0 ORDER BY SlahiaDate ASC",
            "@i", item, "@s", store)
        ' A missing table, or no row with a positive SlahiaMelsavel, yields Nothing; the time of day
        ' is dropped.
        If value Is Nothing OrElse Convert.IsDBNull(value) Then Return Nothing
        Return Convert.ToDateTime(value, CultureInfo.InvariantCulture).Date
    End Function

    ''' <summary>
    ''' When the named FormAccess check throws, the result here is True, whereas the other
    ''' FormAccess probes in this class fall back to False.
    ''' </summary>
    Private Shared Function SerialNumbersLicensed() As Boolean
        Try
            Return GlobalVariables.FormAccess("الأرقام التسلسلية", False)
        Catch
            Return True
        End Try
    End Function

    ''' <summary>
    ''' invoiceSerials is owned by the caller and grows across calls. A serial is rejected as a
    ''' duplicate if any earlier call or earlier entry added it, and values added before a rejection
    ''' stay in the set.
    ''' </summary>
    Private Shared Function SerialsOf(line As JObject, path As String,
                                      invoiceSerials As HashSet(Of String)) As List(Of String)
        Dim arr = TryCast(line("serials"), JArray)
        ' A missing or non-array serials value, or more than 10000 entries, rejects the whole line
        ' at location path & "serials".
        If arr Is Nothing OrElse arr.Count > 10000 Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", path & "serials")
        Dim rows As New List(Of String)
        For i = 0 To arr.Count - 1
            Dim token = arr(i)
            ' The rejection location is the line path plus the index, so entry 3 reports path &
            ' "serials[3]".
            Dim loc = path & "serials[" & i.ToString(CultureInfo.InvariantCulture) & "]"
            If token.Type <> JTokenType.String Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", loc)
            Dim value = CStr(token).Trim()
            ' Trimming happens before the length checks, so an entry made only of spaces counts as
            ' empty.
            If value = "" OrElse value.Length > ImportMaxDocumentRows Then Throw New SilaWebRejection("WEB_TEXT_INVALID", loc)
            If Not invoiceSerials.Add(value) Then Throw New SilaWebRejection("WEB_SERIAL_DUPLICATE", loc)
            rows.Add(value)
        Next
        Return rows
    End Function

    Private Shared Function SaveReceipt(c As SqlConnection, tx As SqlTransaction,
                                        user As WebUser, settings As DataRow,
                                        body As JObject, kind As Integer,
                                        Optional request As DataRow = Nothing) As Outcome
        ' Only a request row of kind 8 or 9 counts as claims. That widens the allowed field names
        ' and makes the offline envelope readable.
        Dim claims = request IsNot Nothing AndAlso (kind = 8 OrElse kind = 9)
        Allow(body, "", ReceiptFieldNames(claims))
        Dim create = SilaPermissionCatalog.ReceiptPermissionKey(kind, "create")
        If create = "" Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        ' Both the create and the approve rights are demanded before anything is written.
        DemandKind(user, create)
        DemandReceiptApprove(user, kind)
        Dim offline = If(claims, OfflineOf(body), Nothing)
        If offline IsNot Nothing Then
            StampOffline(c, tx, request, offline)
            ' When the offline envelope was already saved, the earlier outcome is returned, so a
            ' resent offline receipt is not saved twice.
            Dim existing = OfflineDuplicate(c, tx, request, offline, LockFamilyReceipt, kind)
            If existing IsNot Nothing Then Return existing
        End If
        ' Header references are resolved before PrepareReceipt reads the body.
        ResolveHeaderRef(c, tx, request, body, offline, "account_ref")
        ResolveHeaderRef(c, tx, request, body, offline, "party_ref")
        Dim treeTail = New List(Of SilaWebRejection)
        ' Only desktop request rows pass the review list. Other callers pass Nothing, so
        ' PrepareReceipt's checks receive no list to collect into.
        Dim draft = PrepareReceipt(c, tx, user, body, kind, 0, Nothing, If(IsDesktopRow(request), treeTail, Nothing))
        TakeDesktopLaneReasons(treeTail)
        Dim replay = DesktopReceiptReplay(c, tx, request, body, draft, treeTail)
        Dim dimensions = ResolveDimensions(c, tx, user, body, "", Nothing)
        Dim amountTail = New List(Of SilaWebRejection)
        TakeDesktopLaneReasons(amountTail)
        treeTail.AddRange(amountTail)
        DesktopReceiptShiftReview(c, tx, user, treeTail)
        DemandRequiredProject(user, dimensions, "project_id", draft.DebitAccountId, draft.CreditAccountId)
        ' The budget amount is converted with the document rate and rounded to 3 places. For
        ' example, 100.5 at rate 3.75 gives 376.875. A null amount counts as 0.
        MarkBudgetAlerts(c, tx, {BudgetAlert(user, dimensions, "project_item_id",
                                            draft.DebitAccountId, draft.CreditAccountId,
                                            Decimal.Round(draft.Amount.GetValueOrDefault() * draft.CurrSarf, 3), 0D)})
        Dim desktop = ReviewDesktopDocument(c, tx, request, body)
        Dim shiftDate As Date? = Nothing
        ' The shift date comes from the desktop review only when it has an effective date that was
        ' neither corrected nor inside a locked period. Otherwise it stays Nothing.
        If desktop IsNot Nothing AndAlso desktop.EffectiveDate.HasValue AndAlso
            Not desktop.DateCorrected AndAlso Not desktop.PeriodLocked Then
            shiftDate = desktop.EffectiveDate
        End If
        ' Any collected review reason holds the receipt open. Replay links are deferred, the draft
        ' is preserved after saving, and Posted is False.
        Dim heldOpen = treeTail.Count > 0
        If heldOpen AndAlso replay IsNot Nothing Then replay.DeferLinks()
        Dim shift = OpenShift(c, tx, user, Nothing)
        Dim saved = SilaReceiptEntryService.SaveWebReceipt(
            c, tx, draft, CInt(user.UserNo), shift, shiftDate, desktopRequestActive, replay)
        TagReceipt(c, tx, saved.DocumentType, saved.EsalID, saved.QaidID, dimensions, False)
        ' Currency settlements are collected only for desktop rows. They are serialized into the
        ' offline completion.
        Dim settlements As List(Of SilaReceiptCurrencySettlement) = If(IsDesktopRow(request), New List(Of SilaReceiptCurrencySettlement), Nothing)
        ApplyReceiptCurrency(c, tx, draft, saved, settlements)
        ' The draft is preserved only after the currency entries have been applied to the saved
        ' receipt.
        If heldOpen Then PreserveReceiptDraft(c, tx, saved.DocumentType, saved.EsalID, saved.QaidID, BaseCurrency(c, tx))
        Dim result As New Outcome With {
            .SheetID = saved.DocumentType,
            .DocumentID = saved.EsalID,
            .DocumentNo = saved.DocumentNo,
            .QaidID = saved.QaidID,
            .Posted = Not heldOpen
        }
        If offline IsNot Nothing Then CompleteOffline(c, tx, offline, "TblEsal", "EsalID", saved.EsalID, saved.DocumentType, treeTail, result, DesktopSettlementJson(settlements))
        Return result
    End Function

    Private Shared Sub ApplyReceiptCurrency(c As SqlConnection, tx As SqlTransaction,
                                            draft As VelratoReceiptEntryDraft,
                                            saved As VelratoReceiptEntrySaveResult,
                                            Optional settlements As List(Of SilaReceiptCurrencySettlement) = Nothing)
        Dim currencyRights As Boolean
        Try
            ' An exception from the multi-currency FormAccess check is treated as having no
            ' currency rights.
            currencyRights = GlobalVariables.FormAccess("تعدد العملات", False)
        Catch
            currencyRights = False
        End Try
        SilaReceiptEntryService.ApplyWebReceiptCurrency(
            c, tx, draft, saved.QaidID, saved.EsalID, BaseCurrency(c, tx), currencyRights, settlements)
    End Sub

    Private Shared Sub DemandReceiptApprove(user As WebUser, kind As Integer)
        Dim key = SilaPermissionCatalog.ReceiptPermissionKey(kind, "approve")
        ' A kind with no approve key in the catalog is refused outright, with the rejection
        ' pointing at the kind field.
        If key = "" Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "kind")
        Demand(user, key, "kind")
    End Sub

    Private Shared Function PrepareReceipt(c As SqlConnection, tx As SqlTransaction,
                                           user As WebUser, body As JObject,
                                           kind As Integer, fixedSheet As Integer,
                                           defaults As EditDefaults,
                                           Optional review As List(Of SilaWebRejection) = Nothing) As VelratoReceiptEntryDraft
        ' When fixedSheet is positive, the fourth argument is True and the body's sheet_id must
        ' equal fixedSheet.
        Dim sheetId = Id(body, "sheet_id", "sheet_id", fixedSheet > 0)
        If fixedSheet > 0 AndAlso sheetId <> fixedSheet Then Throw New SilaWebRejection("WEB_SHEET_NOT_ALLOWED", "sheet_id")
        Dim sheetRow = Sheet(c, tx, user, sheetId, kind)
        Dim resolvedSheetId = CInt(sheetRow("SheetID"))
        Dim account = SubLedgerAccount(c, tx, user, body, "", True, True)
        If account <= 0 Then Throw New SilaWebRejection("WEB_ACCOUNT_REQUIRED", "account_id")
        ' Sheets flagged ChEsalSarfDriver = 1 are refused for web requests.
        If NumberOf(sheetRow, "ChEsalSarfDriver") = 1 Then Throw New SilaWebRejection("WEB_SHEET_IN_DESKTOP", "sheet_id")
        If Not DesktopAccountAccepted(c, tx, account, "account_id") Then
            ' The receipt-account rule is checked only when the desktop acceptance check does not
            ' accept the account.
            RequireReceiptAccount(c, tx, sheetRow, kind, account, user.Can("accounting.showalltree.access"))
        End If
        ' The default cash box comes from the edit defaults when they give a positive id, and from
        ' the user's KhazenaID otherwise. A positive and different cashbox_id in the body then
        ' replaces it.
        Dim cashBox = If(defaults IsNot Nothing AndAlso defaults.CashBoxID > 0, defaults.CashBoxID, user.KhazenaID)
        Dim requestedBox = Id(body, "cashbox_id", "cashbox_id", False)
        If requestedBox > 0 AndAlso requestedBox <> cashBox Then
            ' A desktop request may move the drawer to the operator's card box;
            ' any other change needs the change-cash-box right.
            If Not desktopRequestActive OrElse requestedBox <> UserCardBox(c, tx, user) Then Demand(user, "receipts.changecashbox.access", "cashbox_id")
            cashBox = requestedBox
        End If
        ' After the override, a cash box that is still zero or negative is refused.
        If cashBox <= 0 Then Throw New SilaWebRejection("WEB_CASHBOX_NOT_ALLOWED", "cashbox_id")
        If Not DesktopAccountAccepted(c, tx, cashBox, "cashbox_id") Then
            RequireCashSideAccount(c, tx, user, sheetRow, kind, cashBox,
                                   defaults IsNot Nothing AndAlso defaults.CashBoxID = cashBox)
        End If
        Dim currency = Id(body, "currency_id", "currency_id", True)
        RequireBookCurrency(c, tx, Convert.ToInt32(NumberOf(sheetRow, "EsalCurrID")), currency)
        Dim rate = If(defaults IsNot Nothing,
                      DocumentRate(c, tx, user, body, currency, defaults.CurrencyID, defaults.Rate),
                      DocumentRate(c, tx, user, body, currency, 0, 0D))
        Dim amountValue = Amount(body, "amount", "amount", True)
        ' A zero or negative amount passes only for a desktop request with a positive discount.
        ' For example, amount 0 with discount 5 is accepted on a desktop request and rejected
        ' otherwise.
        If amountValue <= 0 AndAlso (Not desktopRequestActive OrElse Amount(body, "discount", "discount", False) <= 0) Then Throw New SilaWebRejection("WEB_AMOUNT_REQUIRED", "amount")
        Dim discount = Amount(body, "discount", "discount", False)
        Dim debitCenter = Convert.ToInt32(NumberOf(sheetRow, "EsalTreeCostID_ma"))
        Dim creditCenter = Convert.ToInt32(NumberOf(sheetRow, "EsalTreeCostID_da"))
        ' Each side takes the sheet's cost center, falling back to the user's TreeCostID when that
        ' value is not positive.
        If debitCenter <= 0 Then debitCenter = user.TreeCostID
        If creditCenter <= 0 Then creditCenter = user.TreeCostID
        ' Edit defaults replace both centers unconditionally, even with non-positive values. The
        ' body may then override either side.
        If defaults IsNot Nothing Then
            debitCenter = defaults.DebitCostCenterID : creditCenter = defaults.CreditCostCenterID
        End If
        ResolveSideCostCenters(c, tx, user, body, debitCenter, creditCenter)
        ' Using the same account on both sides with equal cost centers is refused unless a desktop
        ' request waits on that code.
        If account = cashBox AndAlso debitCenter = creditCenter AndAlso Not DesktopWaits(DesktopSameAccountCode, "account_id") Then Throw New SilaWebRejection("WEB_ACCOUNT_UNAVAILABLE", "account_id")
        RequireCostCenter(c, tx, user, debitCenter <= 0 OrElse creditCenter <= 0, "sheet_id")
        RequireReceiptCeiling(c, tx, user, kind, account, currency, rate, amountValue, review)
        RequireRestaurantReceiptLimit(c, tx, user, kind, account, amountValue, review)
        ' For kind 8 the cash box is the debit side and the account the credit side; other kinds
        ' reverse this. For example, kind 8 with account 500 and box 20 debits 20 and credits 500.
        RequireAccountNature(c, tx, user, If(kind = 8, cashBox, account),
                             If(kind = 8, "cashbox_id", "account_id"),
                             If(kind = 8, account, cashBox),
                             If(kind = 8, "account_id", "cashbox_id"), review)
        ' CostCenterId always holds the cash-box side's center: the debit center for kind 8 and
        ' the credit center otherwise.
        Return New VelratoReceiptEntryDraft With {
            .SheetId = resolvedSheetId,
            .SheetName = CStr(sheetRow("SheetName")),
            .SheetTblNoName = Convert.ToString(sheetRow("TblNoName")),
            .FormTypeNumber = kind,
            .DebitAccountId = If(kind = 8, cashBox, account),
            .CreditAccountId = If(kind = 8, account, cashBox),
            .Amount = amountValue,
            .Discount = discount,
            .CurrID = currency,
            .CurrSarf = rate,
            .CostCenterId = If(kind = 8, debitCenter, creditCenter),
            .DebitCostCenterId = debitCenter,
            .CreditCostCenterId = creditCenter,
            .Note = Text(body, "note", 500, "note")
        }
    End Function

    Private Shared Sub ResolveSideCostCenters(c As SqlConnection, tx As SqlTransaction, user As WebUser,
                                              body As JObject, ByRef debitCenter As Integer, ByRef creditCenter As Integer)
        Dim names = {"debit_cost_center_id", "credit_cost_center_id"}
        ' changed records whether each side was set to a positive id from the body, so that side
        ' can fill the other afterwards.
        Dim changed(1) As Boolean
        For i = 0 To 1
            If Not Present(body, names(i)) Then Continue For
            Dim requested = Id(body, names(i), names(i), False)
            Dim current = If(i = 0, debitCenter, creditCenter)
            If requested = current Then Continue For
            ' Without the right, a desktop request that waits on it leaves this side unchanged.
            If Not user.Can("accounting.changecostcenter.access") AndAlso DesktopWaits(DesktopCostCenterRightCode, names(i)) Then Continue For
            Demand(user, "accounting.changecostcenter.access", names(i))
            ' A requested id of 0 skips the lookup and clears that side. A positive id must name a
            ' non-deleted cost center, and hidden ones are allowed only with the show-cost-centers
            ' right.
            If requested > 0 AndAlso CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblTreeCost WHERE TreeCostID=@t AND ISNULL(Del,0)<>1 AND (ISNULL(HideTreeCost,0)=0 OR @h=1)", "@t", requested, "@h", If(user.Can("accounting.showcostcenters.access"), 1, 0)) <> 1 Then Throw New SilaWebRejection("WEB_COST_CENTER_UNAVAILABLE", names(i))
            If i = 0 Then debitCenter = requested Else creditCenter = requested
            changed(i) = requested > 0
        Next
        ' A side set from the body fills the other side when that side is not positive. For
        ' example, debit 7 with credit 0 leaves both at 7.
        If changed(0) AndAlso creditCenter <= 0 Then creditCenter = debitCenter
        If changed(1) AndAlso debitCenter <= 0 Then debitCenter = creditCenter
    End Sub

    Private Shared Function AccountTxnRightsOf(c As SqlConnection, tx As SqlTransaction, user As WebUser) As SilaAccountTxnRights
        Dim rights As New SilaAccountTxnRights
        ' A receipt kind is listed only when both its create and approve keys exist in the catalog
        ' and the user holds both.
        For Each receiptKind In {8, 9, 12}
            Dim createKey = SilaPermissionCatalog.ReceiptPermissionKey(receiptKind, "create")
            Dim approveKey = SilaPermissionCatalog.ReceiptPermissionKey(receiptKind, "approve")
            If createKey <> "" AndAlso approveKey <> "" AndAlso user.Can(createKey) AndAlso user.Can(approveKey) Then rights.ReceiptKinds.Add(receiptKind)
        Next
        ' The create key is checked when the catalog defines it, and the access key otherwise.
        Dim journal = If(SilaPermissionCatalog.Find("accounting.journal.create") IsNot Nothing, "accounting.journal.create", "accounting.journal.access")
        rights.CanJournal = user.Can(journal)
        rights.SeeHiddenAccounts = user.Can("accounting.hideaccounts.access")
        rights.SkipAccountNature = user.Can("accounting.skipaccountnature.access")
        rights.SkipMaxBalance = user.Can("inventory.skipmaxbalance.access")
        rights.OwnCashOnly = Not user.Can("receipts.changecashbox.access")
        If user.KhazenaID > 0 Then rights.OwnCashIds.Add(user.KhazenaID)
        ' Probing the column first, then reading it through sp_executesql, means the batch that
        ' names CardKhazenaID is compiled only when that column exists.
        Dim hasCardBox = VelratoStoreRepository.Scalar(c, tx, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblUser',N'CardKhazenaID') IS NULL THEN 0 ELSE 1 END")
        If hasCardBox IsNot Nothing AndAlso Not Convert.IsDBNull(hasCardBox) AndAlso Convert.ToInt32(hasCardBox, CultureInfo.InvariantCulture) = 1 Then
            Dim cardBox = VelratoStoreRepository.Scalar(c, tx, "EXEC sys.sp_executesql N'SELECT ISNULL(CardKhazenaID,0) FROM dbo.TblUser WHERE UserNo=@u',N'@u bigint',@u=@u", "@u", user.UserNo)
            ' The card box is added next to the user's own box, so OwnCashIds can hold up to two
            ' ids.
            If cardBox IsNot Nothing AndAlso Not Convert.IsDBNull(cardBox) AndAlso Convert.ToInt64(cardBox, CultureInfo.InvariantCulture) > 0 Then rights.OwnCashIds.Add(Convert.ToInt64(cardBox, CultureInfo.InvariantCulture))
        End If
        Try
            rights.CurrencyLicensed = GlobalVariables.FormAccess("تعدد العملات", False)
        Catch
            rights.CurrencyLicensed = False
        End Try
        Return rights
    End Function

    ''' <summary>
    ''' Accepts a JSON string or number, with a sign allowed. A missing, null or zero value is
    ''' required-missing. More than 3 decimals, or a magnitude above 999999999999, is invalid.
    ''' </summary>
    Private Shared Function SignedAmount(j As JObject, name As String, field As String) As Decimal
        Dim token = j(name)
        If token Is Nothing OrElse token.Type = JTokenType.Null Then Throw New SilaWebRejection("WEB_AMOUNT_REQUIRED", field)
        Dim value As Decimal
        If token.Type = JTokenType.String Then
            ' String parsing allows only a leading sign and a decimal point. "-12.345" passes,
            ' while "1,000" or "1e3" is rejected as invalid.
            If Not Decimal.TryParse(CStr(token), NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, value) Then Throw New SilaWebRejection("WEB_AMOUNT_INVALID", field)
        ElseIf token.Type = JTokenType.Integer OrElse token.Type = JTokenType.Float Then
            value = Newtonsoft.Json.Linq.Extensions.Value(Of Decimal)(token)
        Else
            Throw New SilaWebRejection("WEB_AMOUNT_INVALID", field)
        End If
        If value = 0D Then Throw New SilaWebRejection("WEB_AMOUNT_REQUIRED", field)
        If value <> Decimal.Round(value, 3) OrElse Math.Abs(value) > 999999999999D Then Throw New SilaWebRejection("WEB_AMOUNT_INVALID", field)
        Return value
    End Function

    ''' <summary>
    ''' Known codes map to a field and to WEB_ACCTXN_ plus the code. Any other code becomes
    ''' WEB_ACCTXN_REFUSED. A code without a field mapping, such as "HIDDEN", carries an empty
    ''' field.
    ''' </summary>
    Private Shared Function AccountTxnRefusal(code As String) As SilaWebRejection
        Dim field = ""
        Select Case code
            Case "AMOUNT" : field = "amount"
            Case "NOTE" : field = "note"
            Case "DATE" : field = "date"
            Case "ACCOUNT" : field = "account_id"
            Case "COUNTER", "SAME_ACCOUNT" : field = "counter_id"
            Case "CURRENCY" : field = "currency_id"
            Case "COST_CENTER" : field = "cost_center_id"
            Case "PROJECT" : field = "project_id"
        End Select
        Select Case code
            Case "PAYLOAD", "AMOUNT", "NOTE", "DATE", "SAME_ACCOUNT", "COUNTER", "ACCOUNT", "HIDDEN",
                 "CURRENCY", "NATURE", "COST_CENTER", "PROJECT", "CEILING", "RESTAURANT", "RIGHTS",
                 "NO_BOOK", "NATURAL_SIDE", "ALLOCATOR", "SCHEMA", "AUTHORITY_NOT_AVAILABLE",
                 "PERMISSION_DENIED", "INVALID_BRANCH"
                Return New SilaWebRejection("WEB_ACCTXN_" & code, field)
            Case Else
                Return New SilaWebRejection("WEB_ACCTXN_REFUSED", field)
        End Select
    End Function

End Class
