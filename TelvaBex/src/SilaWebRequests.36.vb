' Handles requests that a desktop client queues through the web gateway: it checks the seal on a
' stored offline entry, applies void requests that point at an earlier request, and turns an
' offline stock-count memo into a count session, approving it when asked. Database work runs on
' the caller's connection and transaction, so row locks, state updates and audit rows commit or
' roll back together. The only exceptions are the count-session bookkeeping helpers, which are
' given the connection string instead. Rejections are thrown as SilaWebRejection, and results come
' back as Outcome values. A count runs in a fixed order: check the envelope, stamp and
' de-duplicate the offline capture, resolve line items, resume or open a session, write lines,
' then either approve or leave a draft, and finally record the offline completion.
Imports System.Data.SqlClient
Imports System.Globalization
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Returns True only when the AdminEdited column exists, is non-null and true, and
    ''' ReplacesRequestID also exists and is non-null. A missing column counts as False rather than
    ''' throwing.
    ''' </summary>
    Private Shared Function IsAdminEditedResubmission(ByVal row As DataRow) As Boolean
        If Not row.Table.Columns.Contains("AdminEdited") _
            OrElse IsDBNull(row("AdminEdited")) Then Return False
        If Not Convert.ToBoolean(row("AdminEdited"), CultureInfo.InvariantCulture) Then Return False
        Return row.Table.Columns.Contains("ReplacesRequestID") AndAlso Not IsDBNull(row("ReplacesRequestID"))
    End Function
    ''' <summary>
    ''' Rebuilds a SilaOfflineEntry from the stored row plus the session's branch and passes it to
    ''' SilaOfflineSeal.VerifyEntry with the sign key. Every failure gives the same rejection: a
    ''' missing field, an out-of-range number, a listed parse or crypto exception, or a bad verdict.
    ''' That rejection carries DesktopSealInvalidCode and an empty field, so the caller cannot tell
    ''' which check failed.
    ''' </summary>
    Private Shared Sub VerifyDesktopSeal(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal row As DataRow, ByVal signKey As String)
        ' A factory rather than a single instance, so each Throw raises a fresh exception object.
        Dim rejected = Function() New SilaWebRejection(DesktopSealInvalidCode, "")
        ' Each column the seal covers must exist and be non-null before any conversion below is
        ' attempted.
        For Each required As String In {"Seq", "OfflineRef", "OfflineDevice", "CapturedUtc", "LocalDate",
                                            "PrevSeal", "Seal", "Signature", "App", "Payload", "PayloadHash"}
            If Not row.Table.Columns.Contains(required) OrElse IsDBNull(row(required)) Then Throw rejected()
        Next

        Dim userNo As Long = Convert.ToInt64(row("UserNo"), CultureInfo.InvariantCulture)
        ' The entry holds UserNo as Integer, so values outside 0..Integer.MaxValue are rejected
        ' here instead of overflowing the CInt further down.
        If userNo < 0 OrElse userNo > Integer.MaxValue Then Throw rejected()
        ' The branch comes from the session, not from the request row. ISNULL turns a session with
        ' no branch into 0, while a missing session returns Nothing and is rejected.
        Dim branch As Object = VelratoStoreRepository.Scalar(c, tx,
            "SELECT ISNULL(BranchID,0) FROM sila_web.Session WHERE SessionID=@s",
            "@s", DirectCast(row("SessionID"), Guid))
        If branch Is Nothing OrElse IsDBNull(branch) Then Throw rejected()
        Dim branchNo As Long = Convert.ToInt64(branch, CultureInfo.InvariantCulture)
        ' Same guard for the later CInt. Negative branch numbers are allowed here, unlike user
        ' numbers.
        If branchNo < Integer.MinValue OrElse branchNo > Integer.MaxValue Then Throw rejected()
        Dim ph As Byte() = DirectCast(row("PayloadHash"), Byte())
        ' SpecifyKind marks the stored clock value as UTC without shifting it, so the seal is
        ' checked against the exact value that was stored.
        Dim capturedUtc As Date = Date.SpecifyKind(
            Convert.ToDateTime(row("CapturedUtc"), CultureInfo.InvariantCulture), DateTimeKind.Utc)

        Dim entry As New SilaOfflineEntry With {
            .Version = 1,
            .Seq = Convert.ToInt64(row("Seq"), CultureInfo.InvariantCulture),
            .Ref = Convert.ToString(row("OfflineRef"), CultureInfo.InvariantCulture),
            .Device = Convert.ToString(row("OfflineDevice"), CultureInfo.InvariantCulture),
            .Kind = Convert.ToString(row("Kind"), CultureInfo.InvariantCulture)
        }
        entry.RequestId = DirectCast(row("RequestID"), Guid).ToString("D")
        entry.UserNo = CInt(userNo)
        entry.BranchId = CInt(branchNo)
        entry.CapturedUtc = capturedUtc
        ' Only the calendar date goes into the entry, as invariant yyyy-MM-dd text. Any time part
        ' of the stored value is dropped.
        entry.LocalDate = Convert.ToDateTime(row("LocalDate"), CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        entry.Payload = Convert.ToString(row("Payload"), CultureInfo.InvariantCulture)
        ' The stored hash bytes are turned back into hex text, because the entry carries the hash
        ' as a string.
        entry.PayloadHash = VelratoOfflineCrypto.ToHex(ph)
        entry.PrevSeal = Convert.ToString(row("PrevSeal"), CultureInfo.InvariantCulture)
        entry.Seal = Convert.ToString(row("Seal"), CultureInfo.InvariantCulture)
        entry.Signature = Convert.ToString(row("Signature"), CultureInfo.InvariantCulture)
        entry.App = Convert.ToString(row("App"), CultureInfo.InvariantCulture)

        Dim verdict As SilaOfflineVerifyResult
        ' Only these three exception types become a seal rejection. Any other exception from
        ' VerifyEntry propagates unchanged.
        Try
            verdict = SilaOfflineSeal.VerifyEntry(entry, signKey)
        Catch ex As ArgumentException
            Throw rejected()
        Catch ex As FormatException
            Throw rejected()
        Catch ex As VelratoOfflineCryptoException
            Throw rejected()
        End Try
        ' A Nothing verdict is treated the same as a failed one.
        If verdict Is Nothing OrElse Not verdict.Ok Then Throw rejected()
    End Sub

    ''' <summary>
    ''' Parses the void payload, checks the target GUID, and reads the target row under UPDLOCK
    ''' inside the transaction, so its state cannot change between this read and the update below.
    ''' Every Outcome returned here has NoSideEffects set. Rejected cases are thrown instead.
    ''' </summary>
    Private Shared Function DesktopVoid(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal row As DataRow) As Outcome
        ' جسم طلب إبطال من سطح المكتب: يشير إلى طلب سابق (target_request_id).
        Dim envelope As JObject
        Try
            Using reader As New JsonTextReader(New IO.StringReader(Convert.ToString(row("Payload"), CultureInfo.InvariantCulture)))
                ' Nesting is capped at depth 8. Date-like strings stay strings, so
                ' target_request_id is never turned into a date token. Malformed text, or a root
                ' that is not an object, raises a JsonException and is reported against
                ' target_request_id.
                reader.MaxDepth = 8
                reader.DateParseHandling = DateParseHandling.None
                envelope = JObject.Load(reader)
            End Using
        Catch ex As JsonException
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "target_request_id")
        End Try
        Dim target As JToken = envelope("target_request_id")
        Dim targetGuid As Guid
        ' The target must be a JSON string, not a number or an object, and must parse as a
        ' non-empty GUID. It also must differ from this request's own RequestID, so a void cannot
        ' name itself.
        If target Is Nothing OrElse target.Type <> JTokenType.String _
            OrElse Not Guid.TryParse(CStr(target), targetGuid) _
            OrElse targetGuid = Guid.Empty OrElse targetGuid = DirectCast(row("RequestID"), Guid) Then
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "target_request_id")
        End If
        Dim found As DataTable = VelratoStoreRepository.Table(c, tx,
            "SELECT RequestID,Kind,State,Origin,OfflineDevice,OfflineRef,ISNULL(SheetID,0) SheetID,ISNULL(DocumentID,0) DocumentID,ISNULL(DocumentNo,N'') DocumentNo " &
            "FROM sila_web.Request WITH(UPDLOCK) WHERE RequestID=@t", "@t", targetGuid)
        ' A target that never arrived is still audited, with the void request's user as Actor, and
        ' the void finishes as done with the target-missing code.
        If found.Rows.Count = 0 Then
            ' الطلب المقصود لم يصل أصلاً، فلا شيء يُزال. يُوثَّق السبب في Audit
            ' دون أي يد في الحركة الأصلية.
            AuditVoid(c, tx, row, targetGuid, "desktop_void_target_missing", New JObject(
                New JProperty("by", "worker"), New JProperty("reason", DesktopVoidKind),
                New JProperty("target_request_id", targetGuid.ToString("D")),
                New JProperty("code", DesktopVoidTargetMissingCode)))
            Return New Outcome With {.State = "done", .ResultCode = DesktopVoidTargetMissingCode, .NoSideEffects = True}
        End If
        Dim t As DataRow = found.Rows(0)
        ' فحص ملكية Origin=desktop وجهاز طلب الإبطال نفسه، فلا يصلح الإبطال
        ' أداةً لإخفاء طلب يعود إلى جهاز آخر.
        If Convert.ToString(t("Origin"), CultureInfo.InvariantCulture) <> DesktopOrigin _
            OrElse Not String.Equals(
                Convert.ToString(t("OfflineDevice"), CultureInfo.InvariantCulture),
                Convert.ToString(row("OfflineDevice"), CultureInfo.InvariantCulture),
                StringComparison.Ordinal) Then
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "target_request_id")
        End If
        Dim kind As String = Convert.ToString(t("Kind"), CultureInfo.InvariantCulture)
        Dim tstate As String = Convert.ToString(t("State"), CultureInfo.InvariantCulture)
        ' One shared no-effect result is used by every branch that leaves the target untouched.
        Dim noEffects As New Outcome With {.State = "done", .ResultCode = DesktopVoidKind, .NoSideEffects = True}
        ' لا يمس الإبطال طلباً من نوع سطح المكتب (kind بادئة `desktop.`).
        If kind.StartsWith("desktop.", StringComparison.Ordinal) Then Return noEffects
        ' pending is cancelled, processing is refused with the dependency code, and done or
        ' awaiting_approval with a document reports a handoff. Any other state, such as cancelled,
        ' returns the no-effect result without an audit row.
        Select Case tstate
            Case "pending"
                ' The State='pending' condition is repeated in the WHERE clause, so the update
                ' changes nothing if the state has moved on. The audit row below is written either
                ' way.
                VelratoStoreRepository.Exec(c, tx,
                    "UPDATE sila_web.Request SET State='cancelled',ProcessedUtc=SYSUTCDATETIME(),LastActor=0 " &
                    "WHERE RequestID=@t AND State='pending'", "@t", targetGuid)
                AuditVoid(c, tx, row, targetGuid, "request_cancel", New JObject(
                    New JProperty("by", "worker"), New JProperty("reason", DesktopVoidKind),
                    New JProperty("kind", kind), New JProperty("void_request", DirectCast(row("RequestID"), Guid).ToString("D"))))
                Return noEffects
            Case "processing"
                Throw New SilaWebRejection(OfflineDependencyCode, "target_request_id")
            Case "done", "awaiting_approval"
                ' DocumentID was read through ISNULL(...,0), so a target that never produced a
                ' document gives 0 and returns without touching anything.
                Dim docId As Long = Convert.ToInt64(t("DocumentID"), CultureInfo.InvariantCulture)
                If docId <= 0 Then Return noEffects
                ' بعد الترحيل لا يُمس المستند: يُوثَّق السبب ويُعاد مرجع المستند في النتيجة.
                Dim handoff As New JObject(New JProperty("void", New JObject(
                        New JProperty("target_request_id", targetGuid.ToString("D")),
                        New JProperty("offline_ref", Convert.ToString(t("OfflineRef"), CultureInfo.InvariantCulture)),
                        New JProperty("kind", kind),
                        New JProperty("target_state", tstate)
                    )), New JProperty("document", New JObject(
                        New JProperty("sheet_id", Convert.ToInt64(t("SheetID"), CultureInfo.InvariantCulture)),
                        New JProperty("document_id", docId),
                        New JProperty("document_no", Convert.ToString(t("DocumentNo"), CultureInfo.InvariantCulture))
                    )))
                ' The same JObject becomes the audit Detail and the ResultJson, so both carry
                ' identical text with a void block and a document block.
                AuditVoid(c, tx, row, targetGuid, "desktop_void_after_post", handoff)
                Return New Outcome With {.State = "done", .ResultCode = DesktopVoidAfterPostCode,
                        .ResultJson = handoff.ToString(Formatting.None), .NoSideEffects = True}
            Case Else
                Return noEffects
        End Select
    End Function

    ' توثيق إبطال سطح المكتب في سجل Audit.
    Private Shared Sub AuditVoid(ByVal c As SqlConnection, ByVal tx As SqlTransaction,
                                 ByVal row As DataRow, ByVal target As Guid,
                                 ByVal action As String, ByVal detail As JObject)
        ' COL_LENGTH checks at run time whether Audit has a Detail column. Without it, the row is
        ' inserted without detail and the detail is dropped. The Detail insert runs through
        ' sp_executesql so the batch still compiles on tables that lack the column. Actor is the
        ' void request's UserNo and EntityID is the target GUID in D format.
        VelratoStoreRepository.Exec(c, tx,
            "IF COL_LENGTH(N'sila_web.Audit',N'Detail') IS NULL INSERT sila_web.Audit(Actor,Action,EntityID) VALUES(@u,@a,@e) " &
            "ELSE EXEC sys.sp_executesql N'INSERT sila_web.Audit(Actor,Action,EntityID,Detail) VALUES(@u,@a,@e,@d)'," &
            "N'@u bigint,@a nvarchar(60),@e nvarchar(100),@d nvarchar(max)',@u=@u,@a=@a,@e=@e,@d=@d",
            "@u", Convert.ToInt64(row("UserNo"), CultureInfo.InvariantCulture),
            "@a", action,
            "@e", target.ToString("D"),
            "@d", detail.ToString(Formatting.None))
    End Sub

    ''' <summary>
    ''' A Nothing review gives an empty list with no balance code. Otherwise the review's reasons
    ''' are copied into a new list and the settlement-balance rejection, on field "kind", is
    ''' appended last.
    ''' </summary>
    Private Shared Function DesktopSettlementReasons(ByVal review As DesktopReview) As List(Of SilaWebRejection)
        Dim reasons As New List(Of SilaWebRejection)
        If review Is Nothing Then Return reasons
        reasons.AddRange(review.Reasons)
        reasons.Add(New SilaWebRejection(DesktopSettlementBalanceCode, "kind"))
        Return reasons
    End Function
    ''' <summary>
    ''' Creates or resumes a count session for one desktop request. Lines are written in manual and
    ''' auto batches, then the memo is approved or left waiting. The offline capture is completed
    ''' whichever way the memo ends up, unless the request is a replay.
    ''' </summary>
    Private Shared Function DesktopCount(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal row As DataRow, ByVal user As WebUser,
                           ByVal body As JObject, ByVal connectionString As String) As Outcome
        ' مذكرة جرد من سطح المكتب عبر بوابة الويب.

        Allow(body, "", "version", "client_time", "sheet_id", "store_id", "note", "approve",
               "lines", "offline", "branch_book_at_approval", "approved_date", "approved_time")
        ' The count-create permission is checked before anything is written.
        Demand(user, CountCreateKey, "kind")

        Dim cap As OfflineCapture = OfflineOf(body)
        If cap Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "offline")
        ' The capture is stamped before the duplicate check. A replay found by OfflineDuplicate is
        ' returned as-is, skipping everything below.
        StampOffline(c, tx, row, cap)
        Dim replay As Outcome = OfflineDuplicate(c, tx, row, cap, "count", 24)
        If replay IsNot Nothing Then Return replay
        ' Branch mode, chosen only by the approved_date key, changes how books, anchors, moved
        ' items and the approval date are handled below.
        Dim branchRow As Boolean = DesktopCountBranchRow(body)

        Dim review As DesktopReview = ReviewDesktopDocument(c, tx, row, body)
        Dim approveToken As JToken = body("approve")
        ' approve must be a JSON boolean when present, so the string "true" is rejected. An absent
        ' key means no approval.
        If approveToken IsNot Nothing AndAlso approveToken.Type <> JTokenType.Boolean Then
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "approve")
        End If
        Dim approve As Boolean = approveToken IsNot Nothing AndAlso CBool(approveToken)

        ' First pass: item references are resolved for object entries only. Non-object entries are
        ' skipped here and rejected in the second pass.
        Dim rawLines As JArray = TryCast(body("lines"), JArray)
        If rawLines Is Nothing Then Throw New SilaWebRejection("WEB_LINES_REQUIRED", "lines")
        For Each lineToken As JToken In rawLines
            Dim line As JObject = TryCast(lineToken, JObject)
            If line IsNot Nothing Then ResolveLineItemRef(c, tx, row, line, cap, "lines.")
        Next

        If branchRow Then DesktopCountReadBooks(c, tx, body, row)
        ' يُستأنف ما فُتح سابقاً لهذا الطلب نفسه: المعتمد يُعاد كما هو، والمسودة تُكمَل.
        Dim requestGuid As Guid = DirectCast(row("RequestID"), Guid)
        Dim sessionId As Long = 0
        Dim sheetId As Long = 0
        ' The earlier-session lookup is keyed by the request GUID. The row is passed only in
        ' branch mode.
        Dim priorSession As Long = DesktopCountEarlierSession(c, tx, requestGuid, If(branchRow, row, Nothing), body)
        If priorSession > 0 Then
            Dim prior As DataTable = VelratoStoreRepository.Table(c, tx,
                "SELECT ISNULL(SheetID,0) SheetID,ISNULL(SessionStatus,N'Draft') SessionStatus," &
                "ISNULL(DocumentNo,N'') DocumentNo,ISNULL(QaidID,0) QaidID " &
                "FROM dbo.TblItemJardMemo WHERE JardSessionID=@s AND ISNULL(Del,0)<>1", "@s", priorSession)
            ' Exactly one non-deleted memo must match. Approved replays the earlier posted result
            ' with no new reasons, and Draft is resumed. Any other status leaves sessionId at 0,
            ' so a new session is opened.
            If prior.Rows.Count = 1 Then
                Dim priorStatus As String = Convert.ToString(prior.Rows(0)("SessionStatus"), CultureInfo.InvariantCulture).Trim()
                Dim priorSheet As Long = Convert.ToInt64(prior.Rows(0)("SheetID"), CultureInfo.InvariantCulture)
                If String.Equals(priorStatus, "Approved", StringComparison.OrdinalIgnoreCase) Then
                    Dim earlier As New Outcome With {.SheetID = priorSheet, .DocumentID = priorSession,
                        .State = "done", .Posted = True, .NoSideEffects = True,
                        .DocumentNo = Convert.ToString(prior.Rows(0)("DocumentNo"), CultureInfo.InvariantCulture).Trim(),
                        .QaidID = Convert.ToInt64(prior.Rows(0)("QaidID"), CultureInfo.InvariantCulture)}
                    CompleteOffline(c, tx, cap, "TblItemJardMemo", "JardSessionID", priorSession, priorSheet,
                                    New List(Of SilaWebRejection), earlier, DesktopReviewJson(review))
                    Return earlier
                ElseIf String.Equals(priorStatus, "Draft", StringComparison.OrdinalIgnoreCase) Then
                    sessionId = priorSession
                    sheetId = priorSheet
                End If
            End If
        End If
        If sessionId = 0 Then
            If branchRow Then
                Dim opened As Outcome = DesktopCountOpenNew(c, tx, user, body, connectionString)
                sessionId = opened.DocumentID
                sheetId = opened.SheetID
            Else
                ' Outside branch mode, CountOpen receives a minimal body with only sheet_id,
                ' store_id and note, deep-cloned so the request body is not shared.
                Dim openBody As New JObject(New JProperty("version", "1"))
                For Each field As String In {"sheet_id", "store_id", "note"}
                    If body(field) IsNot Nothing Then openBody.Add(field, body(field).DeepClone())
                Next
                Dim opened As Outcome = CountOpen(c, tx, user, openBody, connectionString)
                sessionId = opened.DocumentID
                sheetId = opened.SheetID
            End If
            ' The new session is remembered through the connection string, not the caller's
            ' transaction.
            DesktopCountRemember(connectionString, user.UserNo, requestGuid, sessionId)
        End If

        Dim anchors As New List(Of DesktopCountAnchor)
        Dim manualLines As New JArray
        Dim autoLines As New JArray
        ' Second pass: each line is cloned, routed by its optional boolean "auto" flag, and
        ' stripped of that flag. Lines with a branch anchor also lose count_moment and
        ' branch_book, which travel in the anchor list instead.
        For Each lineToken As JToken In rawLines
            Dim line As JObject = TryCast(lineToken, JObject)
            If line Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "lines")
            Dim keep As JObject = DirectCast(line.DeepClone(), JObject)
            Dim flag As JToken = keep("auto")
            If flag IsNot Nothing AndAlso flag.Type <> JTokenType.Boolean Then
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "lines")
            End If
            Dim target As JArray = If(flag IsNot Nothing AndAlso CBool(flag), autoLines, manualLines)
            keep.Remove("auto")
            Dim lineAnchor As DesktopCountAnchor = DesktopCountBranchAnchor(line)
            If lineAnchor IsNot Nothing Then
                anchors.Add(lineAnchor)
                keep.Remove("count_moment")
                keep.Remove("branch_book")
            End If
            target.Add(keep)
        Next
        ' An array with no usable lines is rejected here, after the session has already been
        ' resolved or opened.
        If manualLines.Count + autoLines.Count = 0 Then
            Throw New SilaWebRejection("WEB_LINES_REQUIRED", "lines")
        End If
        ' Manual lines are written first, then auto lines in a separate call marked AutoUncounted.
        ' Either call is skipped when its batch is empty.
        If manualLines.Count > 0 Then
            CountLines(c, tx, user, New JObject(New JProperty("version", "1"),
                New JProperty("session_id", sessionId), New JProperty("lines", manualLines)), connectionString, Nothing)
        End If
        If autoLines.Count > 0 Then
            CountLines(c, tx, user, New JObject(New JProperty("version", "1"),
                New JProperty("session_id", sessionId), New JProperty("lines", autoLines)), connectionString, "AutoUncounted")
        End If

        Dim reasons As New List(Of SilaWebRejection)
        If review IsNot Nothing Then reasons.AddRange(review.Reasons)

        ' The store is read back from the session rather than taken from the body.
        Dim storeId As Integer = Convert.ToInt32(CountSession(c, tx, user, CInt(sessionId))("StoreID"), CultureInfo.InvariantCulture)
        If branchRow AndAlso anchors.Count > 0 Then DesktopCountWriteAnchors(connectionString, sessionId, anchors)
        ' Moved items are checked only outside branch mode. Their names are joined with the Arabic
        ' comma into one rejection field.
        Dim moved As List(Of String) = If(branchRow, New List(Of String)(), CountMovedItems(c, tx, rawLines, storeId, cap))
        Dim movedRejection As SilaWebRejection =
            If(moved.Count = 0, Nothing, New SilaWebRejection(DesktopCountMovedCode, String.Join("، ", moved)))

        Dim result As New Outcome With {.SheetID = sheetId, .DocumentID = sessionId, .State = "awaiting_approval",
            .HistoryText = "مذكرة جرد من العمل دون اتصال", .HistoryDocumentID = 0}

        If approve Then
            ' Period-locked reasons from the review are dropped, because the lock is checked again
            ' below against the actual approval date.
            reasons.RemoveAll(Function(r) r.Code = DesktopPeriodLockedCode)
            Dim approval As SilaItemJardMemoSaveResult = Nothing
            Dim rejection As SilaWebRejection = Nothing
            Dim refusal As String = ""
            Dim at As Date? = Nothing
            ' In branch mode, any difference from the branch books blocks approval. The differing
            ' names are reported and the memo stays awaiting approval.
            Dim differing As List(Of String) = If(branchRow, DesktopCountBooksDiffer(c, tx, sessionId, storeId, body, row), Nothing)
            If differing IsNot Nothing AndAlso differing.Count > 0 Then
                reasons.Add(New SilaWebRejection(DesktopCountBookDiffersCode, String.Join("، ", differing)))
                If movedRejection IsNot Nothing Then reasons.Add(movedRejection)
            Else
                Dim atDate As Date?
                If branchRow Then
                    ' Branch mode approves at the body's approved moment and passes it on.
                    ' Otherwise the date comes from the batch document and at stays Nothing.
                    at = DesktopCountApprovedMoment(body)
                    atDate = at.Value.Date
                Else
                    atDate = BatchDocumentDate(c, tx, BatchCountService, CInt(sheetId), CInt(sessionId))
                End If
                If atDate.HasValue AndAlso DesktopPeriodLocked(c, tx, atDate.Value) Then
                    refusal = "تاريخ المستند في فترة مقفلة. افتح الفترة أو صحّح التاريخ من شاشة المستند ثم اعتمده."
                Else
                    rejection = ApproveCountMemoDraft(c, tx, user, connectionString, sessionId, approval, at, branchRow)
                    If rejection IsNot Nothing Then
                        ' A batch rejection gets its own sentence. Anything else gets the
                        ' approve-right line, with a fixed fallback when the text is empty. The
                        ' refusal is capped at 300 characters.
                        refusal = If(rejection.Code = BatchCountRejectedCode, CountRefusalSentence(rejection), CountApproveRightLine)
                        If refusal = "" Then refusal = CountApproveRefusedLine
                        If refusal.Length > 300 Then refusal = refusal.Substring(0, 300)
                    End If
                End If
                ' An empty refusal means the memo was posted, so the result becomes done with the
                ' document number and qaid.
                If refusal = "" Then
                    result.State = "done"
                    result.Posted = True
                    result.DocumentNo = If(approval.DocumentNo, "")
                    result.QaidID = approval.QaidID
                    CountCloseWaiting(c, tx, requestGuid, Nothing, sessionId, sheetId)
                    If movedRejection IsNot Nothing Then reasons.Add(movedRejection)
                    DesktopCountLevel(c, tx, user, sessionId)
                    CompleteOffline(c, tx, cap, "TblItemJardMemo", "JardSessionID", sessionId, sheetId, reasons, result, DesktopReviewJson(review))
                    Return result
                End If
                ' On refusal, the result stays awaiting_approval and carries the refusal text as a
                ' not-approved reason.
                reasons.Add(New SilaWebRejection(DesktopCountNotApprovedCode, refusal))
                If movedRejection IsNot Nothing Then reasons.Add(movedRejection)
            End If
        Else
            ' For a draft, the moved-items reason comes before the draft code.
            If movedRejection IsNot Nothing Then reasons.Add(movedRejection)
            reasons.Add(New SilaWebRejection(DesktopCountDraftCode, "kind"))
        End If
        ' Refused and draft memos both get their level written and their offline capture
        ' completed, with the state left at awaiting_approval.
        DesktopCountLevel(c, tx, user, sessionId)
        CompleteOffline(c, tx, cap, "TblItemJardMemo", "JardSessionID", sessionId, sheetId, reasons, result, DesktopReviewJson(review))
        Return result
    End Function

    ' يُكتب مستوى تصنيف المذكرة إن طلبه المستخدم.
    Private Shared Sub DesktopCountLevel(ByVal c As SqlConnection, ByVal tx As SqlTransaction,
                                         ByVal user As WebUser, ByVal sessionId As Long)
        ' Nothing is written when no classification was requested. The update must hit exactly one
        ' live memo, as reported by @@ROWCOUNT, or the document is reported as not found.
        If user.RequestedClassification Is Nothing Then Return
        If Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx,
                   "UPDATE dbo.TblItemJardMemo SET DocumentClassification=@level " &
                   "WHERE JardSessionID=@s AND ISNULL(Del,0)<>1; SELECT @@ROWCOUNT;",
                   "@level", CByte(user.RequestedClassification.Value), "@s", sessionId), CultureInfo.InvariantCulture) <> 1 Then
            Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
        End If
    End Sub

    ''' <summary>
    ''' Only the presence of the key matters. An explicit JSON null is still a token, so it also
    ''' selects branch mode.
    ''' </summary>
    Private Shared Function DesktopCountBranchRow(ByVal body As JObject) As Boolean
        Return body("approved_date") IsNot Nothing
    End Function
End Class
