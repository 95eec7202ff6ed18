' Prices, validates and tags documents for the web request handler, with one SQL connection and
' transaction passed to every call. Validation helpers reject bad input by throwing
' SilaWebRejection with an error code and the path of the offending field. SaveCurrencyDocument
' runs a currency buy or sell receipt: it checks permission, offline duplicates, sheet, account,
' rate, cashbox and cost centers, and builds a SilaCurrencyEsalDraft. It then either passes the
' draft to SaveCurrencyDesktop for an unposted reviewed save or saves and posts it directly. The
' Tag routines write branch and project columns onto rows already saved, so they run after the
' save in the same transaction. JournalLineDims returns dimensions in body line order, and
' TagJournal pairs them with journal rows by position.
Imports System.Globalization

Partial Public NotInheritable Class SilaWebRequests

    Private Shared Function PayloadSaleCost(ByVal c As SqlClient.SqlConnection,
                                            ByVal tx As SqlClient.SqlTransaction,
                                            ByVal body As Newtonsoft.Json.Linq.JObject) As Decimal
        ' Base-unit cost of the lines, taken from the live item and unit rather than from the payload.
        ' A line that cannot be priced contributes nothing.
        Dim total As Decimal = 0D
        ' A missing or non-array lines value gives zero, and entries that are not objects are
        ' skipped.
        Dim lines = TryCast(body("lines"), Newtonsoft.Json.Linq.JArray)
        If lines Is Nothing Then Return 0D
        For Each token In lines
            Dim l = TryCast(token, Newtonsoft.Json.Linq.JObject)
            If l Is Nothing Then Continue For
            Dim itemId = Id(l, "item_id", "lines", False)
            Dim unitId = Id(l, "unit_id", "lines", False)
            Dim qty = Amount(l, "quantity", "lines", False)
            Dim t = VelratoStoreRepository.Table(c, tx, "SELECT ISNULL(i.ItemCost,0) ItemCost,u.UnitKmia FROM dbo.TblItem i JOIN dbo.TblUnity u ON u.ItemID=i.ItemID WHERE i.ItemID=@i AND u.UnitID=@u", "@i", itemId, "@u", unitId)
            ' The join requires the unit to belong to the item, so a unit of another item returns
            ' no row and is not priced.
            If t.Rows.Count = 1 Then
                ' Example: ItemCost 2.5 times UnitKmia 12 times quantity 3 adds 90 to the total.
                total += Convert.ToDecimal(t.Rows(0)("ItemCost"), CultureInfo.InvariantCulture) * Convert.ToDecimal(t.Rows(0)("UnitKmia"), CultureInfo.InvariantCulture) * qty
            End If
        Next
        Return total
    End Function

    ''' <summary>
    ''' Builds one DocDims per body line, in the same order as draft.Lines, so draft.Lines must have
    ''' at least as many entries as the body array; branch and budget acknowledgement always come
    ''' from the header.
    ''' </summary>
    Private Shared Function JournalLineDims(ByVal c As SqlClient.SqlConnection,
                                            ByVal tx As SqlClient.SqlTransaction,
                                            ByVal user As WebUser,
                                            ByVal body As Newtonsoft.Json.Linq.JObject,
                                            ByVal header As DocDims,
                                            ByVal draft As SilaJournalEntryDraft,
                                            ByVal knownPairs As HashSet(Of String)) As List(Of DocDims)
        Dim out As New List(Of DocDims)
        ' Unlike PayloadSaleCost, this cast is strict: a body without a lines array fails here and
        ' does not yield an empty list.
        Dim l = CType(body("lines"), Newtonsoft.Json.Linq.JArray)

        For i = 0 To l.Count - 1
            Dim j = CType(l(i), Newtonsoft.Json.Linq.JObject)
            ' Path prefix such as "lines[2]." used in rejection field names so an error points at
            ' the exact line.
            Dim here = "lines[" & i.ToString(CultureInfo.InvariantCulture) & "]."

            Dim d As New DocDims With {.BranchID = header.BranchID, .BudgetAck = header.BudgetAck}
            If Present(j, "project_id") OrElse Present(j, "project_item_id") Then
                ' A line naming either project field resolves its own project into d; knownPairs
                ' is the same set for every line of the call.
                ResolveProject(c, tx, user, j, here, Nothing, d, knownPairs)
            Else
                ' No own project: the line takes the header's project.
                d.ProjectID = header.ProjectID
                d.ProjectItemID = header.ProjectItemID
            End If

            ' The line's own account is checked against the resolved project, and a rejection is
            ' reported at that line's project_id.
            DemandRequiredProject(user, d, here & "project_id", New Integer() {draft.Lines(i).AccountId})
            out.Add(d)
        Next

        Dim budgetAlerts As New List(Of VelratoProjectBudgetAlert)
        For i = 0 To out.Count - 1
            Dim ln As SilaJournalEntryLineDraft = draft.Lines(i)
            ' The comparison ignores case, and any side other than "debit" is handled as credit.
            Dim isDebit = String.Equals(ln.Side, "debit", StringComparison.OrdinalIgnoreCase)
            ' The account goes in the debit or credit slot with 0 in the other, and the amount is
            ' the line's local value computed with the draft's CurrSarf.
            budgetAlerts.Add(BudgetAlert(user, out(i), "lines[" & i.ToString(CultureInfo.InvariantCulture) & "].project_item_id", If(isDebit, ln.AccountId, 0), If(isDebit, 0, ln.AccountId), VelratoJournalEntryService.WebJournalLineLocal(ln, draft.CurrSarf), 0D))
        Next
        ' Alerts are built only after every line has passed DemandRequiredProject, and are
        ' recorded in a single call.
        MarkBudgetAlerts(c, tx, budgetAlerts)
        Return out
    End Function

    Private Shared Sub TagInvoice(ByVal c As SqlClient.SqlConnection, ByVal tx As SqlClient.SqlTransaction,
                                  ByVal sheetId As Long, ByVal fatoraId As Long,
                                  ByVal d As DocDims, ByVal replacing As Boolean)
        ' Empty dims are skipped on a first save, but when replacing they are still written so
        ' earlier values are cleared to NULL.
        If d Is Nothing OrElse (d.IsEmpty AndAlso Not replacing) Then Return
        ' NULLIF stores 0 as NULL, and a project item is written only together with a project, so
        ' an item without a project is stored as NULL; DocumentType must also match the sheet.
        VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblFatora SET BranchID=NULLIF(@b,0),ProjectID=NULLIF(@p,0),ProjectItemID=NULLIF(@i,0) WHERE FatoraID=@f AND DocumentType=@s", "@b", d.BranchID, "@p", d.ProjectID, "@i", If(d.ProjectID > 0, d.ProjectItemID, 0L), "@f", fatoraId, "@s", sheetId)
        ' Runs after the columns are updated, so ApplyInvoiceDimensions sees the new values.
        SilaDimensionTags.ApplyInvoiceDimensions(c, tx, fatoraId, sheetId, True, True)
    End Sub

    Private Shared Sub TagReceipt(ByVal c As SqlClient.SqlConnection, ByVal tx As SqlClient.SqlTransaction,
                                  ByVal sheetId As Long, ByVal esalId As Long, ByVal qaidId As Long,
                                  ByVal d As DocDims, ByVal replacing As Boolean)
        If d Is Nothing OrElse (d.IsEmpty AndAlso Not replacing) Then Return
        ' One batch updates the receipt, its journal header and that receipt's journal rows; the
        ' @q>0 guards turn both journal updates into no-ops when qaidId is 0.
        VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblEsal SET BranchID=NULLIF(@b,0),ProjectID=NULLIF(@p,0),ProjectItemID=NULLIF(@i,0) WHERE EsalID=@e AND DocumentType=@s; UPDATE dbo.TblQaidNo SET BranchID=NULLIF(@b,0),ProjectID=NULLIF(@p,0),ProjectItemID=NULLIF(@i,0) WHERE QaidID=@q AND @q>0; UPDATE dbo.TblQaid SET BranchID=NULLIF(@b,0),ProjectID=NULLIF(@p,0),ProjectItemID=NULLIF(@i,0) WHERE QaidID=@q AND @q>0 AND DocumentType=@s AND DocumentID=@e;", "@b", d.BranchID, "@p", d.ProjectID, "@i", If(d.ProjectID > 0, d.ProjectItemID, 0L), "@e", esalId, "@s", sheetId, "@q", qaidId)
    End Sub

    Private Shared Sub TagJournal(ByVal c As SqlClient.SqlConnection, ByVal tx As SqlClient.SqlTransaction,
                                  ByVal qaidId As Long, ByVal branchId As Long,
                                  ByVal lines As List(Of DocDims), ByVal replacing As Boolean)
        ' Skips only when there is no branch, no line has a project and nothing is being replaced.
        If branchId <= 0 AndAlso Not lines.Any(Function(l) l.ProjectID > 0) AndAlso Not replacing Then Return
        VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblQaidNo SET BranchID=NULLIF(@b,0) WHERE QaidID=@q", "@b", branchId, "@q", qaidId)
        ' Rows ordered by IDNumber are paired by position with lines, so the journal rows must
        ' have been inserted in line order.
        Dim rows = VelratoStoreRepository.Table(c, tx, "SELECT IDNumber FROM dbo.TblQaid WHERE QaidID=@q ORDER BY IDNumber", "@q", qaidId)
        ' A count mismatch stops the call, so dimensions are never written to rows paired by a
        ' wrong index.
        If rows.Rows.Count <> lines.Count Then Throw New InvalidOperationException("WEB_POSTING_CONTEXT")
        For i = 0 To lines.Count - 1
            ' Every row gets the same branch but its own line's project and item.
            VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblQaid SET BranchID=NULLIF(@b,0),ProjectID=NULLIF(@p,0),ProjectItemID=NULLIF(@i,0) WHERE IDNumber=@id", "@b", branchId, "@p", lines(i).ProjectID, "@i", If(lines(i).ProjectID > 0, lines(i).ProjectItemID, 0L), "@id", rows.Rows(i)("IDNumber"))
        Next
    End Sub

    Private Shared Sub DemandBranchVisible(ByVal c As SqlClient.SqlConnection, ByVal tx As SqlClient.SqlTransaction,
                                           ByVal user As WebUser, ByVal header As DataRow)
        Dim d = user.Dims
        ' No check is made when branches are off, no current branch is set, or the user may access
        ' all branches.
        If Not d.BranchesOn OrElse d.CurrentBranchID <= 0 OrElse user.Can("branches.allbranches.access") Then Return
        Dim b = Convert.ToInt64(NumberOf(header, "BranchID"))
        ' A document with no branch counts as the main branch. Example: BranchID NULL, main 1,
        ' current 2, so branch 1 is looked up in the session's allowed branches.
        If b <= 0 Then b = d.MainBranchID
        ' The not-found code is used, so a document of a branch the session cannot see answers
        ' like a missing one.
        If b <> d.CurrentBranchID AndAlso CountOf(c, tx, "SELECT COUNT(*) FROM sila_web.v1_core_allowed_branches(@s) WHERE BranchID=@b", "@s", d.SessionID, "@b", b) = 0 Then _
            Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
    End Sub

    Private Shared Sub RequireStoreInBranch(ByVal c As SqlClient.SqlConnection, ByVal tx As SqlClient.SqlTransaction,
                                            ByVal user As WebUser, ByVal store As Integer, ByVal field As String)
        ' Checked only when both a current branch and a store are given; a store with no branch
        ' (NULL or 0) passes in any branch, while an unknown store id counts 0 and is rejected.
        If user.Dims.CurrentBranchID > 0 AndAlso store > 0 AndAlso
           CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblStore WHERE StoreID=@s AND ISNULL(BranchID,0) IN(0,@b)", "@s", store, "@b", user.Dims.CurrentBranchID) = 0 Then _
            Throw New SilaWebRejection("WEB_STORE_NOT_ALLOWED", field)
    End Sub

    ' The rate arrives as a decimal string: positive, at most four decimals and no more than 99999999.
    Private Shared Function RateValue(ByVal j As Newtonsoft.Json.Linq.JObject, ByVal name As String, ByVal field As String) As Decimal
        ' An absent key or a JSON null is "required"; every other failure is "invalid".
        Dim t = j(name)
        If t Is Nothing OrElse t.Type = Newtonsoft.Json.Linq.JTokenType.Null Then _
            Throw New SilaWebRejection("WEB_AMOUNT_REQUIRED", field)
        Dim v As Decimal
        ' JSON numbers are refused and only strings are accepted; AllowDecimalPoint rules out
        ' signs, exponents, thousands separators and whitespace. Example: "3.7500" passes as 3.75,
        ' "1.23456" fails the four-decimal check, "0" fails as non-positive.
        If t.Type <> Newtonsoft.Json.Linq.JTokenType.String OrElse
           Not Decimal.TryParse(CStr(t), NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, v) OrElse
           v <= 0D OrElse v > 99999999D OrElse v <> Decimal.Round(v, 4) Then _
            Throw New SilaWebRejection("WEB_AMOUNT_INVALID", field)
        Return v
    End Function

    ' Rounding half away from zero, declared once so a change to it stays in one place.
    Private Shared Function ScreenRound(ByVal value As Decimal, ByVal digits As Integer) As Decimal
        ' Example: 1.2345 to three digits gives 1.235, whereas Decimal.Round's default to-even
        ' mode would give 1.234.
        Return Decimal.Round(value, digits, MidpointRounding.AwayFromZero)
    End Function

    Private Shared Function SaveCurrencyDocument(ByVal c As SqlClient.SqlConnection, ByVal tx As SqlClient.SqlTransaction,
                                                 ByVal user As WebUser, ByVal body As Newtonsoft.Json.Linq.JObject,
                                                 ByVal kind As Integer,
                                                 Optional ByVal request As DataRow = Nothing) As Outcome
        ' An envelope with debit or credit legs is handled by the second version.
        If body("debit") IsNot Nothing OrElse body("credit") IsNot Nothing Then _
            Return SaveCurrencyDocumentV2(c, tx, user, body, kind, request)

        ' The offline field is admitted only when a request row comes with the call.
        Allow(body, "", If(request IsNot Nothing, CurrencyFields.Concat({"offline"}).ToArray(), CurrencyFields))

        Dim key = SilaPermissionCatalog.ReceiptPermissionKey(kind, "create")
        ' An empty key means the kind has no receipt create permission, so it is refused as
        ' permission denied on kind.
        If key = "" Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "kind")
        Demand(user, key, "kind")

        Dim offline As OfflineCapture = If(request IsNot Nothing, OfflineOf(body), Nothing)
        If offline IsNot Nothing Then
            StampOffline(c, tx, request, offline)
            ' The offline capture is stamped first, and a duplicate check can return an earlier
            ' outcome before anything new is written.
            Dim wait = OfflineDuplicate(c, tx, request, offline, LockFamilyReceipt, kind)
            If wait IsNot Nothing Then Return wait
        End If

        Dim sheetRow = Sheet(c, tx, user, Id(body, "sheet_id", "sheet_id", False), kind)
        ' Kind 19 takes the buying path and every other kind the selling path; this flag also
        ' picks trees, legs and the note prefix below.
        Dim bank = kind = 19
        Dim baseCurrencyId = BaseCurrency(c, tx)

        Dim accountId = Id(body, "currency_account_id", "currency_account_id", True)
        RequirePostableLeaf(c, tx, accountId, "currency_account_id")
        ' The currency account belongs to one root of the sheet; the cashbox below to the opposite one.
        Dim accountTree = If(bank, "EsalTreeID_ma", "EsalTreeID_da")
        RequireSheetParent(c, tx, sheetRow, accountTree, accountTree, accountId, "currency_account_id", user.Can("accounting.showalltree.access"))
        ' The LEFT JOIN keeps the account even when its currency is missing or deleted; CurrName
        ' is then NULL and refused further down.
        Dim account = VelratoStoreRepository.Table(c, tx,
            "SELECT ISNULL(t.TreeCurrID,0) TreeCurrID,ISNULL(t.TreeNum,N'')+N'-'+ISNULL(t.TreeName,N'') DisplayName,cu.CurrName,ISNULL(cu.CurrSarf,0) CurrSarf,ISNULL(cu.CurrCost,0) CurrCost FROM dbo.TblTree t LEFT JOIN dbo.TblCurrency cu ON cu.CurrID=t.TreeCurrID AND ISNULL(cu.Del,0)=0 WHERE t.TreeID=@a", "@a", accountId).Rows(0)

        ' The account must carry a currency other than the base currency.
        Dim accountCurrency = Convert.ToInt32(NumberOf(account, "TreeCurrID"))
        If accountCurrency <= 0 OrElse accountCurrency = baseCurrencyId Then _
            Throw New SilaWebRejection("WEB_CURRENCY_ACCOUNT_REQUIRED", "currency_account_id")

        ' A sheet that already has a foreign currency must match the account's currency.
        Dim sheetCurrency = Convert.ToInt32(NumberOf(sheetRow, "EsalCurrID"))
        ' A sheet with currency 0 or the base currency places no restriction on the account.
        If sheetCurrency <> 0 AndAlso sheetCurrency <> baseCurrencyId AndAlso sheetCurrency <> accountCurrency Then _
            Throw New SilaWebRejection("WEB_CURRENCY_MISMATCH", "currency_account_id")
        If IsDBNull(account("CurrName")) Then _
            Throw New SilaWebRejection("WEB_CURRENCY_RATE_MISSING", "rate")

        ' The saved rate is compared rounded to four decimals. Without the rates permission the entered
        ' rate must equal it; with the permission the entered rate is used.
        Dim savedRate = ScreenRound(NumberOf(account, "CurrSarf"), 4)
        Dim enteredRate = RateValue(body, "rate", "rate")
        Dim rate As Decimal
        ' With the permission the saved rate is not checked at all, even when it is zero.
        If user.Can("receipts.currency.rates.access") Then
            rate = enteredRate
        Else
            If savedRate <= 0D Then _
                Throw New SilaWebRejection("WEB_CURRENCY_RATE_MISSING", "rate")
            If enteredRate <> savedRate Then _
                Throw New SilaWebRejection("WEB_RATE_CHANGED", "rate")
            rate = savedRate
        End If

        ' The envelope's cashbox, or the user's own. Any other cashbox needs the change-cashbox
        ' permission and must belong to the sheet's opposite root.
        Dim boxId = Id(body, "cashbox_id", "cashbox_id", False)
        If boxId <= 0 Then boxId = user.KhazenaID
        If boxId <= 0 Then Throw New SilaWebRejection("WEB_CASHBOX_NOT_ALLOWED", "cashbox_id")
        ' A cashbox counts as the user's own when it is the user's KhazenaID or the box returned
        ' by UserCardBox; only other boxes go through the permission and tree checks.
        Dim own = boxId = user.KhazenaID OrElse boxId = UserCardBox(c, tx, user)
        If Not own Then Demand(user, "receipts.changecashbox.access", "cashbox_id")
        RequireCashOrBankLeaf(c, tx, boxId, "cashbox_id")
        Dim boxTree = If(bank, "EsalTreeID_da", "EsalTreeID_ma")
        If Not own Then RequireSheetParent(c, tx, sheetRow, boxTree, boxTree, boxId, "cashbox_id", user.Can("accounting.showalltree.access"))
        ' Using the currency account as its own cashbox is refused.
        If boxId = accountId Then _
            Throw New SilaWebRejection("WEB_ACCOUNT_UNAVAILABLE", "cashbox_id")

        Dim box = VelratoStoreRepository.Table(c, tx, "SELECT ISNULL(TreeCurrID,0) TreeCurrID,ISNULL(TreeNum,N'')+N'-'+ISNULL(TreeName,N'') DisplayName FROM dbo.TblTree WHERE TreeID=@a", "@a", boxId).Rows(0)

        ' The cashbox must be in the base currency.
        Dim boxCurrency = Convert.ToInt32(NumberOf(box, "TreeCurrID"))
        ' A cashbox with no currency (0) is treated as base currency.
        If boxCurrency <> 0 AndAlso boxCurrency <> baseCurrencyId Then _
            Throw New SilaWebRejection("WEB_CURRENCY_CROSS_IN_DESKTOP", "cashbox_id")

        ' Each leg takes the sheet's cost center or the user's; a missing one is refused only when the
        ' program requires cost centers.
        Dim debitCostId = Convert.ToInt32(NumberOf(sheetRow, "EsalTreeCostID_ma"))
        Dim creditCostId = Convert.ToInt32(NumberOf(sheetRow, "EsalTreeCostID_da"))
        If debitCostId <= 0 Then debitCostId = user.TreeCostID
        If creditCostId <= 0 Then creditCostId = user.TreeCostID
        ' Only an EnterTreeCost value of exactly 1 makes a missing cost center an error.
        If (debitCostId <= 0 OrElse creditCostId <= 0) AndAlso NumberOf(ProgRow(c, tx, user), "EnterTreeCost") = 1D Then _
            Throw New SilaWebRejection("WEB_COST_CENTER_REQUIRED", "sheet_id")

        Dim currAmount = Amount(body, "amount", "amount", True)
        ' A zero amount is refused here as "required".
        If currAmount <= 0D Then Throw New SilaWebRejection("WEB_AMOUNT_REQUIRED", "amount")

        ' The local leg is the rounded product: three decimals, half away from zero.
        Dim localAmount = ScreenRound(currAmount * rate, 3)

        ' The base currency's cost; a missing or non-positive value falls back to one.
        Dim costObj = VelratoStoreRepository.Scalar(c, tx, "SELECT ISNULL(CurrCost,0) FROM dbo.TblCurrency WHERE CurrID=@b", "@b", baseCurrencyId)
        ' The base cost is rounded to four decimals; a missing currency row gives Nothing and
        ' falls to zero before the fallback.
        Dim baseCost = If(costObj Is Nothing OrElse IsDBNull(costObj), 0D, ScreenRound(Convert.ToDecimal(costObj, CultureInfo.InvariantCulture), 4))
        If baseCost <= 0D Then baseCost = 1D

        Dim draft As New SilaCurrencyEsalDraft With {
            .Kind = kind,
            .SheetId = CType(sheetRow!SheetID, Integer), .SheetName = CStr(sheetRow!SheetName), .NumberTable = Convert.ToString(sheetRow!TblNoName, CultureInfo.InvariantCulture),
            .BaseCurrencyId = baseCurrencyId,
            .DebitCostCenterId = debitCostId, .CreditCostCenterId = creditCostId
        }
        If bank Then
            ' Buying: the currency account is debited, the cashbox credited in the base currency.
            draft.DebitAccountId = accountId : draft.DebitCurrID = accountCurrency
            ' When buying, the debit leg's cost equals the rate actually used.
            draft.DebitRate = rate : draft.DebitCost = rate
            draft.DebitCurrAmount = currAmount : draft.DebitLocal = localAmount
            draft.CreditAccountId = boxId : draft.CreditCurrID = baseCurrencyId
            draft.CreditRate = 1D : draft.CreditCost = 1D
            ' The base-currency leg carries localAmount both as currency and as local amount, so
            ' both legs balance in local terms.
            draft.CreditCurrAmount = localAmount : draft.CreditLocal = localAmount
            ' CreditAccountName always holds the credited account's display name: the cashbox when
            ' buying, the currency account when selling.
            draft.CreditAccountName = CStr(box!DisplayName)
        Else
            ' Selling: the cashbox is debited in the base currency, the currency account credited at its
            ' average cost, or at the rate when it has none.
            Dim accountCost = ScreenRound(NumberOf(account, "CurrCost"), 3)
            ' Example: a CurrCost of 0 makes the credit cost equal the rate, so the cost matches
            ' the rate.
            If accountCost <= 0D Then accountCost = rate

            draft.CreditAccountId = accountId : draft.CreditCurrID = accountCurrency
            draft.CreditRate = rate : draft.CreditCost = accountCost
            draft.CreditCurrAmount = currAmount : draft.CreditLocal = localAmount
            draft.DebitAccountId = boxId : draft.DebitCurrID = baseCurrencyId
            draft.DebitRate = 1D : draft.DebitCost = baseCost
            draft.DebitCurrAmount = localAmount : draft.DebitLocal = localAmount
            draft.CreditAccountName = CStr(account!DisplayName)

            ' The spread goes to the currency profit and loss accounts of the static setup; a missing
            ' setup is rejected.
            Dim setup = VelratoStoreRepository.Table(c, tx, "SELECT TOP(1) ISNULL(TreeID_CurrencyRebah,0) Rebah,ISNULL(TreeID_CurrencyKhasara,0) Khasara FROM dbo.TblTreeStatic ORDER BY IDNumber")
            ' Only the first setup row by IDNumber is read, and it must name both a profit and a
            ' loss account.
            If setup.Rows.Count = 0 OrElse NumberOf(setup.Rows(0), "Rebah") = 0D OrElse NumberOf(setup.Rows(0), "Khasara") = 0D Then _
                Throw New SilaWebRejection("WEB_CURRENCY_SETUP", "kind")
            draft.ProfitAccountId = Convert.ToInt32(NumberOf(setup.Rows(0), "Rebah"))
            draft.LossAccountId = Convert.ToInt32(NumberOf(setup.Rows(0), "Khasara"))
        End If

        Dim note = Text(body, "note", 500, "note")
        If note = "" Then
            ' An automatic note when none was typed.
            Dim priceText = (Convert.ToString(account("CurrName"), CultureInfo.InvariantCulture) & " - " & rate.ToString("#,##0.0000", CultureInfo.InvariantCulture)).Trim()
            note = (If(bank, "شراء: ", "بيع: ")) & currAmount.ToString("0.000", CultureInfo.InvariantCulture) & " | " & priceText & "  لصالح: " & CStr(box!DisplayName)
        End If
        ' Commas and apostrophes become spaces in every note, typed or automatic.
        draft.Note = note.Trim().Replace(",", " ").Replace("'", " ")

        ' Project dimensions are validated and budget alerts recorded as for other documents.
        Dim dims = ResolveDimensions(c, tx, user, body, "", Nothing)
        DemandRequiredProject(user, dims, "project_id", New Integer() {draft.DebitAccountId, draft.CreditAccountId})
        ' The budget alert carries the debit local amount against both legs' accounts.
        MarkBudgetAlerts(c, tx, New VelratoProjectBudgetAlert() {BudgetAlert(user, dims, "project_item_id", draft.DebitAccountId, draft.CreditAccountId, draft.DebitLocal, 0D)})

        ' A non-null review diverts the save to the unposted desktop path.
        Dim desktop = ReviewDesktopDocument(c, tx, request, body)
        If desktop IsNot Nothing Then Return SaveCurrencyDesktop(c, tx, user, draft, dims, kind, offline, desktop, Nothing)

        ' The direct save passes no effective date, False and no charges, and is reported as
        ' posted.
        Dim esal = SilaReceiptEntryService.SaveWebCurrencyEsal(c, tx, draft, CType(user.UserNo, Integer), OpenShift(c, tx, user, Nothing), Nothing, False, Nothing)
        ' Tagging comes after the save because it needs the new receipt and journal ids; replacing
        ' is False, so empty dims write nothing.
        TagReceipt(c, tx, esal.DocumentType, esal.EsalID, esal.QaidID, dims, False)
        Dim result = New Outcome With {.SheetID = esal.DocumentType, .DocumentID = esal.EsalID, .DocumentNo = esal.DocumentNo, .QaidID = esal.QaidID, .Posted = True}
        ' A direct save completes the offline capture with no rejections and no review JSON.
        If offline IsNot Nothing Then CompleteOffline(c, tx, offline, "TblEsal", "EsalID", esal.EsalID, esal.DocumentType, New List(Of SilaWebRejection), result, Nothing)
        Return result
    End Function

    ' Saves a reviewed desktop currency document unposted, with the review's date and reasons.
    Private Shared Function SaveCurrencyDesktop(ByVal c As SqlClient.SqlConnection,
                                                ByVal tx As SqlClient.SqlTransaction,
                                                ByVal user As WebUser,
                                                ByVal d As SilaCurrencyEsalDraft,
                                                ByVal dims As DocDims,
                                                ByVal kind As Integer,
                                                ByVal offline As OfflineCapture,
                                                ByVal desktop As DesktopReview,
                                                Optional ByVal charges As SilaCurrencyEsalCharges = Nothing) As Outcome
        ' The shift is opened with the review, which also supplies the effective date below.
        Dim shiftId = OpenShift(c, tx, user, desktop)
        ' The True flag and the review's date mark the save as the desktop one, and any charges
        ' are passed through to it.
        Dim esal = SilaReceiptEntryService.SaveWebCurrencyEsal(c, tx, d, CType(user.UserNo, Integer), shiftId, desktop.EffectiveDate, True, charges)
        TagReceipt(c, tx, esal.DocumentType, esal.EsalID, esal.QaidID, dims, False)
        Dim result = New Outcome With {.SheetID = esal.DocumentType, .DocumentID = esal.EsalID, .DocumentNo = esal.DocumentNo, .QaidID = esal.QaidID, .Posted = False}
        ' The review's reasons and its JSON are recorded with the offline capture, along with the
        ' outcome.
        If offline IsNot Nothing Then CompleteOffline(c, tx, offline, "TblEsal", "EsalID", esal.EsalID, esal.DocumentType, DesktopCurrencyReasons(desktop), result, DesktopReviewJson(desktop))
        Return result
    End Function

    ' Optional charge lines of a desktop currency document: every line and account is validated, and
    ' the lines must balance before the legs are built.
    Private Shared Function DesktopCurrencyCharges(ByVal c As SqlClient.SqlConnection,
                                                   ByVal tx As SqlClient.SqlTransaction,
                                                   ByVal body As Newtonsoft.Json.Linq.JObject,
                                                   ByVal kind As Integer,
                                                   ByVal user As WebUser,
                                                   ByVal d As SilaCurrencyEsalDraft) As SilaCurrencyEsalCharges
        Dim t = body("charges")
        ' An absent or null charges value means no charges and returns Nothing; any other
        ' non-array is refused.
        If t Is Nothing OrElse t.Type = Newtonsoft.Json.Linq.JTokenType.Null Then Return Nothing
        If t.Type <> Newtonsoft.Json.Linq.JTokenType.Array Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "charges")

        Dim list = CType(t, Newtonsoft.Json.Linq.JArray)
        ' The number of charge lines is capped at ImportMaxDocumentRows.
        If list.Count > ImportMaxDocumentRows Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "charges")
        Dim charges As New SilaCurrencyEsalCharges
        Dim sequence = 0
        For Each item In list
            sequence += 1
            Dim line = TryCast(item, Newtonsoft.Json.Linq.JObject)
            If line Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "charges")
            ' The field path uses a zero-based index, so the first line is "charges[0]".
            Dim here = "charges[" & (sequence - 1).ToString(CultureInfo.InvariantCulture) & "]"
            Allow(line, here & ".", {"amount", "account_id", "pay_account_id", "load_on_cost", "currency_id", "rate", "note"})

            Dim ch As New SilaCurrencyEsalChargeLine With {
                .Amount = DesktopLineAmount(line, "amount", here & ".amount"),
                .TreeID = Id(line, "account_id", here & ".account_id", False),
                .PayTreeID = Id(line, "pay_account_id", here & ".pay_account_id", True),
                .LoadOnCost = Present(line, "load_on_cost") AndAlso OptionalBool(line, "load_on_cost", here & ".load_on_cost"),
                .Note = Text(line, "note", 500, here & ".note")}
            If Present(line, "currency_id") Then
                ch.CurrID = Id(line, "currency_id", here & ".currency_id", True)
                ' A rate is read only for a foreign currency; the base currency or 0 leaves
                ' CurrSarf unset.
                If ch.CurrID > 0 AndAlso ch.CurrID <> d.BaseCurrencyId Then
                    ch.CurrSarf = RateValue(line, "rate", here & ".rate")
                    ' The currency must exist and not be deleted.
                    If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblCurrency WHERE CurrID=@c AND ISNULL(Del,0)=0", "@c", CInt(ch.CurrID)) <> 1 Then _
                        Throw New SilaWebRejection("WEB_CURRENCY_MISMATCH", here & ".currency_id")
                End If
            End If

            ' Each named account must be a live leaf account.
            For Each acc In {New KeyValuePair(Of String, Long)("account_id", ch.TreeID),
                             New KeyValuePair(Of String, Long)("pay_account_id", ch.PayTreeID)}
                ' An account with id 0 is skipped; otherwise it must be undeleted and have no
                ' undeleted child account.
                If acc.Value > 0 AndAlso
                   CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblTree t WHERE t.TreeID=@a AND ISNULL(t.Del,0)=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblTree k WHERE k.TreeParentID=t.TreeID AND ISNULL(k.Del,0)=0)", "@a", CInt(acc.Value)) <> 1 Then _
                    Throw New SilaWebRejection("WEB_ACCOUNT_UNAVAILABLE", here & "." & acc.Key)
            Next
            charges.Lines.Add(ch)
        Next
        ' Validate returns an empty string when the lines balance; any message is kept as the
        ' inner exception of the rejection.
        Dim balanceError = SilaCurrencyEsalChargeService.Validate(charges.Lines, kind = 19, d.BaseCurrencyId)
        If balanceError <> "" Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "charges", New InvalidOperationException(balanceError))
        ' Legs are built only from lines that passed validation.
        charges.Legs = SilaCurrencyEsalChargeService.BuildLegs(charges.Lines, kind = 19, d.BaseCurrencyId)
        ' Kind 20 uses the draft's debit cost center for the cash side; every other kind uses the
        ' credit cost center.
        charges.CashCostId = If(kind = 20, d.DebitCostCenterId, d.CreditCostCenterId)
        charges.UserNo = CType(user.UserNo, Integer)
        Return charges
    End Function

End Class
