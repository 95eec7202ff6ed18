' Builds and checks web requests for financial transaction documents: it turns a JSON body into a
' draft, saves or updates it through VelratoFinancialTxnService, and runs the approve, cancel,
' delete, lock and unlock actions on stored documents. SaveFinancialTxn and UpdateFinancialTxn
' both validate through PrepareFinancialTxn and pass the permissions from FinancialTxnRightsOf to
' the service. Actions and updates first go through LoadFinancialTxnTarget for the lookup and
' permission checks. FinancialTxnOutcome turns service results into an Outcome, and
' FinancialTxnRejection maps a failed result to a web rejection code and field path. StockKindOf
' separately maps an integer document kind to its stock rules.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Builds the rights object the service receives; the individual document rights stay False
    ''' unless the module scope is available and the user has the access key.
    ''' </summary>
    Private Shared Function FinancialTxnRightsOf(ByVal user As WebUser) As SilaFinancialTxnRights
        Dim rights As New SilaFinancialTxnRights
        Dim licensed As Boolean
        Try
            ' Any exception from the scope check counts as unlicensed, so the user loses all
            ' document rights instead of the request failing.
            licensed = VelratoModuleAccessService.ScopeAvailable("Accounting")
        Catch
            licensed = False
        End Try
        rights.Access = licensed AndAlso user.Can(FinancialTxnKey("access"))
        If rights.Access Then
            rights.Create = user.Can(FinancialTxnKey("create"))
            rights.EditDraft = user.Can(FinancialTxnKey("editdraft"))
            rights.Delete = user.Can(FinancialTxnKey("delete"))
            rights.Print = user.Can(FinancialTxnKey("print"))
            rights.Approve = user.Can(FinancialTxnKey("approve"))
            rights.Cancel = user.Can(FinancialTxnKey("cancel"))
            rights.Lock = user.Can(FinancialTxnKey("lock"))
            rights.Unlock = user.Can(FinancialTxnKey("unlock"))
        End If
        ' These three flags are set whether or not Access was granted.
        rights.SeeHiddenAccounts = SeesHiddenAccounts(user)
        rights.SkipAccountNature = user.Can("accounting.skipaccountnature.access")
        rights.OverrideBookAccountGroup = user.Can("accounting.showalltree.access")
        ' A failing form-access lookup leaves currency licensing off rather than aborting.
        Try
            rights.CurrencyLicensed = GlobalVariables.FormAccess("تعدد العملات", False)
        Catch
            rights.CurrencyLicensed = False
        End Try
        Return rights
    End Function

    ''' <summary>
    ''' Validates the header and every line of the body inside the caller's connection and
    ''' transaction and returns an unsaved draft. For a new document fixedSheet, original,
    ''' originalHeaderCost, documentCurrency and existingRate are zero or Nothing; for an update
    ''' they carry the stored document's values.
    ''' </summary>
    Private Shared Function PrepareFinancialTxn(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal user As WebUser, ByVal body As JObject, ByVal fixedSheet As Integer, ByVal original As DocDims, ByVal originalHeaderCost As Long, ByVal documentCurrency As Integer, ByVal existingRate As Decimal, ByVal knownPairs As HashSet(Of String)) As SilaFinancialTxnDraft
        If Not ObjectExists(c, tx, "dbo.TblFinancialTxn") Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "kind")
        Dim sheetID = Id(body, "sheet_id", "sheet_id", fixedSheet > 0)
        ' On update the sheet is pinned, so a body naming a different sheet is rejected rather
        ' than moving the document.
        If fixedSheet > 0 AndAlso sheetID <> fixedSheet Then Throw New SilaWebRejection("WEB_SHEET_NOT_ALLOWED", "sheet_id")
        Dim sheetRow = Sheet(c, tx, user, sheetID, FinancialTxnKind)
        Dim currencyID = Id(body, "currency_id", "currency_id", True)
        ' The currency must agree with the sheet's QaidCurrID book currency before the rate is
        ' worked out.
        RequireBookCurrency(c, tx, CInt(NumberOf(sheetRow, "QaidCurrID")), currencyID)
        Dim rate = DocumentRate(c, tx, user, body, currencyID, documentCurrency, existingRate)
        Dim headerID = Id(body, "header_account_id", "header_account_id", True)
        If headerID <= 0 Then Throw New SilaWebRejection("WEB_ID_REQUIRED", "header_account_id")
        ' A missing header_cost_center_id keeps the stored value on update (0 on create); a
        ' present one replaces it, even with 0.
        Dim headerCostCenterID As Long = If(Present(body, "header_cost_center_id"), Id(body, "header_cost_center_id", "header_cost_center_id", False), originalHeaderCost)
        Dim defaultHeaderCost As Long = If(NumberOf(sheetRow, "QaidTreeCostID") > 0D, CLng(NumberOf(sheetRow, "QaidTreeCostID")), user.TreeCostID)
        ' The flag is true only when neither the chosen center nor the sheet or user default is
        ' positive. Example: no field sent, sheet QaidTreeCostID 0 and user TreeCostID 0 gives
        ' True.
        RequireCostCenter(c, tx, user, headerCostCenterID <= 0L AndAlso defaultHeaderCost <= 0L, "header_cost_center_id")
        Dim dims = ResolveDimensions(c, tx, user, body, "", original)
        DemandRequiredProject(user, dims, "project_id", New Integer() {headerID})
        ' A negative cost center becomes 0, and ProjectItemID is cleared when no project is set.
        Dim draft As New SilaFinancialTxnDraft With {
            .SheetID = CLng(sheetRow("SheetID")),
            .HeaderTreeID = headerID,
            .HeaderTreeCostID = Math.Max(0L, headerCostCenterID),
            .CurrID = currencyID,
            .CurrSarf = rate,
            .Note = Text(body, "note", 500, "note"),
            .BranchID = dims.BranchID,
            .ProjectID = dims.ProjectID,
            .ProjectItemID = If(dims.ProjectID > 0L, dims.ProjectItemID, 0L)
        }
        Dim reminderDate = DateOf(body, "reminder_date", "reminder_date", False)
        ' Reminder time and note are read only when a reminder date is given; otherwise any sent
        ' values are ignored.
        If reminderDate <> Date.MinValue Then
            draft.ReminderDate = reminderDate
            Dim reminderTime = Text(body, "reminder_time", 5, "reminder_time")
            If reminderTime <> "" Then
                Dim parsedTime As TimeSpan
                ' Only an exact hh:mm pattern in invariant culture is accepted, after Text has
                ' capped the length at 5.
                If Not TimeSpan.TryParseExact(reminderTime, "hh\:mm", CultureInfo.InvariantCulture, parsedTime) Then Throw New SilaWebRejection("WEB_TEXT_INVALID", "reminder_time")
                draft.ReminderTime = parsedTime
            End If
            draft.ReminderNote = Text(body, "reminder_note", 3000, "reminder_note")
        End If

        Dim lines = TryCast(body("lines"), JArray)
        ' Rejects a missing or non-array lines value, an empty array, or more rows than MaxLinesOf
        ' allows.
        If lines Is Nothing OrElse lines.Count < 1 OrElse lines.Count > MaxLinesOf(ImportMaxDocumentRows) Then Throw New SilaWebRejection("WEB_LINES_REQUIRED", "lines")
        ' Line IDs are compared ordinally, so "A1" and "a1" count as different IDs.
        Dim lineIDs As New HashSet(Of String)(StringComparer.Ordinal)
        Dim lineIndex = -1
        For Each item In lines
            lineIndex += 1
            ' The prefix makes each rejection point at its line, for example "lines[2].debit" for
            ' the third line.
            Dim prefix = "lines[" & lineIndex.ToString(CultureInfo.InvariantCulture) & "]."
            Dim row = TryCast(item, JObject)
            If row Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "lines")
            Allow(row, prefix, FinancialTxnLineFields)
            Dim lineID = Text(row, "line_id", 40, prefix & "line_id")
            ' An empty or repeated line_id is rejected with the same code.
            If lineID = "" OrElse Not lineIDs.Add(lineID) Then Throw New SilaWebRejection("WEB_DUPLICATE_LINE", prefix & "line_id")
            Dim accountID = SubLedgerAccount(c, tx, user, row, prefix, True, False)
            Dim partyID = Id(row, "subledger_party_id", prefix & "subledger_party_id", False)
            Dim controlID = Id(row, "subledger_control_id", prefix & "subledger_control_id", False)
            If accountID <= 0 Then Throw New SilaWebRejection("WEB_ID_REQUIRED", prefix & "account_id")
            ' A line may not post to the header account.
            If accountID = headerID Then Throw New SilaWebRejection("WEB_FINANCIALTXN_HEADER_LINE", prefix & "account_id")
            Dim debit = Amount(row, "debit", prefix & "debit", False)
            Dim credit = Amount(row, "credit", prefix & "credit", False)
            ' Exactly one side must be positive. Debit 100 and credit 0 passes; 0 and 0, or 50 and
            ' 50, both give True = True and are rejected.
            If (debit > 0D) = (credit > 0D) Then Throw New SilaWebRejection("WEB_JOURNAL_LINE_SIDE", prefix & "debit")
            Dim lineDims As New DocDims With {.BranchID = dims.BranchID}
            ' If a line names a project or project item it is resolved on its own, with knownPairs
            ' from the update path; otherwise the line takes the header's project.
            If Present(row, "project_id") OrElse Present(row, "project_item_id") Then
                ResolveProject(c, tx, user, row, prefix, Nothing, lineDims, knownPairs)
            Else
                lineDims.ProjectID = dims.ProjectID
                lineDims.ProjectItemID = dims.ProjectItemID
            End If
            DemandRequiredProject(user, lineDims, prefix & "project_id", New Integer() {accountID})
            ' When a subledger party is given, TreeID is the raw account_id from the row rather
            ' than the resolved account, and the party and control IDs are passed along as pending
            ' values.
            draft.Lines.Add(New SilaFinancialTxnLine With {
                .TreeID = If(partyID > 0, Id(row, "account_id", prefix & "account_id", False), accountID),
                .PendingPartyID = partyID,
                .PendingControlTreeID = controlID,
                .Debit = debit,
                .Credit = credit,
                .TreeCostID = Id(row, "cost_center_id", prefix & "cost_center_id", False),
                .ProjectID = lineDims.ProjectID,
                .ProjectItemID = If(lineDims.ProjectID > 0L, lineDims.ProjectItemID, 0L),
                .Note = Text(row, "note", 500, prefix & "note")
            })
        Next
        Return draft
    End Function

    ''' <summary>
    ''' Creates a new document. An offline request that is a duplicate returns the earlier outcome
    ''' before any approval or content checks are made.
    ''' </summary>
    Private Shared Function SaveFinancialTxn(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal user As WebUser, ByVal body As JObject, ByVal request As DataRow) As Outcome
        ' "offline" is allowed only here, added to the normal field list.
        Allow(body, "", FinancialTxnFields.Concat(New String() {"offline"}).ToArray())
        Demand(user, FinancialTxnKey("create"), "kind")
        Dim offline = OfflineOf(body)
        If offline IsNot Nothing Then
            StampOffline(c, tx, request, offline)
            Dim duplicate = OfflineDuplicate(c, tx, request, offline, "financialtxn", FinancialTxnKind)
            If duplicate IsNot Nothing Then Return duplicate
        End If
        Dim approve = OptionalBool(body, "approve", "approve")
        If approve Then Demand(user, FinancialTxnKey("approve"), "approve")
        Dim review = ReviewDesktopDocument(c, tx, request, body)
        ' When a desktop review applies, the document is always saved unapproved, whatever the
        ' body asked for.
        If review IsNot Nothing Then approve = False
        ' Zero and Nothing arguments mark a new document: no pinned sheet, original dimensions,
        ' stored cost center, currency or rate.
        Dim draft = PrepareFinancialTxn(c, tx, user, body, 0, Nothing, 0L, 0, 0D, Nothing)
        draft.DocumentClassification = user.RequestedClassification
        ' The review's effective date wins; otherwise the server's current date is used.
        draft.DocumentDate = If(review IsNot Nothing AndAlso review.EffectiveDate.HasValue, review.EffectiveDate.Value, Date.Today)
        ' The request's own ID is the save token, tying the document to this request row.
        draft.SaveToken = CType(request("RequestID"), Guid)
        Dim result As SilaFinancialTxnResult
        Using BeginShiftUserScope(c, tx, user.ConnectionString, user)
            result = VelratoFinancialTxnService.Save(user.ConnectionString, draft, user.UserNo, approve, user.Dims.CurrentBranchID, FinancialTxnRightsOf(user), False)
        End Using
        Dim savedOutcome = FinancialTxnOutcome(result)
        ' Offline completion records the saved IDs together with the review reasons and JSON, or
        ' an empty reason list when there was no review.
        If offline IsNot Nothing Then
            If review IsNot Nothing Then
                CompleteOffline(c, tx, offline, "TblFinancialTxn", "FinancialTxnID", savedOutcome.DocumentID, savedOutcome.SheetID, review.Reasons, savedOutcome, DesktopReviewJson(review))
            Else
                CompleteOffline(c, tx, offline, "TblFinancialTxn", "FinancialTxnID", savedOutcome.DocumentID, savedOutcome.SheetID, New List(Of SilaWebRejection), savedOutcome, Nothing)
            End If
        End If
        Return savedOutcome
    End Function

    ''' <summary>
    ''' Loads one live (Del=0) document by sheet and ID and runs the visibility and permission
    ''' checks in order: branch, classification, hidden header, sheet, action right, ownership and
    ''' stamp.
    ''' </summary>
    Private Shared Function LoadFinancialTxnTarget(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal user As WebUser, ByVal body As JObject, ByVal action As String) As DocTarget
        Dim sheetID = Id(body, "sheet_id", "sheet_id", True)
        Dim documentID = Id(body, "document_id", "document_id", True)
        If Not ObjectExists(c, tx, "dbo.TblFinancialTxn") Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "kind")
        ' The joins add the entry's QaidDon (0 when no entry row matches) and whether the header
        ' account is hidden.
        Dim table = VelratoStoreRepository.Table(c, tx, "SELECT f.*,ISNULL(n.QaidDon,0) AS QaidDon,ISNULL(t.HideTree,0) AS HeaderHidden FROM dbo.TblFinancialTxn f LEFT JOIN dbo.TblQaidNo n ON n.QaidID=f.QaidID LEFT JOIN dbo.TblTree t ON t.TreeID=f.HeaderTreeID WHERE f.DocumentType=@s AND f.FinancialTxnID=@d AND f.Del=0", "@s", sheetID, "@d", documentID)
        If table.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
        Dim row = table.Rows(0)
        DemandBranchVisible(c, tx, user, row)
        DemandClassifiedLevel(user, row)
        ' A hidden header account gives the same not-found rejection as a missing row for users
        ' who may not see hidden accounts.
        If NumberOf(row, "HeaderHidden") <> 0D AndAlso Not SeesHiddenAccounts(user) Then Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
        Dim sheetRow = Sheet(c, tx, user, sheetID, FinancialTxnKind)
        Demand(user, FinancialTxnKey(action), "kind")
        Dim target As New DocTarget With {
            .SheetID = sheetID,
            .DocumentID = documentID,
            .Kind = FinancialTxnKind,
            .Header = row,
            .SheetRow = sheetRow,
            .QaidID = CLng(NumberOf(row, "QaidID")),
            .SaveUser = CLng(NumberOf(row, "SaveUser")),
            .ShiftID = CLng(NumberOf(row, "ShiftID")),
            .Waiting = NumberOf(row, "DocumentWait") = 1D,
            .DocumentNo = Convert.ToString(row("DocumentNo"), CultureInfo.InvariantCulture)
        }
        DemandOwnerOrManager(user, target.SaveUser, "accounting.financialtxn")
        ' DemandStamp receives the body, so a stale stamp from the client can block the change.
        DemandStamp(c, tx, "v1_core_financialtxn_stamp", sheetID, documentID, body)
        Return target
    End Function

    ''' <summary>
    ''' Replaces a stored draft. It is allowed only when QaidDon is zero, the document is still
    ''' waiting, and its shift is open.
    ''' </summary>
    Private Shared Function UpdateFinancialTxn(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal user As WebUser, ByVal body As JObject) As Outcome
        Allow(body, "", WithTarget(FinancialTxnFields, New String() {}))
        Dim current = LoadFinancialTxnTarget(c, tx, user, body, "editdraft")
        DemandClassifiedEditTarget(user, current)
        If NumberOf(current.Header, "QaidDon") <> 0D Then Throw New SilaWebRejection(BranchDocLockedCode, "document_id")
        If Not current.Waiting Then Throw New SilaWebRejection("WEB_ALREADY_POSTED", "document_id")
        DemandShiftOpen(c, tx, current.ShiftID)
        Dim approve = OptionalBool(body, "approve", "approve")
        If approve Then Demand(user, FinancialTxnKey("approve"), "approve")
        ' The project pairs already on the document's entry lines are collected so
        ' PrepareFinancialTxn can pass them to ResolveProject as known pairs.
        Dim oldPairs As New HashSet(Of String)(StringComparer.Ordinal)
        For Each project As DataRow In VelratoStoreRepository.Table(c, tx, "SELECT DISTINCT ISNULL(ProjectID,0) P,ISNULL(ProjectItemID,0) I FROM dbo.TblQaid WHERE QaidID=@q", "@q", current.QaidID).Rows
            oldPairs.Add(PairKey(CLng(NumberOf(project, "P")), CLng(NumberOf(project, "I"))))
        Next
        ' The stored sheet, dimensions, cost center, currency and rate are passed as the update
        ' baseline.
        Dim draft = PrepareFinancialTxn(c, tx, user, body, current.SheetID, DocDimsOf(current.Header), CLng(NumberOf(current.Header, "HeaderTreeCostID")), CInt(NumberOf(current.Header, "CurrID")), NumberOf(current.Header, "CurrSarf"), oldPairs)
        draft.FinancialTxnID = current.DocumentID
        ' A requested classification wins; otherwise the stored one is parsed only when labels are
        ' enabled, else Nothing.
        draft.DocumentClassification = If(user.RequestedClassification, If(SilaDocumentClassification.LabelEnabled(), CType(SilaDocumentClassification.Parse(current.Header("DocumentClassification")), SilaDocumentClassificationLevel?), Nothing))
        ' The original document date is kept on update, unlike create, which uses the current
        ' date.
        draft.DocumentDate = Convert.ToDateTime(current.Header("DocumentDate"), CultureInfo.InvariantCulture)
        Dim result As SilaFinancialTxnResult
        Using BeginShiftUserScope(c, tx, user.ConnectionString, user)
            result = VelratoFinancialTxnService.Save(user.ConnectionString, draft, user.UserNo, approve, user.Dims.CurrentBranchID, FinancialTxnRightsOf(user), False)
        End Using
        Return FinancialTxnOutcome(result)
    End Function

    ''' <summary>
    ''' Runs a single state action on a stored document and returns an outcome marked "done" with an
    ''' Arabic history text.
    ''' </summary>
    Private Shared Function ApplyFinancialTxnAction(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal user As WebUser, ByVal body As JObject, ByVal action As String) As Outcome
        Allow(body, "", FinancialTxnActionFields)
        Dim document = LoadFinancialTxnTarget(c, tx, user, body, action)
        ' Unlock is the only action allowed while QaidDon is nonzero.
        If action <> "unlock" AndAlso NumberOf(document.Header, "QaidDon") <> 0D Then Throw New SilaWebRejection(BranchDocLockedCode, "document_id")
        ' Lock and unlock skip the open-shift check.
        If action = "approve" OrElse action = "cancel" OrElse action = "delete" Then DemandShiftOpen(c, tx, document.ShiftID)
        Dim rights = FinancialTxnRightsOf(user)
        Dim connection = user.ConnectionString
        Dim result As SilaFinancialTxnResult
        Dim historyText As String
        Using BeginShiftUserScope(c, tx, connection, user)
            If action = "approve" Then
                ' Only approve uses the caller's connection and transaction; the other actions go
                ' through the connection string.
                result = VelratoFinancialTxnService.ApproveInTransaction(c, tx, document.SheetID, document.DocumentID, user.UserNo, rights)
                historyText = "اعتماد من سيلا ويب"
            ElseIf action = "cancel" Then
                result = VelratoFinancialTxnService.Unapprove(connection, document.SheetID, document.DocumentID, user.UserNo, rights, False)
                historyText = "إلغاء اعتماد من سيلا ويب"
            ElseIf action = "delete" Then
                result = VelratoFinancialTxnService.Delete(connection, document.SheetID, document.DocumentID, user.UserNo, rights, False)
                historyText = "حذف من سيلا ويب"
            ElseIf action = "lock" OrElse action = "unlock" Then
                result = VelratoFinancialTxnService.SetLock(connection, document.SheetID, document.DocumentID, user.UserNo, action = "lock", rights, False)
                historyText = If(action = "lock", "قفل من سيلا ويب", "فتح قفل من سيلا ويب")
            Else
                ' An unknown action is rejected here, after LoadFinancialTxnTarget has already
                ' checked its right key.
                Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "kind")
            End If
        End Using
        Dim actionOutcome = FinancialTxnOutcome(result)
        actionOutcome.State = "done"
        actionOutcome.HistoryText = historyText
        ' Falls back to the loaded document number when the service returns none.
        If actionOutcome.DocumentNo = "" Then actionOutcome.DocumentNo = document.DocumentNo
        Return actionOutcome
    End Function

    ''' <summary>
    ''' A Nothing result and a failed result both become rejections; Posted is the inverse of
    ''' IsPending.
    ''' </summary>
    Private Shared Function FinancialTxnOutcome(ByVal result As SilaFinancialTxnResult) As Outcome
        If result Is Nothing Then Throw New SilaWebRejection("WEB_FINANCIALTXN_REJECTED", "")
        If Not result.Succeeded Then Throw FinancialTxnRejection(result)
        Return New Outcome With {.SheetID = result.SheetID, .DocumentID = result.FinancialTxnID, .DocumentNo = result.DocumentNo, .QaidID = result.QaidID, .Posted = Not result.IsPending}
    End Function

    ''' <summary>
    ''' Maps a service result code through FinancialTxnCodes, where mapped(0) is the web code,
    ''' mapped(1) the field and mapped(2) an optional line field.
    ''' </summary>
    Friend Shared Function FinancialTxnRejection(ByVal result As SilaFinancialTxnResult) As SilaWebRejection
        Dim code = If(result.Code, "")
        Dim mapped As String() = Nothing
        ' Unmapped codes that already start with "WEB_" pass through as they are; any other code
        ' becomes the generic rejection.
        If Not FinancialTxnCodes.TryGetValue(code, mapped) Then
            If code.StartsWith("WEB_", StringComparison.Ordinal) Then Return New SilaWebRejection(code, "")
            Return New SilaWebRejection("WEB_FINANCIALTXN_REJECTED", "")
        End If

        Dim lineMatch = Regex.Match(If(result.Message, ""), "السطر ([0-9]+)")
        If lineMatch.Success AndAlso mapped(2) <> "" Then
            Dim index = Integer.Parse(lineMatch.Groups(1).Value, CultureInfo.InvariantCulture) - 1
            Return New SilaWebRejection(mapped(0), "lines[" & index.ToString(CultureInfo.InvariantCulture) & "]." & mapped(2))
        End If
        ' An ACCOUNT code whose message mentions the main account is reported as a header-line
        ' clash on "lines".
        If code = "ACCOUNT" AndAlso (If(result.Message, "")).Contains("الحساب الرئيسي") Then Return New SilaWebRejection("WEB_FINANCIALTXN_HEADER_LINE", "lines")
        Return New SilaWebRejection(mapped(0), mapped(1))
    End Function

    ''' <summary>
    ''' Returns the stock rules for a document kind number; any kind not listed is rejected.
    ''' </summary>
    Private Shared Function StockKindOf(ByVal kind As Integer) As StockKind
        Select Case kind
            ' Kinds 5 and 17 share all rules except that only 17 gets an entry permission key.
            Case 5, 17
                Return New StockKind With {.AccountRule = "optional", .AccountRoot = "TreeID_Customer", .Pricing = "sale", .StopPay = True, .AllowDiscount = True, .DiscountLimit = True, .ApproveFromWeb = True, .EntryKey = If(kind = 17, "sales.supplyorder.access", "")}
            Case 4
                Return New StockKind With {.AccountRule = "required", .AccountRoot = "TreeID_Supplier", .Pricing = "purchase", .CheckStock = True, .AllowDiscount = True, .DiscountLimit = True}
            ' Kind 18 prices by sale and kind 13 by purchase, and only 18 gets an entry key.
            Case 13, 18
                Return New StockKind With {.AccountRule = "optional", .AccountRoot = "TreeID_Supplier", .Pricing = If(kind = 18, "sale", "purchase"), .AllowDiscount = True, .DiscountLimit = True, .CostFromPrice = True, .ApproveFromWeb = True, .EntryKey = If(kind = 18, "purchases.purchaseorder.access", "")}
            Case 6
                Return New StockKind With {.AccountRule = "none", .Pricing = "purchase", .CostFromPrice = True}
            Case 10
                Return New StockKind With {.AccountRule = "none", .Pricing = "cost", .CheckStock = True}
            Case 15
                Return New StockKind With {.AccountRule = "optional", .Pricing = "stock", .CheckStock = True}
            Case 16
                Return New StockKind With {.AccountRule = "optional", .Pricing = "stock", .CostFromPrice = True}
            Case Else
                Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "kind")
        End Select
    End Function
End Class
