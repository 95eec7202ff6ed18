' Applies branch-submitted edits and deletes to existing desktop documents inside the caller's
' SqlTransaction: reservation receipts of form 21, and work orders of document type 7777. Each
' handler re-reads its target under update locks and compares a fresh print fingerprint with the
' "before" fingerprint the branch sent. It then checks locked periods, later activity and kind
' rights, and most refusals come back as a waiting outcome from BranchDocWaiting rather than as a
' thrown error. The reservation path writes after a savepoint and runs BranchDocReservationFamily,
' then BranchDocEditReservation, then BranchDocReservationPrepare, whose request
' VelratoReceiptFastSave.ReplaceWithin replays. The work order delete shares one runner between
' the first attempt and the approval retry, where force skips the fingerprint comparison.
Option Strict On
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ' Raised while a desktop web kind runs inside the approval scope.

    ' The branch-doc staleness marker contract, and the fixed savepoint of the
    ' desktop family leaves.

    ' The desktop edit allowlists.

    ''' <summary>Branch edit/delete of a landed reservation receipt: the
    ''' desktop staff's own write admitted through the web command. The rights
    ''' check runs at the boundary.</summary>
    Private Shared Function BranchDocReservationFamily(c As SqlConnection, tx As SqlTransaction, row As DataRow,
            user As WebUser, body As JObject, offline As OfflineCapture, facts As BranchDocFacts, force As Boolean) As Outcome
        ' Returning Nothing means this handler does not take the request: the family must be "E"
        ' and the body must carry doc_type 21.
        If facts.Family <> "E"c OrElse Not Present(body, "doc_type") OrElse Id(body, "doc_type", "doc_type", False) <> 21 Then Return Nothing
        Dim deleting As Boolean = facts.Deleting
        ' The posting lock is held before the re-verification.
        SilaInventoryAtomicOperations.AcquireInvoicePostingLock(c, tx)
        ' A key of zero or less skips the query, so the receipt is treated as gone below.
        Dim key As Long = BranchDocReceiptKey(c, tx, row, facts)
        Dim tables As DataTable = If(key > 0, VelratoStoreRepository.Table(c, tx, "SELECT e.*,s.DocumentType AS FormType FROM dbo.TblEsal e WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblSheet s ON s.SheetID=e.DocumentType WHERE e.IDNumber=@k", "@k", key), Nothing)
        ' A missing header, a key matching more than one row, or a soft-deleted row (Del not zero)
        ' all count as gone. The DocumentID is the key clamped to 1..Integer.MaxValue, so key 0
        ' reports 1 and key 3000000000 reports 2147483647.
        If tables Is Nothing OrElse tables.Rows.Count <> 1 OrElse NumberOf(tables.Rows(0), "Del") <> 0D Then
            ' A delete of a receipt that is already gone reports done with no side effects, so a
            ' repeated delete settles instead of waiting.
            If deleting Then
                Return New Outcome With {.State = "done", .Posted = True, .NoSideEffects = True,
                    .SheetID = facts.Book, .DocumentID = CInt(Math.Max(1, Math.Min(Integer.MaxValue, key))),
                    .ResultCode = BranchDocDeleteKind,
                    .ResultJson = BranchDocResultJson(offline, facts, "already_gone", "", Nothing)}
            End If
            ' An edit of a gone receipt has nothing to apply, so it waits with the gone code.
            Return BranchDocWaiting(row, offline, facts, BranchDocGoneCode, "document_id",
                "", 0, facts.Book, CInt(Math.Max(1, Math.Min(Integer.MaxValue, key))), Nothing)
        End If
        Dim header As DataRow = tables.Rows(0)
        ' A ledger row under the receipt's document id may carry another form;
        ' every other kind has no desktop kind here.
        If CInt(NumberOf(header, "FormType")) <> 21 Then Return Nothing
        ' facts.Key is set only after the header is confirmed to be a form-21 receipt.
        facts.Key = key
        Dim sheetID As Integer = CInt(NumberOf(header, "DocumentType"))
        Dim documentID As Integer = CInt(NumberOf(header, "EsalID"))
        SilaReceiptLifecycle.LockReceipt(c, tx, documentID, sheetID)
        ' The fingerprint's last argument is True only when the request carries no origin
        ' reference.
        Dim currentAfterCode As String = SilaBranchDocPrint.Compute(c, tx, "E"c, key, facts.OriginRef = "")
        ' The comparison is ordinal and exact. With force the mismatch is ignored, and otherwise
        ' the request waits carrying the current fingerprint.
        If Not force AndAlso Not String.Equals(currentAfterCode, facts.Before, StringComparison.Ordinal) Then
            Return BranchDocWaiting(row, offline, facts, BranchDocChangedCode, "document_id",
                currentAfterCode, sheetID, sheetID, documentID, Nothing)
        End If

        ' The receipt's original entry date gates both; an edit also gates at
        ' the request's own date.
        Dim oldDate As Date? = If(Not IsDBNull(header("DocumentDate")), Convert.ToDateTime(header("DocumentDate"), CultureInfo.InvariantCulture).Date, CType(Nothing, Date?))
        ' The request's new date, if any, is checked as well as the stored date.
        Dim eventDate As Date? = newDateOf(row)
        ' A delete checks only the stored date, while an edit checks both. A receipt dated in a
        ' locked period therefore cannot be moved to an open date, and an open receipt cannot be
        ' moved into a locked period.
        If (oldDate.HasValue AndAlso DesktopPeriodLocked(c, tx, oldDate.Value)) OrElse
           (Not deleting AndAlso eventDate.HasValue AndAlso DesktopPeriodLocked(c, tx, eventDate.Value)) Then
            Return BranchDocWaiting(row, offline, facts, DesktopPeriodLockedCode, "document_date",
                currentAfterCode, sheetID, sheetID, documentID, Nothing)
        End If
        ' Later activity on the receipt waits with the guard code.
        Dim deleteReason As String = ""
        ' ChangeAllowed receives "D" for a delete and "E" for an edit.
        Dim kind As Char = If(deleting, "D"c, "E"c)
        If Not SilaBranchMode.ChangeAllowed(c, tx, "E"c, key, deleteReason, kind) Then
            Return BranchDocWaiting(row, offline, facts, BranchDocLaterCode, "document_id",
                currentAfterCode, sheetID, sheetID, documentID, Nothing)
        End If

        ' The kind rights, read only now, gate a move or remove that would start.
        If deleting Then
            ' A delete needs ChDeleteHaraka; an edit needs both BarAllowConfirmGarmetraAmal and
            ' ChEditHaraka.
            If Not BranchDocReservationRight(c, tx, user, "ChDeleteHaraka") Then Return BranchDocWaiting(row, offline, facts, DesktopKindRightCode, "kind", currentAfterCode, sheetID, sheetID, documentID, Nothing)
        ElseIf Not (BranchDocReservationRight(c, tx, user, "BarAllowConfirmGarmetraAmal") AndAlso BranchDocReservationRight(c, tx, user, "ChEditHaraka")) Then
            Return BranchDocWaiting(row, offline, facts, DesktopKindRightCode, "kind", currentAfterCode, sheetID, sheetID, documentID, Nothing)
        End If

        ' The target is built from the locked header row. Waiting is True only when DocumentWait
        ' is exactly 1.
        Dim target As New DocTarget With {.SheetID = sheetID, .DocumentID = documentID, .Kind = 21, .Header = header,
            .SheetRow = Sheet(c, tx, user, sheetID, 21), .QaidID = CLng(NumberOf(header, "QaidID")),
            .SaveUser = CLng(NumberOf(header, "SaveUser")), .ShiftID = CLng(NumberOf(header, "ShiftID")),
            .Waiting = NumberOf(header, "DocumentWait") = 1D, .DocumentNo = Convert.ToString(header("DocumentNo"), CultureInfo.InvariantCulture)}
        ' The count is not used; the query runs for the update and hold locks it takes on the
        ' receipt's journal rows.
        If target.QaidID > 0 Then VelratoStoreRepository.Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblQaid WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@q", "@q", target.QaidID)
        ' Every failure path below rolls back to this savepoint before returning, so the receipt
        ' writes are undone while the outer transaction stays usable.
        tx.Save(BranchDocSavePoint)
        Try
            ' May throw a SilaWebRejection, which the first Catch turns into a waiting outcome.
            BranchDocLinkedReceiptMutable(c, tx, target)
            If deleting Then
                SilaReceiptEntryService.DeleteWebReceipt(c, tx, sheetID, documentID, CInt(user.UserNo))
                ' EsalPrinted is cleared only when that column exists in the schema.
                VelratoStoreRepository.Exec(c, tx, "IF COL_LENGTH(N'dbo.TblEsal',N'EsalPrinted') IS NOT NULL UPDATE dbo.TblEsal SET EsalPrinted=0 WHERE EsalID=@e AND DocumentType=@s", "@e", documentID, "@s", sheetID)
            Else
                Dim lines As List(Of SilaWebRejection) = BranchDocEditReservation(c, tx, row, user,
                    TryCast(body("body"), JObject), target, force, eventDate, facts.ConnectionString)
                ' The first blocker's code and field become the waiting code, and the full list
                ' travels with it.
                If lines.Count > 0 Then
                    tx.Rollback(BranchDocSavePoint)
                    Return BranchDocWaiting(row, offline, facts, lines(0).Code, lines(0).Field, currentAfterCode, sheetID, sheetID, documentID, lines)
                End If
            End If
            ' The fingerprint is recomputed after the write so the branch receives the new state;
            ' here its last argument is always True.
            Dim printAfterCode As String = SilaBranchDocPrint.Compute(c, tx, "E"c, key, True)
            Dim result As New Outcome With {.SheetID = sheetID, .DocumentID = documentID, .DocumentNo = target.DocumentNo,
                .QaidID = target.QaidID, .Posted = True, .NoSideEffects = True,
                .ResultCode = If(deleting, BranchDocDeleteKind, BranchDocEditKind),
                .ResultJson = BranchDocResultJson(offline, facts, If(deleting, "deleted", "edited"), printAfterCode, Nothing)}
            ' The history entry carries a fixed text for delete or edit. HistoryWasf appends the
            ' document number in brackets.
            result.HistoryText = If(deleting, "حذف إيصال حجز من الفرع", "تعديل إيصال حجز من الفرع")
            result.HistoryWasf = result.HistoryText & " رقم [ " & result.DocumentNo & " ]"
            WriteUserHistory(c, tx, user.UserNo, result, If(deleting, "receipt.delete", "receipt.update"))
            Return result
        Catch rejection As SilaWebRejection When rejection.Code <> OfflineDependencyCode AndAlso rejection.Code <> FinancialTxnBusyCode
            tx.Rollback(BranchDocSavePoint)
            Return BranchDocWaiting(row, offline, facts, rejection.Code, rejection.Field, currentAfterCode,
                sheetID, sheetID, documentID, Nothing)
        Catch ex As Exception When TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is DBConcurrencyException
            tx.Rollback(BranchDocSavePoint)
            ' The failure code is derived from the exception together with a fixed context tag.
            Dim detailCode As String = BranchDocFailureCode(ex, "VelratoWebRequests.BranchDocs.Reservation")
            Return BranchDocWaiting(row, offline, facts, detailCode, "document_id",
                currentAfterCode, sheetID, sheetID, documentID, Nothing)
        End Try
    End Function

    ''' <summary>The full edit of the admitted landed receipt. Returns the
    ''' review blockers the financial guard raised, or an empty list on
    ''' success.</summary>
    Private Shared Function BranchDocEditReservation(c As SqlConnection, tx As SqlTransaction, row As DataRow,
        user As WebUser, body As JObject, t As DocTarget, force As Boolean, newDate As Date?, connectionString As String) As List(Of SilaWebRejection)
        ' Thrown rather than returned, so the caller's first Catch rolls back to the savepoint.
        If body Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "body")
        ' With no connection string given, the open connection's own string is used.
        Dim edited As ReservationEdit = BranchDocReservationPrepare(c, tx, row, user, body, t, newDate, If(connectionString, c.ConnectionString))
        ' The blockers are chosen from the review warnings collected during preparation, together
        ' with force and the request row. Any blocker returns before anything is written.
        Dim blocking As List(Of SilaWebRejection) = BranchDocBlocking(edited.Review, force, row)
        If blocking.Count > 0 Then Return blocking
        ' The column lists gathered during preparation name the receipt and journal-header columns
        ' this replacement writes.
        VelratoReceiptFastSave.ReplaceWithin(edited.Request, c, tx, t.DocumentID, t.QaidID, t.DocumentNo, edited.EsalColumns, edited.QaidNoColumns)
        Return New List(Of SilaWebRejection)
    End Function

    ''' <summary>The shared form projector for a desktop reservation receipt
    ''' (kind 21). The returned request serves the edit replacement.</summary>
    Private Shared Function BranchDocReservationPrepare(c As SqlConnection, tx As SqlTransaction, request As DataRow,
        user As WebUser, body As JObject, t As DocTarget, newDate As Date?, connectionString As String) As ReservationEdit
        ' These locals are declared up front because the JournalLines lambda below captures them.
        Dim sheetID As Integer
        Dim tree1 As Integer
        Dim tree2 As Integer
        Dim paymentTax As Decimal
        Dim discount As Decimal
        Dim discountTree As Long
        Dim driverCost As Boolean
        Dim note As String
        Dim naqaba As Decimal
        Dim balady As Decimal
        Dim driver As Decimal
        Dim useJarjari As Boolean
        Dim naqabaNisbaID As Long
        Dim baladyNisbaID As Long
        Dim driverNisbaID As Long
        Dim sheetName As String
        Dim dimensionTags As String
        Dim costCenterValue As Decimal
        Dim FastSaveRequest As VelratoReceiptFastSaveRequest
        Dim edited As New ReservationEdit()
        Dim header As DataRow = t.Header
        Dim offline As OfflineCapture = OfflineOf(body)
        If offline Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "body.offline")
        ' Any body field outside DesktopReservationFields is rejected.
        Allow(body, "", DesktopReservationFields)
        ResolveHeaderRef(c, tx, request, body, offline, "account_ref")
        ' A sheet_id may be sent, but it must equal the receipt's own sheet.
        If Present(body, "sheet_id") AndAlso Id(body, "sheet_id", "sheet_id", False) <> t.SheetID Then Throw New SilaWebRejection("WEB_SHEET_NOT_ALLOWED", "sheet_id")
        ' Any invoice link in an edit is refused with the later-activity code.
        If Present(body, "invoice_ref") OrElse Present(body, "invoice_id") OrElse Present(body, "expense_invoice_ref") OrElse Present(body, "expense_invoice_id") Then Throw New SilaWebRejection(BranchDocLaterCode, "invoice_ref")
        Dim sheetRow As DataRow = t.SheetRow
        sheetID = t.SheetID
        Dim numberTable As String = Convert.ToString(sheetRow("TblNoName"), CultureInfo.InvariantCulture).Trim()
        ' The sheet's number table name must pass IsSafeNumberTable before the fast save uses it.
        If Not VelratoReceiptFastSave.IsSafeNumberTable(numberTable) Then Throw New SilaWebRejection("WEB_NUMBER_TABLE_INVALID", "sheet_id")

        ' warnings is the same list object as edited.Review, so every reason added to it reaches
        ' the blocking check.
        Dim warnings As List(Of SilaWebRejection) = edited.Review
        ' A cash box is required and must be positive.
        tree1 = Id(body, "cash_box_id", "cash_box_id", True)
        If tree1 <= 0 Then Throw New SilaWebRejection("WEB_ACCOUNT_REQUIRED", "cash_box_id")
        DesktopAccountAccepted(c, tx, tree1, "cash_box_id")
        tree2 = Id(body, "account_id", "account_id", False)
        If tree2 > 0 Then DesktopAccountAccepted(c, tx, tree2, "account_id")
        ' A credit account equal to the cash box is reported through DesktopWaits with the
        ' same-account code.
        If tree2 > 0 AndAlso tree2 = tree1 Then DesktopWaits(DesktopSameAccountCode, "account_id")
        paymentTax = Amount(body, "amount", "amount", False)
        discount = Amount(body, "discount", "discount", False)
        naqaba = Amount(body, "naqaba_amount", "naqaba_amount", False)
        balady = Amount(body, "balady_amount", "balady_amount", False)
        driver = Amount(body, "driver_amount", "driver_amount", False)
        driverCost = Present(body, "driver_cost") AndAlso Bool(body, "driver_cost", "driver_cost")
        note = If(Present(body, "note"), Text(body, "note", ImportMaxCellChars, "note"), "")
        Dim lines As SortedDictionary(Of String, Object) = ReservationColumnsOf(body)
        Dim hajezType As Integer = ReservationInt(lines, "WelvezoHajezType")
        Dim hajezAlsefa As Integer = ReservationInt(lines, "WelvezoAlsefa")
        ' useJarjari holds only when both reservation columns equal 1 and an account is given.
        useJarjari = hajezType = 1 AndAlso hajezAlsefa = 1 AndAlso tree2 <> 0
        naqabaNisbaID = CLng(NumberOf(sheetRow, "TreeID_NaqabaNisba"))
        baladyNisbaID = CLng(NumberOf(sheetRow, "TreeID_BaladyNisba"))
        driverNisbaID = CLng(NumberOf(sheetRow, "TreeID_DriverNisba"))
        ' Both sheet accounts must be set. The driver account is needed only when driver_cost is
        ' on and useJarjari is off. For example, with driver_cost true, WelvezoHajezType 1,
        ' WelvezoAlsefa 1 and account_id 500, useJarjari is true, so a zero driver account passes.
        If naqabaNisbaID <= 0 OrElse baladyNisbaID <= 0 OrElse (driverCost AndAlso Not useJarjari AndAlso driverNisbaID <= 0) Then Throw New SilaWebRejection("WEB_ACCOUNT_REQUIRED", "sheet_id")
        ' The discount account is read from the first TblTreeStatic row, and a null result becomes
        ' 0.
        discountTree = CLng(Convert.ToDecimal(If(VelratoStoreRepository.Scalar(c, tx, "SELECT TOP(1) ISNULL(TreeID_AlKhasmAlMasmoh,0) FROM dbo.TblTreeStatic"), 0), CultureInfo.InvariantCulture))
        ' A nonzero discount needs both the discount account and a credit account; a zero discount
        ' needs neither.
        If discount <> 0D AndAlso (discountTree <= 0 OrElse tree2 <= 0) Then Throw New SilaWebRejection("WEB_ACCOUNT_REQUIRED", "discount")

        Dim tree2Cost As Integer = Id(body, "cost_center_id", "cost_center_id", False)
        ' Lane reasons gathered so far are moved into the review list.
        TakeDesktopLaneReasons(warnings)

        ' The dimensions derive from the document; a required project the
        ' branch lacks blocks.
        Dim documentDims As DocDims = DocDimsOf(header)
        ' Dimensions are resolved starting from the receipt's current dimensions.
        Dim dims As DocDims = ResolveDimensions(c, tx, user, body, "", documentDims)
        TakeDesktopLaneReasons(warnings)
        ' Both accounts take part in the required-project check.
        DemandRequiredProject(user, dims, "project_id", New Integer() {tree1, tree2})

        Dim EsalRow As DataRow = Nothing
        Dim QaidNoRow As DataRow = Nothing
        ' Fresh receipt and journal-header rows are filled by reference here.
        VelratoReceiptFastSave.NewRowsWithin(connectionString, c, tx, EsalRow, QaidNoRow)
        Dim EsalCurrency As Integer
        EsalCurrency = BaseCurrency(c, tx)
        ReservationPut(EsalRow, "TreeID_ma", tree1)
        ' Without a credit account the column is put as Nothing.
        ReservationPut(EsalRow, "TreeID_da", If(tree2 > 0, CObj(tree2), Nothing))
        ReservationPut(EsalRow, "TreeCostID_ma", If(tree2Cost > 0, CObj(tree2Cost), Nothing))
        ReservationPut(EsalRow, "EsalAlQema", paymentTax)
        ReservationPut(EsalRow, "EsalAlkhasm", discount)
        ReservationPut(EsalRow, "EsalNote", note)
        ReservationPut(EsalRow, "NaqabaQema", naqaba)
        ReservationPut(EsalRow, "BaladyQema", balady)
        ReservationPut(EsalRow, "DriverQema", driver)
        ReservationPut(EsalRow, "ChDriverCost", If(driverCost, 1, 0))
        ReservationPut(EsalRow, "Del", 0)
        ReservationPut(EsalRow, "DocumentWait", 0)
        If Present(body, "credit_account_name") Then
            Dim creditLabel As JToken = body("credit_account_name")
            If creditLabel.Type <> JTokenType.String OrElse CStr(creditLabel).Length > 400 Then Throw New SilaWebRejection("WEB_TEXT_INVALID", "credit_account_name")
            ReservationPut(EsalRow, "TreeName_da", CStr(creditLabel))
        Else
            ReservationPut(EsalRow, "TreeName_da", Nothing)
        End If
        ' Every reservation column is put, and one the body lacks is put as Nothing.
        For Each name As String In ReservationColumns
            Dim value As Object = Nothing
            lines.TryGetValue(name, value)
            ReservationPut(EsalRow, name, value)
        Next
        ReservationPut(EsalRow, "ProjectID", If(dims.ProjectID > 0, CObj(dims.ProjectID), Nothing))
        ' A project item is written only together with a project.
        ReservationPut(EsalRow, "ProjectItemID", If(dims.ProjectID > 0 AndAlso dims.ProjectItemID > 0, CObj(dims.ProjectItemID), Nothing))
        ReservationPut(EsalRow, "BranchID", If(dims.BranchID > 0, CObj(dims.BranchID), Nothing))
        edited.EsalColumns.AddRange(ReservationOwnColumns)
        edited.EsalColumns.AddRange(ReservationColumns)
        ' A dated edit moves the receipt and its journal dates.
        If newDate.HasValue Then
            ReservationPut(EsalRow, "DocumentDate", newDate.Value)
            ReservationPut(QaidNoRow, "DocumentDate", newDate.Value)
            ReservationPut(QaidNoRow, "QaidDate", newDate.Value)
            edited.EsalColumns.Add("DocumentDate")
            edited.QaidNoColumns.Add("DocumentDate")
            edited.QaidNoColumns.Add("QaidDate")
        End If

        sheetName = Convert.ToString(sheetRow("SheetName"), CultureInfo.InvariantCulture)
        ' An absent dimension is passed as an empty string.
        dimensionTags = SilaDimensionTags.QaidFragment(If(dims.ProjectID > 0, CObj(dims.ProjectID), ""), If(dims.BranchID > 0, CObj(dims.BranchID), ""), If(dims.ProjectItemID > 0, CObj(dims.ProjectItemID), ""))
        ' The lambda captures the variable rather than its current value, so when JournalLines
        ' runs later it sees the request assigned just below.
        FastSaveRequest = Nothing
        ' The cost center id is passed to the journal lines as a Decimal.
        costCenterValue = CDec(tree2Cost)
        Dim gridRequest As Func(Of String, String, List(Of String)) =
            Function(first As String, second As String) ReservationJournalLines(
                FastSaveRequest, first, second, sheetID, tree1, costCenterValue, dimensionTags,
                paymentTax, note, EsalCurrency, discount, discountTree, sheetName,
                naqabaNisbaID, naqaba, baladyNisbaID, balady, driverCost,
                useJarjari, tree2, driverNisbaID, driver)
        ' Without a credit account the credit tree falls back to the cash box and the credit text
        ' stays empty.
        FastSaveRequest = New VelratoReceiptFastSaveRequest With {
            .ConnectionString = connectionString,
            .Culture = CultureInfo.InvariantCulture,
            .UiCulture = CultureInfo.InvariantCulture,
            .SheetID = sheetID,
            .FormType = 21,
            .NumberTable = numberTable,
            .UserNo = user.UserNo,
            .TypedDocumentNo = "",
            .EsalRow = EsalRow,
            .QaidNoRow = QaidNoRow,
            .QaidNotePrefix = sheetName & " رقم: ",
            .DebitTreeID = tree1,
            .CreditTreeID = If(tree2 > 0, CLng(tree2), CLng(tree1)),
            .CreditTreeText = If(tree2 > 0, tree2.ToString(CultureInfo.InvariantCulture), ""),
            .ProjectID = If(dims.ProjectID > 0, CObj(dims.ProjectID), ""),
            .ProjectItemID = If(dims.ProjectItemID > 0, CObj(dims.ProjectItemID), ""),
            .BranchID = If(dims.BranchID > 0, CObj(dims.BranchID), ""),
            .ProjectsEnabled = user.Dims.ProjectsOn, .BranchSessionActive = user.Dims.CurrentBranchID > 0,
            .BaseCurrencyID = EsalCurrency, .BalanceGridTreeID = tree1, .JournalLines = gridRequest}
        edited.Request = FastSaveRequest
        Return edited
    End Function

    ''' <summary>The desktop in-branch delete of a work order, admitted
    ''' through the web command: all guards run before the one shared
    ''' delete leaf.</summary>
    Private Shared Function DesktopWorkOrderDelete(c As SqlConnection, tx As SqlTransaction, row As DataRow, user As WebUser, body As JObject) As Outcome
        ' Only desktop-origin rows may use this kind.
        If Not IsDesktopRow(row) Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "kind")
        Return DesktopWorkOrderDeleteRun(c, tx, row, user, body, force:=False)
    End Function

    ''' <summary>The one delete runner of the desktop work order: the initial
    ''' attempt and the approval retry feed the same guards - the re-verify,
    ''' the movement check, the kind right, the delete, and the audit all run
    ''' here. The retry runs under the approving admin's own rights.</summary>
    Private Shared Function DesktopWorkOrderDeleteRun(c As SqlConnection, tx As SqlTransaction, row As DataRow, user As WebUser, body As JObject,
                                                      force As Boolean) As Outcome
        ' Any body field outside WorkOrderDeleteFields is rejected.
        Allow(body, "", WorkOrderDeleteFields)
        Dim offline As OfflineCapture = OfflineOf(body)
        If offline Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "offline")
        Dim before As String = Text(body, "before_print", 64, "before_print")
        ' The fingerprint must be exactly 64 lowercase hex characters, so an uppercase hex string
        ' is rejected.
        If Not Regex.IsMatch(before, "^[0-9a-f]{64}$") Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "before_print")
        Dim workOrder As Integer = Id(body, "work_order_id", "work_order_id", True)
        Dim workOrderNo As String = If(Present(body, "number"), Text(body, "number", 60, "number"), "")
        ' The work order id serves as both the company key and the key. The book is fixed at 7777.
        Dim facts As New BranchDocFacts With {.Family = "W"c, .Before = before, .Deleting = True, .Book = 7777, .Number = workOrderNo,
            .CompanyKey = workOrder, .Key = workOrder}
        ' Only the newest row by IDNumber is read, under update and hold locks.
        Dim work As DataTable = VelratoStoreRepository.Table(c, tx, "SELECT TOP(1) ISNULL(Del,0) Del,ISNULL(CONVERT(nvarchar(400),GarmetraAmalName),N'') GarmetraAmalName,ISNULL(CONVERT(nvarchar(60),DocumentNo),N'') DocumentNo FROM dbo.TblGarmetraAmal WITH(UPDLOCK,HOLDLOCK) WHERE GarmetraAmalID=@w AND DocumentType=7777 ORDER BY IDNumber DESC", "@w", workOrder)
        ' A missing or soft-deleted work order reports done with no side effects, so a repeated
        ' delete settles.
        If work.Rows.Count = 0 OrElse NumberOf(work.Rows(0), "Del") <> 0D Then
            Return New Outcome With {.State = "done", .Posted = True, .NoSideEffects = True,
                .SheetID = 7777, .DocumentID = workOrder, .ResultCode = "workorder.delete",
                .ResultJson = BranchDocResultJson(offline, facts, "already_gone", "", Nothing)}
        End If
        ' With force (the approval retry) a changed fingerprint does not stop the delete.
        Dim afterCode As String = SilaBranchDocPrint.ComputeWorkOrder(c, tx, workOrder)
        If Not force AndAlso Not String.Equals(afterCode, before, StringComparison.Ordinal) Then
            Return BranchDocWaiting(row, offline, facts, BranchDocChangedCode, "document_id",
                afterCode, 7777, 7777, workOrder, Nothing)
        End If
        ' Live movements wait with the distinct code; the kind right gates
        ' only what actually starts.
        If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblQaid WHERE GarmetraAmalID=@w", "@w", workOrder) > 0 Then
            Return BranchDocWaiting(row, offline, facts, WorkOrderMovesCode, "document_id",
                afterCode, 7777, 7777, workOrder, Nothing)
        End If
        ' The right is enforced only when the catalog knows the key; an unknown key leaves this
        ' gate open.
        If SilaPermissionCatalog.Find(WorkOrderDeleteRightKey) IsNot Nothing AndAlso Not user.Can(WorkOrderDeleteRightKey) Then
            Return BranchDocWaiting(row, offline, facts, DesktopKindRightCode, "kind",
                afterCode, 7777, 7777, workOrder, Nothing)
        End If
        ' The name is read before the delete so the history entry can quote it.
        Dim nameBefore As String = Convert.ToString(work.Rows(0)("GarmetraAmalName"), CultureInfo.InvariantCulture).Trim()
        VelratoWorkOrderCardService.DeleteWithin(c, tx, workOrder, user.UserNo)
        Dim result As New Outcome With {.State = "done", .SheetID = 7777, .DocumentID = workOrder,
            .DocumentNo = Convert.ToString(work.Rows(0)("DocumentNo"), CultureInfo.InvariantCulture), .Posted = True, .NoSideEffects = True,
            .ResultCode = "workorder.delete",
            .ResultJson = BranchDocResultJson(offline, facts, "deleted", "", Nothing)}
        result.HistoryText = "حذف أمر عمل"
        ' The history text quotes the work order id and its name.
        result.HistoryWasf = "حذف أمر العمل [ " & workOrder.ToString(CultureInfo.InvariantCulture) & " - " & nameBefore & " ] من الفرع"
        WriteUserHistory(c, tx, user.UserNo, result, "workorder.delete")
        Return result
    End Function

    ''' <summary>The work order admission of the web comparison: adds the
    ''' work order's header fields to the comparison table.</summary>
    Private Shared Function WorkOrderComparison(c As SqlConnection, payload As String, company As DataTable) As Boolean
        ' False means the payload is not a work order comparison. True with nothing added means
        ' the work order is missing or soft-deleted.
        Dim body As JObject = Parse(payload)
        If Not Present(body, "work_order_id") Then Return False
        Dim workOrder As Integer = Id(body, "work_order_id", "work_order_id", True)
        ' This read runs outside any transaction and takes no locks.
        Dim work As DataTable = VelratoStoreRepository.Table(c, Nothing, "SELECT TOP(1) ISNULL(Del,0) Del,DocumentDate,ISNULL(CONVERT(nvarchar(60),DocumentNo),N'') DocumentNo,ISNULL(CONVERT(nvarchar(400),GarmetraAmalName),N'') GarmetraAmalName,ISNULL(GarmetraAmalCost,0) GarmetraAmalCost FROM dbo.TblGarmetraAmal WHERE GarmetraAmalID=@w AND DocumentType=7777 ORDER BY IDNumber DESC", "@w", workOrder)
        If work.Rows.Count = 0 OrElse NumberOf(work.Rows(0), "Del") <> 0D Then Return True
        Dim row As DataRow = work.Rows(0)
        ' The date is written as invariant yyyy-MM-dd, or as empty when null.
        AddComparison(company, "header", "date", If(IsDBNull(row("DocumentDate")), "", Convert.ToDateTime(row("DocumentDate"), CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)))
        AddComparison(company, "header", "number", row("DocumentNo"))
        AddComparison(company, "header", "name", row("GarmetraAmalName"))
        AddComparison(company, "header", "cost", row("GarmetraAmalCost"))
        Return True
    End Function

    ''' <summary>Approval of the queued in-branch work order delete: only a
    ''' request held as changed is released, and the approving admin's
    ''' current kind right is the gate.</summary>
    Private Shared Function BatchApproveWorkOrderDelete(c As SqlConnection, tx As SqlTransaction, request As DataRow,
        user As WebUser, connectionString As String) As Outcome
        ' Only a request held with the changed code may be approved. Any other request re-raises
        ' its stored code, or the later-activity code when that column is absent or empty.
        If Not request.Table.Columns.Contains("ResultCode") OrElse Convert.ToString(request("ResultCode"), CultureInfo.InvariantCulture) <> BranchDocChangedCode Then Throw New SilaWebRejection(If(request.Table.Columns.Contains("ResultCode") AndAlso Not IsDBNull(request("ResultCode")) AndAlso Convert.ToString(request("ResultCode"), CultureInfo.InvariantCulture) <> "", Convert.ToString(request("ResultCode"), CultureInfo.InvariantCulture), BranchDocLaterCode), "document_id")
        Dim body As JObject = Parse(Convert.ToString(request("Payload"), CultureInfo.InvariantCulture))
        ' The approving user takes the request's connection string and dimension context.
        user.ConnectionString = connectionString
        user.Dims = LoadDimensionContext(c, tx, request)
        ' The shared desktopRequestActive flag is set before the run.
        desktopRequestActive = True
        ' force:=True skips only the fingerprint comparison; the movement check and the approving
        ' admin's right still apply.
        Dim result As Outcome = DesktopWorkOrderDeleteRun(c, tx, request, user, body, force:=True)
        ' A result that would wait again is raised as a rejection carrying its code, or the
        ' later-activity code when the code is empty.
        If result.State = "awaiting_approval" Then Throw New SilaWebRejection(If(result.ResultCode = "", BranchDocLaterCode, result.ResultCode), "document_id")
        Return result
    End Function

End Class
