' Approves waiting web requests on the server side. It covers batch approval of count memos and
' shift closes, maps each batch service to its permission key, approves desktop requests as they
' arrive, and retries requests that were held only for stock. Approval on arrival is gated in a
' fixed order: effective state, kind, the payload's approve flag, held review findings, and older
' requests it depends on. Only then does it call ApproveAwaitingRequest, and any refusal is
' recorded through KeepApprovedWaiting. After a stock-in posting, ReleaseStockWaiters feeds each
' ready waiter back through ApproveArrivedDocument with a synthetic awaiting outcome, so every one
' of those gates applies again.
Option Strict On

Imports System.Data
Imports System.Data.SqlClient
Imports System.Text
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Reads the memo by JardSessionID, which is the document id here, and makes a repeated
    ''' approval idempotent. An Approved row returns its stored DocumentNo and QaidID, only a Draft
    ''' row is approved, and every other status is rejected.
    ''' </summary>
    Private Shared Function BatchApproveCountMemo(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal user As WebUser, ByVal sheetId As Integer, ByVal documentId As Integer, ByVal connectionString As String) As Outcome
        Dim rows As DataTable = VelratoStoreRepository.Table(c, tx, "SELECT ISNULL(SessionStatus,N'Draft') SessionStatus,ISNULL(DocumentNo,N'') DocumentNo,ISNULL(QaidID,0) QaidID FROM dbo.TblItemJardMemo WHERE JardSessionID=@s AND ISNULL(Del,0)<>1", "@s", documentId)
        ' Zero rows (missing or deleted) and duplicate rows are both taken to mean the document
        ' changed.
        If rows.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_DOCUMENT_CHANGED", "document_id")
        Dim status As String = Convert.ToString(rows.Rows(0)("SessionStatus"), System.Globalization.CultureInfo.InvariantCulture)
        If String.Equals(status, "Approved", StringComparison.OrdinalIgnoreCase) Then
            Return New Outcome() With {.SheetID = sheetId, .DocumentID = documentId, .DocumentNo = Convert.ToString(rows.Rows(0)("DocumentNo"), System.Globalization.CultureInfo.InvariantCulture), .QaidID = Convert.ToInt64(NumberOf(rows.Rows(0), "QaidID")), .Posted = True, .NoSideEffects = True}
        End If
        ' Statuses other than Draft and Approved, compared case-insensitively, are refused rather
        ' than approved.
        If Not String.Equals(status, "Draft", StringComparison.OrdinalIgnoreCase) Then Throw New SilaWebRejection("WEB_DOCUMENT_CHANGED", "document_id")
        Dim saved As SilaItemJardMemoSaveResult = Nothing
        ' approvedAt is left as Nothing. Whether uncounted lines are allowed comes from
        ' CountWaitingIsBranchMemo. A refusal comes back as a value and is rethrown here so the
        ' batch caller sees an exception.
        Dim refusal As SilaWebRejection = ApproveCountMemoDraft(c, tx, user, connectionString, documentId, saved, Nothing, CountWaitingIsBranchMemo(c, tx, documentId))
        If refusal IsNot Nothing Then Throw refusal
        ' Even a fresh approval is marked NoSideEffects, so ReleaseStockWaiters returns early for
        ' this outcome. A Nothing DocumentNo becomes an empty string.
        Return New Outcome() With {.SheetID = sheetId, .DocumentID = documentId, .DocumentNo = If(saved.DocumentNo, ""), .QaidID = saved.QaidID, .Posted = True, .NoSideEffects = True}
    End Function

    ' Finalizes a batch count sheet (TblItemJardMemo draft) as the web user.
    ' Returns Nothing when the sheet is approved, or the refusal describing
    ' why it was not.
    Friend Shared Function ApproveCountMemoDraft(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal user As WebUser, ByVal connectionString As String, ByVal sessionId As Long, ByRef result As SilaItemJardMemoSaveResult, Optional ByVal approvedAt? As Date = Nothing, Optional ByVal allowUncounted As Boolean = False) As SilaWebRejection
        ' Cleared first so every refusal path leaves the caller's ByRef result as Nothing.
        result = Nothing
        ' The permission check on user.Subject runs before anything touches the database.
        If Not CountApproveAllowed(user.Subject) Then Return New SilaWebRejection("WEB_PERMISSION_DENIED", "kind")
        Dim saved As SilaItemJardMemoSaveResult = Nothing
        ' The printed number is read on the caller's transaction before switching to the web user,
        ' and carried into the approval's numbering.
        Dim printed As Tuple(Of Long, String) = CountPrintedNumber(c, tx, sessionId)
        Try
            ' RunAsWebUser receives BatchCountRejectedCode as its rejection code. Inside the
            ' callback, Carry must run before ApproveSession so the carried printed number is in
            ' place when numbering happens.
            RunAsWebUser(c, tx, user, connectionString, Sub()
                                                            If printed IsNot Nothing Then VelratoDocumentNumbering.Carry(printed.Item1, printed.Item2)
                                                            saved = SilaItemJardMemoService.ApproveSession(sessionId, 0, True, approvedAt, allowUncounted)
                                                        End Sub, BatchCountRejectedCode)
        Catch rejection As SilaWebRejection When rejection.Code = BatchCountRejectedCode
            ' Only rejections carrying BatchCountRejectedCode become a return value; any other
            ' exception propagates to the caller.
            Return rejection
        End Try
        ' A Nothing result from ApproveSession is reported as the same batch count refusal,
        ' against document_id.
        If saved Is Nothing Then Return New SilaWebRejection(BatchCountRejectedCode, "document_id")
        result = saved
        Return Nothing
    End Function

    ' Returns the inner message of a batch count rejection on a single line,
    ' or an empty string for any other refusal.
    Friend Shared Function CountRefusalSentence(ByVal refusal As SilaWebRejection) As String
        ' A Nothing refusal, a different code, or a missing inner exception all yield an empty
        ' string.
        If refusal Is Nothing OrElse refusal.Code <> BatchCountRejectedCode OrElse refusal.InnerException Is Nothing Then Return ""
        ' Any run of whitespace, including line breaks, collapses to one space; for example "Item
        ' 7\r\n  not counted " becomes "Item 7 not counted".
        Return System.Text.RegularExpressions.Regex.Replace(If(refusal.InnerException.Message, ""), "\s+", " ").Trim()
    End Function

    ' Closes every other awaiting stock.count.submit request that waits on the
    ' same sheet and audits each close. Runs inside the caller's transaction
    ' so it is atomic with the posting itself.
    Friend Shared Sub CountCloseWaiting(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal exceptRequest As Guid, ByVal actor As Long?, ByVal sessionId As Long, ByVal sheetId As Long)
        ' by is DesktopOrigin when an actor is given and "worker" otherwise. The batch flag is
        ' only added when an actor is given.
        Dim detail As New JObject(New JProperty("by", If(actor.HasValue, DesktopOrigin, "worker")), New JProperty("kind", "stock.count.submit"), New JProperty("sheet_id", sheetId), New JProperty("document_id", sessionId))
        If actor.HasValue Then detail.Add("batch", True)
        ' The audit table may lack the Detail column on older schemas.
        VelratoStoreRepository.Exec(c, tx, "SELECT TOP(0) RequestID,UserNo INTO #VelratoCountEnded FROM sila_web.Request; " _
            & "UPDATE sila_web.Request SET State='done' OUTPUT inserted.RequestID,inserted.UserNo INTO #VelratoCountEnded " _
            & "WHERE State='awaiting_approval' AND Kind='stock.count.submit' AND ISNULL(DocumentID,0)=@d AND ISNULL(SheetID,0)=@s AND RequestID<>@id; " _
            & "IF EXISTS(SELECT 1 FROM #VelratoCountEnded) BEGIN " _
            & "IF COL_LENGTH(N'sila_web.Audit',N'Detail') IS NULL " _
            & "INSERT sila_web.Audit(Actor,Action,EntityID) SELECT CASE WHEN @own=1 THEN e.UserNo ELSE @u END,@a,CONVERT(nvarchar(100),e.RequestID) FROM #VelratoCountEnded e " _
            & "ELSE EXEC sys.sp_executesql N'INSERT sila_web.Audit(Actor,Action,EntityID,Detail) SELECT CASE WHEN @own=1 THEN e.UserNo ELSE @u END,@a,CONVERT(nvarchar(100),e.RequestID),@j FROM #VelratoCountEnded e',N'@u bigint,@own int,@a nvarchar(60),@j nvarchar(max)',@u=@u,@own=@own,@a=@a,@j=@j END; " _
            & "DROP TABLE #VelratoCountEnded;", "@u", If(actor.HasValue, actor.Value, 0L), "@own", If(actor.HasValue, 0, 1), "@a", If(actor.HasValue, "request_approved_batch", "request_approved_desktop"), "@j", detail.ToString(Newtonsoft.Json.Formatting.None), "@d", sessionId, "@s", sheetId, "@id", exceptRequest)
    End Sub

    ''' <summary>
    ''' Returns early with NoSideEffects when the shift is already past status 0. Otherwise it
    ''' replays the close as the request's submitter through DesktopShiftClose.
    ''' </summary>
    Private Shared Function BatchApproveShiftClose(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal row As DataRow,
                                                   ByVal actor As WebUser, ByVal connectionString As String) As Outcome
        Demand(actor, "shifts.close.access", "kind")
        RequireShiftSchema(c, tx)
        ' A null DocumentID becomes 0, which skips the already-closed check and goes straight to
        ' the close.
        Dim sid As Long = If(IsDBNull(row("DocumentID")), 0L, Convert.ToInt64(row("DocumentID"), System.Globalization.CultureInfo.InvariantCulture))
        If sid > 0 Then
            ' The early return needs exactly one matching shift row with a nonzero ShiftStatus.
            If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblUserShift WHERE ShiftID=@s AND ISNULL(ShiftStatus,0)<>0", "@s", sid) = 1 Then
                Dim done As Outcome = ShiftOutcome(c, tx, sid, "")
                done.NoSideEffects = True
                Return done
            End If
        End If
        Dim payload As JObject = Parse(Convert.ToString(row("Payload"), System.Globalization.CultureInfo.InvariantCulture))
        ' The close runs as the user who submitted the request, with their dimension context. It
        ' uses the approving actor's connection string instead of the submitter's own.
        Dim sessionUser As WebUser = LoadUser(c, tx, Convert.ToInt64(row("UserNo"), System.Globalization.CultureInfo.InvariantCulture), connectionString, False)
        sessionUser.ConnectionString = actor.ConnectionString
        sessionUser.Dims = LoadDimensionContext(c, tx, row)
        ' The shared desktopRequestActive flag is set before DesktopShiftClose runs.
        desktopRequestActive = True
        Return DesktopShiftClose(c, tx, row, sessionUser, payload, actor.ConnectionString, True)
    End Function

    ''' <summary>
    ''' Checks run in order, and any service kind not matched falls back to the journal approval
    ''' key. For example, "invoice.approve" with documentType 5 returns DocumentPermissionKey(5,
    ''' "approve").
    ''' </summary>
    Friend Shared Function BatchApproveRightKey(ByVal serviceKind As String, ByVal documentType As Integer) As String
        If serviceKind = "workorder.delete" Then Return WorkOrderDeleteRightKey
        If serviceKind = BatchBranchDocService Then Return BranchDocApproveKey(documentType)
        If serviceKind = "invoice.approve" Then Return SilaPermissionCatalog.DocumentPermissionKey(documentType, "approve")
        If serviceKind = "receipt.approve" Then Return SilaPermissionCatalog.ReceiptPermissionKey(documentType, "approve")
        If serviceKind = "financialtxn.approve" Then Return FinancialTxnKey("approve")
        If serviceKind = BatchCountService Then Return CountApproveKey
        If serviceKind = BatchShiftService Then Return "shifts.close.access"
        Return "accounting.journal.approve"
    End Function

    ''' <summary>
    ''' Every failure inside is swallowed and traced, so a problem approving on arrival never fails
    ''' the arrival itself.
    ''' </summary>
    Private Shared Sub ApproveArrivedDocument(ByVal connectionString As String, ByVal row As DataRow, ByVal requestId As Guid, ByVal outcome As Outcome)
        Try
            ' The effective state is outcome.State when it is set. Otherwise it is "done" if
            ' Posted and "awaiting_approval" if not, so an empty State with Posted False
            ' continues. Only awaiting desktop rows go on.
            If Not String.Equals(If(String.IsNullOrEmpty(outcome.State), If(outcome.Posted, "done", "awaiting_approval"), outcome.State), "awaiting_approval", StringComparison.Ordinal) OrElse Not IsDesktopRow(row) Then Return
            Dim kind As String = Convert.ToString(row("Kind"), System.Globalization.CultureInfo.InvariantCulture)
            ' Kinds not listed in DesktopApproveOnArrivalKinds always stay waiting for a manual
            ' approval.
            If Array.IndexOf(DesktopApproveOnArrivalKinds, kind) < 0 Then Return
            ' A held manufacturing request is not approved on arrival.
            If kind = ManufacturingCreateKind AndAlso ManufacturingArrivalHeld(connectionString, requestId) Then Return
            Dim payload As JObject = Parse(Convert.ToString(row("Payload"), System.Globalization.CultureInfo.InvariantCulture))
            Dim arriveApprove As JToken = If(payload Is Nothing, Nothing, payload("approve"))
            ' Only a JSON boolean true counts. A missing key, a string "true" or a number leaves
            ' the request waiting.
            If arriveApprove Is Nothing OrElse arriveApprove.Type <> JTokenType.Boolean OrElse Not arriveApprove.Value(Of Boolean)() Then Return
            ' A document arriving with held review findings stays waiting.
            If ArrivedWithTotalsDiffer(connectionString, requestId) Then Return
            ' So does a marble movement whose review recorded findings.
            If payload("marble") IsNot Nothing AndAlso ArrivedWithMarbleReview(connectionString, requestId) Then Return
            Dim outcomeApproved As SilaWebRequests.SilaWebBatchApproveResult
            If DesktopApproveOrderedKind(kind) Then
                ' A short-lived connection serves only the dependency check and is closed before
                ' the approval opens its own work.
                Using c As New SqlConnection(connectionString)
                    c.Open()
                    ' An ordered request stays waiting while an older request
                    ' it depends on still waits at approval.
                    If DesktopApproveDependsOnWaiting(c, requestId, kind) Then
                        ' A blocked request is recorded with DesktopApproveOrderCode so it stays
                        ' waiting for a later pass.
                        KeepApprovedWaiting(c, requestId, DesktopApproveOrderCode, "kind")
                        Return
                    End If
                End Using
            End If
            ' The approval runs as the request's own UserNo.
            outcomeApproved = ApproveAwaitingRequest(connectionString, Convert.ToInt64(row("UserNo"), System.Globalization.CultureInfo.InvariantCulture), requestId)
            ' Nothing is recorded when the request was approved or the refusal carries no code.
            If outcomeApproved.Approved OrElse outcomeApproved.Code = "" Then Return
            ' Import codes, authorization retries and the financial transaction busy code are only
            ' traced. The request is left waiting without any recorded refusal.
            If outcomeApproved.Code.StartsWith("WEB_IMPORT_", StringComparison.Ordinal) OrElse String.Equals(outcomeApproved.Code, "WEB_AUTHORIZATION_RETRY", StringComparison.Ordinal) OrElse String.Equals(outcomeApproved.Code, FinancialTxnBusyCode, StringComparison.Ordinal) Then
                Trace.WriteLine("VELRATO_DESKTOP_APPROVE_ON_ARRIVAL_SKIPPED " & outcomeApproved.Code)
                Return
            End If
            Using c As New SqlConnection(connectionString)
                c.Open()
                ' A permission refusal is recorded as DesktopApproveRightCode. The field is the
                ' refusal note only for a posting refusal with a non-empty note, and "kind"
                ' otherwise.
                KeepApprovedWaiting(c, requestId, If(String.Equals(outcomeApproved.Code, "WEB_PERMISSION_DENIED", StringComparison.Ordinal), DesktopApproveRightCode, outcomeApproved.Code), If(String.Equals(outcomeApproved.Code, DesktopPostingRefusedCode, StringComparison.Ordinal) AndAlso outcomeApproved.Note <> "", outcomeApproved.Note, "kind"))
            End Using
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ' Every exception except OutOfMemoryException is swallowed and traced by its type name
            ' only.
            Trace.WriteLine("VELRATO_DESKTOP_APPROVE_ON_ARRIVAL_SKIPPED " & ex.GetType().Name)
        End Try
    End Sub

    Private Shared Sub ReleaseStockWaiters(ByVal connectionString As String, ByVal row As DataRow, ByVal requestId As Guid, ByVal outcome As Outcome)
        Try
            ' Outcomes marked NoSideEffects, outcomes without a positive document and sheet, and
            ' non-desktop rows release nothing.
            If outcome Is Nothing OrElse outcome.NoSideEffects OrElse outcome.DocumentID <= 0L OrElse outcome.SheetID <= 0L OrElse Not IsDesktopRow(row) Then Return
            If Array.IndexOf(StockInKinds, Convert.ToString(row("Kind"), System.Globalization.CultureInfo.InvariantCulture)) < 0 Then Return
            ' A row table with no OfflineDevice column, or a null device, releases nothing;
            ' waiters are looked up on the same offline device.
            If Not row.Table.Columns.Contains("OfflineDevice") OrElse IsDBNull(row("OfflineDevice")) Then Return
            Dim waiters As DataTable
            Using c As New SqlConnection(connectionString)
                c.Open()
                ' StockWaitersSql is given 20 as @n, together with the device, this request's id
                ' and the posted document and sheet.
                waiters = VelratoStoreRepository.Table(c, Nothing, StockWaitersSql, "@n", 20, "@dev", Convert.ToString(row("OfflineDevice"), System.Globalization.CultureInfo.InvariantCulture), "@id", requestId, "@d", outcome.DocumentID, "@s", outcome.SheetID)
            End Using
            ' WaiterReadyAtCost runs before ApproveArrivedDocument, so its cost update is
            ' committed even when a later gate there keeps the waiter waiting.
            For Each waiter As DataRow In waiters.Rows
                ' A request whose only fault was insufficient stock is
                ' approved again once its stock is available.
                If OnlyStockShortage(waiter) AndAlso WaiterReadyAtCost(connectionString, waiter) Then ApproveArrivedDocument(connectionString, waiter, DirectCast(waiter("RequestID"), Guid), New Outcome() With {.State = "awaiting_approval"})
            Next
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("VELRATO_DESKTOP_STOCK_WAITERS_SKIPPED " & ex.GetType().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Need is summed per item and store, with ItemType '1' excluded. Example: lines of 3 and 2
    ''' against a StoreMelsavel of 4 give a need of 5 &gt; 4, so the waiter is not ready. The cost
    ''' update runs and commits on this connection before any approval is tried.
    ''' </summary>
    Private Shared Function WaiterReadyAtCost(ByVal connectionString As String, ByVal waiter As DataRow) As Boolean
        ' No transaction is passed, so the check and the cost update run as one autocommitted
        ' batch. The waiter's DocumentID is used as FatoraID and its SheetID as DocumentType. A
        ' store with no TblStoreItem row counts as zero stock, and only lines on a waiting,
        ' undeleted invoice whose cost differs are updated.
        Using source As New SqlConnection(connectionString)
            source.Open()
            ' The waiter is ready only when the store stock covers every line;
            ' its waiting lines are then moved to the current item cost.
            Dim ready As Object = VelratoStoreRepository.Scalar(source, Nothing, "IF EXISTS(SELECT 1 FROM (SELECT h.ItemID,h.StoreID,SUM(ISNULL(h.KmiaPay,0)) Need FROM dbo.TblFatoraHaraka h JOIN dbo.TblItem i ON i.ItemID=h.ItemID WHERE h.FatoraID=@d AND h.DocumentType=@s AND ISNULL(h.KmiaPay,0)>0 AND ISNULL(i.ItemType,N'')<>N'1' GROUP BY h.ItemID,h.StoreID) n WHERE n.Need>(SELECT ISNULL(SUM(si.StoreMelsavel),0) FROM dbo.TblStoreItem si WHERE si.ItemID=n.ItemID AND si.StoreID=n.StoreID)) SELECT 0 ELSE BEGIN UPDATE h SET h.ItemCost=ISNULL(i.ItemCost,0) FROM dbo.TblFatoraHaraka h JOIN dbo.TblItem i ON i.ItemID=h.ItemID JOIN dbo.TblFatora f ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType WHERE h.FatoraID=@d AND h.DocumentType=@s AND ISNULL(f.DocumentWait,0)=1 AND ISNULL(f.Del,0)<>1 AND ISNULL(h.ItemCost,0)<>ISNULL(i.ItemCost,0); SELECT 1 END", "@d", NumberOf(waiter, "DocumentID"), "@s", NumberOf(waiter, "SheetID"))
            ' Only a scalar equal to 1 means ready; 0, null or no value all return False.
            Return ready IsNot Nothing AndAlso Not IsDBNull(ready) AndAlso Convert.ToInt32(ready, System.Globalization.CultureInfo.InvariantCulture) = 1
        End Using
    End Function

    Private Shared Function OnlyStockShortage(ByVal request As DataRow) As Boolean
        ' A missing ResultJson column or a null value is never treated as a stock-only fault.
        If Not request.Table.Columns.Contains("ResultJson") OrElse IsDBNull(request("ResultJson")) Then Return False
        Try
            Dim review As JArray = TryCast(JObject.Parse(Convert.ToString(request("ResultJson"), System.Globalization.CultureInfo.InvariantCulture))("review"), JArray)
            ' An empty review returns False, so a request with no findings is not mistaken for a
            ' stock-only one.
            If review Is Nothing OrElse review.Count = 0 Then Return False
            ' Every entry must be an object with code WEB_INSUFFICIENT_STOCK. A single other code,
            ' a missing code or a non-object entry returns False.
            Return review.All(Function(r) TypeOf r Is JObject AndAlso String.Equals(If(r("code") Is Nothing, "", CStr(r("code"))), "WEB_INSUFFICIENT_STOCK", StringComparison.Ordinal))
        Catch ex As Newtonsoft.Json.JsonException
            ' Unparseable ResultJson counts as not stock-only, so the waiter is not retried.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Holds arrival approval when any review entry's code is listed in ArrivalHeldCodes.
    ''' </summary>
    Private Shared Function ArrivedWithTotalsDiffer(ByVal connectionString As String, ByVal requestId As Guid) As Boolean
        Using c As New SqlConnection(connectionString)
            c.Open()
            ' Without the review storage there is nothing to compare.
            If CountOf(c, Nothing, "SELECT CASE WHEN COL_LENGTH(N'sila_web.Request',N'ResultJson') IS NULL THEN 0 ELSE 1 END") <> 1 Then Return False
            ' The read goes through sp_executesql so the statement naming ResultJson is compiled
            ' only after the column check above succeeds.
            Dim text As String = Convert.ToString(VelratoStoreRepository.Scalar(c, Nothing, "EXEC sys.sp_executesql N'SELECT CONVERT(nvarchar(max),ResultJson) FROM sila_web.Request WHERE RequestID=@id',N'@id uniqueidentifier',@id=@id", "@id", requestId), System.Globalization.CultureInfo.InvariantCulture)
            If String.IsNullOrWhiteSpace(text) Then Return False
            Try
                Dim review As JArray = TryCast(JObject.Parse(text)("review"), JArray)
                ' Non-object entries are ignored, and an entry without a code is compared as an
                ' empty string.
                Return review IsNot Nothing AndAlso review.OfType(Of JObject)().Any(Function(r) Array.IndexOf(ArrivalHeldCodes, If(r("code") Is Nothing, "", CStr(r("code")))) >= 0)
            Catch ex As Newtonsoft.Json.JsonException
                ' A malformed snapshot does not hold approval.
                Return False
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Only these four kinds are checked for older waiting requests before approval on arrival.
    ''' </summary>
    Private Shared Function DesktopApproveOrderedKind(ByVal kind As String) As Boolean
        Return String.Equals(kind, "currency.purchase", StringComparison.Ordinal) OrElse String.Equals(kind, "currency.sale", StringComparison.Ordinal) OrElse String.Equals(kind, "settlement.cash", StringComparison.Ordinal) OrElse String.Equals(kind, "settlement.card", StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' A request counts as older when it was captured earlier, or captured at the same time and
    ''' received earlier. Null times become the current UTC time, placing this request after the
    ''' others. With equal CapturedUtc, one received at 10:01 blocks one received at 10:02.
    ''' </summary>
    Private Shared Function DesktopApproveDependsOnWaiting(ByVal c As SqlConnection, ByVal requestId As Guid, ByVal kind As String) As Boolean
        Dim source As DataTable = VelratoStoreRepository.Table(c, Nothing, "SELECT ISNULL(CapturedUtc,SYSUTCDATETIME()) CapturedUtc,ISNULL(ReceivedUtc,SYSUTCDATETIME()) ReceivedUtc,ISNULL(SheetID,0) SheetID,ISNULL(DocumentID,0) DocumentID,ISNULL(UserNo,0) UserNo FROM sila_web.Request WHERE RequestID=@id", "@id", requestId)
        ' A request that cannot be found is never blocked.
        If source.Rows.Count <> 1 Then Return False
        Dim captured As Date = Convert.ToDateTime(source.Rows(0)("CapturedUtc"), System.Globalization.CultureInfo.InvariantCulture)
        Dim receivedAt As Date = Convert.ToDateTime(source.Rows(0)("ReceivedUtc"), System.Globalization.CultureInfo.InvariantCulture)
        Dim olderKey As String = "(r.CapturedUtc<@cap OR (r.CapturedUtc=@cap AND r.ReceivedUtc<@rec))"
        If String.Equals(kind, "currency.purchase", StringComparison.Ordinal) OrElse String.Equals(kind, "currency.sale", StringComparison.Ordinal) Then
            ' An older waiting currency request on the same cash drawer
            ' blocks this one.
            Dim documentId As Long = Convert.ToInt64(source.Rows(0)("DocumentID"), System.Globalization.CultureInfo.InvariantCulture), sheetId As Long = Convert.ToInt64(source.Rows(0)("SheetID"), System.Globalization.CultureInfo.InvariantCulture), treeColumn As String = If(String.Equals(kind, "currency.purchase", StringComparison.Ordinal), "TreeID_ma", "TreeID_da")
            Dim drawer As Object = VelratoStoreRepository.Scalar(c, Nothing, "SELECT TOP(1) ISNULL(t.TreeCurrID,0) FROM dbo.TblEsal e JOIN dbo.TblTree t ON t.TreeID=ISNULL(e." & treeColumn & ",0) WHERE e.EsalID=@d AND e.DocumentType=@s", "@d", documentId, "@s", sheetId)
            ' A missing or non-positive TreeCurrID means nothing can block the request.
            If drawer Is Nothing OrElse IsDBNull(drawer) OrElse Convert.ToInt64(drawer, System.Globalization.CultureInfo.InvariantCulture) <= 0L Then Return False
            ' Each candidate request picks its own tree column by its kind. It counts only if its
            ' TblEsal row still waits, is not deleted, is older, and shares the same TreeCurrID.
            Return CountOf(c, Nothing, "SELECT COUNT(*) FROM sila_web.Request r JOIN dbo.TblEsal e ON e.EsalID=ISNULL(r.DocumentID,0) AND e.DocumentType=ISNULL(r.SheetID,0) JOIN dbo.TblTree t ON t.TreeID=CASE WHEN r.Kind='currency.purchase' THEN ISNULL(e.TreeID_ma,0) ELSE ISNULL(e.TreeID_da,0) END WHERE r.State='awaiting_approval' AND r.Kind IN('currency.purchase','currency.sale') AND r.RequestID<>@id AND ISNULL(r.DocumentID,0)>0 AND ISNULL(e.DocumentWait,0)=1 AND ISNULL(e.Del,0)<>1 AND " & olderKey & " AND ISNULL(t.TreeCurrID,0)=@curr", "@id", requestId, "@cap", captured, "@rec", receivedAt, "@curr", drawer) > 0
        ElseIf String.Equals(kind, "settlement.cash", StringComparison.Ordinal) OrElse String.Equals(kind, "settlement.card", StringComparison.Ordinal) Then
            ' A settlement waits behind any older waiting document of the same
            ' shift.
            Dim documentId As Long = Convert.ToInt64(source.Rows(0)("DocumentID"), System.Globalization.CultureInfo.InvariantCulture), sheetId As Long = Convert.ToInt64(source.Rows(0)("SheetID"), System.Globalization.CultureInfo.InvariantCulture)
            ' The shift is taken from the first TblQaidNo row of this document.
            Dim shiftId As Object = VelratoStoreRepository.Scalar(c, Nothing, "SELECT TOP(1) ISNULL(ShiftID,0) FROM dbo.TblQaidNo WHERE DocumentType=@s AND DocumentID=@d", "@s", sheetId, "@d", documentId)
            ' A document without a positive shift is never blocked.
            If shiftId Is Nothing OrElse IsDBNull(shiftId) OrElse Convert.ToInt64(shiftId, System.Globalization.CultureInfo.InvariantCulture) <= 0L Then Return False
            ' A candidate counts when its invoice, its TblEsal row, or its journal entry is on the
            ' same shift, still waiting and not deleted.
            Const shiftedWaiting As String = "(EXISTS(SELECT 1 FROM dbo.TblFatora f WHERE f.FatoraID=ISNULL(r.DocumentID,0) AND f.DocumentType=ISNULL(r.SheetID,0) AND f.ShiftID=@shift AND ISNULL(f.DocumentWait,0)=1 AND ISNULL(f.Del,0)<>1) OR EXISTS(SELECT 1 FROM dbo.TblEsal e WHERE e.EsalID=ISNULL(r.DocumentID,0) AND e.DocumentType=ISNULL(r.SheetID,0) AND e.ShiftID=@shift AND ISNULL(e.DocumentWait,0)=1 AND ISNULL(e.Del,0)<>1) OR EXISTS(SELECT 1 FROM dbo.TblQaidNo q WHERE q.QaidID=(SELECT TOP(1) n.QaidID FROM dbo.TblQaidNo n WHERE n.DocumentType=ISNULL(r.SheetID,0) AND n.DocumentID=ISNULL(r.DocumentID,0)) AND q.ShiftID=@shift AND ISNULL(q.DocumentWait,0)=1 AND ISNULL(q.Del,0)<>1))"
            ' Only the listed sale, receipt, return, currency, financial transaction and
            ' settlement kinds can block a settlement.
            Return CountOf(c, Nothing, "SELECT COUNT(*) FROM sila_web.Request r WHERE r.State='awaiting_approval' AND r.RequestID<>@id AND " & olderKey & " AND r.Kind IN('sale.invoice','sale.return','receipt.collection','receipt.payment','purchase.return','currency.purchase','currency.sale','financialtxn.entry','settlement.cash','settlement.card') AND " & shiftedWaiting, "@id", requestId, "@cap", captured, "@rec", receivedAt, "@shift", shiftId) > 0
        End If
        ' Kinds outside the two handled groups are never blocked.
        Return False
    End Function

End Class
