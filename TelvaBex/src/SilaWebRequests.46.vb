' Applies branch-submitted edits and deletes to existing financial vouchers, manufacturing
' documents and form-12 receipts inside a caller-owned SQL connection and transaction.
' BranchDocMoreFamily is the receipt entry point. It resolves the receipt key, locks the rows,
' compares the stored fingerprint and checks period locks, branch mode and kind rights. It then
' deletes the receipt or hands off to BranchDocEditTransfer under a savepoint. Posted vouchers and
' receipts are first moved back to draft, then replaced, then posted again when requested, and a
' history row is written after each step. Blocking reasons gather in lists that BranchDocBlocking
' filters against the force flag.
Imports System.Data.SqlClient
Imports System.Globalization
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Deletes the voucher through the financial service; the history row is written only after the
    ''' service reports success, so a failed delete leaves no history entry.
    ''' </summary>
    Private Shared Sub BranchDocDeleteVoucher(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal user As WebUser, ByVal t As DocTarget)
        Dim result As SilaFinancialTxnResult
        ' The shift-user scope wraps only the service call and is disposed before the history
        ' write.
        Using BeginShiftUserScope(c, tx, user.ConnectionString, user)
            result = VelratoFinancialTxnService.DeleteWithin(c, tx, t.SheetID, t.DocumentID, user.UserNo, FinancialTxnRightsOf(user))
        End Using
        ' A missing result is treated the same as an unsuccessful one and becomes the thrown
        ' failure.
        If result Is Nothing OrElse Not result.Succeeded Then Throw BranchDocVoucherFail(result)
        BranchDocHistory(c, tx, user, t.SheetID, t.DocumentID, t.DocumentNo, Convert.ToString(t.SheetRow("SheetName"), CultureInfo.InvariantCulture), "حذف سند مالي", "حذف سند مالي")
    End Sub

    ''' <summary>
    ''' Returns the blocking rejections that remain after force filtering; an empty list means the
    ''' voucher was replaced and its history recorded.
    ''' </summary>
    Private Shared Function BranchDocEditVoucher(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal row As DataRow, ByVal user As WebUser, ByVal body As JObject, ByVal t As DocTarget, ByVal post As Boolean, ByVal force As Boolean, ByVal newDate As Date?) As List(Of SilaWebRejection)
        Dim blocking As New List(Of SilaWebRejection)
        If OfflineOf(body) Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "body.offline")
        ' account_txn is dropped before the allow-list check, so its presence never trips Allow;
        ' the allowed keys are the financial-transaction fields plus offline.
        body.Remove("account_txn")
        Allow(body, "", CType(FinancialTxnFields.Concat({"offline"}).ToArray(), String()))
        Dim rights As SilaFinancialTxnRights = FinancialTxnRightsOf(user)
        Dim sheetName As String = Convert.ToString(t.SheetRow("SheetName"), CultureInfo.InvariantCulture)
        ' A posted voucher is unapproved first under the same rights, with its own history row,
        ' before the replacement is prepared.
        If Not t.Waiting Then
            Dim undone As SilaFinancialTxnResult
            Using BeginShiftUserScope(c, tx, user.ConnectionString, user)
                undone = VelratoFinancialTxnService.UnapproveWithin(c, tx, t.SheetID, t.DocumentID, user.UserNo, rights)
            End Using
            If undone Is Nothing OrElse Not undone.Succeeded Then Throw BranchDocVoucherFail(undone)
            BranchDocHistory(c, tx, user, t.SheetID, t.DocumentID, t.DocumentNo, sheetName, "إلغاء اعتماد سند مالي", "إلغاء اعتماد سند مالي")
        End If
        ' Collects the distinct project and project-item pairs already on the voucher's journal
        ' entry, with NULLs read as 0, and passes them to PrepareFinancialTxn.
        Dim heldProjects As New HashSet(Of String)(StringComparer.Ordinal)
        For Each er As DataRow In VelratoStoreRepository.Table(c, tx, "SELECT DISTINCT ISNULL(ProjectID,0) P,ISNULL(ProjectItemID,0) I FROM dbo.TblQaid WHERE QaidID=@q", "@q", t.QaidID).Rows
            heldProjects.Add(PairKey(Convert.ToInt64(NumberOf(er, "P")), Convert.ToInt64(NumberOf(er, "I"))))
        Next
        Dim draft As SilaFinancialTxnDraft = PrepareFinancialTxn(c, tx, user, body, t.SheetID, DocDimsOf(t.Header), Convert.ToInt64(NumberOf(t.Header, "HeaderTreeCostID")), Convert.ToInt32(NumberOf(t.Header, "CurrID")), NumberOf(t.Header, "CurrSarf"), heldProjects)
        ' Drains lane reasons raised while preparing the draft into this call's blocking list.
        TakeDesktopLaneReasons(blocking)
        ' Reusing the existing document ID makes ReplaceWithin overwrite this voucher rather than
        ' create a new one.
        draft.FinancialTxnID = t.DocumentID
        ' A classification requested by the user wins; otherwise the header's stored value is
        ' parsed when labels are enabled, and no classification is set when they are not.
        draft.DocumentClassification = If(user.RequestedClassification Is Nothing, If(SilaDocumentClassification.LabelEnabled(), New SilaDocumentClassificationLevel?(SilaDocumentClassification.Parse(t.Header("DocumentClassification"))), New SilaDocumentClassificationLevel?()), user.RequestedClassification)
        ' A LocalDate supplied by the caller replaces the header's DocumentDate; otherwise the
        ' stored date is kept.
        draft.DocumentDate = If(newDate.HasValue, newDate.Value, Convert.ToDateTime(t.Header("DocumentDate"), CultureInfo.InvariantCulture))
        ' Blocking reasons are checked before the replace, so a non-empty filtered list returns
        ' without calling ReplaceWithin.
        Dim blockedJournal As List(Of SilaWebRejection) = BranchDocBlocking(blocking, force, row)
        If blockedJournal.Count > 0 Then Return blockedJournal
        Dim edited As SilaFinancialTxnResult
        Using BeginShiftUserScope(c, tx, user.ConnectionString, user)
            ' The post flag decides whether the replacement is left as a draft or posted, which is
            ' also reflected in the history label below.
            edited = VelratoFinancialTxnService.ReplaceWithin(c, tx, user.ConnectionString, draft, user.UserNo, post, user.Dims.CurrentBranchID, rights)
        End Using
        If edited Is Nothing OrElse Not edited.Succeeded Then Throw BranchDocVoucherFail(edited)
        BranchDocHistory(c, tx, user, t.SheetID, t.DocumentID, t.DocumentNo, sheetName, If(post, "تعديل واعتماد سند مالي", "تعديل سند مالي معلّق"), "تعديل سند مالي")
        Return BranchDocBlocking(blocking, force, row)
    End Function

    ''' <summary>
    ''' Deletes a manufacturing document; the snapshot is read before Delete runs, and a null
    ''' connection string falls back to the open connection's own.
    ''' </summary>
    Private Shared Sub BranchDocDeleteManufacturing(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal user As WebUser, ByVal t As DocTarget, ByVal connectionString As String)
        RunAsWebUser(c, tx, user, If(connectionString, c.ConnectionString), Sub() VelratoManufacturingWebPosting.Delete(c, tx, t.DocumentID, t.SheetID, user.UserNo, VelratoManufacturingWebPosting.DocumentSnapshot(c, tx, t.DocumentID, t.SheetID), Nothing), "WEB_MANUFACTURING_REJECTED")
    End Sub

    ''' <summary>
    ''' Resolves the receipt's IDNumber: a positive CompanyKey is used directly; with no OriginRef
    ''' the result is 0; otherwise the newest processed desktop request from the same device and
    ''' offline ref supplies the sheet and document, whose lowest IDNumber is returned.
    ''' </summary>
    Private Shared Function BranchDocReceiptKey(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal row As DataRow, ByVal facts As BranchDocFacts) As Long
        If facts.CompanyKey > 0 Then Return facts.CompanyKey
        If facts.OriginRef = "" Then Return 0
        ' Only done or awaiting_approval requests that produced a document count, and requests
        ' whose kind starts with desktop. or branch.doc. are excluded.
        Dim done As DataTable = VelratoStoreRepository.Table(c, tx, "SELECT TOP(1) ISNULL(SheetID,0) SheetID,ISNULL(DocumentID,0) DocumentID FROM sila_web.Request WHERE Origin='desktop' AND OfflineDevice=@d AND OfflineRef=@r AND State IN('done','awaiting_approval') AND ISNULL(DocumentID,0)>0 AND Kind NOT LIKE 'desktop.%' AND Kind NOT LIKE 'branch.doc.%' ORDER BY ProcessedUtc DESC", "@d", Convert.ToString(row("OfflineDevice"), CultureInfo.InvariantCulture), "@r", facts.OriginRef)
        If done.Rows.Count = 0 Then Return 0
        Dim key As Object = VelratoStoreRepository.Scalar(c, tx, "SELECT TOP(1) IDNumber FROM dbo.TblEsal WHERE EsalID=@d AND DocumentType=@s ORDER BY IDNumber", "@d", done.Rows(0)("DocumentID"), "@s", done.Rows(0)("SheetID"))
        ' No receipt row, or a NULL IDNumber, yields 0, which callers treat as not found.
        Return If(key Is Nothing OrElse IsDBNull(key), 0&, Convert.ToInt64(key, CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' Returns Nothing when the request belongs to neither the linked-receipt family, the
    ''' reservation family nor a family-E form-12 receipt, so the caller can try other handlers.
    ''' </summary>
    Private Shared Function BranchDocMoreFamily(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal row As DataRow, ByVal user As WebUser, ByVal body As JObject, ByVal offline As OfflineCapture, ByVal facts As BranchDocFacts, ByVal force As Boolean) As Outcome
        Dim linked As Outcome = BranchDocLinkedReceiptFamily(c, tx, row, user, body, offline, facts, force)
        If linked IsNot Nothing Then Return linked
        Dim reserved As Outcome = BranchDocReservationFamily(c, tx, row, user, body, offline, facts, force)
        If reserved IsNot Nothing Then Return reserved
        If facts.Family = "E"c AndAlso Present(body, "doc_type") AndAlso Id(body, "doc_type", "doc_type", False) = 12 Then
            Dim deleting As Boolean = facts.Deleting
            ' The invoice posting lock is taken before the key lookup and the row locks below, so
            ' those steps run under it.
            SilaInventoryAtomicOperations.AcquireInvoicePostingLock(c, tx)
            Dim key As Long = BranchDocReceiptKey(c, tx, row, facts)
            ' UPDLOCK with HOLDLOCK keeps the receipt row locked until the transaction ends; a key
            ' of 0 skips the query and leaves hit as Nothing.
            Dim hit As DataTable = If(key > 0, VelratoStoreRepository.Table(c, tx, "SELECT e.*,s.DocumentType AS FormType FROM dbo.TblEsal e WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblSheet s ON s.SheetID=e.DocumentType WHERE e.IDNumber=@k", "@k", key), Nothing)
            ' A missing row, more than one matching row, or a row with Del not 0 all count as
            ' gone.
            If hit Is Nothing OrElse hit.Rows.Count <> 1 OrElse NumberOf(hit.Rows(0), "Del") <> 0 Then
                ' Deleting a receipt that is already gone succeeds without side effects; the key
                ' is clamped into Integer range, so key 0 gives DocumentID 1 and key 3000000000
                ' gives 2147483647.
                If deleting Then Return New Outcome With {.State = "done", .Posted = True, .NoSideEffects = True, .SheetID = facts.Book, .DocumentID = CInt(Math.Max(1L, Math.Min(2147483647L, key))), .ResultCode = BranchDocDeleteKind, .ResultJson = BranchDocResultJson(offline, facts, "already_gone", "", Nothing)}
                Return BranchDocWaiting(row, offline, facts, BranchDocGoneCode, "document_id", "", 0, facts.Book, CInt(Math.Max(1L, Math.Min(2147483647L, key))), Nothing)
            End If
            Dim hr As DataRow = hit.Rows(0)
            ' A row whose sheet is not form type 12 is left to other handlers.
            If Convert.ToInt32(NumberOf(hr, "FormType")) <> 12 Then Return Nothing
            facts.Key = key
            Dim sheetId As Integer = Convert.ToInt32(NumberOf(hr, "DocumentType"))
            Dim documentId As Integer = Convert.ToInt32(NumberOf(hr, "EsalID"))
            SilaReceiptLifecycle.LockReceipt(c, tx, documentId, sheetId)
            ' The last argument is True only when there is no OriginRef.
            Dim print As String = SilaBranchDocPrint.Compute(c, tx, "E"c, key, facts.OriginRef = "")
            ' Unless forced, a fingerprint that differs from the one the branch saw makes the
            ' request wait, since the receipt changed after the branch read it.
            If Not force AndAlso Not String.Equals(print, facts.Before, StringComparison.Ordinal) Then Return BranchDocWaiting(row, offline, facts, BranchDocChangedCode, "document_id", print, sheetId, sheetId, documentId, Nothing)
            Dim docDate As Date? = If(IsDBNull(hr("DocumentDate")), CType(Nothing, Date?), Convert.ToDateTime(hr("DocumentDate"), CultureInfo.InvariantCulture).Date)
            Dim transferDate As Date? = If(row.Table.Columns.Contains("LocalDate") AndAlso Not IsDBNull(row("LocalDate")), CType(Convert.ToDateTime(row("LocalDate"), CultureInfo.InvariantCulture).Date, Date?), Nothing)
            ' The receipt's own date is always checked against locked periods; the transfer's
            ' LocalDate is checked only for edits.
            If (docDate.HasValue AndAlso DesktopPeriodLocked(c, tx, docDate.Value)) OrElse (Not deleting AndAlso transferDate.HasValue AndAlso DesktopPeriodLocked(c, tx, transferDate.Value)) Then Return BranchDocWaiting(row, offline, facts, DesktopPeriodLockedCode, "document_date", print, sheetId, sheetId, documentId, Nothing)
            Dim moveReason As String = ""
            ' Branch mode is asked about this receipt with action D for deletes and E for edits; a
            ' refusal parks the request with BranchDocLaterCode.
            If Not SilaBranchMode.ChangeAllowed(c, tx, "E"c, key, moveReason, If(deleting, "D"c, "E"c)) Then Return BranchDocWaiting(row, offline, facts, BranchDocLaterCode, "document_id", print, sheetId, sheetId, documentId, Nothing)
            Dim waiting As Boolean = (NumberOf(hr, "DocumentWait") = 1)
            ' For edits, a missing approve flag means the replacement is posted; deletes never
            ' approve.
            Dim approveReplacement As Boolean = Not deleting AndAlso (Not Present(body, "approve") OrElse OptionalBool(body, "approve", "approve"))
            ' Kind-right gate on the current state: deleting needs Delete,
            ' editing a posted receipt needs Cancel, editing needs EditDraft,
            ' and posting the replacement needs Approve.
            Dim required As New List(Of String)
            If deleting Then
                required.Add(SilaPermissionCatalog.ReceiptPermissionKey(12, "delete"))
            Else
                If Not waiting Then required.Add(SilaPermissionCatalog.ReceiptPermissionKey(12, "cancel"))
                required.Add(SilaPermissionCatalog.ReceiptPermissionKey(12, "EditDraft"))
                If approveReplacement Then required.Add(SilaPermissionCatalog.ReceiptPermissionKey(12, "approve"))
            End If
            For Each key2 As String In required
                ' An empty permission key counts as not granted.
                If key2 = "" OrElse Not user.Can(key2) Then Return BranchDocWaiting(row, offline, facts, DesktopKindRightCode, "kind", print, sheetId, sheetId, documentId, Nothing)
            Next
            Dim target As New DocTarget With {.SheetID = sheetId, .DocumentID = documentId, .Kind = 12, .Header = hr, .SheetRow = Sheet(c, tx, user, sheetId, 12), .QaidID = Convert.ToInt64(NumberOf(hr, "QaidID")), .SaveUser = Convert.ToInt64(NumberOf(hr, "SaveUser")), .ShiftID = Convert.ToInt64(NumberOf(hr, "ShiftID")), .Waiting = waiting, .DocumentNo = Convert.ToString(hr("DocumentNo"), CultureInfo.InvariantCulture)}
            ' The count is discarded; the query only takes update locks on the receipt's journal
            ' rows.
            If target.QaidID > 0 Then VelratoStoreRepository.Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblQaid WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@q", "@q", target.QaidID)
            ' The savepoint lets a rejected delete or edit roll back only its own writes while the
            ' outer transaction and its locks stay in place.
            tx.Save(BranchDocSavePoint)
            Try
                DemandReceiptMutable(c, tx, target, False)
                If deleting Then
                    SilaReceiptEntryService.DeleteWebReceipt(c, tx, sheetId, documentId, CInt(user.UserNo))
                    BranchDocHistory(c, tx, user, sheetId, documentId, target.DocumentNo, Convert.ToString(target.SheetRow("SheetName"), CultureInfo.InvariantCulture), "حذف إيصال", "حذف")
                Else
                    ' The edit payload is the nested body object, not the request envelope.
                    Dim blocking As List(Of SilaWebRejection) = BranchDocEditTransfer(c, tx, row, user, DirectCast(body("body"), JObject), target, approveReplacement, force)
                    If blocking.Count > 0 Then
                        ' The savepoint is rolled back, and the request waits on the first
                        ' rejection's code and field while carrying the full list.
                        tx.Rollback(BranchDocSavePoint)
                        Return BranchDocWaiting(row, offline, facts, blocking(0).Code, blocking(0).Field, print, sheetId, sheetId, documentId, blocking)
                    End If
                End If
                ' The after-fingerprint is always computed with True, whatever OriginRef held.
                Dim after As String = SilaBranchDocPrint.Compute(c, tx, "E"c, key, True)
                Return New Outcome With {.SheetID = sheetId, .DocumentID = documentId, .DocumentNo = target.DocumentNo, .QaidID = target.QaidID, .Posted = True, .NoSideEffects = True, .ResultCode = If(deleting, BranchDocDeleteKind, BranchDocEditKind), .ResultJson = BranchDocResultJson(offline, facts, If(deleting, "deleted", "edited"), after, Nothing)}
            Catch dependency As SilaWebRejection When dependency.Code <> OfflineDependencyCode AndAlso dependency.Code <> FinancialTxnBusyCode
                tx.Rollback(BranchDocSavePoint)
                Return BranchDocWaiting(row, offline, facts, dependency.Code, dependency.Field, print, sheetId, sheetId, documentId, Nothing)
            Catch ex As Exception When TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is DBConcurrencyException OrElse TypeOf ex Is UnauthorizedAccessException
                tx.Rollback(BranchDocSavePoint)
                Return BranchDocWaiting(row, offline, facts, BranchDocFailureCode(ex, "SilaWebRequests.BranchDocs.More"), "document_id", print, sheetId, sheetId, documentId, Nothing)
            End Try
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Moves the receipt to posted (1) when post is True and to draft (0) otherwise; the approve or
    ''' cancel permission is checked through the context callback that TransitionWithin receives.
    ''' </summary>
    Private Shared Sub BranchDocTransferState(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal user As WebUser, ByVal t As DocTarget, ByVal post As Boolean)
        Dim permissionKey As String = SilaPermissionCatalog.ReceiptPermissionKey(t.Kind, If(post, "approve", "cancel"))
        SilaReceiptLifecycle.TransitionWithin(c, tx, t.DocumentID, t.SheetID, t.Kind, If(post, 1, 0), user.UserNo, BaseCurrency(c, tx), Function(ctx) user.CanContext(permissionKey, ctx))
        Dim label As String = If(post, "اعتماد", "تعليق")
        BranchDocHistory(c, tx, user, t.SheetID, t.DocumentID, t.DocumentNo, Convert.ToString(t.SheetRow("SheetName"), CultureInfo.InvariantCulture), label & " إيصال", label)
    End Sub

    Private Shared Function BranchDocEditTransfer(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal row As DataRow, ByVal user As WebUser, ByVal body As JObject, ByVal t As DocTarget, ByVal post As Boolean, ByVal force As Boolean) As List(Of SilaWebRejection)
        Dim blocking As New List(Of SilaWebRejection)
        Dim target As DataRow = t.Header
        body.Remove("account_txn")
        Allow(body, "", BranchTransferFields)
        ' The body must name the same sheet as the stored receipt.
        If Id(body, "sheet_id", "sheet_id", False) <> t.SheetID Then Throw New SilaWebRejection("WEB_SHEET_NOT_ALLOWED", "sheet_id")
        Dim nsheet As DataRow = t.SheetRow
        Dim fromAcc As Integer = Convert.ToInt32(NumberOf(target, "TreeID_ma"))
        Dim toAcc As Integer = Id(body, "to_account_id", "to_account_id", False)
        ' The to-account defaults to the receipt's current TreeID_ma; when both are 0 or less the
        ' request is rejected.
        If toAcc <= 0 Then toAcc = fromAcc
        If toAcc <= 0 Then Throw New SilaWebRejection("WEB_CASHBOX_NOT_ALLOWED", "to_account_id")
        ' Moving to another cashbox needs the change-cashbox permission, unless it is the user's
        ' own cashbox or card box.
        If toAcc <> fromAcc AndAlso toAcc <> user.KhazenaID AndAlso toAcc <> UserCardBox(c, tx, user) Then Demand(user, "receipts.changecashbox.access", "to_account_id")
        DesktopAccountAccepted(c, tx, toAcc, "to_account_id")
        Dim fromAccount As Integer = Id(body, "from_account_id", "from_account_id", True)
        If fromAccount <= 0 Then Throw New SilaWebRejection("WEB_ACCOUNT_REQUIRED", "from_account_id")
        DesktopAccountAccepted(c, tx, fromAccount, "from_account_id")
        Dim cur As Integer = Id(body, "currency_id", "currency_id", True)
        ' The requested currency must satisfy the book's configured receipt currency.
        RequireBookCurrency(c, tx, Convert.ToInt32(NumberOf(nsheet, "EsalCurrID")), cur)
        Dim rate As Decimal = DocumentRate(c, tx, user, body, cur, Convert.ToInt32(NumberOf(target, "CurrID")), NumberOf(target, "CurrSarf"))
        Dim total As Decimal = Amount(body, "amount", "amount", True)
        Dim discount As Decimal = Amount(body, "discount", "discount", False)
        ' A zero or negative amount does not fail outright; it raises BranchDocLaterCode.
        If total <= 0 Then Throw New SilaWebRejection(BranchDocLaterCode, "amount")
        Dim costCenter As Integer = Convert.ToInt32(NumberOf(target, "TreeCostID_ma"))
        Dim toCost As Integer = Convert.ToInt32(NumberOf(target, "TreeCostID_da"))
        ResolveSideCostCenters(c, tx, user, body, costCenter, toCost)
        ' Same account with the same cost center on both sides is rejected: from 500 and to 500
        ' with centers 7 and 7 fails, while centers 7 and 8 pass.
        If fromAccount = toAcc AndAlso costCenter = toCost Then Throw New SilaWebRejection(DesktopSameAccountCode, "from_account_id")
        ' A cost-center requirement is raised when either side's cost center is 0 or less.
        RequireCostCenter(c, tx, user, costCenter <= 0 OrElse toCost <= 0, "sheet_id")
        Dim laneBlocking As New List(Of SilaWebRejection)
        RequireAccountNature(c, tx, user, toAcc, "to_account_id", fromAccount, "from_account_id", laneBlocking)
        TakeDesktopLaneReasons(laneBlocking)
        blocking.AddRange(laneBlocking)
        ' The to-account is debited and the from-account credited; the debit side carries the
        ' header's _ma cost center and the credit side carries the _da one.
        Dim dr As New VelratoReceiptEntryDraft With {.SheetId = t.SheetID, .SheetName = CStr(nsheet("SheetName")), .SheetTblNoName = Convert.ToString(nsheet("TblNoName"), CultureInfo.InvariantCulture), .FormTypeNumber = 12, .DebitAccountId = toAcc, .CreditAccountId = fromAccount, .Amount = total, .Discount = discount, .CurrID = cur, .CurrSarf = rate, .CostCenterId = costCenter, .DebitCostCenterId = costCenter, .CreditCostCenterId = toCost, .Note = Text(body, "note", 500, "note")}
        Dim def As DocDims = DocDimsOf(target)
        Dim requestDims As DocDims = ResolveDimensions(c, tx, user, body, "", def)
        DemandRequiredProject(user, requestDims, "project_id", toAcc, fromAccount)
        Dim replayBlocking As New List(Of SilaWebRejection)
        ' Drains lane reasons raised during dimension resolution and the project check into the
        ' blocking list.
        TakeDesktopLaneReasons(replayBlocking)
        blocking.AddRange(replayBlocking)
        ' Replay checks may add to blocking; a Nothing result is replaced by empty replay fields.
        Dim replay As SilaReceiptReplayFields = DesktopReceiptReplay(c, tx, row, body, dr, blocking)
        If replay Is Nothing Then replay = New SilaReceiptReplayFields
        ' The blocking check comes before any write, so an early return leaves the receipt
        ' untouched.
        Dim blockedTransfer As List(Of SilaWebRejection) = BranchDocBlocking(blocking, force, row)
        If blockedTransfer.Count > 0 Then Return blockedTransfer
        ' The budget alert uses the base amount rounded to 3 places: amount 100 at rate 3.75 gives
        ' 375.000.
        MarkBudgetAlerts(c, tx, {BudgetAlert(user, requestDims, "project_item_id", toAcc, fromAccount, Decimal.Round(total * rate, 3), 0@)})
        ' A posted receipt is first moved back to draft, which needs the cancel permission, before
        ' it is replaced.
        If Not t.Waiting Then BranchDocTransferState(c, tx, user, t, False)
        Dim saved As VelratoReceiptEntrySaveResult = SilaReceiptEntryService.ReplaceWebReceipt(c, tx, t.DocumentID, dr, CInt(user.UserNo), replay)
        TagReceipt(c, tx, t.SheetID, t.DocumentID, saved.QaidID, requestDims, Not def.IsEmpty)
        ' A LocalDate rewrites the receipt and journal dates; QaidDate is set through dynamic SQL
        ' only when the column exists, so the batch still compiles where it is absent.
        If newDateOf(row).HasValue Then VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblEsal SET DocumentDate=@d WHERE EsalID=@e AND DocumentType=@s; UPDATE dbo.TblQaidNo SET DocumentDate=@d WHERE QaidID=@q; IF COL_LENGTH(N'dbo.TblQaidNo',N'QaidDate') IS NOT NULL EXEC sys.sp_executesql N'UPDATE dbo.TblQaidNo SET QaidDate=@d WHERE QaidID=@q',N'@d date,@q bigint',@d=@d,@q=@q", "@d", newDateOf(row).Value, "@e", t.DocumentID, "@s", t.SheetID, "@q", saved.QaidID)
        ApplyReceiptCurrency(c, tx, dr, saved, Nothing)
        PreserveReceiptDraft(c, tx, t.SheetID, t.DocumentID, saved.QaidID, BaseCurrency(c, tx))
        BranchDocHistory(c, tx, user, t.SheetID, t.DocumentID, t.DocumentNo, Convert.ToString(t.SheetRow("SheetName"), CultureInfo.InvariantCulture), "تعديل إيصال", "تعديل")
        ' Posting the replacement goes through the approve transition and writes its own history
        ' row after the edit row.
        If post Then BranchDocTransferState(c, tx, user, t, True)
        ' Stores the journal ID returned by the replace on the target.
        t.QaidID = saved.QaidID
        Return BranchDocBlocking(blocking, force, row)
    End Function

    ''' <summary>
    ''' Reads the row's LocalDate without its time part; a missing column or NULL gives no date.
    ''' </summary>
    Private Shared Function newDateOf(ByVal row As DataRow) As Date?
        Return If(row.Table.Columns.Contains("LocalDate") AndAlso Not IsDBNull(row("LocalDate")), CType(Convert.ToDateTime(row("LocalDate"), CultureInfo.InvariantCulture).Date, Date?), Nothing)
    End Function

    ''' <summary>
    ''' Returns the receipt's linked invoices as pairs of sheet and invoice ID in IDNumber order,
    ''' locking the link rows; the list is empty when the link table does not exist.
    ''' </summary>
    Private Shared Function BranchDocLinkedRows(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal receiptId As Long, ByVal sheetId As Long) As List(Of KeyValuePair(Of Long, Long))
        Dim rows As New List(Of KeyValuePair(Of Long, Long))
        If Not ObjectExists(c, tx, "dbo.TblEsalAndFatora") Then Return rows
        For Each link As DataRow In VelratoStoreRepository.Table(c, tx, "SELECT FatoraDocumentType, FatoraID FROM dbo.TblEsalAndFatora WITH(UPDLOCK,HOLDLOCK) WHERE EsalID=@e AND EsalDocumentType=@s ORDER BY IDNumber", "@e", receiptId, "@s", sheetId).Rows
            rows.Add(New KeyValuePair(Of Long, Long)(Convert.ToInt64(NumberOf(link, "FatoraDocumentType")), Convert.ToInt64(NumberOf(link, "FatoraID"))))
        Next
        Return rows
    End Function

    Private Shared Function BranchDocBodyNamesLink(ByVal nested As JObject) As Boolean
        If nested Is Nothing Then Return False
        ' A body names a link when it has an invoice_ref or invoice_id, or a non-empty
        ' invoice_links array; a null body never does.
        Return Present(nested, "invoice_ref") OrElse Present(nested, "invoice_id") OrElse TryCast(nested("invoice_links"), JArray) IsNot Nothing AndAlso TryCast(nested("invoice_links"), JArray).Count > 0
    End Function

    ''' <summary>
    ''' Throws unless a linked receipt can still change: it needs a journal entry, no non-zero
    ''' reference fields, no live receipt pointing to it as driver, no non-zero QaidDon flag on its
    ''' journal, and an open shift.
    ''' </summary>
    Private Shared Sub BranchDocLinkedReceiptMutable(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal t As DocTarget)
        Dim r As DataRow = t.Header
        If t.QaidID <= 0 Then Throw New SilaWebRejection(BranchDocLockedCode, "document_id")
        For Each field As String In {"FatoraMasrofID", "ItemID", "GarmetraAmalID", "EnterNo", "EsalSarfWelvezoDriver"}
            ' Each field is checked only when its column exists, so a column that is not present
            ' never blocks.
            If r.Table.Columns.Contains(field) AndAlso NumberOf(r, field) <> 0 Then Throw New SilaWebRejection(BranchDocLaterCode, "document_id")
        Next
        If r.Table.Columns.Contains("EsalSarfTypeWelvezoDriver") AndAlso CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblEsal WHERE EsalSarfWelvezoDriver=@d AND EsalSarfTypeWelvezoDriver=@s AND ISNULL(Del,0)<>1", "@d", t.DocumentID, "@s", t.SheetID) > 0 Then Throw New SilaWebRejection(BranchDocLaterCode, "document_id")
        If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblQaidNo WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@q AND ISNULL(QaidDon,0)<>0", "@q", t.QaidID) > 0 Then Throw New SilaWebRejection(BranchDocLockedCode, "document_id")
        DemandShiftOpen(c, tx, t.ShiftID)
    End Sub

End Class
