' Builds and saves account-settlement journal entries, checks receipt accounts and invoice lines
' against database settings, and sends account claim or statement messages by SMS or WhatsApp.
' Every method works on a caller-supplied SqlConnection and SqlTransaction, so all reads and
' writes join the caller's transaction. Failures are reported by throwing SilaWebRejection with a
' code and a field path. SaveSettlement uses SettlementLine, CardFeePercent and BaseCurrency to
' assemble a draft before handing it to VelratoJournalEntryService. SendAccountMessage keeps one
' sila_web.MessageAction row per RequestID, so a repeated request is resumed or checked for
' conflict instead of starting over.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Globalization.CultureInfo
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Saves a settlement journal against the user's cashbox, or the card cashbox when card is
    ''' True. When request is Nothing or not a desktop row, no offline capture is involved. The
    ''' returned Outcome always has Posted set to False.
    ''' </summary>
    Private Shared Function SaveSettlement(
        c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject, card As Boolean,
        Optional request As DataRow = Nothing) As Outcome
        Dim desktop = request IsNot Nothing AndAlso IsDesktopRow(request)
        Allow(body, "", If(desktop, SettlementDesktopFields, SettlementFields))
        Demand(user, If(card, "receipts.cardsettlement.create", "receipts.cashsettlement.create"), "kind")
        ' The same kind value feeds both the offline duplicate lookup and the Sheet lookup, so the
        ' two must agree.
        Const kind = 11
        Dim capture As OfflineCapture = Nothing
        If desktop Then
            capture = OfflineOf(body)
            If capture Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "offline")
            ' The capture is stamped onto the request before the duplicate check. On a replay, the
            ' earlier outcome is returned and no new journal is built.
            StampOffline(c, tx, request, capture)
            Dim replay = OfflineDuplicate(c, tx, request, capture, "journal", kind)
            If replay IsNot Nothing Then Return replay
        End If
        Dim review = If(desktop, ReviewDesktopDocument(c, tx, request, body), Nothing)
        Dim sh = Sheet(c, tx, user, Id(body, "sheet_id", "sheet_id", False), kind)
        Dim account = Convert.ToInt32(
            VelratoStoreRepository.Scalar(c, tx, "SELECT ISNULL(" & If(card, "CardKhazenaID", "KhazenaID") & ",0) " &
                                       "FROM dbo.TblUser WHERE UserNo=@u", "@u", user.UserNo), InvariantCulture)
        If account <= 0 Then Throw New SilaWebRejection("WEB_SETTLEMENT_CASHBOX_REQUIRED", "kind")
        ' Only the first TblTreeStatic row by IDNumber is used. Null tree ids become 0.
        Dim ds = VelratoStoreRepository.Table(c, tx,
            "SELECT TOP(1) ISNULL(TreeID_EradKhazena,0) EradKhazena,ISNULL(TreeID_EradCard,0) EradCard," &
            "ISNULL(TreeID_AjezFaied,0) AjezFaied,ISNULL(TreeID_CardMasrof,0) CardMasrof FROM dbo.TblTreeStatic ORDER BY IDNumber")
        If ds.Rows.Count = 0 Then Throw New SilaWebRejection("WEB_SETTLEMENT_SETUP", "kind")
        Dim treeStatic = ds.Rows(0)
        Dim settlementAccount = Convert.ToInt32(treeStatic(If(card, "EradCard", "EradKhazena")), InvariantCulture)
        Dim offsetAccount = Convert.ToInt32(treeStatic("AjezFaied"), InvariantCulture)
        Dim costAccount = Convert.ToInt32(treeStatic("CardMasrof"), InvariantCulture)
        If settlementAccount <= 0 OrElse offsetAccount <= 0 OrElse
            Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx,
                "SELECT COUNT(*) FROM dbo.TblTree WHERE TreeID=@e", "@e", settlementAccount), InvariantCulture) <> 1 Then _
            Throw New SilaWebRejection("WEB_SETTLEMENT_SETUP", "kind")
        ' The account must be a single non-deleted tree row. Its TreeMelsavel value becomes
        ' originalBalance, which is compared against what was handed over.
        Dim at = VelratoStoreRepository.Table(c, tx,
            "SELECT ISNULL(TreeName,N'') TreeName,ISNULL(TreeMelsavel,0) TreeMelsavel FROM dbo.TblTree " &
            "WHERE TreeID=@t AND ISNULL(Del,0)=0", "@t", account)
        If at.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_ACCOUNT_UNAVAILABLE", "kind")
        Dim accountName = Convert.ToString(at.Rows(0)("TreeName"), InvariantCulture)
        Dim originalBalance = Convert.ToDecimal(at.Rows(0)("TreeMelsavel"), InvariantCulture)
        Dim delivered = Amount(body, "delivered", "delivered", True)
        If delivered <= 0D Then Throw New SilaWebRejection("WEB_AMOUNT_REQUIRED", "delivered")
        Dim remaining = Amount(body, "remaining", "remaining", False)
        Dim feeAmount As Decimal = 0D
        If card AndAlso costAccount > 0 Then
            Dim percent = CardFeePercent(c, tx, user)
            ' The fee is rounded to 3 decimals away from zero. Example: a percent of 2.5 with
            ' delivered 400 gives 0.025 × 400 = 10.000.
            If percent <> 0D Then feeAmount = Decimal.Round((percent / 100D) * delivered, 3, MidpointRounding.AwayFromZero)
        End If
        ' Example: delivered 900, remaining 50 and originalBalance 1000 give a balance of -50.
        ' That takes the ElseIf branch, which debits offsetAccount 50 and credits the account 50.
        Dim balance = delivered + remaining - originalBalance
        ' A desktop review's EffectiveDate wins; otherwise the current time is used. The date is
        ' formatted as dd/MM/yyyy with the invariant culture for the notes.
        Dim documentDate = If(review IsNot Nothing AndAlso review.EffectiveDate.HasValue, review.EffectiveDate.Value, DateTime.Now)
        Dim effectiveDate = documentDate.ToString("dd/MM/yyyy", InvariantCulture)
        Dim note = "تسوية حسـاب: " & accountName
        Dim comment = Text(body, "note", 500, "note")
        ' The sheet's QaidTreeCostID is preferred. The user's TreeCostID is used when that value
        ' is zero or negative.
        Dim costCenter = Convert.ToInt32(NumberOf(sh, "QaidTreeCostID"))
        If costCenter <= 0 Then costCenter = user.TreeCostID
        Dim draft = New SilaJournalEntryDraft() With {
            .SheetId = CInt(sh("SheetID")),
            .SheetName = CStr(sh("SheetName")),
            .SheetTblNoName = Convert.ToString(sh("TblNoName")),
            .Note = "تسوية حسـاب: " & accountName & " حتي تاريخ: " & effectiveDate &
                If(comment <> "", " - " & comment, ""),
            .CurrID = BaseCurrency(c, tx),
            .CurrSarf = 1D,
            .CostCenterId = costCenter}
        ' The account is credited with the full delivered amount. The settlement account is
        ' debited with delivered minus the fee, and the fee goes to the cost account, so debits
        ' equal credits. Example: delivered 400 and fee 10 give a 400 credit against debits of 390
        ' and 10.
        draft.Lines.Add(SettlementLine("credit", account, delivered, note))
        draft.Lines.Add(SettlementLine("debit", settlementAccount, delivered - feeAmount, note))
        If feeAmount <> 0D Then draft.Lines.Add(SettlementLine("debit", costAccount, feeAmount, note))
        ' A surplus debits the account and credits the offset account by the same amount. A
        ' shortfall reverses both sides, so every pair stays balanced.
        If balance > 0D Then
            Dim additionalNote = "زيادة في إيراد " & accountName & " يوم " & effectiveDate
            draft.Lines.Add(SettlementLine("debit", account, balance, additionalNote))
            draft.Lines.Add(SettlementLine("credit", offsetAccount, balance, additionalNote))
        ElseIf balance < 0D Then
            Dim missingNote = "عجز في إيراد " & accountName & " يوم " & effectiveDate
            draft.Lines.Add(SettlementLine("debit", offsetAccount, -balance, missingNote))
            draft.Lines.Add(SettlementLine("credit", account, -balance, missingNote))
        End If
        Dim dims = ResolveDimensions(c, tx, user, body, "", Nothing)
        ' One dimension set is built per draft line, all from the same dims, so the list has the
        ' same count and order as draft.Lines.
        Dim lineDimensions = draft.Lines.Select(Function(l) DimensionsForDocument(dims)).ToList
        Dim shiftId = OpenShift(c, tx, user, review)
        ' DocumentDate is set only when the review has a date; otherwise the draft keeps its own
        ' value.
        If review IsNot Nothing AndAlso review.EffectiveDate.HasValue Then draft.DocumentDate = review.EffectiveDate
        Dim saved = VelratoJournalEntryService.SaveWebJournal(
            c, tx, draft, CInt(user.UserNo), shiftId)
        ' Tagging needs the QaidID that the save returns, so it must come after SaveWebJournal.
        TagJournal(c, tx, saved.QaidID, dims.BranchID, lineDimensions, False)
        Dim accepted = New Outcome() With {.SheetID = saved.DocumentType, .DocumentID = saved.QaidMalyID,
                                           .DocumentNo = saved.DocumentNo, .QaidID = saved.QaidID,
                                           .Posted = False}
        ' For desktop requests, the capture is completed after the save so it can point at the new
        ' TblQaidMaly row and document type.
        If capture IsNot Nothing Then _
            CompleteOffline(c, tx, capture, "TblQaidMaly", "QaidMalyID", saved.QaidMalyID, saved.DocumentType,
                            DesktopSettlementReasons(review), accepted, DesktopReviewJson(review))
        Return accepted
    End Function

    ''' <summary>
    ''' Decimal.Round with no mode uses banker's rounding (MidpointRounding.ToEven), unlike the
    ''' AwayFromZero fee rounding. Values already at 3 decimals pass through unchanged, while 0.0005
    ''' would become 0.000.
    ''' </summary>
    Private Shared Function SettlementLine(
        side As String, account As Integer, value As Decimal, note As String) As SilaJournalEntryLineDraft
        Return New SilaJournalEntryLineDraft() With {
            .Side = side, .AccountId = account, .Amount = Decimal.Round(value, 3), .Note = note}
    End Function

    ''' <summary>
    ''' Takes CardMasrofNisba from the TblProgSetting row whose ProgGroupNo matches the user's
    ''' group, or else the row with the lowest IDNumber. "%" and whitespace are stripped, so " 2.5%
    ''' " parses to 2.5. Null or unparseable text gives 0, which adds no fee.
    ''' </summary>
    Private Shared Function CardFeePercent(c As SqlConnection, tx As SqlTransaction, user As WebUser) As Decimal
        Dim value = VelratoStoreRepository.Scalar(c, tx,
            "SELECT TOP(1) CONVERT(nvarchar(50),CardMasrofNisba) FROM dbo.TblProgSetting " &
            "ORDER BY CASE WHEN ISNULL(ProgGroupNo,0)=@g THEN 0 ELSE 1 END,IDNumber", "@g", user.GroupNo)
        If value Is Nothing OrElse IsDBNull(value) Then Return 0D
        Dim parsed As Decimal
        Return If(Decimal.TryParse(Convert.ToString(value, InvariantCulture).Replace("%", "").Trim(),
                                   NumberStyles.Number, InvariantCulture, parsed), parsed, 0D)
    End Function

    ''' <summary>
    ''' Reads only the group-0 settings row. A missing row, null, or any value of 0 or less falls
    ''' back to currency 1.
    ''' </summary>
    Private Shared Function BaseCurrency(c As SqlConnection, tx As SqlTransaction) As Integer
        Dim value = VelratoStoreRepository.Scalar(c, tx,
            "SELECT TOP(1) ISNULL(CurrID,1) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 " &
            "ORDER BY IDNumber")
        Return If(value Is Nothing OrElse IsDBNull(value) OrElse
                  Convert.ToInt32(value, InvariantCulture) <= 0, 1, Convert.ToInt32(value, InvariantCulture))
    End Function

    Private Shared Sub RequireReceiptAccount(
        c As SqlConnection, tx As SqlTransaction, sh As DataRow, kind As Integer, account As Integer, canOverrideBookGroup As Boolean)
        Dim primary = Convert.ToInt64(NumberOf(sh, If(kind = 8, "EsalTreeID_da", "EsalTreeID_ma")))
        Dim backup = Convert.ToInt64(NumberOf(sh, If(kind = 8, "EsalTreeID_da2", "EsalTreeID_ma2")))
        Dim sql = "SELECT COUNT(*) FROM dbo.TblTree t " &
            "WHERE t.TreeID=@a AND ISNULL(t.Del,0)=0 AND ISNULL(t.HideTree,0)=0 AND " &
            "NOT EXISTS(SELECT 1 FROM dbo.TblTree k WHERE k.TreeParentID=t.TreeID AND ISNULL(k.Del,0)=0) AND " &
            "(@p1=0 OR t.TreeParentID IN(@p1,@p2))"
        If CountOf(c, tx, sql, "@a", account, "@p1", If(canOverrideBookGroup, 0L, primary), "@p2", backup) <> 1 Then _
            Throw New SilaWebRejection("WEB_ACCOUNT_UNAVAILABLE", "account_id")
    End Sub

    Private Shared Sub RequireRestaurantReceiptLimit(
        c As SqlConnection, tx As SqlTransaction, user As WebUser, kind As Integer, account As Integer, amount As Decimal,
        Optional review As List(Of SilaWebRejection) = Nothing)
        ' The check runs only when SystemEdit_Resturant is 1 and the user lacks the
        ' skip-max-balance permission.
        If NumberOf(ProgRow(c, tx, user), "SystemEdit_Resturant") <> 1D OrElse user.Can("inventory.skipmaxbalance.access") Then Return
        Dim parent = VelratoStoreRepository.Table(c, tx,
            "WITH edges AS (" & CardParentRows(c, tx, False) & ") SELECT ISNULL(e.ParentID,0) TreeParentID,ISNULL(t.TreeMelsavel,0) TreeMelsavel," &
            "(SELECT TOP(1) ISNULL(TreeID_Customer,0) FROM dbo.TblTreeStatic ORDER BY IDNumber) CustomerRoot " &
            "FROM dbo.TblTree t JOIN edges e ON e.TreeID=t.TreeID WHERE t.TreeID=@a", "@a", account)
        ' Accounts missing from the CardParentRows edges, or whose parent is not the configured
        ' customer root, are not limited.
        If parent.Rows.Count <> 1 Then Return
        Dim row = parent.Rows(0)
        Dim customerRoot = NumberOf(row, "CustomerRoot")
        If customerRoot <= 0D OrElse NumberOf(row, "TreeParentID") <> customerRoot Then Return
        ' Kind 8 subtracts and rejects a result below zero; kind 9 adds and rejects a result above
        ' zero. Other kinds never reject. Example: TreeMelsavel 100, kind 8 and amount 150 give
        ' -50, which is rejected.
        Dim finalBalance = If(kind = 8,
            NumberOf(row, "TreeMelsavel") - amount, NumberOf(row, "TreeMelsavel") + amount)
        If (kind = 8 AndAlso finalBalance < 0D) OrElse (kind = 9 AndAlso finalBalance > 0D) Then
            ' When a review list is given, the rejection is collected there instead of being
            ' thrown.
            If review Is Nothing Then Throw New SilaWebRejection("WEB_RECEIPT_OVER_BALANCE", "amount")
            review.Add(New SilaWebRejection("WEB_RECEIPT_OVER_BALANCE", "amount"))
        End If
    End Sub

    ''' <summary>
    ''' Validates invoice draft lines for car-tracked items and barcodes. It also writes dimension
    ''' values and barcode text back into draft.Items, so callers see a changed draft.
    ''' </summary>
    Private Shared Sub RequireWebSafeLines(
        c As SqlConnection, tx As SqlTransaction, user As WebUser, sh As DataRow, draft As VelratoInvoiceEntryDraft,
        Optional selfDocumentId As Long = 0, Optional selfSheetId As Integer = 0)
        If draft Is Nothing OrElse draft.Items.Count = 0 Then Return
        Dim r = ProgRow(c, tx, user)
        Dim barcodes = NumberOf(r, "SystemEdit_Car") = 1D
        Dim externalNames = NumberOf(r, "ShowAlbaad") = 1D OrElse NumberOf(sh, "ShowAlbaad") = 1D
        ' Nothing is checked unless car barcodes or external names are turned on in the program
        ' row or the sheet.
        If Not barcodes AndAlso Not externalNames Then Return
        Dim seenBarcodes As New HashSet(Of Long)
        For i = 0 To draft.Items.Count - 1
            Dim itemId = draft.Items(i).ItemId,
                path = "lines[" & i.ToString(InvariantCulture)
            ' An item with a non-blank CarIDNo must have both UnitKmia and FatoraKmia equal to 1.
            If barcodes AndAlso
                CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblItem WHERE ItemID=@i AND " &
                                "LTRIM(RTRIM(ISNULL(CONVERT(nvarchar(200),CarIDNo),N'')))<>N''",
                        "@i", itemId) > 0 AndAlso
                (draft.Items(i).UnitKmia <> 1D OrElse draft.Items(i).FatoraKmia <> 1D) Then _
                Throw New SilaWebRejection("WEB_CAR_QUANTITY_ONE", path & "].quantity")
            Dim barcodeId = draft.Items(i).BarcodeId
            ' Barcodes that DesktopSlabOwned reports as owned by this document skip all barcode
            ' checks.
            If barcodeId <> 0L AndAlso Not DesktopSlabOwned(c, tx, draft, i, selfDocumentId, selfSheetId) Then
                Dim field = path & "].barcode_id"
                ' Barcode lines are allowed only with external names on, and each barcode may
                ' appear only once per draft.
                If Not externalNames Then Throw New SilaWebRejection("WEB_FIELD_NOT_AVAILABLE", field)
                If Not seenBarcodes.Add(barcodeId) Then Throw New SilaWebRejection("WEB_DUPLICATE_LINE", field)
                ' UPDLOCK with HOLDLOCK keeps the barcode row locked until the transaction ends,
                ' so the sold check and the later save see the same row state.
                Dim found = VelratoStoreRepository.Table(c, tx,
                    "SELECT TOP(1) b.BarcodeID,ISNULL(b.ItemID,0) ItemID," &
                    "LTRIM(RTRIM(ISNULL(CONVERT(nvarchar(200),b.ItemBarcode),N''))) ItemBarcode," &
                    "ISNULL(TRY_CONVERT(decimal(18,3),b.Altol),0) Altol,ISNULL(TRY_CONVERT(decimal(18,3),b.Alard),0) Alard," &
                    "ISNULL(TRY_CONVERT(decimal(18,3),b.Alertefa),0) Alertefa,ISNULL(b.BarcodeSale,0) BarcodeSale " &
                    "FROM dbo.TblBarcode b WITH(UPDLOCK,HOLDLOCK) WHERE b.BarcodeID=@b", "@b", barcodeId)
                If found.Rows.Count <> 1 OrElse Convert.ToInt64(NumberOf(found.Rows(0), "ItemID")) <> itemId Then _
                    Throw New SilaWebRejection("WEB_BARCODE_NOT_ITEM", field)
                Dim barcodeRow = found.Rows(0)
                ' A single-sale barcode may not appear on any other non-deleted invoice. The
                ' current document and sheet pair is excluded so an edit does not clash with
                ' itself.
                If Convert.ToInt64(barcodeRow("BarcodeSale")) = 1L AndAlso
                    CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblFatoraHaraka h JOIN dbo.TblFatora f " &
                                   "ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType " &
                                   "WHERE h.CysarexBarcodeID=@b AND ISNULL(f.Del,0)=0 AND NOT(h.FatoraID=@d AND h.DocumentType=@s)",
                            "@b", barcodeId, "@d", selfDocumentId, "@s", selfSheetId) > 0 Then _
                    Throw New SilaWebRejection("WEB_BARCODE_SOLD", field)
                Dim length = Convert.ToDecimal(barcodeRow("Altol"), InvariantCulture)
                Dim width = Convert.ToDecimal(barcodeRow("Alard"), InvariantCulture)
                Dim height = Convert.ToDecimal(barcodeRow("Alertefa"), InvariantCulture)
                Dim sized = length <> 0D OrElse width <> 0D OrElse height <> 0D
                Dim pieces = If(sized, 1D, 0D)
                Dim expected = If(length = 0D, 1D, length) * If(width = 0D, 1D, width) *
                    If(height = 0D, 1D, height) * If(pieces = 0D, 1D, pieces)
                If draft.Items(i).FatoraKmia <> expected Then _
                    Throw New SilaWebRejection("WEB_DIMENSION_QUANTITY", path & "].quantity")
                draft.Items(i).DimLength = length
                draft.Items(i).DimWidth = width
                draft.Items(i).DimHeight = height
                draft.Items(i).DimCount = pieces
                draft.Items(i).BarcodeText = CStr(barcodeRow("ItemBarcode"))
                If Not sized Then draft.Items(i).BarcodeId = 0L
            End If
        Next
        ' The sub-pack check applies only to DocumentType 1 sheets with external names, at least
        ' one checked barcode, and sub-packs ready.
        If Not externalNames OrElse seenBarcodes.Count = 0 OrElse
            Convert.ToInt64(NumberOf(sh, "DocumentType")) <> 1 OrElse Not VelratoSlabSubPacks.IsReady(c, tx) Then Return
        ' The ids are Long values formatted with the invariant culture, so the IN list holds only
        ' numeric text.
        Dim ids = String.Join(",", seenBarcodes.Select(Function(id) id.ToString(InvariantCulture)))
        ' Rejects the draft when an unsold barcode that shares ItemID and SubPackCode with a
        ' chosen barcode is left off it. Every sibling sub-pack must be sold together.
        If CountOf(c, tx,
            "SELECT COUNT(*) FROM dbo.TblBarcode t JOIN dbo.TblBarcode s " &
            "ON s.ItemID=t.ItemID AND s.SubPackCode=t.SubPackCode WHERE t.BarcodeID IN (" & ids & ") " &
            "AND t.SubPackCode IS NOT NULL AND ISNULL(s.BarcodeSale,0)=0 AND s.BarcodeID NOT IN (" & ids & ")") > 0 Then _
            Throw New SilaWebRejection("WEB_SUBPACK_INCOMPLETE", "lines")
    End Sub

    ''' <summary>
    ''' Claims may go by SMS or WhatsApp, while statements go only by WhatsApp. SMS returns status
    ''' "sent" after a synchronous send, and WhatsApp returns "queued" after a job is enqueued.
    ''' </summary>
    Private Shared Function SendAccountMessage(
        c As SqlConnection, tx As SqlTransaction, row As DataRow, user As WebUser, body As JObject,
        connectionString As String, isClaim As Boolean) As Outcome
        Allow(body, "", If(isClaim, ClaimMessageFields, StatementMessageFields))
        Dim requestId = CType(row("RequestID"), Guid), kind = CStr(row("Kind"))
        Dim channel = Text(body, "channel", 10, "channel")
        If channel <> "sms" AndAlso channel <> "whatsapp" Then _
            Throw New SilaWebRejection("WEB_MESSAGE_CHANNEL_INVALID", "channel")
        If Not isClaim AndAlso channel <> "whatsapp" Then _
            Throw New SilaWebRejection("WEB_MESSAGE_CHANNEL_INVALID", "channel")
        RequireChannel(c, tx, user, channel, connectionString)
        Dim account = LoadMessageAccount(c, tx, user, Id(body, "account_id", "account_id", True), isClaim)
        Dim fromDate, toDate As DateTime
        Dim statement = False
        If isClaim Then
            toDate = DateOf(body, "as_of", "as_of", False)
            ' Comparing a DateTime to Nothing tests for its default value, which here means as_of
            ' was not supplied.
            If toDate = Nothing Then toDate = DateTime.Today
            If toDate > DateTime.Today Then Throw New SilaWebRejection("WEB_DATE_INVALID", "as_of")
            ' Attaching a statement requires WhatsApp, the account-movement permission, and a
            ' statement_from no later than as_of and at most 366 days before it. Without an
            ' attachment, statement_from must be absent.
            If body("attach_statement") IsNot Nothing AndAlso body("attach_statement").Type <> JTokenType.Null Then _
                statement = Bool(body, "attach_statement", "attach_statement")
            If statement Then
                If channel <> "whatsapp" Then _
                    Throw New SilaWebRejection("WEB_MESSAGE_ATTACH_WHATSAPP_ONLY", "attach_statement")
                Demand(user, "accounting.accountmovement.access", "attach_statement")
                fromDate = DateOf(body, "statement_from", "statement_from", True)
                If fromDate > toDate OrElse (toDate - fromDate).TotalDays > 366 Then _
                    Throw New SilaWebRejection("WEB_DATE_INVALID", "statement_from")
            ElseIf DateOf(body, "statement_from", "statement_from", False) <> Nothing Then
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "statement_from")
            End If
        Else
            fromDate = DateOf(body, "from", "from", True)
            toDate = DateOf(body, "to", "to", True)
            ' Example: from and to that are 367 days apart are rejected, as is a to date earlier
            ' than from.
            If toDate < fromDate OrElse (toDate - fromDate).TotalDays > 366 Then _
                Throw New SilaWebRejection("WEB_DATE_INVALID", "to")
            statement = True
        End If
        ' A capture saved by an earlier attempt with this RequestID is read before the ledger is
        ' consulted.
        Dim capture = ReadFinancialMessage(connectionString, requestId, user, account, channel, kind)
        Dim ledger = VelratoStoreRepository.Table(
            c, tx, "SELECT * FROM sila_web.MessageAction WHERE RequestID=@r", "@r", requestId)
        ' With an existing ledger row, ResumeMessage may return a finished outcome. Otherwise the
        ' stored capture must match the ledger's recipient and text, or the request conflicts.
        If ledger.Rows.Count = 1 Then
            Dim resumed = ResumeMessage(c, tx, connectionString, ledger.Rows(0), account, isClaim)
            If resumed IsNot Nothing Then Return resumed
            If capture Is Nothing Then Throw New SilaWebRejection("WEB_REPORT_SOURCE_UNAVAILABLE", "")
            Dim recipient = CStr(ledger.Rows(0)("Recipient")),
                ledgerMessage = CStr(ledger.Rows(0)("MessageText"))
            If recipient <> capture.Recipient OrElse ledgerMessage <> capture.Message Then _
                Throw New SilaWebRejection("WEB_REQUEST_CONFLICT", "")
        Else
            ' A new request checks the quota first. A capture is built only if none was saved, and
            ' SaveFinancialMessage stores it before MarkMessage writes the ledger row.
            RequireMessageQuota(c, tx, account.TreeID, channel, kind)
            If capture Is Nothing Then
                Dim authority = SilaAiArtifactAuthority.Capture(connectionString, user.UserNo, user.Dims.SessionID)
                Dim nativeStatement As SilaWebNativeStatement = Nothing,
                    amount As Decimal,
                    currency = ""
                If isClaim AndAlso Not statement Then
                    ' A plain claim reads a single claim amount. A statement sums the
                    ' __Number_TreeMelsavel amounts of the statement's first two rows.
                    amount = ReadNativeClaimAmount(connectionString, user, account, toDate, currency)
                Else
                    nativeStatement = SilaScopedAccountBalance.ReadWebStatement(
                        connectionString, user.Dims.SessionID, user.UserNo, account.TreeID,
                        fromDate, toDate, Nothing, 0, Nothing, Nothing, "accounting.accountmovement", False, True)
                    amount = nativeStatement.Amount(0, "__Number_TreeMelsavel") + nativeStatement.Amount(1, "__Number_TreeMelsavel")
                    currency = nativeStatement.CurrencyName
                End If
                ' A claim needs a positive amount; a statement-only message does not.
                If isClaim AndAlso amount <= 0D Then Throw New SilaWebRejection("WEB_MESSAGE_NO_DEBT", "account_id")
                capture = New FinancialMessageCapture() With {
                    .Authority = authority, .Recipient = MessageRecipient(account, channel),
                    .FileName = If(statement, SafeAttachmentName("كشف حساب " & account.TreeNum), ""),
                    .Message = MessageText(
                    c, tx, user, account, channel, isClaim, amount, currency,
                    Text(body, "message", 1000, "message"))
                }
                If statement Then capture.Pdf = SilaWebPrints.RenderCapturedStatementForMessage(
                    connectionString, user.UserNo, user.Dims.SessionID, nativeStatement)
                ' A statement message must carry a non-empty rendered PDF.
                If statement AndAlso (capture.Pdf Is Nothing OrElse capture.Pdf.Length = 0) Then _
                    Throw New SilaWebRejection("WEB_PRINT_FAILED", "")
                SaveFinancialMessage(connectionString, requestId, user, account, channel, kind, capture, amount)
            End If
            MarkMessage(
                connectionString, requestId, user.UserNo, kind, channel, account.TreeID, capture.Recipient, capture.Message)
        End If
        ' The authority captured when the message was built must still be current when sending,
        ' including for resumed requests.
        If Not SilaAiArtifactAuthority.IsCurrent(capture.Authority) Then
            Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        End If
        If channel = "sms" Then
            Dim sms As New VelratoSmsDebtRow() With {
                .SMS_TreeName = account.TreeName, .SMS_TreeMelsavel = 0D, .SMS_MobileNo = capture.Recipient,
                .SMS_CurrName = "", .SMS_CustomMessage = capture.Message}
            Dim sent = SendSms(c, tx, user, connectionString, sms)
            ' Success means exactly one message sent. Otherwise the first log note is stored as
            ' the failure reason before throwing.
            If sent Is Nothing OrElse sent.SentCount <> 1 Then
                Dim providerReason = If(sent Is Nothing OrElse sent.LogRows Is Nothing OrElse
                    sent.LogRows.Count <= 0, "", If(sent.LogRows(0).Note, ""))
                FinishMessage(connectionString, requestId, "failed", 0, "WEB_SMS_PROVIDER_FAILED", providerReason)
                Throw New SilaWebRejection("WEB_SMS_PROVIDER_FAILED", "channel")
            End If
            FinishMessage(connectionString, requestId, "sent", 0, "", "")
            Return MessageOutcome(account, channel, isClaim, "sent", capture.Recipient)
        End If
        Dim jobId As Long
        Try
            Dim attachment = FinancialAttachment(capture)
            jobId = EnqueueWhatsApp(connectionString, user, requestId, capture.Recipient, capture.Message,
                                    "VelratoWeb.Financial", "account:" & account.TreeID.ToString(InvariantCulture),
                                    attachment)
        Catch ex As Exception When TypeOf ex IsNot SqlException
            Dim rejection = TryCast(ex, SilaWebRejection)
            FinishMessage(connectionString, requestId, "failed", 0,
                          If(rejection IsNot Nothing, rejection.Code, "WEB_MESSAGE_FAILED"), "")
            Throw
        End Try
        ' The job id from the WhatsApp queue is stored with the queued status.
        FinishMessage(connectionString, requestId, "queued", jobId, "", "")
        Return MessageOutcome(account, channel, isClaim, "queued", capture.Recipient)
    End Function
End Class
