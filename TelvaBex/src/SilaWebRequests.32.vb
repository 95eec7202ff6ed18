' Imports receipts, runs order lifecycle commands and creates fulfil or bill documents from
' orders, all on the caller's connection and transaction, which this code never commits. The
' receipt import saves a savepoint before its first receipt, so one rejected row rolls back every
' receipt this call created. Order commands and target creation both load and authorize the order
' through LoadOrderDocument. Confirming then tries an automatic pending permit and a linked work
' order, each under its own savepoint, so a failure there never undoes the confirmation. Target
' creation checks order state, permissions, remaining quantity and the target book before the
' factory builds the document.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' تنفيذ استيراد الإيصالات: إنشاء إيصال لكل صف داخل نفس المعاملة.
    ''' رفض أي صف يلغي ما أُنشئ في الاستيراد ويعيد الرفض برمز الصف.
    ''' </summary>
    Private Shared Function ImportCommitReceipts(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, user As WebUser, settings As DataRow, setup As ImportSetup, rows As List(Of SilaImportRow), saveable As List(Of SilaImportRow), request As DataRow) As Outcome
        ' Falls back to Guid.Empty when there is no request row, the RequestID column is missing
        ' or its value is DBNull; the value is only used later by RecordOrigin.
        Dim requestId = If(request IsNot Nothing _
            AndAlso request.Table.Columns.Contains("RequestID") _
            AndAlso Not IsDBNull(request("RequestID")), DirectCast(request("RequestID"), Guid), Guid.Empty)
        ' Holds one JSON entry per receipt created, returned in the final result; each entry's
        ' index is the row's position in the full rows list, not in saveable.
        Dim created As New JArray()
        ' Outcomes are kept here and only logged after the loop, so nothing is written for
        ' receipts that a later rejection rolls back.
        Dim outcomes As New List(Of Outcome)()
        ' The savepoint marks the state before the first receipt. Rolling back to it removes every
        ' receipt made earlier in this loop but keeps work the caller did in the transaction
        ' before this call.
        tx.Save("SilaWebImport")
        For Each row In saveable
            ' Builds the same JSON body SaveReceipt takes, with ids from resolved lookups. A
            ' missing Amount is read as 0 and formatted by ImportDecimalText.
            Dim body As New JObject From {
                New JProperty("version", "1"),
                New JProperty("sheet_id", setup.SheetID),
                New JProperty("account_id", row.GetResolvedId("PartyID")),
                New JProperty("amount", ImportDecimalText(row.GetDecimal("Amount", 0D))),
                New JProperty("currency_id", row.GetResolvedId("CurrID"))}
            ' Optional ids are added only when they resolved to a positive value, so unresolved or
            ' zero ids are left out of the body rather than sent as 0.
            If row.GetResolvedId("CashID") > 0 Then body.Add("cashbox_id", row.GetResolvedId("CashID"))
            If row.GetDecimal("Discount", 0D) > 0 Then body.Add("discount", ImportDecimalText(row.GetDecimal("Discount", 0D)))
            If row.HasValue("Note") Then body.Add("note", row.GetText("Note"))
            ' The rate uses the invariant culture with at most four decimals, so 3.75 gives "3.75"
            ' and 1.234567 rounds to "1.2346".
            If row.HasValue("CurrSarf") Then body.Add("rate", row.GetDecimal("CurrSarf", 0D).ToString("0.####", System.Globalization.CultureInfo.InvariantCulture))
            If row.GetResolvedId("ProjectID") > 0 Then body.Add("project_id", row.GetResolvedId("ProjectID"))
            If row.GetResolvedId("ProjectItemID") > 0 Then body.Add("project_item_id", row.GetResolvedId("ProjectItemID"))
            ' A cost center is sent only when the row has CostCenter text and it resolved to a
            ' positive TreeCostID; form type 8 puts it on the credit side, every other type on the
            ' debit side.
            If row.HasValue("CostCenter") AndAlso row.GetResolvedId("TreeCostID") > 0 Then
                body.Add(If(setup.FormType = 8, "credit_cost_center_id", "debit_cost_center_id"),
                         row.GetResolvedId("TreeCostID"))
            End If
            Dim saved As Outcome
            Try
                ' SaveReceipt runs inside the same transaction; only a SilaWebRejection is caught
                ' below, so other exceptions pass up without rolling back to the savepoint here.
                saved = SaveReceipt(c, tx, user, settings, body, setup.FormType, Nothing)
            Catch rejection As SilaWebRejection
                ' Undoes all receipts from this import before reporting the failure; rows after
                ' the rejected one are never tried.
                tx.Rollback("SilaWebImport")
                ' Returns a rejection that names only the failing row and its rejection code.
                Return ImportRejected(rows, {Tuple.Create(row, rejection.Code)},
                                      "import.rejected", Nothing)
            End Try
            ' History text is only attached to the outcome here; it is written by WriteUserHistory
            ' in the second loop.
            saved.HistoryText = "إيصال جديد"
            saved.HistoryWasf = "إنشاء إيصال برقم: [ " & saved.DocumentNo & " ] من الاستيراد الذكي في سيلا ويب - القيمة: [ " & ImportDecimalText(row.GetDecimal("Amount", 0D)) & " ]"
            outcomes.Add(saved)
            created.Add(New JObject From {
                New JProperty("index", rows.IndexOf(row)),
                New JProperty("id", saved.DocumentID),
                New JProperty("code", saved.DocumentNo),
                New JProperty("sheet_id", saved.SheetID)
            })
        Next
        ' Reached only when every saveable row succeeded, so history and origin records exist only
        ' for receipts that stay in the transaction.
        For Each saved In outcomes
            WriteUserHistory(c, tx, user.UserNo, saved, setup.KindName)
            RecordOrigin(c, tx, setup.KindName, saved, user.UserNo, requestId)
        Next
        ' Reports the number of receipts created, with zero passed as the second count, and the
        ' list built in the loop.
        Return ImportDone(created.Count, 0, created, "import.created", Nothing)
    End Function

    ' -------------------------------------------------------------------
    ' تحويل أوامر البيع/الشراء إلى مستندات قابلة للمحاسبة.
    ' -------------------------------------------------------------------

    ''' <summary>
    ''' للقراءة: هل هذا المستند (من النوع 15 أو 16) منشأٌ فعلاً من أمر عبر
    ''' وصلة إنشاء، في دفتر مفعَّل فيه مسار الأوامر؟
    ''' </summary>
    Private Shared Function IsOrderCyclePermit(c As SqlClient.SqlConnection,
                                               tx As SqlClient.SqlTransaction,
                                               kind As Integer, sheetId As Long,
                                               documentId As Long) As Boolean
        ' Only document kinds 15 and 16 can qualify; any other kind returns False without
        ' querying.
        If kind <> 15 AndAlso kind <> 16 Then Return False
        ' Without the document-link schema no link can be checked, so the answer is False.
        If Not SilaDocumentLinkService.SchemaReady(c, tx) Then Return False
        ' COL_LENGTH returns NULL when dbo.TblDocumentLink has no Origin column. The Origin filter
        ' is added only when the column exists; without it, links of any origin count.
        Dim originFilter As String = If(
            CountOf(c, tx, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblDocumentLink',N'Origin') IS NULL THEN 0 ELSE 1 END") = 1,
            " AND ISNULL(dl.Origin,0)=0", "")
        ' True only when the sheet has OrderWorkflow set to 1 and an undeleted link of kind 1
        ' points at this document. The sheet id is compared with the link's TargetDocType column.
        Return CountOf(c, tx,
            "SELECT COUNT(*) FROM dbo.TblSheet s " &
            "WHERE s.SheetID=@s AND ISNULL(s.OrderWorkflow,0)=1 " &
            "AND EXISTS(SELECT 1 FROM dbo.TblDocumentLink dl " &
            "WHERE dl.TargetDocType=@s AND dl.TargetFatoraID=@d AND dl.LinkKind=1 AND dl.Del=0" &
            originFilter & ")",
            "@s", sheetId, "@d", documentId) > 0
    End Function

    ''' <summary>
    ''' مستند أمر البيع/الشراء: جلبه، والتحقق من ظهوره للمستخدم ومن أنه أمر
    ''' فعلاً. إذا مُرِّر نوع الهدف وامتلك المستخدم صلاحيتي الإنشاء والإنشاء
    ''' من أمر، لا تُطلب صلاحية الوصول ولا شرط المالك.
    ''' </summary>
    Private Shared Function LoadOrderDocument(c As SqlClient.SqlConnection,
                                              tx As SqlClient.SqlTransaction,
                                              user As WebUser,
                                              body As JObject,
                                              Optional targetKind As Integer = 0) As DocTarget
        ' Both ids come from the body for every caller, whatever targetKind is.
        Dim sheetId = Id(body, "sheet_id", "sheet_id", True)
        Dim documentId = Id(body, "document_id", "document_id", True)
        ' Joins the document with its sheet, skips deleted rows and takes the first row by
        ' IDNumber. FormType is the sheet's DocumentType, which decides whether this is an order.
        Dim rows = VelratoStoreRepository.Table(c, tx,
            "SELECT TOP(1) f.*,s.DocumentType AS FormType " &
            "FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType " &
            "WHERE f.FatoraID=@d AND f.DocumentType=@s AND ISNULL(f.Del,0)<>1 " &
            "ORDER BY f.IDNumber", "@d", documentId, "@s", sheetId)
        ' No matching row rejects with not found, before any permission check.
        If rows.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
        Dim header = rows.Rows(0)
        ' Branch and invoice visibility are always demanded, even when the create-from-order
        ' bypass below applies.
        DemandBranchVisible(c, tx, user, header)
        DemandInvoiceVisible(c, tx, user, header)
        Dim formType = CInt(NumberOf(header, "FormType"))
        If Not VelratoOrderWorkflowChain.IsOrderType(formType) Then Throw New SilaWebRejection("WEB_NOT_AN_ORDER", "document_id")
        Dim permitted As Boolean = False
        ' The bypass is considered only when a target kind is passed. It holds only when the
        ' target book type is positive, both permission keys are non-empty and the user has both;
        ' any failing step leaves permitted False.
        If targetKind > 0 Then
            Dim targetBook = VelratoOrderDocumentFactory.TargetBookType(formType, CType(targetKind, SilaDocumentLinkKind))
            Dim createPerm = If(targetBook > 0, SilaPermissionCatalog.DocumentPermissionKey(targetBook, "create"), "")
            Dim fromOrderPerm = If(targetBook > 0, SilaOrderWorkflowHost.PermissionKey(targetBook, "fromorder"), "")
            permitted = createPerm <> "" AndAlso fromOrderPerm <> "" AndAlso
                user.Can(createPerm) AndAlso user.Can(fromOrderPerm)
        End If
        ' Under the bypass no sheet row is loaded, so DocTarget.SheetRow is Nothing and later
        ' users of it must allow for that.
        Dim sheetRow = If(permitted, Nothing, Sheet(c, tx, user, sheetId, formType))
        Dim accessPermission = SilaPermissionCatalog.DocumentPermissionKey(formType, "access")
        ' The access permission is demanded only when the catalog gives a key for this form type
        ' and the bypass did not apply.
        If accessPermission <> "" AndAlso Not permitted Then Demand(user, accessPermission, "kind")
        ' Waiting is True only when DocumentWait equals 1; the document number is read as
        ' invariant text.
        Dim target As New DocTarget With {
            .SheetID = sheetId, .DocumentID = documentId, .Kind = formType,
            .Header = header, .SheetRow = sheetRow,
            .QaidID = CLng(NumberOf(header, "QaidID")),
            .SaveUser = CLng(NumberOf(header, "SaveUser")),
            .ShiftID = CLng(NumberOf(header, "ShiftID")),
            .Waiting = NumberOf(header, "DocumentWait") = 1,
            .DocumentNo = Convert.ToString(header("DocumentNo"), System.Globalization.CultureInfo.InvariantCulture)}
        ' Without the bypass the user must own the document or hold the resource tied to the
        ' order's confirm permission.
        If Not permitted Then
            DemandOwnerOrManager(user, target.SaveUser,
                ResourceOf(SilaOrderWorkflowHost.PermissionKey(formType, "confirm")))
        End If
        Return target
    End Function

    ''' <summary>
    ''' أوامر دورة الحياة (تأكيد/إغلاق/إعادة فتح) لمستند أمر واحد.
    ''' </summary>
    Private Shared Function OrderStateCommand(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, user As WebUser, body As JObject, command As String) As Outcome
        Allow(body, "", OrderCommandFields)
        ' No target kind is passed, so lifecycle commands always go through the full access and
        ' owner checks.
        Dim target = LoadOrderDocument(c, tx, user, body)
        ' Only confirmation is blocked for a waiting order; close and reopen reach the service.
        If command = "confirm" AndAlso target.Waiting Then Throw New SilaWebRejection("WEB_ORDER_PENDING", "document_id")

        ' Lets the state service check further permissions against this user without receiving the
        ' user object.
        Dim userCan As Func(Of String, Boolean) = Function(permission) user.Can(permission)

        Dim result As SilaOrderStateResult
        Select Case command
            Case "confirm"
                result = SilaOrderStateService.Confirm(c, tx, target.SheetID, target.DocumentID, user.UserNo, userCan)
            Case "close"
                result = SilaOrderStateService.Close(c, tx, target.SheetID, target.DocumentID, user.UserNo, userCan)
            Case Else
                ' Any command other than confirm or close is handled as reopen, so callers must
                ' pass only these three values.
                result = SilaOrderStateService.Reopen(c, tx, target.SheetID, target.DocumentID, user.UserNo, userCan)
        End Select
        ' Wraps the service message, or empty text when it is Nothing, as the inner exception of
        ' each rejection below.
        Dim failure As New InvalidOperationException(If(result.Message, ""))
        Select Case result.Outcome
            Case SilaOrderCommandOutcome.Done
                Dim note As String = ""
                If command = "confirm" Then
                    ' التأكيد يُنشئ إذن تسليم أو استلام معلّقاً في المخزن.
                    Try
                        ' A separate savepoint so that a failed or refused permit rolls back only
                        ' its own work, never the confirmation already applied.
                        tx.Save("OrderAutoPermit")
                        Dim permit = VelratoOrderDocumentFactory.EnsurePendingPermit(c, tx, target.SheetID, target.DocumentID, user.UserNo)
                        ' When no permit was made, its partial work is rolled back and the
                        ' factory's message, if any, becomes the note.
                        If permit.Created Then
                            Dim permitRef = If(permit.DocumentNo <> "", permit.DocumentNo, permit.TargetFatoraID.ToString(System.Globalization.CultureInfo.InvariantCulture))
                            ' Kind 18 is described as a receipt permit, every other kind as a
                            ' delivery permit.
                            note = "أُنشئ إذن " & If(target.Kind = 18, "استلام", "تسليم") & " معلّق رقم [ " & permitRef & " ] بانتظار أمين المخزن."
                            VelratoOrderDocumentFactory.WriteHistory(c, tx, target.SheetID, target.DocumentID, user.UserNo, "إنشاء إذن تلقائي", "إنشاء إذن " & If(target.Kind = 18, "استلام", "تسليم") & " معلّق رقم: [ " & permitRef & " ] من سيلا ويب")
                        Else
                            tx.Rollback("OrderAutoPermit")
                            note = If(permit.Message, "")
                        End If
                    Catch
                        ' Any exception while creating the permit is swallowed after the rollback;
                        ' only a fixed note records it.
                        tx.Rollback("OrderAutoPermit")
                        note = "لم يُنشأ الإذن التلقائي؛ أُكمل تأكيد الأمر."
                    End Try
                    ' ثم أمر العمل المرتبط بالأمر.
                    Dim workOrderNote As String = ""
                    Try
                        ' Same savepoint pattern for the linked work order, started after the
                        ' permit step has finished.
                        tx.Save("OrderWorkOrder")
                        Dim workOrderId As Long = SilaOrderWorkOrderService.EnsureForOrder(c, tx, target.SheetID, target.DocumentID, user.UserNo)
                        If workOrderId > 0 Then
                            workOrderNote = "أُنشئ أمر عمل مرتبط رقم [ " & workOrderId.ToString(System.Globalization.CultureInfo.InvariantCulture) & " ] بانتظار تسجيل الإنتاج."
                            VelratoOrderDocumentFactory.WriteHistory(c, tx, target.SheetID, target.DocumentID, user.UserNo, "إنشاء أمر عمل", "إنشاء أمر عمل مرتبط بأمر البيع رقم: [ " & workOrderId.ToString(System.Globalization.CultureInfo.InvariantCulture) & " ] من سيلا ويب")
                        Else
                            ' A work order id of zero or less rolls back that step and adds no
                            ' note.
                            tx.Rollback("OrderWorkOrder")
                        End If
                    Catch
                        tx.Rollback("OrderWorkOrder")
                        workOrderNote = "لم يُنشأ أمر العمل المرتبط؛ أُكمل تأكيد الأمر."
                    End Try
                    If workOrderNote <> "" Then
                        ' When both steps left notes they are joined with " - ", permit note
                        ' first.
                        note = If(note <> "", note & " - " & workOrderNote, workOrderNote)
                    End If
                End If
                ' Picks the history title from the command; any command not confirm or close is
                ' titled as reopen, matching the branch above.
                Dim historyText = If(command = "confirm", "تأكيد الأمر", If(command = "close", "إغلاق الأمر", "إعادة فتح الأمر"))
                Dim documentRef = If(target.DocumentNo <> "", target.DocumentNo, target.DocumentID.ToString(System.Globalization.CultureInfo.InvariantCulture))
                ' A completed command is reported as posted with the three order states as JSON;
                ' any permit or work-order note is appended to the history text.
                Return New Outcome With {
                    .SheetID = target.SheetID, .DocumentID = target.DocumentID,
                    .DocumentNo = target.DocumentNo, .Posted = True, .State = "done",
                    .ResultCode = command,
                    .ResultJson = OrderStateJson(result).ToString(Formatting.None),
                    .HistoryText = historyText,
                    .HistoryWasf = historyText & " رقم: [ " & documentRef & " ] من سيلا ويب" &
                                   If(note <> "", " - " & note, "")}
            Case SilaOrderCommandOutcome.NoChange
                ' NoChange is still a success but is marked with no side effects and has no
                ' history text, so nothing is logged.
                Return New Outcome With {
                    .SheetID = target.SheetID, .DocumentID = target.DocumentID,
                    .DocumentNo = target.DocumentNo, .Posted = True, .State = "done",
                    .NoSideEffects = True, .ResultCode = "unchanged",
                    .ResultJson = OrderStateJson(result).ToString(Formatting.None)}
            Case SilaOrderCommandOutcome.WorkflowOff
                ' Each remaining service outcome maps to its own rejection code and field; only
                ' PermissionDenied points at the kind field.
                Throw New SilaWebRejection("WEB_ORDER_WORKFLOW_OFF", "document_id", failure)
            Case SilaOrderCommandOutcome.NotFound
                Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id", failure)
            Case SilaOrderCommandOutcome.NotAnOrder
                Throw New SilaWebRejection("WEB_NOT_AN_ORDER", "document_id", failure)
            Case SilaOrderCommandOutcome.PermissionDenied
                Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "kind", failure)
            Case SilaOrderCommandOutcome.NeedsLargeApproval
                Throw New SilaWebRejection("WEB_ORDER_NEEDS_LARGE_APPROVAL", "document_id", failure)
            Case Else
                ' Any outcome not listed above is reported as an invalid order state.
                Throw New SilaWebRejection("WEB_ORDER_STATE_INVALID", "document_id", failure)
        End Select
    End Function

    ''' <summary>
    ''' Sends the three state enums as their integer values.
    ''' </summary>
    Private Shared Function OrderStateJson(result As SilaOrderStateResult) As JObject
        Return New JObject From {
            New JProperty("order_state", CType(result.OrderState, Integer)),
            New JProperty("fulfil_state", CType(result.FulfilState, Integer)),
            New JProperty("bill_state", CType(result.BillState, Integer))}
    End Function

    ''' <summary>
    ''' إنشاء مستند قابل للمحاسبة (استيفاء أو فوترة) من أمر مؤكد، في
    ''' المعاملة ذاتها.
    ''' </summary>
    Private Shared Function OrderCreateTarget(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, user As WebUser, body As JObject, request As DataRow) As Outcome
        Allow(body, "", OrderCreateFields)
        ' Only "fulfil" and "bill" are accepted; any other value, including an empty one, is
        ' rejected.
        Dim targetText = Text(body, "target", 10, "target")
        Dim targetKind As SilaDocumentLinkKind
        Select Case targetText
            Case "fulfil"
                targetKind = SilaDocumentLinkKind.Fulfil
            Case "bill"
                targetKind = SilaDocumentLinkKind.Bill
            Case Else
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "target")
        End Select
        ' An empty basis means Auto; "received" and "ordered" are the only other accepted values.
        Dim basisText = Text(body, "basis", 10, "basis")
        Dim basis As SilaOrderBillBasis = SilaOrderBillBasis.Auto
        Select Case basisText
            Case ""
                basis = SilaOrderBillBasis.Auto
            Case "received"
                basis = SilaOrderBillBasis.Received
            Case "ordered"
                basis = SilaOrderBillBasis.Ordered
            Case Else
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "basis")
        End Select
        ' A basis may be sent only for a bill; sending one with fulfil is rejected even when it is
        ' valid.
        If targetKind <> SilaDocumentLinkKind.Bill AndAlso basisText <> "" Then
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "basis")
        End If

        ' Passing the target kind lets a user with create and from-order rights on the target book
        ' skip the order's access and owner checks.
        Dim source = LoadOrderDocument(c, tx, user, body, CInt(targetKind))
        If Not VelratoOrderWorkflowSettings.IsActiveFor(c, tx, source.SheetID) Then Throw New SilaWebRejection("WEB_ORDER_WORKFLOW_OFF", "document_id")
        Dim settings = VelratoOrderWorkflowSettings.ReadBook(c, tx, source.SheetID)
        ' When the book allows billing on both bases, the caller must choose one; Auto is refused.
        If targetKind = SilaDocumentLinkKind.Bill AndAlso settings.BillingPolicy = VelratoOrderBillingPolicy.Both AndAlso basis = SilaOrderBillBasis.Auto Then Throw New SilaWebRejection("WEB_ORDER_BASIS_REQUIRED", "basis")
        Dim sourceState = CInt(NumberOf(source.Header, "OrderState"))
        ' Order checks run in this order: waiting, closed (2), cancelled (3), then any state other
        ' than confirmed (1). A waiting closed order is reported as pending.
        If source.Waiting Then Throw New SilaWebRejection("WEB_ORDER_PENDING", "document_id")
        If sourceState = 2 Then Throw New SilaWebRejection("WEB_ORDER_CLOSED", "document_id")
        If sourceState = 3 Then Throw New SilaWebRejection("WEB_ORDER_CANCELLED", "document_id")
        If sourceState <> 1 Then Throw New SilaWebRejection("WEB_ORDER_NOT_CONFIRMED", "document_id")

        ' The target book type comes from the workflow settings' book type, while
        ' LoadOrderDocument derived it from the order's form type.
        Dim targetBookType = VelratoOrderDocumentFactory.TargetBookType(settings.BookType, targetKind)
        Dim permission = SilaPermissionCatalog.DocumentPermissionKey(targetBookType, "create")
        ' A non-positive book type or a missing create key is reported as a denial, not as a
        ' missing setting.
        If targetBookType <= 0 OrElse permission = "" Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "target")
        Demand(user, permission, "target")
        Dim fromOrderPerm = SilaOrderWorkflowHost.PermissionKey(targetBookType, "fromorder")
        ' The from-order right is demanded only when the catalog defines a key for it.
        If fromOrderPerm <> "" Then Demand(user, fromOrderPerm, "target")

        ' لا يُنشأ إلا ما بقي من كمية الأمر.
        If SilaOrderFulfilmentService.RemainingLinesForTarget(c, tx, source.SheetID, source.DocumentID, targetKind, basis).Count = 0 Then
            Throw New SilaWebRejection("WEB_ORDER_NOTHING_REMAINING", "target")
        End If

        ' The stop-stock filter is worked out only for bills; for fulfil it stays Nothing when
        ' passed to TargetBooks.
        Dim targetStopStock As Boolean? = Nothing
        If targetKind = SilaDocumentLinkKind.Bill Then
            targetStopStock = VelratoOrderDocumentFactory.BillBookNeedsStopStock(basis, settings.BillingPolicy, VelratoOrderDocumentFactory.OrderUsesPermits(c, tx, source.SheetID, source.DocumentID))
        End If
        ' Books the user is sealed from are dropped before any choice is made.
        Dim eligibleBooks = VelratoOrderDocumentFactory.TargetBooks(c, tx, targetBookType, 0L, targetStopStock, "") _
                            .Where(Function(book) Not OrderSheetSealedForUser(c, tx, user, book.SheetID)).ToList()
        ' When a stop-stock bill book is needed, the list is replaced by the one permit-invoice
        ' book the factory picks. A "not_set" code and an unavailable book are rejected with
        ' different codes.
        If targetStopStock.HasValue AndAlso targetStopStock.Value Then
            Dim permitChoice = VelratoOrderDocumentFactory.PermitInvoiceBookChoice(c, tx, targetBookType, eligibleBooks)
            If permitChoice.Code = "not_set" Then Throw New SilaWebRejection("WEB_ORDER_PERMIT_INVOICE_BOOK_NOT_SET", "target", New InvalidOperationException(permitChoice.Problem))
            If permitChoice.Book Is Nothing Then Throw New SilaWebRejection("WEB_ORDER_PERMIT_INVOICE_BOOK_UNAVAILABLE", "target", New InvalidOperationException(permitChoice.Problem))
            eligibleBooks = New List(Of VelratoOrderTargetBook) From {permitChoice.Book}
        End If
        Dim requestedSheet = Id(body, "target_sheet_id", "target_sheet_id", False)
        Dim targetBook As VelratoOrderTargetBook
        ' An explicit target sheet must be one of the eligible books. Without one, exactly one
        ' eligible book is required: two eligible books and no target_sheet_id give
        ' WEB_SHEET_REQUIRED.
        If requestedSheet > 0 Then
            targetBook = eligibleBooks.FirstOrDefault(Function(book) book.SheetID = requestedSheet)
            If targetBook Is Nothing Then Throw New SilaWebRejection("WEB_SHEET_NOT_ALLOWED", "target_sheet_id")
        Else
            If eligibleBooks.Count = 0 Then Throw New SilaWebRejection("WEB_ORDER_NO_TARGET_BOOK", "target")
            If eligibleBooks.Count > 1 Then Throw New SilaWebRejection("WEB_SHEET_REQUIRED", "target_sheet_id")
            targetBook = eligibleBooks(0)
        End If

        ' The factory builds the document in the same transaction and gets the user's permission
        ' check as a delegate.
        Dim created = VelratoOrderDocumentFactory.CreateFromSource(c, tx, New VelratoOrderCreateRequest With {
            .SourceDocType = source.SheetID,
            .SourceFatoraID = source.DocumentID,
            .Kind = targetKind,
            .Basis = basis,
            .TargetSheetID = targetBook.SheetID
        }, user.UserNo, Function(key) user.Can(key))
        ' Checked before the general refusal, so a document that needs pricing gets its own
        ' rejection code.
        If Not created.Created AndAlso created.NeedsPricing Then
            Throw New SilaWebRejection("ORDER_NEEDS_PRICING", "target",
                New InvalidOperationException(If(created.Message, "")))
        End If
        If Not created.Created Then Throw New SilaWebRejection("WEB_ORDER_CREATE_REFUSED", "target", New InvalidOperationException(If(created.Message, "")))

        ' The new document is returned unposted and marked with no side effects, under the invoice
        ' lock family, with source and target ids in the JSON.
        Dim result = New Outcome With {
            .SheetID = created.TargetSheetID, .DocumentID = created.TargetFatoraID, .DocumentNo = created.DocumentNo,
            .Posted = False, .NoSideEffects = True, .Family = LockFamilyInvoice,
            .ResultCode = "created",
            .ResultJson = New JObject From {
                New JProperty("source_sheet_id", source.SheetID),
                New JProperty("source_document_id", source.DocumentID),
                New JProperty("target_sheet_id", created.TargetSheetID),
                New JProperty("target_document_id", created.TargetFatoraID),
                New JProperty("document_no", created.DocumentNo),
                New JProperty("line_count", created.LineCount)}.ToString(Formatting.None)}
        ' Origin is recorded under the kind "order.create.target" only when a request row was
        ' given.
        If request IsNot Nothing Then RecordOrigin(c, tx, "order.create.target", result, user.UserNo, CType(request("RequestID"), Guid))
        Return result
    End Function

End Class
