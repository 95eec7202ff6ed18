' Approves one web request that is waiting in sila_web.Request, in batch mode, and reports the
' outcome as a result code rather than an exception. The request is read once without a lock to
' choose a service kind and isolation level. It is then read again under an update lock inside the
' transaction and checked against that first read. A per-kind approver or writer then runs, after
' which the row is marked done, audited and committed, and only then is the deferred cost replay
' committed. The helpers below collect accepted review codes, route document approvals, find the
' date used for the period lock, and gate count approval.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ' Per-thread, so approving on one thread never affects another.

    Public Shared Function ApproveAwaitingRequest(
        ByVal connectionString As String,
        ByVal actor As Long,
        ByVal requestId As Guid) As SilaWebBatchApproveResult
        ' This call sits outside the Try, so whatever it throws reaches the caller instead of
        ' being mapped to a result code.
        SilaWebAvailability.RequireAvailable()
        ' This flag is declared outside the Try so the desktop-posting catch filter at the end can
        ' read it. It stays False when the failure comes before the locked row is read.
        Dim desktopRow As Boolean = False
        Try
            Using c As New SqlClient.SqlConnection(connectionString)
                c.Open()
                ' OBJECT_ID yields NULL when the table does not exist. The envelope is then
                ' rejected before anything else is read.
                If IsDBNull(VelratoStoreRepository.Scalar(c, Nothing,
                    "SELECT OBJECT_ID(N'sila_web.Request')")) Then _
                    Return New SilaWebBatchApproveResult With {.Code = "WEB_INVALID_ENVELOPE"}
                ' This first read takes no lock and runs outside any transaction. It only picks
                ' the service kind and the isolation level, and the locked re-read below checks
                ' that nothing moved in between. ISNULL turns missing ids into 0.
                Dim table As DataTable = VelratoStoreRepository.Table(c, Nothing,
                    "SELECT Kind,State,ISNULL(SheetID,0) SheetID,ISNULL(DocumentID,0) DocumentID FROM sila_web.Request WHERE RequestID=@id",
                    "@id", requestId)
                ' Zero matching rows and duplicate rows both report the document as not found.
                If table.Rows.Count <> 1 Then Return New SilaWebBatchApproveResult With {
                    .Code = "WEB_DOCUMENT_NOT_FOUND", .Field = "document_id"}
                Dim kind As String = Convert.ToString(table.Rows(0)("Kind"), Globalization.CultureInfo.InvariantCulture)
                Dim serviceKind As String = BatchApproveServiceKind(kind)
                ' An empty service kind marks a request kind that batch approval does not handle,
                ' so it is sent back to the desktop.
                If serviceKind = "" Then Return New SilaWebBatchApproveResult With {
                    .Code = "WEB_APPROVE_IN_DESKTOP", .Field = "kind"}
                Dim shift As Boolean = serviceKind = BatchShiftService
                Dim sheetId As Integer = Convert.ToInt32(table.Rows(0)("SheetID"), Globalization.CultureInfo.InvariantCulture)
                Dim documentId As Integer = Convert.ToInt32(table.Rows(0)("DocumentID"), Globalization.CultureInfo.InvariantCulture)
                ' Shift requests skip this check because the shift approver supplies its own
                ' document id. Every other kind needs a positive DocumentID, and all but the card
                ' kind also need a positive SheetID. For example, a card with SheetID NULL (0) and
                ' DocumentID 7 passes, while an invoice with SheetID 0 is refused.
                If Not shift AndAlso
                   (documentId <= 0 OrElse (sheetId <= 0 AndAlso serviceKind <> BatchCardService)) Then Return New SilaWebBatchApproveResult With {
                    .Code = "WEB_DOCUMENT_NOT_FOUND", .Field = "document_id"}
                ' AndAlso binds tighter than OrElse, so this reads as (invoice.approve with sheet
                ' DocumentType 14) or financialtxn.approve. The TblSheet query runs only for
                ' invoice.approve. A financial transaction is always serializable, and an invoice
                ' of any other type is not.
                Dim invoice As Boolean = serviceKind = "invoice.approve" AndAlso
                    Convert.ToInt32(VelratoStoreRepository.Scalar(c, Nothing,
                        "SELECT ISNULL(DocumentType,0) FROM dbo.TblSheet WHERE SheetID=@s",
                        "@s", sheetId), Globalization.CultureInfo.InvariantCulture) = 14 OrElse
                    serviceKind = "financialtxn.approve"
                ' The cost scope wraps the transaction so that its own Commit can run after
                ' tx.Commit at the end of the success path.
                Using cost As SilaBackdatedCostReplay.DeferScope = SilaBackdatedCostReplay.DeferUntilCommit()
                    ' Serializable isolation is used for the cases chosen above, and ReadCommitted
                    ' for everything else.
                    Using tx As SqlClient.SqlTransaction = c.BeginTransaction(If(
                        invoice, Data.IsolationLevel.Serializable, Data.IsolationLevel.ReadCommitted))
                        ' UPDLOCK holds the row until the transaction ends. A second approval of
                        ' the same request therefore waits here, then finds the state is no longer
                        ' awaiting_approval.
                        Dim current As DataTable = VelratoStoreRepository.Table(c, tx,
                            "SELECT * FROM sila_web.Request WITH(UPDLOCK,ROWLOCK) WHERE RequestID=@id",
                            "@id", requestId)
                    If current.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
                    If Convert.ToString(current.Rows(0)("State"),
                       Globalization.CultureInfo.InvariantCulture) <> "awaiting_approval" Then Throw _
                        New SilaWebRejection("WEB_DOCUMENT_CHANGED", "document_id")
                    ' This is recorded as soon as the locked row is known, for use by the catch
                    ' filter below.
                    desktopRow = IsDesktopRow(current.Rows(0))
                    ' NULL is mapped to 0 exactly as in the unlocked read, so a NULL id matches a
                    ' NULL id. Any difference from the ids used to pick the service kind is
                    ' reported as a changed document.
                    Dim rowSheet As Integer = If(IsDBNull(current.Rows(0)("SheetID")), 0,
                        Convert.ToInt32(current.Rows(0)("SheetID"), Globalization.CultureInfo.InvariantCulture))
                    Dim rowDocument As Integer = If(IsDBNull(current.Rows(0)("DocumentID")), 0,
                        Convert.ToInt32(current.Rows(0)("DocumentID"), Globalization.CultureInfo.InvariantCulture))
                    If rowSheet <> sheetId OrElse rowDocument <> documentId Then Throw _
                        New SilaWebRejection("WEB_DOCUMENT_CHANGED", "document_id")
                    ' A shift close is approvable here only when the locked row comes from the
                    ' desktop.
                    If shift AndAlso Not IsDesktopRow(current.Rows(0)) Then Throw _
                        New SilaWebRejection("WEB_APPROVE_IN_DESKTOP", "kind")
                    ' Writability is checked once, before the first write of the transaction.
                    VelratoStoreRepository.DemandWritable(c, tx)
                    If Not shift Then
                        ' A date of Nothing skips the period-lock check. That happens for branch
                        ' documents, work-order deletes and documents whose date row is missing.
                        Dim documentDate As Date? = BatchDocumentDate(c, tx, serviceKind, sheetId, documentId)
                        If documentDate.HasValue AndAlso DesktopPeriodLocked(c, tx, documentDate.Value) Then _
                            Throw New SilaWebRejection(DesktopPeriodLockedCode, "document_date")
                    End If

                    ' The loaded user is given a fresh dimension context and the caller's
                    ' connection string before any approver sees it.
                    Dim user As WebUser = LoadUser(c, tx, actor, connectionString, False)
                    user.Dims = New WebDimensionContext()
                    user.ConnectionString = connectionString
                    Dim dbName As String = connectionString
                    Dim siteScoped As Boolean = False
                    Dim postedDocNo As String = ""
                    Dim renumbered As String = ""
                    Try
                        ' The flag is set inside the Try, so the Finally clears it on every exit,
                        ' including a throw from a writer.
                        batchApproveActive = True
                        Dim result As Outcome
                        If shift Then
                            result = BatchApproveShiftClose(c, tx, current.Rows(0), user, connectionString)
                            ' The shift approver can leave the request waiting. The row then keeps
                            ' its state but records the document id and number, and the result
                            ' columns are stored only if they exist. Dynamic SQL is used because a
                            ' static reference to a missing column would fail when the batch
                            ' compiles.
                            If result.State = "awaiting_approval" Then
                                ' Keep the row awaiting approval and record its review.
                                VelratoStoreRepository.Exec(c, tx,
                                    "UPDATE sila_web.Request SET DocumentID=@d,DocumentNo=@n " &
                                    "WHERE RequestID=@id AND State='awaiting_approval'",
                                    "@d", result.DocumentID, "@n", If(result.DocumentNo, ""),
                                    "@id", requestId)
                                VelratoStoreRepository.Exec(c, tx,
                                    "IF COL_LENGTH(N'sila_web.Request',N'ResultJson') IS NOT NULL " &
                                    "EXEC sys.sp_executesql N'UPDATE sila_web.Request SET ResultCode=@r,ResultJson=@j " &
                                    "WHERE RequestID=@id AND State=''awaiting_approval''',N'@r varchar(60),@j nvarchar(max),@id uniqueidentifier',@r=@r,@j=@j,@id=@id",
                                    "@r", If(result.ResultCode <> "", DirectCast(result.ResultCode, Object), DBNull.Value),
                                    "@j", result.ResultJson, "@id", requestId)
                                ' The commit is made here because this path returns before the row
                                ' is marked done.
                                tx.Commit()
                                Return New SilaWebBatchApproveResult With {
                                    .Code = BatchShiftWaitingCode, .Field = "shift_id",
                                    .Note = SilaWebSyncCenterService.ReviewText(result.ResultJson)}
                            End If
                            ' A finished shift close records its document on the row, then
                            ' continues to the common done-marking below.
                            VelratoStoreRepository.Exec(c, tx,
                                "UPDATE sila_web.Request SET DocumentID=@d,DocumentNo=@n WHERE RequestID=@id AND State='awaiting_approval'",
                                "@d", result.DocumentID, "@n", If(result.DocumentNo, ""), "@id", requestId)
                        ElseIf serviceKind = BatchCountService Then
                            result = BatchApproveCountMemo(c, tx, user, sheetId, documentId, dbName)
                        ElseIf serviceKind = BatchCardService Then
                            result = BatchApproveCard(c, tx, current.Rows(0), user, dbName)
                        Else
                            ' A branch document that is still waiting is saved through
                            ' BranchDocSaveWaiting and committed. Its own result code is returned
                            ' when it has one, and BranchDocLaterCode otherwise.
                            If serviceKind = BatchBranchDocService Then
                                result = BatchApproveBranchDoc(c, tx, current.Rows(0), user, dbName)
                                If result.State = "awaiting_approval" Then
                                    BranchDocSaveWaiting(c, tx, requestId, current.Rows(0), result)
                                    tx.Commit()
                                    Return New SilaWebBatchApproveResult With {
                                        .Code = If(result.ResultCode <> "", result.ResultCode, BranchDocLaterCode),
                                        .Field = "document_id",
                                        .Note = SilaWebSyncCenterService.ReviewText(result.ResultJson)}
                                End If
                            ElseIf serviceKind = "workorder.delete" Then
                                result = BatchApproveWorkOrderDelete(c, tx, current.Rows(0), user, dbName)
                            ElseIf serviceKind = BatchWorkOrderService Then
                                ' The work-order approver receives only the document id.
                                result = BatchApproveWorkOrder(c, tx, documentId)
                            Else
                            ' Document writers check the row's current EditStamp, so fetch it
                            ' and approve through the shared code path.
                            Dim admission As IDisposable = If(
                                kind = ManufacturingCreateKind, SilaManufacturingBatchService.EnterBatchWriter(c, tx), Nothing)
                            ' The admission taken for manufacturing creates is released in the
                            ' Finally right after renumbering, so it covers only the renumber
                            ' step.
                            Try
                                ' A non-empty renumbered value is added to the audit detail later.
                                renumbered = DesktopNumberRenumber(c, tx, current.Rows(0), sheetId, documentId)
                            Finally
                                If admission IsNot Nothing Then admission.Dispose()
                            End Try
                            ' Any service kind not matched here falls back to the journal stamp
                            ' function.
                            Dim stampKind As String = If(serviceKind = "invoice.approve", "v1_core_invoice_stamp",
                                If(serviceKind = "receipt.approve", "v1_core_receipt_stamp",
                                If(serviceKind = "financialtxn.approve", "v1_core_financialtxn_stamp",
                                "v1_core_journal_stamp")))
                            ' The stamp comes from a table-valued function keyed by sheet and
                            ' document, and the first row is taken.
                            Dim editStamp As String = Convert.ToString(VelratoStoreRepository.Scalar(c, tx,
                                "SELECT TOP(1) EditStamp FROM sila_web." & stampKind & "(@s,@d)",
                                "@s", sheetId, "@d", documentId), Globalization.CultureInfo.InvariantCulture)
                            Dim documentBody As New JObject(
                                New JProperty("version", "1"),
                                New JProperty("sheet_id", sheetId),
                                New JProperty("document_id", documentId),
                                New JProperty("edit_stamp", editStamp))
                            ' Manufacturing creates are sent with confirm set, and they raise the
                            ' lane flag that the Finally clears.
                            If kind = ManufacturingCreateKind Then
                                documentBody("confirm") = True
                                manufacturingLaneApprove = True
                            End If
                            ' The order-workflow hook can return a preset outcome that replaces
                            ' the writer call. The after-hook runs with whichever outcome was
                            ' used.
                            Dim preset As Outcome = OrderWorkflowBeforeCommand(c, tx, user, serviceKind, documentBody)
                            result = If(preset IsNot Nothing, preset,
                                BatchApproveDocument(c, tx, user, serviceKind, kind, documentBody))
                            OrderWorkflowAfterCommand(c, tx, user, serviceKind, result, documentBody)
                            End If
                        End If
                        ' Every unposted outcome rejects, which rolls back the transaction when it
                        ' is disposed. A manufacturing create passes on its own code when it has
                        ' one. Every other unposted case reports a missing variance reason.
                        If Not result.Posted Then
                            If kind = ManufacturingCreateKind AndAlso result.ResultCode <> "" Then _
                                Throw New SilaWebRejection(result.ResultCode, "document_id")
                            Throw New SilaWebRejection("WEB_PURCHASE_VARIANCE_REASON_REQUIRED", "variance_reason")
                        End If
                        postedDocNo = result.DocumentNo
                        ' The state condition here is the final guard: if the row has left
                        ' awaiting_approval, no row is updated and the approval is refused.
                        Dim mark As SqlClient.SqlCommand = VelratoStoreRepository.Cmd(c, tx,
                            "UPDATE sila_web.Request SET State='done',LastActor=@a,ProcessedUtc=SYSUTCDATETIME() " &
                            "WHERE RequestID=@id AND State='awaiting_approval'",
                            "@a", actor, "@id", requestId)
                        Dim marked As Integer = mark.ExecuteNonQuery()
                        mark.Dispose()
                        If marked <> 1 Then Throw New SilaWebRejection("WEB_DOCUMENT_CHANGED", "document_id")
                        ' The ResultJson column may not exist. The review is then empty and no
                        ' accepted codes are recorded.
                        Dim review As String = If(current.Columns.Contains("ResultJson"),
                            Convert.ToString(current.Rows(0)("ResultJson"), Globalization.CultureInfo.InvariantCulture), "")
                        ' For a shift the document id comes from the approver's result, because
                        ' the request row may hold 0. For example, a shift close that produced
                        ' document 812 is audited with 812.
                        Dim auditDetail As New JObject(
                                    New JProperty("by", DesktopOrigin),
                                    New JProperty("kind", kind),
                                    New JProperty("sheet_id", sheetId),
                                    New JProperty("document_id", If(shift, result.DocumentID, documentId)),
                                    New JProperty("batch", True),
                                    New JProperty("accepted", AcceptedReviewCodes(review)))
                        If renumbered <> "" Then auditDetail.Add("renumbered", renumbered)
                        ' The Detail column is written only when it exists, using the same
                        ' dynamic-SQL pattern as above.
                        VelratoStoreRepository.Exec(c, tx,
                            "IF COL_LENGTH(N'sila_web.Audit',N'Detail') IS NULL " &
                            "INSERT sila_web.Audit(Actor,Action,EntityID) VALUES(@u,@a,@e) " &
                            "ELSE EXEC sys.sp_executesql N'INSERT sila_web.Audit(Actor,Action,EntityID,Detail) " &
                            "VALUES(@u,@a,@e,@d)',N'@u bigint,@a nvarchar(60),@e nvarchar(100),@d nvarchar(max)',@u=@u,@a=@a,@e=@e,@d=@d",
                                "@u", actor, "@a", "request_approved_batch", "@e", requestId.ToString(),
                                "@d", auditDetail.ToString(Formatting.None))
                        ' This runs inside the same transaction, so a failure here undoes the
                        ' approval as well.
                        If serviceKind = BatchCountService Then
                            ' Closing the approved memo's waiting entry rides the approval transaction.
                            CountCloseWaiting(c, tx, requestId, actor, documentId, sheetId)
                        End If
                        ' The OUTPUT clause captures exactly which open requests were retired, and
                        ' each one gets one audit row. Only shifts with a non-zero ShiftStatus
                        ' qualify. When the Detail column is missing, the rows are still retired
                        ' but no audit rows are written for them.
                        If shift AndAlso result.DocumentID > 0 Then
                            ' Retire the desktop shift.open rows still awaiting approval for this
                            ' shift and audit each of them.
                            Dim chainDetail As String = (New JObject(
                                    New JProperty("by", DesktopOrigin),
                                    New JProperty("kind", "shift.open"),
                                    New JProperty("batch", True),
                                    New JProperty("document_id", result.DocumentID))).ToString(Formatting.None)
                            VelratoStoreRepository.Exec(c, tx,
                                "DECLARE @opens TABLE(RequestID uniqueidentifier NOT NULL,UserNo bigint NOT NULL); " &
                                "UPDATE r SET r.State='done',r.LastActor=@a,r.ProcessedUtc=SYSUTCDATETIME() " &
                                "OUTPUT inserted.RequestID,inserted.UserNo INTO @opens " &
                                "FROM sila_web.Request r JOIN dbo.TblUserShift s ON s.ShiftID=r.DocumentID " &
                                "AND ISNULL(s.ShiftStatus,0)<>0 WHERE r.State='awaiting_approval' AND r.Origin='desktop' " &
                                "AND r.Kind='shift.open' AND ISNULL(r.DocumentID,0)=@s; " &
                                "IF COL_LENGTH(N'sila_web.Audit',N'Detail') IS NOT NULL " &
                                "INSERT sila_web.Audit(Actor,Action,EntityID,Detail) " &
                                "SELECT @a,N'request_approved_batch',CONVERT(nvarchar(100),o.RequestID),@d " &
                                "FROM @opens o;",
                                "@a", actor, "@s", result.DocumentID, "@d", chainDetail)
                        End If
                        ' The cost run is noted inside the transaction. Its deferred work is
                        ' committed only after the data commit succeeds.
                        cost.NoteRun(c, tx, connectionString)
                        tx.Commit()
                        cost.Commit()
                        Return New SilaWebBatchApproveResult With {.Approved = True, .DocumentNo = postedDocNo}
                    Finally
                        ' This Finally runs on every exit, including the two early returns for
                        ' waiting requests.
                        batchApproveActive = False
                        manufacturingLaneApprove = False
                        EndDesktopRequest()
                        If siteScoped Then
                            Try
                                VelratoStoreRepository.Exec(c, Nothing,
                                    "EXEC sys.sp_set_session_context @key=N'sila_privacy_session',@value=NULL")
                            Catch
                                SqlClient.SqlConnection.ClearPool(c)
                            End Try
                        End If
                    End Try
                    End Using
                End Using
            End Using
        Catch ex As SilaWebRejection
            ' Rejections become result codes. Only count refusals and the three desktop card codes
            ' also carry a customer-facing note.
            Dim customerNote As String = ""
            If ex.Code = BatchCountRejectedCode Then
                customerNote = CountRefusalSentence(ex)
            ElseIf ex.Code = DesktopCardRowRefusedCode OrElse ex.Code = DesktopCardDeletedCode OrElse
                   ex.Code = DesktopCardNoRightCode Then
                customerNote = SilaWebSyncCenterService.CustomerErrorText(ex.Code, ex.Field, "")
            End If
            Return New SilaWebBatchApproveResult With {.Code = ex.Code, .Field = ex.Field, .Note = customerNote}
        Catch ex As UnauthorizedAccessException
            Return New SilaWebBatchApproveResult With {.Code = "WEB_PERMISSION_DENIED"}
        Catch ex As DBConcurrencyException
            Return New SilaWebBatchApproveResult With {.Code = "WEB_DOCUMENT_CHANGED", .Field = "document_id"}
        Catch ex As SilaBookOnLoanException
            Return New SilaWebBatchApproveResult With {
                .Code = BookOnLoanCode, .Field = "sheet_id", .Note = ex.Message}
        Catch ex As InvalidOperationException When ex.Message.StartsWith("WEB_", StringComparison.Ordinal)
            Return New SilaWebBatchApproveResult With {.Code = ex.Message}
        Catch ex As InvalidOperationException When ex.Message.StartsWith("STORE_FISCAL_DATABASE_LOCKED", StringComparison.Ordinal)
            Return New SilaWebBatchApproveResult With {.Code = "WEB_FISCAL_DATABASE_LOCKED"}
        Catch ex As InvalidOperationException When desktopRow AndAlso DesktopPostingRefusal(ex) IsNot Nothing
            Return New SilaWebBatchApproveResult With {
                .Code = DesktopPostingRefusedCode, .Field = "document_id",
                .Note = DesktopPostingRefusal(ex)}
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return New SilaWebBatchApproveResult With {.Code = "WEB_IMPORT_" & ex.GetType().Name}
        End Try
    End Function

    ' Collects the distinct codes of the stored review entries; the approve audit records
    ' them as its accepted conditions.
    Private Shared Function AcceptedReviewCodes(ByVal resultJson As String) As JArray
        ' The result is never Nothing. Blank input, JSON that does not parse, or a missing review
        ' array all give an empty array.
        Dim conditions As New JArray()
        If String.IsNullOrWhiteSpace(resultJson) Then Return conditions
        Try
            Dim parsed As JObject = JObject.Parse(resultJson)
            Dim review As JArray = TryCast(parsed("review"), JArray)
            If review Is Nothing Then Return conditions
            ' Entries that are not objects, or that have no code or an empty one, are skipped, and
            ' repeats collapse. For example, codes A, A, an empty code and a missing code yield
            ' just A.
            For Each line As String In From row In review.OfType(Of JObject)()
                             Select code = If(row("code") Is Nothing, "", CStr(row("code")))
                             Where code <> ""
                             Distinct
                conditions.Add(line)
            Next
        Catch ex As JsonException
        End Try
        Return conditions
    End Function

    ' Approves a synced document through the writer for its service kind.
    Private Shared Function BatchApproveDocument(
          ByVal c As SqlClient.SqlConnection, ByVal tx As SqlClient.SqlTransaction, ByVal user As WebUser,
          ByVal serviceKind As String, ByVal kind As String, ByVal body As JObject) As Outcome
        ' Any kind other than the three named here is posted as a journal. The settlement flag is
        ' True only for settlement.cash and settlement.card.
        If serviceKind = "invoice.approve" Then Return ApproveInvoice(c, tx, user, body)
        If serviceKind = "receipt.approve" Then Return ChangeReceiptState(c, tx, user, body, True)
        If serviceKind = "financialtxn.approve" Then Return ApplyFinancialTxnAction(c, tx, user, body, "approve")
        Return PostJournal(c, tx, user, body, kind = "settlement.cash" OrElse kind = "settlement.card")
    End Function

    ' The document's own date decides the period lock.
    Private Shared Function BatchDocumentDate(
          ByVal c As SqlClient.SqlConnection, ByVal tx As SqlClient.SqlTransaction,
          ByVal serviceKind As String, ByVal sheetId As Integer, ByVal documentId As Integer) As Date?
        ' A count memo is checked against today.
        If serviceKind = BatchCountService Then Return Date.Today
        ' These kinds return Nothing, so no period-lock check is made for them.
        If serviceKind = BatchBranchDocService OrElse serviceKind = "workorder.delete" Then Return Nothing
        Dim sql As String
        If serviceKind = "invoice.approve" Then
            ' The sheet id is matched against the DocumentType column in each of these queries.
            sql = "SELECT TOP(1) DocumentDate FROM dbo.TblFatora WHERE FatoraID=@d AND DocumentType=@s"
        ElseIf serviceKind = "receipt.approve" Then
            sql = "SELECT TOP(1) DocumentDate FROM dbo.TblEsal WHERE EsalID=@d AND DocumentType=@s"
        ElseIf serviceKind = "financialtxn.approve" Then
            ' If the financial transaction table is absent, a NULL date is returned and the lock
            ' check is skipped.
            sql = "IF OBJECT_ID(N'dbo.TblFinancialTxn',N'U') IS NULL SELECT CONVERT(date,NULL) " &
                "ELSE SELECT TOP(1) DocumentDate FROM dbo.TblFinancialTxn WHERE FinancialTxnID=@d AND DocumentType=@s"
        Else
            ' Journal rows flagged Del=1 are ignored.
            sql = "SELECT TOP(1) DocumentDate FROM dbo.TblQaidNo WHERE DocumentID=@d AND DocumentType=@s AND ISNULL(Del,0)<>1"
        End If
        Dim raw As Object = VelratoStoreRepository.Scalar(c, tx, sql, "@d", documentId, "@s", sheetId)
        ' A missing row or a NULL date skips the lock check rather than failing.
        If raw Is Nothing OrElse IsDBNull(raw) Then Return Nothing
        ' The time of day is dropped, so only the calendar date reaches the lock test.
        Return Convert.ToDateTime(raw, Globalization.CultureInfo.InvariantCulture).Date
    End Function

    ''' <summary>
    ''' Count approval is allowed by default when the permission key is not in the catalog.
    ''' Otherwise the evaluator's execute decision applies.
    ''' </summary>
    Friend Shared Function CountApproveAllowed(ByVal subject As SilaPermissionSubject) As Boolean
        If SilaPermissionCatalog.Find(CountApproveKey) Is Nothing Then Return True
        Return SilaPermissionEvaluator.EvaluateFor(subject, CountApproveKey, True).ExecuteAllowed
    End Function

End Class
