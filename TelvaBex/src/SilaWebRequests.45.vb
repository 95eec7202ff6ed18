' Edits or deletes one existing branch document of family Q, E or any other letter (the last uses
' dbo.TblFinancialTxn) inside the caller's SQL transaction, and reports the result as an Outcome.
' BranchDocOther takes the invoice posting lock and loads the header. It then runs a chain of
' gates: fingerprint match, period lock, company kind, change lock, user rights and hidden
' accounts. After that it sets a savepoint and dispatches to the family's delete or edit routine.
' The edit routines strip or reject fields, build a draft, collect blocking rejections and only
' then replace the stored document and write history. Any rejection rolls back to the savepoint
' and becomes a waiting Outcome instead of an error.
Imports System.Data.SqlClient
Imports System.Globalization
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    Private Shared Function BranchDocOther(c As SqlConnection, tx As SqlTransaction, row As DataRow, user As WebUser, body As JObject,
               force As Boolean, facts As BranchDocFacts,
               offline As OfflineCapture) As Outcome
        Dim family As Char = facts.Family
        Dim deleting As Boolean = facts.Deleting
        ' The shared desktop numbering fields are cleared at the start of every request, so a
        ' value left by an earlier call cannot leak into this outcome, whichever early return is
        ' taken.
        desktopNumber = Nothing
        desktopNumberSheet = 0L

        ' Family T depends on dbo.TblFinancialTxn. If that table is absent, the request is parked
        ' with the "later" code rather than failing.
        If family = "T"c AndAlso Not ObjectExists(c, tx, "dbo.TblFinancialTxn") Then
            Return BranchDocWaiting(row, offline, facts, BranchDocLaterCode, "kind", "", 0, facts.Book, 1, Nothing)
        End If

        ' The posting lock is taken before the header is read, so the header and every later check
        ' see a state that concurrent postings cannot change until the transaction ends.
        SilaInventoryAtomicOperations.AcquireInvoicePostingLock(c, tx)
        Dim key As Long = BranchDocOtherKey(c, tx, row, facts)
        Dim header As DataRow = If(key > 0L, BranchDocOtherHeader(c, tx, family, key), Nothing)
        ' Clamps the key into 1..Integer.MaxValue for reporting only. A key of 0 reports 1, and a
        ' key of 3000000000 reports 2147483647.
        Dim documentId As Integer = CInt(Math.Max(1L, Math.Min(Integer.MaxValue, key)))
        ' A missing or soft-deleted header (Del non-zero) makes a delete idempotent: it succeeds
        ' as "already_gone" with no side effects. An edit instead waits with the "gone" code.
        If header Is Nothing OrElse NumberOf(header, "Del") <> 0D Then
            If deleting Then
                Return New Outcome With {.State = "done", .Posted = True, .NoSideEffects = True, .SheetID = facts.Book, .DocumentID = documentId,
                    .ResultCode = BranchDocDeleteKind, .ResultJson = BranchDocResultJson(offline, facts, "already_gone", "", Nothing)}
            End If
            Return BranchDocWaiting(row, offline, facts, BranchDocGoneCode, "document_id", "", 0, facts.Book, documentId, Nothing)
        End If

        facts.Key = key
        Dim kind As Integer = CInt(NumberOf(header, "DocumentType"))
        Dim idColumn As String
        ' Each family keeps its own id column: Q uses DocumentID, E uses EsalID, and every other
        ' letter uses FinancialTxnID.
        Select Case family
            Case "Q"c : idColumn = "DocumentID"
            Case "E"c : idColumn = "EsalID"
            Case Else : idColumn = "FinancialTxnID"
        End Select
        Dim id As Integer = CInt(NumberOf(header, idColumn))
        Dim form As Integer = CInt(NumberOf(header, "FormType"))

        Dim qaid As Long = CLng(NumberOf(header, "QaidID"))
        ' The count result is discarded. The UPDLOCK,HOLDLOCK hints hold the document's TblQaid
        ' rows locked for the rest of the transaction.
        If qaid > 0L Then VelratoStoreRepository.Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblQaid WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@q", "@q", qaid)

        ' The printed form of the document is compared ordinally with the one the client saw
        ' (facts.Before). Any difference means the desktop copy changed, and the request waits
        ' unless force is set.
        Dim desktop As String = SilaBranchDocPrint.Compute(c, tx, family, key, facts.OriginRef = "")
        If Not force AndAlso Not String.Equals(desktop, facts.Before, StringComparison.Ordinal) Then
            Return BranchDocWaiting(row, offline, facts, BranchDocChangedCode, "document_id", desktop, kind, kind, id, Nothing)
        End If

        Dim documentDate As Date? = If(IsDBNull(header("DocumentDate")), CType(Nothing, Date?),
            Convert.ToDateTime(header("DocumentDate"), CultureInfo.InvariantCulture).Date)
        Dim localDate As Date? = If(row.Table.Columns.Contains("LocalDate") AndAlso Not IsDBNull(row("LocalDate")), Convert.ToDateTime(row("LocalDate"), CultureInfo.InvariantCulture).Date, CType(Nothing, Date?))
        ' For family Q edits, a valid document_date inside the nested body takes priority over the
        ' row's LocalDate column.
        If family = "Q"c AndAlso Not deleting Then
            Dim bodyDate As Date? = BranchDocBodyDate(TryCast(body("body"), JObject))
            If bodyDate.HasValue Then localDate = bodyDate
        End If
        ' The stored date is checked for every request, while the requested date is checked only
        ' for edits. A delete is therefore blocked only when the existing date falls in a locked
        ' period.
        If (documentDate.HasValue AndAlso DesktopPeriodLocked(c, tx, documentDate.Value)) _
            OrElse (Not deleting AndAlso localDate.HasValue AndAlso DesktopPeriodLocked(c, tx, localDate.Value)) Then
            Return BranchDocWaiting(row, offline, facts, DesktopPeriodLockedCode, "document_date", desktop, kind, kind, id, Nothing)
        End If

        Dim lockedBy As String = ""
        If Not SilaBranchMode.CompanyAppliesKind(family, form, If(deleting, "D"c, "E"c)) Then
            Return BranchDocWaiting(row, offline, facts, BranchDocLaterCode, "kind", desktop, kind, kind, id, Nothing)
        End If
        ' ChangeAllowed reports its reason through lockedBy. "closed" maps to the locked code, and
        ' any other refusal is treated as retryable later.
        If Not SilaBranchMode.ChangeAllowed(c, tx, family, key, lockedBy, "E"c) Then _
            Return BranchDocWaiting(row, offline, facts,
                 If(lockedBy = "closed", BranchDocLockedCode, BranchDocLaterCode), "document_id", desktop, kind, kind, id, Nothing)

        Dim waiting As Boolean = NumberOf(header, "DocumentWait") = 1D
        ' An edit approves by default: only an explicit false for "approve" leaves the document
        ' unapproved. Deletes never approve.
        Dim approving As Boolean = Not deleting AndAlso (Not Present(body, "approve") OrElse OptionalBool(body, "approve", "approve"))
        For Each neededRight As String In BranchDocNeededRights(family, form, deleting, waiting, approving)
            ' An empty right name means no right is mapped for this combination, so the request is
            ' refused with field "kind" instead of being allowed.
            If neededRight = "" OrElse Not user.Can(neededRight) Then _
                Return BranchDocWaiting(row, offline, facts, DesktopKindRightCode, If(neededRight = "", "kind", neededRight), desktop, kind, kind, id, Nothing)
        Next
        If family = "T"c AndAlso NumberOf(header, "HeaderHidden") <> 0D AndAlso Not SeesHiddenAccounts(user) Then
            Return BranchDocWaiting(row, offline, facts, DesktopKindRightCode, "kind", desktop, kind, kind, id, Nothing)
        End If

        ' The savepoint limits a rollback to this document's changes, leaving the outer
        ' transaction and the posting lock intact.
        tx.Save(BranchDocSavePoint)
        Try
            Dim target As New DocTarget With {.SheetID = kind, .DocumentID = id, .Kind = form, .Header = header,
                 .SheetRow = Sheet(c, tx, user, kind, form), .QaidID = CLng(NumberOf(header, "QaidID")),
                 .SaveUser = CLng(NumberOf(header, "SaveUser")), .ShiftID = CLng(NumberOf(header, "ShiftID")),
                 .Waiting = waiting, .DocumentNo = Convert.ToString(header("DocumentNo"), CultureInfo.InvariantCulture)}
            ' The shift that saved the document is checked before any change is written.
            DemandShiftOpen(c, tx, target.ShiftID)
            Dim rejections As New List(Of SilaWebRejection)
            If deleting Then
                Select Case family
                    Case "E"c : BranchDocDeleteReceipt(c, tx, user, target)
                    Case "Q"c : BranchDocDeleteJournal(c, tx, user, target)
                    Case Else : BranchDocDeleteVoucher(c, tx, user, target)
                End Select
            Else
                Dim nested As JObject = DirectCast(body("body"), JObject)
                Select Case family
                    Case "E"c : rejections = BranchDocEditReceipt(c, tx, row, user, nested, target, approving, force, localDate)
                    Case "Q"c : rejections = BranchDocEditJournal(c, tx, row, user, nested, target, approving, force, localDate)
                    Case Else : rejections = BranchDocEditVoucher(c, tx, row, user, nested, target, approving, force, localDate)
                End Select
                ' Only the first rejection supplies the waiting code and field, while the whole
                ' list is attached to the outcome. Rolling back first discards any partial writes
                ' the edit routine made.
                If rejections.Count > 0 Then
                    tx.Rollback(BranchDocSavePoint)
                    Return BranchDocWaiting(row, offline, facts, rejections(0).Code, rejections(0).Field, desktop, kind, kind, id, rejections)
                End If
            End If
            ' The fingerprint is recomputed after the change so the client can store it as the new
            ' baseline for its next request.
            Dim after As String = SilaBranchDocPrint.Compute(c, tx, family, key, True)
            Return New Outcome With {.SheetID = kind, .DocumentID = id, .DocumentNo = target.DocumentNo,
                .QaidID = target.QaidID, .Posted = True, .NoSideEffects = True,
                .ResultCode = If(deleting, BranchDocDeleteKind, BranchDocEditKind),
                .ResultJson = BranchDocResultJson(offline, facts, If(deleting, "deleted", "edited"), after, Nothing)}
        Catch ex As SilaWebRejection When ex.Code <> OfflineDependencyCode AndAlso ex.Code <> FinancialTxnBusyCode
            tx.Rollback(BranchDocSavePoint)
            Return BranchDocWaiting(row, offline, facts, ex.Code, ex.Field, desktop, kind, kind, id, Nothing)
        Catch ex As Exception When TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is DBConcurrencyException OrElse TypeOf ex Is UnauthorizedAccessException
            tx.Rollback(BranchDocSavePoint)
            Dim failureCode As String = BranchDocFailureCode(ex, "SilaWebRequests.BranchDocs2")
            Return BranchDocWaiting(row, offline, facts, failureCode, "document_id", desktop, kind, kind, id, Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Treats a token as carrying a value when it is meaningful. 0, 0.0, false, null, an empty
    ''' array or object, a blank string and the string "0" all count as empty. " 12 " and a
    ''' non-empty array count as values.
    ''' </summary>
    Private Shared Function BranchDocCarriesValue(token As JToken) As Boolean
        Select Case token.Type
            Case JTokenType.Null, JTokenType.Undefined : Return False
            Case JTokenType.Object, JTokenType.Array : Return token.HasValues
            Case JTokenType.Integer : Return Convert.ToInt64(token, CultureInfo.InvariantCulture) <> 0L
            Case JTokenType.Float : Return Convert.ToDecimal(token, CultureInfo.InvariantCulture) <> 0D
            Case JTokenType.Boolean : Return Convert.ToBoolean(token, CultureInfo.InvariantCulture)
            Case Else
                Dim text As String = Convert.ToString(token, CultureInfo.InvariantCulture).Trim()
                Return text <> "" AndAlso text <> "0"
        End Select
    End Function

    ''' <summary>
    ''' Accepts only the exact yyyy-MM-dd form. A value with a time part, any other layout, or a
    ''' missing key yields Nothing, so the caller keeps its other date.
    ''' </summary>
    Private Shared Function BranchDocBodyDate(nested As JObject) As Date?
        If nested Is Nothing OrElse nested("document_date") Is Nothing Then Return Nothing
        Dim parsed As Date
        If Date.TryParseExact(Convert.ToString(nested("document_date"), CultureInfo.InvariantCulture),
                "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, parsed) Then Return parsed.Date
        Return Nothing
    End Function

    Private Shared Sub BranchDocDeleteReceipt(c As SqlConnection, tx As SqlTransaction, user As WebUser, t As DocTarget)
        ' A receipt without a journal reference cannot be deleted here and is deferred.
        If t.QaidID <= 0L Then Throw New SilaWebRejection(BranchDocLaterCode, "document_id")
        ' Kinds 19 and 20 are the currency-expense receipts. They are deferred while any charge
        ' rows are linked to them.
        If t.Kind = 19 OrElse t.Kind = 20 Then
            If BranchDocHasCharges(c, tx, t) Then Throw New SilaWebRejection(BranchDocLaterCode, "document_id")
        End If
        Dim sheetName As String = Convert.ToString(t.SheetRow("SheetName"), CultureInfo.InvariantCulture)
        SilaReceiptEntryService.DeleteWebReceipt(c, tx, t.SheetID, t.DocumentID, CInt(user.UserNo))
        BranchDocHistory(c, tx, user, t.SheetID, t.DocumentID, t.DocumentNo, sheetName, "حذف إيصال", "حذف")
    End Sub

    Private Shared Function BranchDocHasCharges(c As SqlConnection, tx As SqlTransaction, t As DocTarget) As Boolean
        ' Counts zero when dbo.TblCurrencyEsalCharge does not exist, so databases without that
        ' table never block.
        Return CountOf(c, tx, "IF OBJECT_ID(N'dbo.TblCurrencyEsalCharge',N'U') IS NULL SELECT 0 ELSE SELECT COUNT(*) FROM dbo.TblCurrencyEsalCharge WHERE DocumentType=@s AND EsalID=@e", "@s", t.SheetID, "@e", t.DocumentID) > 0
    End Function

    ''' <summary>
    ''' Moves a receipt to state 1 when post is true and to 0 otherwise. The permission is checked
    ''' per context through the callback, and the change is logged with the matching history label.
    ''' </summary>
    Private Shared Sub BranchDocReceiptState(c As SqlConnection, tx As SqlTransaction, user As WebUser, t As DocTarget, post As Boolean)
        Dim permissionKey As String = SilaPermissionCatalog.ReceiptPermissionKey(t.Kind, If(post, "approve", "cancel"))
        SilaReceiptLifecycle.TransitionWithin(c, tx, t.DocumentID, t.SheetID, t.Kind, If(post, 1, 0),
                                              user.UserNo, BaseCurrency(c, tx), Function(ctx) user.CanContext(permissionKey, ctx))
        Dim verb As String = If(post, "اعتماد", "تعليق")
        BranchDocHistory(c, tx, user, t.SheetID, t.DocumentID, t.DocumentNo,
                         Convert.ToString(t.SheetRow("SheetName"), CultureInfo.InvariantCulture),
                         verb & " إيصال", verb)
    End Sub

    ''' <summary>
    ''' The body is modified in place. Fields the web edit cannot apply are removed, or rejected
    ''' when they carry a value, before the whitelist in Allow runs.
    ''' </summary>
    Private Shared Function BranchDocEditReceipt(c As SqlConnection, tx As SqlTransaction, row As DataRow, user As WebUser,
               body As JObject, t As DocTarget, post As Boolean, force As Boolean,
               newDate As Date?) As List(Of SilaWebRejection)
        Dim rejections As New List(Of SilaWebRejection)
        Dim offline As OfflineCapture = OfflineOf(body)
        If offline Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "body.offline")
        body.Remove("account_txn")
        Dim expense As Boolean = t.Kind = 19 OrElse t.Kind = 20
        Dim invoiceLinks As JArray = TryCast(body("invoice_links"), JArray)
        ' An empty invoice_links array is removed, so it is never mistaken for a requested link.
        If invoiceLinks IsNot Nothing AndAlso invoiceLinks.Count = 0 Then body.Remove("invoice_links")
        For Each inventoryField As String In {"invoice_ref", "invoice_id", "expense_invoice_ref",
                "expense_invoice_id", "invoice_links", "driver_id", "driver_reservation"}
            If body(inventoryField) IsNot Nothing Then
                ' Inventory links cannot be changed through this path. A non-empty value defers
                ' the request, and an empty one is dropped.
                If BranchDocCarriesValue(body(inventoryField)) Then Throw New SilaWebRejection(BranchDocLaterCode, inventoryField)
                body.Remove(inventoryField)
            End If
        Next
        body.Remove("invoice_sheet_id")
        ' As with delete, an expense receipt that already has charges is deferred. A non-empty
        ' "charges" array in the body is deferred as well.
        If expense AndAlso BranchDocHasCharges(c, tx, t) Then Throw New SilaWebRejection(BranchDocLaterCode, "document_id")
        Dim charges As JArray = TryCast(body("charges"), JArray)
        If charges IsNot Nothing AndAlso charges.Count > 0 Then Throw New SilaWebRejection(BranchDocLaterCode, "charges")
        body.Remove("charges")

        Dim dim0 As DocDims = DocDimsOf(t.Header)
        Dim headerDims As DocDims = ResolveDimensions(c, tx, user, body, "", dim0)
        ' The item's current amount on this document is passed to the budget alert. It is zero
        ' when no project item is resolved.
        Dim itemAmount As Decimal = If(headerDims.ProjectItemID > 0L,
            SilaProjectItemService.DocumentItemAmount(c, tx, user.ConnectionString, CLng(t.SheetID), CLng(t.DocumentID), headerDims.ProjectItemID), 0D)
        ' A posted receipt is first moved to state 0 so the replacement runs on an unposted
        ' document. It is posted again at the end only when post is true.
        If Not t.Waiting Then BranchDocReceiptState(c, tx, user, t, False)

        Dim result As VelratoReceiptEntrySaveResult
        Dim sheetName As String
        If expense Then
            Allow(body, "", CurrencyV2Fields.Concat({"offline", "approve"}).ToArray())
            Dim draft As SilaCurrencyEsalDraft = PrepareCurrencyV2(c, tx, user, body, t.Kind, t, Nothing)
            TakeDesktopLaneReasons(rejections)
            DemandRequiredProject(user, headerDims, "project_id", New Integer() {draft.DebitAccountId, draft.CreditAccountId})
            ' Blocking rejections stop the edit before anything is replaced. Non-blocking ones
            ' stay in the list for the final return.
            Dim held As List(Of SilaWebRejection) = BranchDocBlocking(rejections, force, row)
            If held.Count > 0 Then Return held
            MarkBudgetAlerts(c, tx, New VelratoProjectBudgetAlert() {BudgetAlert(user, headerDims, "project_item_id", draft.DebitAccountId, draft.CreditAccountId, draft.DebitLocal, itemAmount)})
            result = SilaReceiptEntryService.ReplaceWebCurrencyEsal(c, tx, t.DocumentID, draft, CInt(user.UserNo))
        Else
            Allow(body, "", ReceiptFieldNames(True))
            ResolveHeaderRef(c, tx, row, body, offline, "account_ref")
            ResolveHeaderRef(c, tx, row, body, offline, "party_ref")
            ' Values the body omits fall back to the stored header. The cash box column depends on
            ' the kind: TreeID_ma for kind 8 and TreeID_da otherwise.
            Dim defaults As New EditDefaults With {
                .CostCenterID = CInt(NumberOf(t.Header, "TreeCostID")),
                .CashBoxID = CInt(NumberOf(t.Header, If(t.Kind = 8, "TreeID_ma", "TreeID_da"))),
                .DebitCostCenterID = CInt(NumberOf(t.Header, "TreeCostID_ma")),
                .CreditCostCenterID = CInt(NumberOf(t.Header, "TreeCostID_da")),
                .CurrencyID = CInt(NumberOf(t.Header, "CurrID")),
                .Rate = NumberOf(t.Header, "CurrSarf")}
            Dim draft As VelratoReceiptEntryDraft = PrepareReceipt(c, tx, user, body, t.Kind, t.SheetID, defaults, rejections)
            TakeDesktopLaneReasons(rejections)
            ' A missing replay result is replaced by empty fields so ReplaceWebReceipt always
            ' receives an object.
            Dim replayFields As SilaReceiptReplayFields = DesktopReceiptReplay(c, tx, row, body, draft, rejections)
            If replayFields Is Nothing Then replayFields = New SilaReceiptReplayFields()
            TakeDesktopLaneReasons(rejections)
            DemandRequiredProject(user, headerDims, "project_id", New Integer() {draft.DebitAccountId, draft.CreditAccountId})
            Dim held As List(Of SilaWebRejection) = BranchDocBlocking(rejections, force, row)
            If held.Count > 0 Then Return held
            ' The budget amount is in base currency. An amount of 100 at a rate of 3.75 gives
            ' 375.000, rounded to three decimals, and a missing amount counts as 0.
            MarkBudgetAlerts(c, tx, New VelratoProjectBudgetAlert() {BudgetAlert(user, headerDims, "project_item_id", draft.DebitAccountId, draft.CreditAccountId, Decimal.Round(draft.Amount.GetValueOrDefault() * draft.CurrSarf, 3), itemAmount)})
            result = SilaReceiptEntryService.ReplaceWebReceipt(c, tx, t.DocumentID, draft, CInt(user.UserNo), replayFields)
            TagReceipt(c, tx, t.SheetID, t.DocumentID, result.QaidID, headerDims, Not dim0.IsEmpty)
            ApplyReceiptCurrency(c, tx, draft, result, Nothing)
            ' The last argument is the base currency, read again after the replacement.
            PreserveReceiptDraft(c, tx, t.SheetID, t.DocumentID, result.QaidID, BaseCurrency(c, tx))
        End If
        ' The expense path gets the same tagging and draft preservation, with ApplyReceiptCurrency
        ' left out.
        If expense Then
            TagReceipt(c, tx, t.SheetID, t.DocumentID, result.QaidID, headerDims, Not dim0.IsEmpty)
            PreserveReceiptDraft(c, tx, t.SheetID, t.DocumentID, result.QaidID, BaseCurrency(c, tx))
        End If
        If newDate.HasValue Then
            ' Moves the date on the receipt and its journal header. QaidDate is set through
            ' sp_executesql so the batch still compiles on databases where that column does not
            ' exist.
            VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblEsal SET DocumentDate=@d WHERE EsalID=@e AND DocumentType=@s; UPDATE dbo.TblQaidNo SET DocumentDate=@d WHERE QaidID=@q; IF COL_LENGTH(N'dbo.TblQaidNo',N'QaidDate') IS NOT NULL EXEC sys.sp_executesql N'UPDATE dbo.TblQaidNo SET QaidDate=@d WHERE QaidID=@q',N'@d date,@q bigint',@d=@d,@q=@q", "@d", newDate.Value, "@e", t.DocumentID, "@s", t.SheetID, "@q", result.QaidID)
        End If
        ' The replacement may return a different journal id, so the target is updated before
        ' history and re-posting use it.
        t.QaidID = result.QaidID
        sheetName = Convert.ToString(t.SheetRow("SheetName"), CultureInfo.InvariantCulture)
        BranchDocHistory(c, tx, user, t.SheetID, t.DocumentID, t.DocumentNo, sheetName, "تعديل إيصال", "تعديل")
        If post Then BranchDocReceiptState(c, tx, user, t, True)

        ' This repeats the blocking check over the whole list, including reasons added after the
        ' first check.
        Return BranchDocBlocking(rejections, force, row)
    End Function

    Private Shared Sub BranchDocDeleteJournal(c As SqlConnection, tx As SqlTransaction, user As WebUser, t As DocTarget)
        ' A non-empty message from the soft delete means the journal could not be deleted as seen,
        ' which is reported as a changed document.
        If SilaQaidDocumentCommandService.SoftDeleteWithin(c, tx, t.QaidID) <> "" Then _
            Throw New SilaWebRejection("WEB_DOCUMENT_CHANGED", "document_id")
        ' Balances are refreshed right after the delete unless the database is configured to skip
        ' them.
        If Not SkipBalances(c, tx) Then SilaInventoryAtomicOperations.RefreshJournal(t.QaidID, c, tx)
        BranchDocHistory(c, tx, user, t.SheetID, t.DocumentID, t.DocumentNo,
                         Convert.ToString(t.SheetRow("SheetName"), CultureInfo.InvariantCulture), "حذف قيد", "حذف القيد المالي")
    End Sub

    Private Shared Function BranchDocEditJournal(c As SqlConnection, tx As SqlTransaction, row As DataRow, user As WebUser,
               body As JObject, t As DocTarget, post As Boolean, force As Boolean,
               newDate As Date?) As List(Of SilaWebRejection)
        Dim rejections As New List(Of SilaWebRejection)
        If OfflineOf(body) Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "body.offline")
        body.Remove("account_txn")
        Allow(body, "", DesktopJournalFields)
        Dim sheetName As String = Convert.ToString(t.SheetRow("SheetName"), CultureInfo.InvariantCulture)
        ' A posted journal is first set to posting state 1, the value that DocumentWait holds for
        ' waiting documents. Its balances are refreshed and the cost of each currency on its live
        ' lines is recalculated before the edit.
        If Not t.Waiting Then
            If SilaQaidDocumentCommandService.SetPostingStateWithin(c, tx, t.QaidID, t.SheetID, 1, user.UserNo) <> "" Then _
                Throw New SilaWebRejection("WEB_DOCUMENT_CHANGED", "document_id")
            If Not SkipBalances(c, tx) Then SilaInventoryAtomicOperations.RefreshJournal(t.QaidID, c, tx)
            For Each currencyRow As DataRow In VelratoStoreRepository.Table(c, tx,
                "SELECT DISTINCT CurrID FROM dbo.TblQaid WHERE QaidID=@q AND ISNULL(Del,0)<>1",
                "@q", t.QaidID).Rows
                SilaReceiptEntryService.RecalculateCurrencyCost(c, tx, CInt(NumberOf(currencyRow, "CurrID")), BaseCurrency(c, tx))
            Next
            BranchDocHistory(c, tx, user, t.SheetID, t.DocumentID, t.DocumentNo, sheetName, "إلغاء ترحيل قيد", "إلغاء ترحيل القيد المالي")
        End If

        ' The first line by IDNumber supplies the default cost center, currency and rate. With no
        ' lines, the defaults are 0, 0 and 0.
        Dim existing As DataTable = VelratoStoreRepository.Table(c, tx,
            "SELECT TOP(1) ISNULL(TreeCostID,0) TreeCostID,ISNULL(CurrID,0) CurrID,ISNULL(CurrSarf,0) CurrSarf FROM dbo.TblQaid WHERE QaidID=@q ORDER BY IDNumber", "@q", t.QaidID)
        Dim existingCostCenter As Integer = If(existing.Rows.Count = 0, 0, CInt(NumberOf(existing.Rows(0), "TreeCostID")))
        Dim draft As SilaJournalEntryDraft = If(existing.Rows.Count = 0,
            PrepareJournal(c, tx, user, body, t.SheetID, existingCostCenter, 0, 0D),
            PrepareJournal(c, tx, user, body, t.SheetID, existingCostCenter, CInt(NumberOf(existing.Rows(0), "CurrID")), NumberOf(existing.Rows(0), "CurrSarf")))
        TakeDesktopLaneReasons(rejections)
        ' The outer date is used only when the journal body did not carry its own document_date.
        If draft.DocumentDate Is Nothing AndAlso newDate.HasValue Then draft.DocumentDate = newDate.Value
        Dim headerDims As New DocDims With {.BranchID = CLng(NumberOf(t.Header, "BranchID"))}
        Dim requestedDims As DocDims = ResolveDimensions(c, tx, user, body, "", headerDims)
        TakeDesktopLaneReasons(rejections)
        ' Existing project and item pairs are collected so JournalLineDims can keep lines that
        ' already reference them.
        Dim preservedPairs As New HashSet(Of String)(StringComparer.Ordinal)
        For Each existingRow As DataRow In VelratoStoreRepository.Table(c, tx,
            "SELECT DISTINCT ISNULL(ProjectID,0) P,ISNULL(ProjectItemID,0) I FROM dbo.TblQaid WHERE QaidID=@q",
            "@q", t.QaidID).Rows
            preservedPairs.Add(PairKey(CLng(NumberOf(existingRow, "P")), CLng(NumberOf(existingRow, "I"))))
        Next
        Dim journalDims As List(Of DocDims) = JournalLineDims(c, tx, user, body, requestedDims, draft, preservedPairs)
        Dim held As List(Of SilaWebRejection) = BranchDocBlocking(rejections, force, row)
        If held.Count > 0 Then Return held

        VelratoJournalEntryService.ReplaceWebJournal(c, tx, CInt(t.QaidID), t.DocumentID, draft, CInt(user.UserNo))
        ' The last flag is true when the header had a branch or any line carried a non-zero
        ' project or item pair.
        TagJournal(c, tx, t.QaidID, requestedDims.BranchID, journalDims,
            headerDims.BranchID > 0L OrElse preservedPairs.Any(Function(k) k <> PairKey(0L, 0L)))
        BranchDocHistory(c, tx, user, t.SheetID, t.DocumentID, t.DocumentNo, sheetName, "تعديل قيد", "تعديل القيد المالي")
        ' Approval posts the journal again after the replacement and records a second history
        ' entry.
        If post Then
            PostJournalTarget(c, tx, user, t)
            BranchDocHistory(c, tx, user, t.SheetID, t.DocumentID, t.DocumentNo, sheetName, "ترحيل قيد", "ترحيل القيد المالي")
        End If

        Return BranchDocBlocking(rejections, force, row)
    End Function
End Class
