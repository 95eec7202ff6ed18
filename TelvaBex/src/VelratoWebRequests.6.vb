' Handles web requests that approve, edit or delete manufacturing documents, stock documents and
' receipts, all inside the caller's SqlConnection and SqlTransaction. Each handler first limits
' the body's fields with Allow. It then loads a DocTarget through a Load*Target method, which
' takes row locks and checks visibility, permission and ownership. Mutability and stamp checks
' follow, and only then does the handler call a posting or entry service. Locks taken with
' UPDLOCK,HOLDLOCK are held until the shared transaction ends, so every check and the write that
' follows it see the same rows.
Imports Newtonsoft.Json.Linq
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Looks up the DocumentType of the sheet named by sheet_id and returns True only when that row
    ''' exists, the value is not NULL and it appears in StockDocumentKinds. A sheet_id that matches
    ''' no row gives False, not a rejection.
    ''' </summary>
    Private Shared Function IsStockDocumentRequest(c As SqlConnection, tx As SqlTransaction, body As JObject) As Boolean
        Dim value As Object = VelratoStoreRepository.Scalar(c, tx,
            "SELECT DocumentType FROM dbo.TblSheet WHERE SheetID=@s", "@s", Id(body, "sheet_id", "sheet_id", True))
        ' Array.IndexOf returns -1 when the kind is absent, so only listed kinds pass. The
        ' invariant culture keeps the conversion independent of server locale.
        Return value IsNot Nothing AndAlso Not IsDBNull(value) AndAlso
            Array.IndexOf(StockDocumentKinds, Convert.ToInt32(value, CultureInfo.InvariantCulture)) >= 0
    End Function

    ''' <summary>
    ''' True for kinds 5, 13, 17 and 18. For example, 13 matches the Case and 18 falls through to
    ''' the final comparison, while 4 returns False. UpdateStockDocument and DeleteStockDocument use
    ''' this to treat these kinds differently from other stock kinds.
    ''' </summary>
    Private Shared Function IsOrderKind(kind As Integer) As Boolean
        Select Case kind
            Case 5, 13, 17
                Return True
        End Select
        Return kind = 18
    End Function

    ''' <summary>
    ''' Runs the same sheet lookup as IsStockDocumentRequest but accepts only DocumentType 14. A
    ''' missing or NULL value gives False.
    ''' </summary>
    Private Shared Function IsManufacturingRequest(c As SqlConnection, tx As SqlTransaction, body As JObject) As Boolean
        Dim value As Object = VelratoStoreRepository.Scalar(c, tx,
            "SELECT DocumentType FROM dbo.TblSheet WHERE SheetID=@s", "@s", Id(body, "sheet_id", "sheet_id", True))
        Return value IsNot Nothing AndAlso Not IsDBNull(value) AndAlso
            Convert.ToInt32(value, CultureInfo.InvariantCulture) = 14
    End Function

    ''' <summary>
    ''' The steps run in this order: posting lock, locked header read, visibility checks,
    ''' permission, ownership, mutability, then stamp. A request therefore fails on access before
    ''' its stamp is ever compared.
    ''' </summary>
    Private Shared Function LoadManufacturingTarget(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject, action As String) As DocTarget
        Dim sheetId As Integer = Id(body, "sheet_id", "sheet_id", True)
        Dim documentId As Integer = Id(body, "document_id", "document_id", True)
        ' The invoice posting lock is taken inside tx before the header row is locked, so the row
        ' lock is always acquired while this lock is already held.
        SilaInventoryAtomicOperations.AcquireInvoicePostingLock(c, tx)
        ' The join accepts only a document whose DocumentType column equals the requested sheet
        ' and whose sheet has DocumentType 14. A mismatched sheet_id and document_id pair returns
        ' no rows. UPDLOCK,HOLDLOCK keeps the row locked until the transaction ends.
        Dim header As DataTable = VelratoStoreRepository.Table(c, tx,
            "SELECT f.*,s.DocumentType AS FormType FROM dbo.TblFatora f WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.FatoraID=@d AND f.DocumentType=@s AND s.DocumentType=14",
            "@d", documentId, "@s", sheetId)
        ' No row, more than one row, and a soft-deleted row (Del = 1) all produce the same
        ' not-found rejection.
        If header.Rows.Count <> 1 OrElse NumberOf(header.Rows(0), "Del") = 1D Then _
            Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
        Dim row As DataRow = header.Rows(0)
        DemandBranchVisible(c, tx, user, row)
        DemandClassifiedLevel(user, row)
        DemandInvoiceVisible(c, tx, user, row)
        ' The sheet row is kept on the target; ManufacturingRequest later reads StopFatoraQaid
        ' from it.
        Dim sheetRow As DataRow = Sheet(c, tx, user, sheetId, 14)
        ' The catalog maps kind 14 and the action ("approve" or "delete" from the callers here) to
        ' a permission key. An empty key means no permission applies, so the request is denied.
        Dim key As String = SilaPermissionCatalog.DocumentPermissionKey(14L, action)
        If key = "" Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "kind")
        Demand(user, key, "kind")
        ' Waiting is True only when DocumentWait is exactly 1. The other ids are copied from the
        ' locked header row.
        Dim target As New DocTarget() With {.SheetID = sheetId, .DocumentID = documentId, .Kind = 14, .Header = row, .SheetRow = sheetRow,
            .QaidID = Convert.ToInt64(NumberOf(row, "QaidID")), .SaveUser = Convert.ToInt64(NumberOf(row, "SaveUser")),
            .ShiftID = Convert.ToInt64(NumberOf(row, "ShiftID")), .Waiting = NumberOf(row, "DocumentWait") = 1D,
            .DocumentNo = Convert.ToString(row("DocumentNo"), CultureInfo.InvariantCulture)}
        DemandOwnerOrManager(user, target.SaveUser, ResourceOf(key))
        DemandInvoiceMutable(c, tx, target, False)
        ' The stamp check runs last of all the checks on the target.
        DemandStamp(c, tx, "v1_core_invoice_stamp", sheetId, documentId, body)
        Return target
    End Function

    ''' <summary>
    ''' Precondition: LoadManufacturingTarget has already locked this header in the same
    ''' transaction, because Rows(0) assumes the row exists. The header is read again here so that
    ''' HeaderValues reflects the row as it is now, not the copy held in t.Header.
    ''' </summary>
    Private Shared Function ManufacturingRequest(c As SqlConnection, tx As SqlTransaction, user As WebUser, t As DocTarget, expectedWait As Integer, wait As Integer, snapshot As String, token As String) As SilaInvoicePostingRequest
        Dim currentHeader As DataRow = VelratoStoreRepository.Table(c, tx,
            "SELECT * FROM dbo.TblFatora WHERE FatoraID=@d AND DocumentType=@s", "@d", t.DocumentID, "@s", t.SheetID).Rows(0)
        ' The caller chooses expectedWait and wait. ApproveManufacturing passes 1 and 0: the
        ' document must be waiting, and it is saved as not waiting.
        Dim request As New SilaInvoicePostingRequest() With {
            .FatoraID = t.DocumentID, .SheetID = t.SheetID, .FormType = 14,
            .ExpectedDocumentSnapshot = snapshot, .ExpectedDocumentWait = expectedWait, .DocumentWait = wait,
            .BaseCurrencyID = Convert.ToInt64(NumberOf(ProgRow(c, tx, user), "CurrID")),
            .RevaluationPreviewToken = token,
            .CostAsLastPurchase = NumberOf(ProgRow(c, tx, user), "CostAsSarShra") <> 0D,
            .SuppressJournal = NumberOf(t.SheetRow, "StopFatoraQaid") = 1D}
        ' The column list comes from the table's schema, with identity, computed and
        ' timestamp/rowversion columns left out because these cannot be assigned. A column added
        ' to TblFatora is therefore copied without any code change.
        For Each schemaRow As DataRow In VelratoStoreRepository.Table(c, tx,
            "SELECT c.name FROM sys.columns c WHERE c.object_id=OBJECT_ID(N'dbo.TblFatora') AND c.is_identity=0 AND c.is_computed=0 AND TYPE_NAME(c.system_type_id) NOT IN ('timestamp','rowversion')").Rows
            Dim name As String = Convert.ToString(schemaRow("name"), CultureInfo.InvariantCulture)
            ' Both queries read dbo.TblFatora, so every listed name is also a column of
            ' currentHeader.
            request.HeaderValues(name) = currentHeader(name)
        Next
        Dim manufacturing As VelratoManufacturingBatchDocument = VelratoManufacturingWebPosting.Load(c, tx, t.DocumentID, t.SheetID)
        ' These assignments come after the copy loop so that they replace the copied values. The
        ' wait flag becomes the requested value, Del and FatoraBusy are cleared, and the
        ' allocation mode is taken from the loaded batch document.
        request.HeaderValues("DocumentWait") = wait
        request.HeaderValues("Del") = 0
        request.HeaderValues("FatoraBusy") = 0
        request.HeaderValues("ExpenseAllocationMode") = CInt(manufacturing.AllocationMode)
        request.AllocationMode = manufacturing.AllocationMode
        request.ManufacturingOutputs = manufacturing.Outputs
        request.WorkOrderLoading = manufacturing.WorkOrderLoading
        Return request
    End Function

    ''' <summary>
    ''' Approval accepts the common action fields plus an optional confirm flag, and works only on a
    ''' document that is still waiting.
    ''' </summary>
    Private Shared Function ApproveManufacturing(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject) As Outcome
        Allow(body, "", ActionFields.Concat(New String() {"confirm"}).ToArray())
        Dim target As DocTarget = LoadManufacturingTarget(c, tx, user, body, "approve")
        ' A document that is already posted is rejected before any preview or save runs.
        If Not target.Waiting Then Throw New SilaWebRejection("WEB_ALREADY_POSTED", "document_id")
        Dim confirm As Boolean = OptionalBool(body, "confirm", "confirm")
        Dim skipped As Boolean = False
        Dim qaidId As Long = 0
        ' skipped and qaidId are captured by the lambda and read after RunAsWebUser returns. The
        ' last argument is the rejection code passed for this operation.
        RunAsWebUser(c, tx, user, user.ConnectionString, Sub()
                                                             ' The document snapshot is taken in the same
                                                             ' transaction just before the request is built, and
                                                             ' is passed as ExpectedDocumentSnapshot.
                                                             Dim approve = ManufacturingRequest(c, tx, user, target, 1, 0, VelratoManufacturingWebPosting.DocumentSnapshot(c, tx, target.DocumentID, target.SheetID), Nothing)
                                                             ' The preview uses the same CostAsLastPurchase value
                                                             ' as the request. Its Snapshot then replaces the
                                                             ' Nothing token that the request was built with.
                                                             Dim preview = VelratoManufacturingWebPosting.Preview(c, tx, target.DocumentID, target.SheetID, True, approve.CostAsLastPurchase)
                                                             approve.RevaluationPreviewToken = preview.Snapshot
                                                             ' Preview warnings need the client's confirm; without
                                                             ' it nothing is posted.
                                                             Dim result As VelratoInvoicePostingResult = If(preview.Warnings.Count > 0 AndAlso Not confirm, Nothing, VelratoManufacturingWebPosting.Save(c, tx, approve))
                                                             ' A Nothing result, or a save recorded for source
                                                             ' review, means the posting did not go through. The
                                                             ' caller reports the document as awaiting approval and
                                                             ' keeps its existing journal id.
                                                             skipped = result Is Nothing OrElse preview.NeedsSourceReview
                                                             ' qaidId stays 0 when nothing was saved.
                                                             If result IsNot Nothing Then qaidId = result.QaidID
                                                         End Sub, "WEB_MANUFACTURING_REJECTED")
        ' Example: the preview has warnings and confirm is False, so result is Nothing and skipped
        ' is True. The outcome then reports Posted False, state awaiting_approval, and the
        ' document's existing QaidID. The same outcome is returned when a save happened but the
        ' preview needed source review.
        If skipped Then Return New Outcome() With {.SheetID = target.SheetID, .DocumentID = target.DocumentID, .DocumentNo = target.DocumentNo, .QaidID = target.QaidID, .Posted = False, .State = "awaiting_approval", .ResultCode = "WEB_MANUFACTURING_REVIEW"}
        ' On a real posting, the outcome carries the journal id returned by the save rather than
        ' the one loaded with the target.
        Return New Outcome() With {.SheetID = target.SheetID, .DocumentID = target.DocumentID, .DocumentNo = target.DocumentNo, .QaidID = qaidId, .Posted = True}
    End Function

    ''' <summary>
    ''' Deletion has no waiting-state check of its own. It relies on LoadManufacturingTarget for
    ''' locks, permission, mutability and stamp, then passes the user number and a fresh snapshot to
    ''' the delete.
    ''' </summary>
    Private Shared Function DeleteManufacturing(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject) As Outcome
        Allow(body, "", ActionFields)
        Dim target As DocTarget = LoadManufacturingTarget(c, tx, user, body, "delete")
        RunAsWebUser(c, tx, user, user.ConnectionString, Sub() VelratoManufacturingWebPosting.Delete(c, tx, target.DocumentID, target.SheetID, user.UserNo, VelratoManufacturingWebPosting.DocumentSnapshot(c, tx, target.DocumentID, target.SheetID), Nothing), "WEB_MANUFACTURING_REJECTED")
        ' The outcome reports the journal id read before deletion.
        Return New Outcome() With {.SheetID = target.SheetID, .DocumentID = target.DocumentID, .DocumentNo = target.DocumentNo, .QaidID = target.QaidID, .Posted = True}
    End Function

    ''' <summary>
    ''' There are three paths. A posted document must be reopened and then re-approved. A waiting
    ''' document with a post request is approved on save. A waiting document without one is saved as
    ''' it stands. SaveStockDocument receives the resulting approveEditedDocument flag.
    ''' </summary>
    Private Shared Function UpdateStockDocument(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject) As Outcome
        Allow(body, "", WithTarget(StockFields, New String() {"post"}))
        ' intent names the field that rejections point at: "intent" when the body carries an
        ' explicit entry intent, otherwise "post".
        Dim entryIntent As Boolean? = ReadInvoiceEntryIntent(body)
        Dim requested As Boolean = InvoicePostRequested(body)
        Dim intent As String = If(entryIntent.HasValue, "intent", "post")
        Dim target As DocTarget = LoadInvoiceTarget(c, tx, user, body, "edit")
        DemandClassifiedEditTarget(user, target)
        DemandInvoiceMutable(c, tx, target, False)
        ' An explicit False intent on a posted document is rejected, because editing a posted
        ' document always re-approves it.
        If entryIntent.HasValue AndAlso Not entryIntent.Value AndAlso Not target.Waiting Then _
            Throw New SilaWebRejection("WEB_EXPLICIT_APPROVAL_REQUIRED", "intent")
        DemandStamp(c, tx, "v1_core_invoice_stamp", target.SheetID, target.DocumentID, body)
        Dim postKey As String = SilaPermissionCatalog.DocumentPermissionKey(target.Kind, "approve")
        ' postAllowed is computed once and used by both branches below.
        Dim postAllowed As Boolean = CanPostFromWeb(c, tx, target.Kind, target.SheetID)
        Dim approveEditedDocument As Boolean = False
        If Not target.Waiting Then
            If Not postAllowed Then _
                Throw New SilaWebRejection("WEB_EDIT_POSTED_IN_DESKTOP", "document_id")
            Demand(user, postKey, intent)
            ' Order kinds are reopened only by setting DocumentWait back to 1. Other kinds go
            ' through UnpostWebLegacyDocument, which is given the user number.
            If IsOrderKind(target.Kind) Then
                VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblFatora SET DocumentWait=1 WHERE FatoraID=@d AND DocumentType=@s",
                    "@d", target.DocumentID, "@s", target.SheetID)
            Else
                SilaInvoiceEntryService.UnpostWebLegacyDocument(c, tx, target.SheetID, target.DocumentID, CInt(user.UserNo))
            End If
            ' After a posted document is reopened, the save must approve it again; otherwise it
            ' would stay waiting.
            approveEditedDocument = True
        ElseIf requested Then
            If Not postAllowed Then _
                Throw New SilaWebRejection("WEB_APPROVE_IN_DESKTOP", intent)
            Demand(user, postKey, intent)
            approveEditedDocument = True
        End If
        Return SaveStockDocument(c, tx, user, body, target.Kind, Nothing, target, approveEditedDocument)
    End Function

    ''' <summary>
    ''' A posted document can be deleted only where posting from the web is allowed for its kind and
    ''' sheet. Waiting documents skip that check.
    ''' </summary>
    Private Shared Function DeleteStockDocument(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject) As Outcome
        Allow(body, "", ActionFields)
        Dim target As DocTarget = LoadInvoiceTarget(c, tx, user, body, "delete")
        If Not target.Waiting AndAlso Not CanPostFromWeb(c, tx, target.Kind, target.SheetID) Then _
            Throw New SilaWebRejection("WEB_DELETE_POSTED_IN_DESKTOP", "document_id")
        DemandInvoiceMutable(c, tx, target, False)
        DemandStamp(c, tx, "v1_core_invoice_stamp", target.SheetID, target.DocumentID, body)
        ' The boolean argument is True for waiting documents and for order kinds, the same group
        ' that UpdateStockDocument reopens without unposting.
        SilaInvoiceEntryService.DeleteWebLegacyDocument(c, tx, target.SheetID,
            target.DocumentID, CInt(user.UserNo), CInt(target.QaidID),
            target.Waiting OrElse IsOrderKind(target.Kind), SkipBalances(c, tx))
        ' Car state is applied as Deleted for every stock kind here, while approval applies it
        ' only to kinds 13 and 18.
        SilaInvoiceEntryService.ApplyWebCarStateForDocument(c, tx, CInt(user.UserNo),
            target.SheetID, target.DocumentID, SilaInvoiceEntryService.WebCarStateMode.Deleted)
        Return New Outcome() With {.SheetID = target.SheetID, .DocumentID = target.DocumentID, .DocumentNo = target.DocumentNo, .QaidID = target.QaidID, .Posted = True}
    End Function

    ''' <summary>
    ''' Checks run in this order: still waiting, web posting allowed, mutable, stamp, then a stock
    ''' recheck for some kinds. Only after that are the shift set and the document approved.
    ''' </summary>
    Private Shared Function ApproveStockDocument(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject) As Outcome
        Allow(body, "", ActionFields)
        Dim target As DocTarget = LoadInvoiceTarget(c, tx, user, body, "approve")
        If Not target.Waiting Then Throw New SilaWebRejection("WEB_ALREADY_POSTED", "document_id")
        If Not CanPostFromWeb(c, tx, target.Kind, target.SheetID) Then _
            Throw New SilaWebRejection("WEB_APPROVE_IN_DESKTOP", "document_id")
        DemandInvoiceMutable(c, tx, target, False)
        DemandStamp(c, tx, "v1_core_invoice_stamp", target.SheetID, target.DocumentID, body)
        ' Kinds 4, 10 and 15 have their outgoing quantities checked again under row locks before
        ' approval.
        If target.Kind = 4 OrElse target.Kind = 10 OrElse target.Kind = 15 Then
            RecheckOutgoingStockAtApproval(c, tx, user, target)
        End If
        Dim dims As DocDims = DocDimsOf(target.Header)
        dims.BudgetAck = OptionalBool(body, "budget_ack", "budget_ack")
        ' A shift id is written only when one is open (id > 0) and the document has none yet (NULL
        ' or 0), so an existing shift is never replaced.
        Dim shiftId As Long = OpenShift(c, tx, user, Nothing)
        If shiftId > 0 Then _
            VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblFatora SET ShiftID=@sh WHERE FatoraID=@d AND DocumentType=@s AND ISNULL(ShiftID,0)=0",
                "@sh", shiftId, "@d", target.DocumentID, "@s", target.SheetID)
        ' The outcome uses the DocumentNo and QaidID returned by this approval, not the values
        ' loaded with the target.
        Dim result As VelratoInvoiceEntrySaveResult = SilaInvoiceEntryService.ApproveWebStockDocument(
            c, tx, target.SheetID, target.DocumentID, CInt(user.UserNo), user.KhazenaID)
        ' اعتماد على وثيقة محفوظة: بياناتها اعتمدت قبل الحفظ،
        ' فلا يُرفع الإقفال؛ الإقفال المخزنيّ يُحترم (تعارضٌ لزم).
        TagInvoice(c, tx, target.SheetID, target.DocumentID, dims, False)
        If target.Kind = 13 OrElse target.Kind = 18 Then
            SilaInvoiceEntryService.ApplyWebCarStateForDocument(c, tx, CInt(user.UserNo),
                target.SheetID, target.DocumentID, SilaInvoiceEntryService.WebCarStateMode.Saved)
        End If
        Return New Outcome() With {.SheetID = target.SheetID, .DocumentID = target.DocumentID, .DocumentNo = result.DocumentNo, .QaidID = result.QaidID, .Posted = True}
    End Function

    ''' <summary>
    ''' The check is skipped when the sheet sets SkipCheackItemMelsavel, when the user holds the
    ''' skip permission, or when any group-0 program setting enables the skip. Otherwise, each item
    ''' and store pair on non-hidden lines, excluding ItemType '1', is compared with the stock on
    ''' hand.
    ''' </summary>
    Private Shared Sub RecheckOutgoingStockAtApproval(c As SqlConnection, tx As SqlTransaction, user As WebUser, t As DocTarget)
        If NumberOf(t.SheetRow, "SkipCheackItemMelsavel") = 0D AndAlso
           Not user.Can("inventory.skipitembalance.access") AndAlso
           CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 AND ISNULL(SkipCheackItemMelsavel,0)<>0") <= 0 Then
            ' Lines are summed per item and store. For example, two lines for the same item and
            ' store with Kmia 3 and 4 give Qty 7.
            Dim lines As DataTable = VelratoStoreRepository.Table(c, tx,
                "SELECT h.ItemID,h.StoreID,SUM(ISNULL(h.Kmia,0)) Qty FROM dbo.TblFatoraHaraka h JOIN dbo.TblItem i ON i.ItemID=h.ItemID WHERE h.FatoraID=@d AND h.DocumentType=@s AND ISNULL(h.HideRow,0)=0 AND ISNULL(i.ItemType,N'')<>N'1' GROUP BY h.ItemID,h.StoreID ORDER BY h.ItemID,h.StoreID",
                "@d", t.DocumentID, "@s", t.SheetID)
            For Each line As DataRow In lines.Rows
                ' UPDLOCK,HOLDLOCK keeps the balance rows locked until the transaction ends, so
                ' they cannot change between this check and the approval. With no balance row,
                ' ISNULL gives 0, so any positive quantity is rejected.
                Dim available As Decimal = Convert.ToDecimal(VelratoStoreRepository.Scalar(c, tx,
                    "SELECT ISNULL(SUM(StoreMelsavel),0) FROM dbo.TblStoreItem WITH(UPDLOCK,HOLDLOCK) WHERE ItemID=@i AND StoreID=@st",
                    "@i", line("ItemID"), "@st", line("StoreID")), CultureInfo.InvariantCulture)
                ' Equal amounts pass. For example, available 7 against Qty 7 is accepted, while
                ' available 6 against Qty 7 is rejected.
                If available < Convert.ToDecimal(line("Qty"), CultureInfo.InvariantCulture) Then _
                    Throw New SilaWebRejection("WEB_INSUFFICIENT_STOCK", "lines")
            Next
        End If
    End Sub

    ''' <summary>
    ''' This runs the same stock check, with two differences: it also requires the sheet's
    ''' StopFatoraHaraka to be 0, and it does not exclude hidden lines. A credit-limit check
    ''' follows.
    ''' </summary>
    Private Shared Sub RecheckSaleAtApproval(c As SqlConnection, tx As SqlTransaction, user As WebUser, t As DocTarget)
        Dim header As DataRow = t.Header
        If NumberOf(t.SheetRow, "StopFatoraHaraka") = 0D AndAlso
           NumberOf(t.SheetRow, "SkipCheackItemMelsavel") = 0D AndAlso
           Not user.Can("inventory.skipitembalance.access") AndAlso
           CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 AND ISNULL(SkipCheackItemMelsavel,0)<>0") <= 0 Then
            Dim lines As DataTable = VelratoStoreRepository.Table(c, tx,
                "SELECT h.ItemID,h.StoreID,SUM(ISNULL(h.Kmia,0)) Qty FROM dbo.TblFatoraHaraka h JOIN dbo.TblItem i ON i.ItemID=h.ItemID WHERE h.FatoraID=@d AND h.DocumentType=@s AND ISNULL(i.ItemType,N'')<>N'1' GROUP BY h.ItemID,h.StoreID ORDER BY h.ItemID,h.StoreID",
                "@d", t.DocumentID, "@s", t.SheetID)
            For Each line As DataRow In lines.Rows
                Dim available As Decimal = Convert.ToDecimal(VelratoStoreRepository.Scalar(c, tx,
                    "SELECT ISNULL(SUM(StoreMelsavel),0) FROM dbo.TblStoreItem WITH(UPDLOCK,HOLDLOCK) WHERE ItemID=@i AND StoreID=@st",
                    "@i", line("ItemID"), "@st", line("StoreID")), CultureInfo.InvariantCulture)
                If available < Convert.ToDecimal(line("Qty"), CultureInfo.InvariantCulture) Then _
                    Throw New SilaWebRejection("WEB_INSUFFICIENT_STOCK", "lines")
            Next
        End If
        ' The credit check applies only when an account is set, FatoraType is 1, and the user
        ' lacks the skip-max-balance permission.
        Dim treeId As Integer = Convert.ToInt32(NumberOf(header, "TreeID"))
        If treeId > 0 AndAlso NumberOf(header, "FatoraType") = 1D AndAlso Not user.Can("inventory.skipmaxbalance.access") Then
            ' OUTER APPLY picks a single customer group for the account, the one with the highest
            ' CustomerGroupID. An account with no group gets a maximum of 0.
            Dim credit As DataTable = VelratoStoreRepository.Table(c, tx,
                "SELECT ISNULL(t.TreeMelsavel,0) TreeMelsavel,ISNULL(cg.CustomerMaxMelsavel,0) CustomerMaxMelsavel FROM dbo.TblTree t OUTER APPLY(SELECT TOP(1) g.CustomerMaxMelsavel FROM dbo.TblCustomerGroupTree gt JOIN dbo.TblCustomerGroup g ON gt.CustomerGroupID=g.CustomerGroupID WHERE gt.TreeID=t.TreeID ORDER BY gt.CustomerGroupID DESC) cg WHERE t.TreeID=@a",
                "@a", treeId)
            If credit.Rows.Count = 1 Then
                Dim maximum As Decimal = Convert.ToDecimal(credit.Rows(0)("CustomerMaxMelsavel"), CultureInfo.InvariantCulture)
                ' A maximum of 0 means no limit. Example: balance 800 plus net 300 against a
                ' maximum of 1000 gives 1100 > 1000, so the request is rejected; a total of
                ' exactly 1000 passes.
                If maximum > 0D AndAlso Convert.ToDecimal(credit.Rows(0)("TreeMelsavel"), CultureInfo.InvariantCulture) + NumberOf(header, "FatoraAlsafy") > maximum Then _
                    Throw New SilaWebRejection("WEB_CREDIT_LIMIT", "account_id")
            End If
        End If
    End Sub

    ''' <summary>
    ''' The receipt lock is taken before the header row is read with UPDLOCK,HOLDLOCK. The kind
    ''' comes from the sheet's DocumentType, and the permission key depends on both the action and
    ''' the waiting state.
    ''' </summary>
    Private Shared Function LoadReceiptTarget(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject, action As String) As DocTarget
        Dim sheetId As Integer = Id(body, "sheet_id", "sheet_id", True)
        Dim documentId As Integer = Id(body, "document_id", "document_id", True)
        SilaReceiptLifecycle.LockReceipt(c, tx, documentId, sheetId)
        Dim header As DataTable = VelratoStoreRepository.Table(c, tx,
            "SELECT e.*,s.DocumentType AS FormType FROM dbo.TblEsal e WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblSheet s ON s.SheetID=e.DocumentType WHERE e.EsalID=@d AND e.DocumentType=@s",
            "@d", documentId, "@s", sheetId)
        If header.Rows.Count <> 1 OrElse NumberOf(header.Rows(0), "Del") = 1D Then _
            Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
        Dim row As DataRow = header.Rows(0)
        DemandBranchVisible(c, tx, user, row)
        DemandClassifiedLevel(user, row)
        Dim kind As Integer = Convert.ToInt32(NumberOf(row, "FormType"))
        ' Kinds 8, 9, 19 and 20 are always accepted, and kind 12 only when batchApproveActive is
        ' set. For example, kind 12 with the flag off is rejected.
        If kind <> 8 AndAlso kind <> 9 AndAlso
           kind <> 19 AndAlso kind <> 20 AndAlso
           (kind <> 12 OrElse Not batchApproveActive) Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "document_id")
        DemandReceiptVisible(c, tx, user, row, kind)
        Dim sheetRow As DataRow = Sheet(c, tx, user, sheetId, kind)
        DemandFromWeb(c, tx, sheetId, documentId, LockFamilyReceipt)
        ' StateAwareKey receives a function that builds a receipt key for an operation, along with
        ' the action and whether the document is waiting.
        Dim key As String = StateAwareKey(Function(operation As String) SilaPermissionCatalog.ReceiptPermissionKey(kind, operation), action, NumberOf(row, "DocumentWait") = 1D)
        If key = "" Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "kind")
        Demand(user, key, "kind")
        Dim target As New DocTarget() With {.SheetID = sheetId, .DocumentID = documentId, .Kind = kind, .Header = row, .SheetRow = sheetRow,
            .QaidID = Convert.ToInt64(NumberOf(row, "QaidID")), .SaveUser = Convert.ToInt64(NumberOf(row, "SaveUser")),
            .ShiftID = Convert.ToInt64(NumberOf(row, "ShiftID")), .Waiting = NumberOf(row, "DocumentWait") = 1D,
            .DocumentNo = Convert.ToString(row("DocumentNo"), CultureInfo.InvariantCulture)}
        DemandOwnerOrManager(user, target.SaveUser, ResourceOf(key))
        ' The count is not used. The query runs for the UPDLOCK,HOLDLOCK it takes on the receipt's
        ' journal row, which then stays locked until the transaction ends.
        If target.QaidID > 0 Then VelratoStoreRepository.Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblQaid WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@q", "@q", target.QaidID)
        Return target
    End Function

    ''' <summary>
    ''' The receipt is rejected when it has no journal or, when editing, is already posted. It is
    ''' also rejected when it links to another document, when another receipt links to it, or when
    ''' its journal number is marked with QaidDon. Last, its shift must be open.
    ''' </summary>
    Private Shared Sub DemandReceiptMutable(c As SqlConnection, tx As SqlTransaction, t As DocTarget, Optional editing As Boolean = False)
        Dim header As DataRow = t.Header
        ' A receipt with no journal id is rejected whether or not it is being edited. Only
        ' UpdateReceipt passes editing as True.
        If t.QaidID <= 0 OrElse (editing AndAlso Not t.Waiting) Then _
            Throw New SilaWebRejection(BranchDocLockedCode, "document_id")
        ' Link columns that are absent from the loaded row are skipped. Any non-zero value in a
        ' present column counts as a link.
        For Each field As String In {"FatoraID", "FatoraMasrofID", "ItemID", "GarmetraAmalID", "EnterNo", "EsalSarfWelvezoDriver"}
            If header.Table.Columns.Contains(field) AndAlso NumberOf(header, field) <> 0D Then _
                Throw New SilaWebRejection("WEB_LINKED_DOCUMENT", "document_id")
        Next
        ' This reverse check finds other receipts, not soft-deleted, that name this receipt in
        ' their EsalSarfWelvezoDriver fields.
        If header.Table.Columns.Contains("EsalSarfTypeWelvezoDriver") AndAlso
            CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblEsal WHERE EsalSarfWelvezoDriver=@d AND EsalSarfTypeWelvezoDriver=@s AND ISNULL(Del,0)<>1", "@d", t.DocumentID, "@s", t.SheetID) > 0 Then _
            Throw New SilaWebRejection("WEB_LINKED_DOCUMENT", "document_id")
        If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblQaidNo WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@q AND ISNULL(QaidDon,0)<>0", "@q", t.QaidID) > 0 Then _
            Throw New SilaWebRejection(BranchDocLockedCode, "document_id")
        DemandShiftOpen(c, tx, t.ShiftID)
    End Sub

    Private Shared Function UpdateReceipt(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject) As Outcome
        Allow(body, "", WithTarget(ReceiptFields, New String() {}))
        Dim t As DocTarget = LoadReceiptTarget(c, tx, user, body, "edit")
        DemandClassifiedEditTarget(user, t)
        ' الحفظ بعد الاعتماد = اعتمادٌ يمسك المتغيّرات والصلاحية
        Demand(user, SilaPermissionCatalog.ReceiptPermissionKey(t.Kind, "approve"), "kind")
        ' With editing True, a posted receipt is rejected, so only waiting receipts can be
        ' updated.
        DemandReceiptMutable(c, tx, t, True)
        DemandStamp(c, tx, "v1_core_receipt_stamp", t.SheetID, t.DocumentID, body)
        ' Defaults come from the loaded header. Kind 8 takes its cash box from TreeID_ma, and
        ' every other kind takes it from TreeID_da.
        Dim defs As New EditDefaults() With {.CostCenterID = Convert.ToInt32(NumberOf(t.Header, "TreeCostID")),
            .CashBoxID = Convert.ToInt32(NumberOf(t.Header, If(t.Kind = 8, "TreeID_ma", "TreeID_da"))),
            .DebitCostCenterID = Convert.ToInt32(NumberOf(t.Header, "TreeCostID_ma")),
            .CreditCostCenterID = Convert.ToInt32(NumberOf(t.Header, "TreeCostID_da")),
            .CurrencyID = Convert.ToInt32(NumberOf(t.Header, "CurrID")), .Rate = NumberOf(t.Header, "CurrSarf")}
        Dim draft As VelratoReceiptEntryDraft = PrepareReceipt(c, tx, user, body, t.Kind, t.SheetID, defs, Nothing)
        ' المشروع لا ينكسر بسبب التعديل اللاحق: كل قيود الوثيقة
        ' تُأصَّل منه، فملؤه من الوثيقة المحمّلة
        Dim documentDims As DocDims = DocDimsOf(t.Header)
        ' The document's own dimensions are passed as the base when resolving the dimensions from
        ' the body.
        Dim dims As DocDims = ResolveDimensions(c, tx, user, body, "", documentDims)
        DemandRequiredProject(user, dims, "project_id", New Integer() {draft.DebitAccountId, draft.CreditAccountId})
        ' The amount already recorded for the project item is read through the user's connection
        ' string rather than c and tx. When no item is set, the value is 0.
        Dim previousItemAmount As Decimal = If(dims.ProjectItemID > 0, SilaProjectItemService.DocumentItemAmount(user.ConnectionString, CLng(t.SheetID), CLng(t.DocumentID), dims.ProjectItemID), 0D)
        ' The base amount is Amount, with NULL treated as 0, multiplied by CurrSarf and rounded to
        ' 3 places. For example, 100 × 3.75 gives 375.000.
        MarkBudgetAlerts(c, tx, New VelratoProjectBudgetAlert() {BudgetAlert(user, dims, "project_item_id", draft.DebitAccountId, draft.CreditAccountId, Decimal.Round(draft.Amount.GetValueOrDefault() * draft.CurrSarf, 3), previousItemAmount)})
        Dim result As VelratoReceiptEntrySaveResult = SilaReceiptEntryService.ReplaceWebReceipt(c, tx, t.DocumentID, draft, CInt(user.UserNo))
        ' The last argument is True when the loaded document already carried dimensions.
        TagReceipt(c, tx, t.SheetID, t.DocumentID, result.QaidID, dims, Not documentDims.IsEmpty)
        ApplyReceiptCurrency(c, tx, draft, result, Nothing)
        ' تعديل الوثيقة لا يُلغي حفظًا سابقًا: الصف واليومية
        ' »محفوظة« أيضًا بعد التعديل (قفل الإدخال اليدوي)
        PreserveReceiptDraft(c, tx, t.SheetID, t.DocumentID, result.QaidID, BaseCurrency(c, tx))
        ' The outcome always reports Posted False, along with the number and journal id returned
        ' by the replace.
        Return New Outcome() With {.SheetID = t.SheetID, .DocumentID = t.DocumentID, .DocumentNo = result.DocumentNo, .QaidID = result.QaidID, .Posted = False}
    End Function

End Class
