' Validates and executes web requests that create account transactions and journal entries, and
' holds shared checks used by document edit paths. Every query runs on the caller's connection and
' transaction, so these checks and writes commit or roll back together. AccountTransaction
' resolves the counter account, builds a payload and confirms it through
' SilaAccountTransactionService under the web user's identity. SaveJournal builds a draft through
' PrepareJournal and merges desktop review reasons. It then saves the journal, tags it and posts
' it only when nothing was rejected. The remaining helpers check document origin, ownership, edit
' stamps, open shifts and program settings.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions
Imports FenmeZoDll
Imports Newtonsoft.Json.Linq
Imports TreeDll

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Turns an account transaction request into a confirmed row; the request's RequestID becomes
    ''' the payload's RowUuid, and a result reported as already confirmed comes back with
    ''' NoSideEffects set.
    ''' </summary>
    Private Shared Function AccountTransaction(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject,
                                               request As DataRow, connectionString As String) As Outcome
        Allow(body, "", AccountTxnFields)
        Demand(user, AccountTxnKey, "kind")
        ' The field whitelist and permission checks run first, so their rejections take precedence
        ' over a missing request row.
        If request Is Nothing Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "kind")

        Dim accountId As Integer = Id(body, "account_id", "account_id", True)
        Dim counterId As Integer = Id(body, "counter_id", "counter_id", False)
        Dim categoryId As Integer = Id(body, "category_id", "category_id", False)
        ' A category overrides the counter account with its own TreeID. For example, category 7
        ' with TreeID 450 and counter_id 0 gives counterId 450. A counter_id of 450 is accepted,
        ' but 451 is rejected on counter_id.
        If categoryId > 0 Then
            Dim treeOfCategory = VelratoStoreRepository.Scalar(c, tx,
                "IF OBJECT_ID(N'dbo.TblAccountTxnCategory',N'U') IS NULL SELECT NULL ELSE SELECT TOP(1) TreeID FROM dbo.TblAccountTxnCategory WHERE CategoryID=@k AND Del=0",
                "@k", categoryId)
            ' A missing category table, a missing or deleted category, or a non-positive TreeID
            ' all reject on category_id, because the query then returns NULL or no row.
            If treeOfCategory Is Nothing OrElse IsDBNull(treeOfCategory) OrElse Convert.ToInt64(treeOfCategory, CultureInfo.InvariantCulture) <= 0 Then
                Throw New SilaWebRejection("WEB_ACCTXN_COUNTER", "category_id")
            End If
            Dim treeOfThisCategory As Integer = CInt(Convert.ToInt64(treeOfCategory, CultureInfo.InvariantCulture))
            If counterId > 0 AndAlso counterId <> treeOfThisCategory Then
                Throw New SilaWebRejection("WEB_ACCTXN_COUNTER", "counter_id")
            End If
            counterId = treeOfThisCategory
        End If
        ' Without a category, counter_id is read as optional and so is 0 when absent; this is
        ' where its absence is rejected.
        If counterId <= 0 Then Throw New SilaWebRejection("WEB_ID_REQUIRED", "counter_id")
        Dim txnAmount As Decimal = SignedAmount(body, "amount", "amount")
        Dim note As String = Text(body, "note", 500, "note")
        If note = "" Then Throw New SilaWebRejection("WEB_NOTE_REQUIRED", "note")
        Dim txnDate As Date = DateOf(body, "date", "date", True)
        Dim currencyId As Integer = Id(body, "currency_id", "currency_id", False)
        ' The rate is read only when the key is present; otherwise 0 is passed on as CurrSarf.
        Dim bookRate As Decimal = If(Present(body, "rate"), Amount(body, "rate", "rate", True), 0D)
        Dim dims = ResolveDimensions(c, tx, user, body, "", Nothing)
        Dim payload As New SilaAccountTxnPayload With {
            .RowUuid = CType(request("RequestID"), Guid),
            .AccountTreeID = accountId,
            .CounterTreeID = counterId,
            .CategoryID = categoryId,
            .TxnDate = txnDate,
            .Note = note,
            .Amount = txnAmount,
            .CurrID = currencyId,
            .CurrSarf = bookRate,
            .CostCenterID = Id(body, "cost_center_id", "cost_center_id", False),
            .ProjectID = dims.ProjectID,
            .ProjectItemID = dims.ProjectItemID,
            .PreferredSheetID = Id(body, "sheet_id", "sheet_id", False),
            .BranchID = dims.BranchID,
            .ShiftID = OpenShift(c, tx, user, Nothing)
        }
        Dim rights = AccountTxnRightsOf(c, tx, user)
        Dim result As SilaAccountTxnResult = Nothing
        ' The service call runs inside RunAsWebUser, and result is set only inside the lambda, so
        ' a call that never assigns it is caught by the Nothing check below.
        RunAsWebUser(c, tx, user, connectionString,
            Sub() result = SilaAccountTransactionService.ConfirmRowWithin(c, tx, connectionString, payload, user.UserNo, dims.BranchID, rights),
            "WEB_ACCTXN_REFUSED")
        If result Is Nothing Then Throw New SilaWebRejection("WEB_ACCTXN_REFUSED", "")
        ' A concurrency conflict is reported as a changed document on amount; every other failure
        ' is mapped from result.Code by AccountTxnRefusal.
        If Not result.Succeeded Then
            If result.Conflict Then Throw New SilaWebRejection("WEB_DOCUMENT_CHANGED", "amount")
            Throw AccountTxnRefusal(result.Code)
        End If
        ' Result kind 11 yields an unposted outcome in the "journal" family; any other kind is
        ' reported as posted in the LockFamilyReceipt family.
        Return New Outcome With {
            .SheetID = result.SheetID,
            .DocumentID = result.DocumentID,
            .DocumentNo = result.DocumentNo,
            .QaidID = result.QaidID,
            .Posted = result.Kind <> 11,
            .Family = If(result.Kind = 11, "journal", LockFamilyReceipt),
            .NoSideEffects = result.AlreadyConfirmed
        }
    End Function

    ''' <summary>
    ''' A request row marks a desktop call. Desktop calls use DesktopJournalFields while
    ''' desktopRequestActive is set and OfflineJournalFields otherwise, and web calls use
    ''' JournalFields.
    ''' </summary>
    Private Shared Function SaveJournal(c As SqlConnection, tx As SqlTransaction, user As WebUser, settings As DataRow,
                                        body As JObject, Optional request As DataRow = Nothing) As Outcome
        Dim desktop = request IsNot Nothing
        Allow(body, "", If(desktop, If(desktopRequestActive, DesktopJournalFields, OfflineJournalFields), JournalFields))
        DemandKind(user, "accounting.journal.access")
        Dim layer = If(desktop, OfflineOf(body), Nothing)
        ' Offline handling applies only to desktop calls. The request is stamped first, and a
        ' duplicate found by OfflineDuplicate returns its earlier outcome before any save.
        If layer IsNot Nothing Then
            StampOffline(c, tx, request, layer)
            Dim resolved = OfflineDuplicate(c, tx, request, layer, "journal", 11)
            If resolved IsNot Nothing Then Return resolved
        End If
        ' Sheet 0 lets the body choose the sheet, and cost center -1 makes PrepareJournal fall
        ' back to the sheet's branch tree or the user's cost center.
        Dim draft = PrepareJournal(c, tx, user, body, 0, -1, 0, 0D)
        Dim dims = ResolveDimensions(c, tx, user, body, "", Nothing)
        Dim lineDims = JournalLineDims(c, tx, user, body, dims, draft, Nothing)
        Dim review = ReviewDesktopDocument(c, tx, request, body)
        Dim shiftHint = OpenShift(c, tx, user, review)
        Dim rejections As New List(Of SilaWebRejection)
        ' If the draft has a date that differs from the review's effective date, that date is
        ' checked for a period lock, unless the review already reports one. If the draft has no
        ' date, the review's date is adopted. All review reasons then count as rejections.
        If review IsNot Nothing Then
            If draft.DocumentDate.HasValue Then
                If review.EffectiveDate.HasValue Then
                    If review.EffectiveDate.Value.Date <> draft.DocumentDate.Value.Date AndAlso
                       Not review.PeriodLocked AndAlso
                       DesktopPeriodLocked(c, tx, draft.DocumentDate.Value.Date) Then
                        review.Reasons.Add(New SilaWebRejection(DesktopPeriodLockedCode, "document_date"))
                    End If
                End If
            ElseIf review.EffectiveDate.HasValue Then
                draft.DocumentDate = review.EffectiveDate
            End If
            rejections.AddRange(review.Reasons)
        End If
        ' The journal is saved even when rejections exist; only posting is withheld. For example,
        ' intent "post" with one review reason saves the journal with Posted left False.
        Dim result = VelratoJournalEntryService.SaveWebJournal(c, tx, draft, CInt(user.UserNo), shiftHint)
        TagJournal(c, tx, result.QaidID, dims.BranchID, lineDims, False)
        Dim posted As Boolean = False
        If JournalIntentPost(body) AndAlso rejections.Count = 0 Then
            posted = PostSavedJournal(c, tx, user, result.DocumentType, result.QaidMalyID).Posted
        End If
        Dim saved As New Outcome With {
            .SheetID = result.DocumentType,
            .DocumentID = result.QaidMalyID,
            .DocumentNo = result.DocumentNo,
            .QaidID = result.QaidID,
            .Posted = posted
        }
        ' For offline calls the saved QaidMaly row, the rejections and the review JSON are
        ' recorded through CompleteOffline.
        If layer IsNot Nothing Then
            CompleteOffline(c, tx, layer, "TblQaidMaly", "QaidMalyID", result.QaidMalyID, result.DocumentType,
                            rejections, saved, If(review IsNot Nothing, DesktopReviewJson(review), Nothing))
        End If
        Return saved
    End Function

    ''' <summary>
    ''' Builds and validates a journal draft from the body. With fixedSheet above 0, sheet_id
    ''' becomes required and must equal it. A costCenter of 0 or more is used as given; a negative
    ''' one falls back to the sheet's QaidTreeCostID if positive, else to user.TreeCostID.
    ''' </summary>
    Private Shared Function PrepareJournal(c As SqlConnection, tx As SqlTransaction, user As WebUser,
                                           body As JObject, fixedSheet As Integer,
                                           costCenter As Integer, Optional documentCurrency As Integer = 0,
                                           Optional journalRate As Decimal = 0D) As SilaJournalEntryDraft
        Dim sheetId As Integer = Id(body, "sheet_id", "sheet_id", fixedSheet > 0)
        If fixedSheet > 0 AndAlso sheetId <> fixedSheet Then _
            Throw New SilaWebRejection("WEB_SHEET_NOT_ALLOWED", "sheet_id")
        Dim sheetRow = Sheet(c, tx, user, sheetId, 11)
        ' From here on the id read from the returned sheet row is used, not the raw body value.
        sheetId = CInt(sheetRow("SheetID"))
        Dim currencyId As Integer = Id(body, "currency_id", "currency_id", True)
        RequireBookCurrency(c, tx, CInt(NumberOf(sheetRow, "QaidCurrID")), currencyId)
        Dim bookRate As Decimal = DocumentRate(c, tx, user, body, currencyId, documentCurrency, journalRate)
        Dim branchTree As Integer = CInt(NumberOf(sheetRow, "QaidTreeCostID"))
        Dim draft As New SilaJournalEntryDraft With {
            .SheetId = sheetId,
            .SheetName = CStr(sheetRow("SheetName")),
            .SheetTblNoName = Convert.ToString(sheetRow("TblNoName")),
            .Note = Text(body, "note", 500, "note"),
            .CurrID = currencyId,
            .CurrSarf = bookRate,
            .CostCenterId = If(costCenter >= 0, costCenter, If(branchTree > 0, branchTree, user.TreeCostID))
        }
        ' A missing note is rejected unless DesktopWaits defers that rejection for the desktop.
        If draft.Note = "" AndAlso Not DesktopWaits("WEB_NOTE_REQUIRED", "note") Then _
            Throw New SilaWebRejection("WEB_NOTE_REQUIRED", "note")
        RequireCostCenter(c, tx, user, draft.CostCenterId <= 0, "sheet_id")
        Dim lines As JArray = TryCast(body("lines"), JArray)
        ' A journal needs at least two lines and at most MaxLinesOf(ImportMaxDocumentRows).
        If lines Is Nothing OrElse lines.Count < 2 OrElse lines.Count > MaxLinesOf(ImportMaxDocumentRows) Then _
            Throw New SilaWebRejection("WEB_LINES_REQUIRED", "lines")
        ' line_id values must be non-empty and unique under ordinal comparison, so "A" and "a"
        ' count as different lines.
        Dim ids As New HashSet(Of String)(StringComparer.Ordinal)
        Dim debitSum As Decimal = 0D
        Dim creditSum As Decimal = 0D
        Dim index As Integer = -1
        For Each token As JToken In lines
            index += 1
            Dim path As String = "lines[" & index.ToString(CultureInfo.InvariantCulture) & "]."
            Dim line As JObject = TryCast(token, JObject)
            If line Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "lines")
            Allow(line, path, WithDesktopJournalLineFields({"line_id", "account_id", "subledger_control_id",
                                                            "subledger_party_id", "debit", "credit", "note",
                                                            "project_id", "project_item_id", "cost_center_id"}))
            Dim lineId As String = Text(line, "line_id", 40, path & "line_id")
            If lineId = "" OrElse Not ids.Add(lineId) Then Throw New SilaWebRejection("WEB_DUPLICATE_LINE", path & "line_id")
            Dim accountId As Integer = SubLedgerAccount(c, tx, user, line, path, True, True)
            Dim debit As Decimal = Amount(line, "debit", path & "debit", False)
            Dim credit As Decimal = Amount(line, "credit", path & "credit", False)
            ' Exactly one side must be positive, unless DesktopValueOnlyLine accepts the line.
            ' Debit 100 with credit 0 passes, while 0/0 or 50/50 is rejected on debit.
            If (debit > 0D) = (credit > 0D) AndAlso Not DesktopValueOnlyLine(line, debit, credit) Then _
                Throw New SilaWebRejection("WEB_JOURNAL_LINE_SIDE", path & "debit")
            ' The account must be an undeleted, unhidden leaf with no undeleted children. The
            ' query runs only when DesktopAccountAccepted does not already accept the account.
            If Not DesktopAccountAccepted(c, tx, accountId, path & "account_id") AndAlso
               Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx,
                "SELECT COUNT(*) FROM dbo.TblTree t WHERE t.TreeID=@a AND ISNULL(t.Del,0)=0 AND ISNULL(t.HideTree,0)=0 " &
                "AND NOT EXISTS(SELECT 1 FROM dbo.TblTree k WHERE k.TreeParentID=t.TreeID AND ISNULL(k.Del,0)=0)",
                "@a", accountId)) <> 1 Then _
                Throw New SilaWebRejection("WEB_ACCOUNT_UNAVAILABLE", path & "account_id")
            debitSum += debit
            creditSum += credit
            Dim lineCostCenter As Integer = 0
            ' A line cost center matters only when it differs from the header's. Without the
            ' change right it is dropped to 0 if DesktopWaits defers. Otherwise the right is
            ' demanded, and the center must exist undeleted, with hidden centers allowed only for
            ' users who can see them.
            If line("cost_center_id") IsNot Nothing AndAlso line("cost_center_id").Type <> JTokenType.Null Then
                lineCostCenter = Id(line, "cost_center_id", path & "cost_center_id", False)
                If lineCostCenter > 0 AndAlso lineCostCenter <> draft.CostCenterId Then
                    If Not user.Can("accounting.changecostcenter.access") AndAlso
                       DesktopWaits(DesktopCostCenterRightCode, path & "cost_center_id") Then
                        lineCostCenter = 0
                    Else
                        Demand(user, "accounting.changecostcenter.access", path & "cost_center_id")
                        If CountOf(c, tx,
                            "SELECT COUNT(*) FROM dbo.TblTreeCost WHERE TreeCostID=@t AND ISNULL(Del,0)<>1 AND (ISNULL(HideTreeCost,0)=0 OR @h=1)",
                            "@t", lineCostCenter, "@h", If(user.Can("accounting.showcostcenters.access"), 1, 0)) <> 1 Then _
                            Throw New SilaWebRejection("WEB_COST_CENTER_UNAVAILABLE", path & "cost_center_id")
                    End If
                End If
            End If
            ' Side is debit when debit is positive, or when both are zero and a "debit" key is
            ' present; Amount takes whichever side is positive. For example, debit 0, credit 0
            ' with a debit key gives a debit line of amount 0.
            draft.Lines.Add(New SilaJournalEntryLineDraft With {
                .Side = If(debit > 0D OrElse (credit = 0D AndAlso Present(line, "debit")), "debit", "credit"),
                .AccountId = accountId,
                .Amount = If(debit > 0D, debit, credit),
                .Note = Text(line, "note", 300, path & "note"),
                .CostCenterId = lineCostCenter,
                .WorkOrderMovementType = DesktopWorkOrderType(line, path)
            })
            ' The line just added is handed to DesktopJournalLineMoney, which works on that draft
            ' line.
            DesktopJournalLineMoney(c, tx, line, path, draft.Lines(draft.Lines.Count - 1))
        Next
        If Not JournalBalanced(draft, debitSum, creditSum) Then _
            Throw New SilaWebRejection("WEB_JOURNAL_NOT_BALANCED", "lines")
        ' document_date is set only when the key exists, leaving it empty otherwise so SaveJournal
        ' can take the review's effective date.
        If body("document_date") IsNot Nothing Then _
            draft.DocumentDate = HeaderDateValue(body("document_date"), "document_date", False)
        Dim reminder As JObject = TryCast(body("reminder"), JObject)
        ' reminder must be an object or null; any other token type is rejected.
        If body("reminder") IsNot Nothing AndAlso body("reminder").Type <> JTokenType.Null AndAlso reminder Is Nothing Then _
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "reminder")
        If reminder IsNot Nothing Then
            Allow(reminder, "reminder.", If(desktopRequestActive, {"date", "note", "time"}, {"date", "note"}))
            ' When DesktopJournalReminderTime does not handle the reminder, the date is parsed
            ' from "date", treating a missing key as null.
            If Not DesktopJournalReminderTime(reminder, draft) Then _
                draft.ReminderDate = HeaderDateValue(If(reminder("date"), JValue.CreateNull()), "reminder.date", False)
            draft.ReminderNote = Text(reminder, "note", ImportMaxDocumentRows, "reminder.note")
        End If
        Return draft
    End Function

    ''' <summary>
    ''' Reads "intent": absent or null means hold. The exact strings "post" and "hold" map to true
    ''' and false. Anything else, including "Post" or a number, is rejected.
    ''' </summary>
    Private Shared Function JournalIntentPost(body As JObject) As Boolean
        Dim token As JToken = body("intent")
        If token Is Nothing OrElse token.Type = JTokenType.Null Then Return False
        Dim intent As String = If(token.Type = JTokenType.String, CType(token, String), "")
        If intent = "post" Then Return True
        If intent = "hold" Then Return False
        Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "intent")
    End Function

    ''' <summary>
    ''' Builds a minimal body naming the saved document so the regular approve path can load,
    ''' lock-check and post it.
    ''' </summary>
    Private Shared Function PostSavedJournal(c As SqlConnection, tx As SqlTransaction, user As WebUser,
                                             sheetId As Integer, documentId As Integer) As Outcome
        Dim target_body As New JObject From {{"sheet_id", sheetId}, {"document_id", documentId}}
        Dim target As DocTarget = LoadJournalTarget(c, tx, user, target_body, "approve", True)
        DemandJournalMutable(c, tx, target)
        Return PostJournalTarget(c, tx, user, target)
    End Function

    ''' <summary>
    ''' Converts a scalar, normally a COUNT(*), to Int32.
    ''' </summary>
    Private Shared Function CountOf(c As SqlConnection, tx As SqlTransaction, sql As String, ParamArray pairs() As Object) As Integer
        Return Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, sql, pairs), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' OBJECT_ID yields NULL for an unknown name, which maps to False here.
    ''' </summary>
    Private Shared Function ObjectExists(c As SqlConnection, tx As SqlTransaction, name As String) As Boolean
        Dim value = VelratoStoreRepository.Scalar(c, tx, "SELECT OBJECT_ID(@n)", "@n", name)
        Return value IsNot Nothing AndAlso Not IsDBNull(value)
    End Function

    ''' <summary>
    ''' The family comes from the outcome, else from OriginFamily by kind; an unmapped kind records
    ''' nothing. Non-positive ids or a missing origin table also skip the insert. The IF NOT EXISTS
    ''' guard keeps at most one row per sheet and document from this insert.
    ''' </summary>
    Private Shared Sub RecordOrigin(c As SqlConnection, tx As SqlTransaction, kind As String, outcome As Outcome,
                                    userNo As Long, request As Guid)
        Dim family As String = Nothing
        If outcome.Family <> "" Then
            family = outcome.Family
        ElseIf Not OriginFamily.TryGetValue(kind, family) Then
            Return
        End If
        If outcome.DocumentID <= 0 OrElse outcome.SheetID <= 0 OrElse Not ObjectExists(c, tx, "sila_web.DocumentOrigin") Then Return
        VelratoStoreRepository.Exec(c, tx,
            "IF NOT EXISTS(SELECT 1 FROM sila_web.DocumentOrigin WHERE SheetID=@s AND DocumentID=@d) " &
            "INSERT sila_web.DocumentOrigin(SheetID,DocumentID,Family,UserNo,RequestID) " &
            "VALUES(@s,@d,@f,@u,@r)",
            "@s", outcome.SheetID, "@d", outcome.DocumentID, "@f", family, "@u", userNo, "@r", request)
    End Sub

    Private Shared Sub DemandFromWeb(c As SqlConnection, tx As SqlTransaction, sheetId As Integer, documentId As Integer, family As String)
        If Not IsFromWeb(c, tx, sheetId, documentId, family) Then Throw New SilaWebRejection("WEB_NOT_FROM_WEB", "document_id")
    End Sub

    ''' <summary>
    ''' FatoraType 0 or 1 is always allowed. Type 2 is allowed only when its sheet has Fatora_Hajez
    ''' set, and type 3 only for kinds 13 and 18. For kinds 1 to 3, an account with a nonzero paid
    ''' or card amount is refused.
    ''' </summary>
    Private Shared Sub DemandDesktopOriginEditable(c As SqlConnection, tx As SqlTransaction, h As DataRow, kind As Integer)
        Dim documentType As Integer = CInt(NumberOf(h, "FatoraType"))
        Dim pendingOrder As Boolean = documentType = 2 AndAlso
            CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblSheet WHERE SheetID=@s AND ISNULL(Fatora_Hajez,0)=1",
                    "@s", CLng(NumberOf(h, "DocumentType"))) = 1
        Dim correction As Boolean = documentType = 3 AndAlso (kind = 13 OrElse kind = 18)
        If documentType <> 0 AndAlso documentType <> 1 AndAlso Not pendingOrder AndAlso Not correction Then _
            Throw New SilaWebRejection("WEB_DOCUMENT_TYPE_IN_DESKTOP", "document_id")
        If kind = 1 OrElse kind = 2 OrElse kind = 3 Then
            If NumberOf(h, "TreeID") > 0D AndAlso
               (NumberOf(h, "CurrFatoraAlmadfo") <> 0D OrElse NumberOf(h, "CurrFatoraAlmadfoCard") <> 0D) Then _
                Throw New SilaWebRejection("WEB_PAYMENT_IN_DESKTOP", "document_id")
        End If
        Dim sheetId As Integer = CInt(NumberOf(h, "DocumentType"))
        Dim documentId As Integer = CInt(NumberOf(h, "FatoraID"))
        ' UPDLOCK with HOLDLOCK keeps these line rows locked until the transaction ends, so the
        ' checks below still hold when the edit is written.
        Dim lines = VelratoStoreRepository.Table(c, tx,
            "SELECT ISNULL(HideRow,0) HideRow,ISNULL(ItemAlKhasm,0) ItemAlKhasm,ISNULL(IsEntajRow,0) IsEntajRow " &
            "FROM dbo.TblFatoraHaraka WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@d AND DocumentType=@s",
            "@d", documentId, "@s", sheetId)
        ' Any production line rejects the edit; hidden lines reject it except for kind 10; any
        ' line discount rejects it.
        For Each line As DataRow In lines.Rows
            If NumberOf(line, "IsEntajRow") <> 0D Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "document_id")
            If kind <> 10 AndAlso NumberOf(line, "HideRow") <> 0D Then _
                Throw New SilaWebRejection("WEB_HIDDEN_LINES_IN_DESKTOP", "document_id")
            If NumberOf(line, "ItemAlKhasm") <> 0D Then Throw New SilaWebRejection("WEB_LINE_DISCOUNT_IN_DESKTOP", "document_id")
        Next
    End Sub

    ''' <summary>
    ''' If the stored document has visible lines, the body must name at least one of them by native
    ''' line id, and every nonzero id given must be one of those visible lines. Non-object entries
    ''' in lines are skipped.
    ''' </summary>
    Private Shared Sub DemandDesktopLinesNamed(c As SqlConnection, tx As SqlTransaction, body As JObject,
                                               sheetId As Integer, documentId As Integer)
        Dim visible As New HashSet(Of Long)
        For Each row As DataRow In VelratoStoreRepository.Table(c, tx,
            "SELECT IDNumber FROM dbo.TblFatoraHaraka WHERE FatoraID=@d AND DocumentType=@s AND ISNULL(HideRow,0)=0",
            "@d", documentId, "@s", sheetId).Rows
            visible.Add(Convert.ToInt64(row("IDNumber"), CultureInfo.InvariantCulture))
        Next
        If visible.Count = 0 Then Return
        Dim lines As JArray = TryCast(body("lines"), JArray)
        Dim index As Integer = -1
        Dim named As Boolean = False
        If lines IsNot Nothing Then
            For Each line As JObject In lines.OfType(Of JObject)()
                index += 1
                Dim path As String = "lines[" & index.ToString(CultureInfo.InvariantCulture) & "]."
                Dim native As Long = NativeLineIdOf(line, path)
                If native <> 0 Then
                    If Not visible.Contains(native) Then Throw New SilaWebRejection("WEB_LINE_NOT_FOUND", path & "native_line_id")
                    named = True
                End If
            Next
        End If
        If Not named Then Throw New SilaWebRejection("WEB_LINE_IDENTITY_REQUIRED", "lines")
    End Sub

    ''' <summary>
    ''' When the origin table exists, the sheet, document and family must all match. Otherwise the
    ''' check falls back to finished or awaiting-approval requests of the listed kinds and ignores
    ''' family.
    ''' </summary>
    Private Shared Function IsFromWeb(c As SqlConnection, tx As SqlTransaction, sheetId As Integer, documentId As Integer, family As String) As Boolean
        If ObjectExists(c, tx, "sila_web.DocumentOrigin") Then
            Return CountOf(c, tx, "SELECT COUNT(*) FROM sila_web.DocumentOrigin WHERE SheetID=@s AND DocumentID=@d AND Family=@f", "@s", sheetId, "@d", documentId, "@f", family) > 0
        End If
        Return CountOf(c, tx,
            "SELECT COUNT(*) FROM sila_web.Request WHERE SheetID=@s AND DocumentID=@d AND State IN('done','awaiting_approval') " &
            "AND Kind IN('sale.invoice','sale.return','purchase.invoice','receipt.collection','receipt.payment','journal.entry','currency.purchase','currency.sale','sale.quotation','sale.supplyorder','purchase.return','purchase.quotation','purchase.order','stock.transfer','stock.issue','stock.receipt','stock.opening')",
            "@s", sheetId, "@d", documentId) > 0
    End Function

    ''' <summary>
    ''' Checked in order: administrators see everything. A screen-saved role grants access at scope
    ''' Assigned or above for the resource. A configured legacy role uses its ShowAllDocument field.
    ''' Failing those, the legacy row's ShowAllDocument must be nonzero, with a missing column or
    ''' NULL meaning False.
    ''' </summary>
    Private Shared Function SeesOthersDocuments(user As WebUser, resourceKey As String) As Boolean
        If SilaOfflineActor.IsSilaAdministrator(user.UserNo) Then Return True
        Dim snapshot = user.Subject.Snapshot
        Dim scope As SilaPermissionDataScope
        If snapshot IsNot Nothing AndAlso snapshot.RoleSavedByScreen AndAlso
           snapshot.Scopes.TryGetValue(resourceKey, scope) Then Return scope >= SilaPermissionDataScope.Assigned
        If snapshot IsNot Nothing AndAlso snapshot.SchemaReady AndAlso snapshot.RoleConfigured AndAlso _
           snapshot.LegacyRoleColumns.Contains("ShowAllDocument") Then _
            Return snapshot.LegacyRoleAllowedFields.Contains("ShowAllDocument")
        Dim row As DataRow = user.Subject.LegacyRow
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains("ShowAllDocument") OrElse IsDBNull(row("ShowAllDocument")) Then Return False
        Return Convert.ToDecimal(row("ShowAllDocument"), CultureInfo.InvariantCulture) <> 0D
    End Function

    Private Shared Sub DemandOwnerOrManager(user As WebUser, saveUser As Long, resourceKey As String)
        If saveUser <> user.UserNo AndAlso Not SeesOthersDocuments(user, resourceKey) Then _
            Throw New SilaWebRejection("WEB_NOT_YOUR_DOCUMENT", "document_id")
    End Sub

    ''' <summary>
    ''' Drops the last dotted segment, so "accounting.journal.access" gives "accounting.journal"; a
    ''' key with no dot, or a dot only at position 0, comes back unchanged.
    ''' </summary>
    Private Shared Function ResourceOf(permissionKey As String) As String
        Dim index As Integer = permissionKey.LastIndexOf("."c)
        If index <= 0 Then Return permissionKey
        Return permissionKey.Substring(0, index)
    End Function

    ''' <summary>
    ''' The client stamp must be exactly 64 uppercase hex characters, so lowercase input is
    ''' rejected. The function name is spliced into the SQL text, so only the four known stamp
    ''' functions pass the pattern. The stored EditStamp must match ordinally.
    ''' </summary>
    Private Shared Sub DemandStamp(c As SqlConnection, tx As SqlTransaction, coreFunction As String, sheetId As Integer,
                                   documentId As Integer, body As JObject)
        Dim value As String = Text(body, "edit_stamp", 64, "edit_stamp")
        If Not Regex.IsMatch(value, "^[0-9A-F]{64}$") Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "edit_stamp")
        If Not Regex.IsMatch(coreFunction, "^v1_core_(invoice|receipt|journal|financialtxn)_stamp$") Then _
            Throw New InvalidOperationException("WEB_STAMP_FUNCTION")
        Dim editStamp As String = Convert.ToString(VelratoStoreRepository.Scalar(c, tx,
            "SELECT TOP(1) EditStamp FROM sila_web." & coreFunction & "(@s,@d)", "@s", sheetId, "@d", documentId), CultureInfo.InvariantCulture)
        If Not String.Equals(value, editStamp, StringComparison.Ordinal) Then Throw New SilaWebRejection("WEB_DOCUMENT_CHANGED", "edit_stamp")
    End Sub

    ''' <summary>
    ''' A non-positive shift id skips the check. Otherwise a missing shift table, or no shift with
    ''' status 0, rejects.
    ''' </summary>
    Private Shared Sub DemandShiftOpen(c As SqlConnection, tx As SqlTransaction, shiftId As Long)
        If shiftId > 0 Then
            If Not ObjectExists(c, tx, "dbo.TblUserShift") OrElse
               CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblUserShift WHERE ShiftID=@s AND ISNULL(ShiftStatus,0)=0", "@s", shiftId) = 0 Then _
                Throw New SilaWebRejection("WEB_SHIFT_CLOSED", "document_id")
        End If
    End Sub

    ''' <summary>
    ''' True when any group-0 program setting row has TreeJardType 1.
    ''' </summary>
    Private Shared Function ContinuousInventory(c As SqlConnection, tx As SqlTransaction) As Boolean
        Return CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 AND ISNULL(TreeJardType,0)=1") > 0
    End Function

    ''' <summary>
    ''' True when any group-0 program setting row has SkipSetItemOrHesabMelsavel nonzero.
    ''' </summary>
    Private Shared Function SkipBalances(c As SqlConnection, tx As SqlTransaction) As Boolean
        Return CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 AND ISNULL(SkipSetItemOrHesabMelsavel,0)<>0") > 0
    End Function

End Class
