' Handles work-order links and order links carried by desktop (offline) requests, and rechecks
' manufacturing-expense requests that are awaiting approval. DesktopWorkOrderTake validates these
' fields, strips them from the incoming body and parks them in the shared desktopWorkOrderPending
' object. Once the invoice is saved, DesktopDocumentWritten reads that object and writes the
' header work order and the order links against the saved document. DesktopRefDocument and
' DesktopSourceLine resolve an offline reference to an earlier desktop request, its stored
' document and its line ids. RecheckManufacturingExpense clears a waiting review once enough
' receipts are linked, then passes the request back to ApproveArrivedDocument.
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports MessagingToolkit.QRCode.Codec
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' The request row is read WITH(UPDLOCK,ROWLOCK) inside the transaction, so two concurrent
    ''' rechecks of the same request queue on the row instead of both rewriting ResultJson. Only
    ''' rows still in awaiting_approval qualify.
    ''' </summary>
    Private Shared Sub RecheckManufacturingExpense(connectionString As String, requestId As Guid)
        Dim result As DataTable
        Using c As New SqlClient.SqlConnection(connectionString)
            c.Open()
            Using tx As SqlClient.SqlTransaction = c.BeginTransaction(IsolationLevel.ReadCommitted)
                result = VelratoStoreRepository.Table(c, tx,
                    "SELECT * FROM sila_web.Request WITH(UPDLOCK,ROWLOCK) WHERE RequestID=@id AND State='awaiting_approval'",
                    "@id", requestId)
                ' Committing before the early return ends the transaction and releases the update
                ' lock.
                If result.Rows.Count <> 1 Then tx.Commit() : Return
                Dim row As DataRow = result.Rows(0)
                Dim payload As JObject = Parse(Convert.ToString(row("Payload"), CultureInfo.InvariantCulture))
                Dim required As Integer
                ' NumberStyles.None accepts only plain digits. For example, "3" gives required=3,
                ' while "-1", "+3" or " 3" fail, so the request is left unchanged.
                Dim hasReceipts = payload IsNot Nothing AndAlso payload("expense_receipts") IsNot Nothing AndAlso
                    Integer.TryParse(Convert.ToString(payload("expense_receipts"), CultureInfo.InvariantCulture),
                        NumberStyles.None, CultureInfo.InvariantCulture, required)
                ' The request goes on only when the linked receipt count reaches the required
                ' count. With required=3 and 2 linked receipts, the code commits and returns with
                ' nothing changed.
                If Not hasReceipts OrElse ManufacturingLinkedReceipts(c, tx,
                    Convert.ToInt64(NumberOf(row, "DocumentID")),
                    Convert.ToInt64(NumberOf(row, "SheetID"))) < required Then
                    tx.Commit() : Return
                End If
                Dim outcome As JObject = JObject.Parse(Convert.ToString(row("ResultJson"), CultureInfo.InvariantCulture))
                Dim checks = TryCast(outcome("review"), JArray)
                If checks IsNot Nothing Then
                    ' ToList copies the matches before any are removed, because removing tokens
                    ' from the JArray while enumerating it would disturb the enumeration.
                    For Each review In checks.OfType(Of JObject).
                        Where(Function(x) String.Equals(If(x("code") Is Nothing, "", CStr(x("code"))),
                            DesktopWaitsExpenseCode, StringComparison.Ordinal)).ToList()
                        review.Remove()
                    Next
                End If
                ' The new ResultCode is the code of the first review left after the removal, or ""
                ' if that review has no code. It is "offline" when no review object remains. For
                ' example, reviews [expense-wait, X] become [X], giving "X".
                Dim resultCode = If(checks IsNot Nothing AndAlso checks.Count <> 0,
                    If(checks.OfType(Of JObject).Select(Function(x) If(x("code") Is Nothing, "", CStr(x("code")))).
                        FirstOrDefault(), "offline"), "offline")
                ' The UPDATE repeats the State guard, so a row that left awaiting_approval is not
                ' overwritten. Quotes inside the sp_executesql text are doubled.
                VelratoStoreRepository.Exec(c, tx,
                    "EXEC sys.sp_executesql N'UPDATE sila_web.Request SET ResultCode=@r,ResultJson=@j " &
                    "WHERE RequestID=@id AND State=''awaiting_approval''',N'@r varchar(60),@j nvarchar(max),@id uniqueidentifier',@r=@r,@j=@j,@id=@id",
                    "@r", resultCode, "@j", outcome.ToString(Formatting.None), "@id", requestId)
                tx.Commit()
            End Using
            ' The row is re-read after the commit, outside any transaction, so
            ' ApproveArrivedDocument receives the updated ResultCode and ResultJson.
            result = VelratoStoreRepository.Table(c, Nothing,
                "SELECT * FROM sila_web.Request WHERE RequestID=@id", "@id", requestId)
        End Using
        If result.Rows.Count = 1 Then
            ApproveArrivedDocument(connectionString, result.Rows(0), requestId,
                New Outcome With {.State = "awaiting_approval"})
        End If
    End Sub

    ''' <summary>
    ''' Clears the pending work-order state so it cannot be applied to a later document.
    ''' </summary>
    Private Shared Sub EndDesktopWorkOrder()
        desktopWorkOrderPending = Nothing
    End Sub

    ''' <summary>
    ''' refText must be digits, a dash, then 2–3 digits, and it must end with "-" plus the device.
    ''' With device "12", "4501-12" passes and "4501-13" is rejected. Among matching desktop
    ''' requests, a done request is preferred, then awaiting_approval, then pending/processing, and
    ''' the newest wins within each group.
    ''' </summary>
    Private Shared Sub DesktopRefDocument(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction,
                                          device As String, refText As String, kindsSql As String,
                                          field As String, ByRef sheetId As Long, ByRef documentId As Long,
                                          Optional ByRef payload As String = Nothing)
        If refText Is Nothing OrElse
           Not System.Text.RegularExpressions.Regex.IsMatch(refText, "^[0-9]{1,30}-[0-9]{2,3}$") OrElse
           Not refText.EndsWith("-" & device, StringComparison.Ordinal) Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", field)
        Dim r = VelratoStoreRepository.Table(c, tx,
            "SELECT TOP(1) State,ISNULL(SheetID,0) SheetID,ISNULL(DocumentID,0) DocumentID,Payload " &
            "FROM sila_web.Request WHERE Origin='desktop' AND OfflineDevice=@d AND OfflineRef=@r " &
            "AND Kind IN(" & kindsSql & ") ORDER BY CASE State WHEN 'done' THEN 0 WHEN 'awaiting_approval' THEN 1 " &
            "WHEN 'pending' THEN 2 WHEN 'processing' THEN 2 ELSE 3 END,ReceivedUtc DESC",
            "@d", device, "@r", refText)
        ' An empty state marks the case where no matching request was found.
        Dim state = If(r.Rows.Count = 0, "", Convert.ToString(r.Rows(0)("State"), CultureInfo.InvariantCulture))
        ' A request that is missing or still queued is reported as a dependency not yet available
        ' (OfflineDependencyCode). Other failures below use a separate code.
        If r.Rows.Count = 0 OrElse state = "pending" OrElse state = "processing" Then
            Throw New SilaWebRejection(OfflineDependencyCode, field)
        End If
        ' Any other state, or a referenced request without a saved document, counts as a failed
        ' dependency.
        If (state <> "done" AndAlso state <> "awaiting_approval") OrElse Convert.ToInt64(NumberOf(r.Rows(0), "DocumentID")) <= 0 Then Throw New SilaWebRejection("WEB_OFFLINE_DEPENDENCY_FAILED", field)
        sheetId = Convert.ToInt64(NumberOf(r.Rows(0), "SheetID")) : documentId = Convert.ToInt64(NumberOf(r.Rows(0), "DocumentID"))
        ' The stored payload is returned, or "" when it is null, so DesktopSourceLine can locate
        ' lines inside it.
        payload = If(IsDBNull(r.Rows(0)("Payload")), "", Convert.ToString(r.Rows(0)("Payload"), CultureInfo.InvariantCulture))
    End Sub

    ''' <summary>
    ''' Accepts work_order_id or work_order_ref, never both. Returns 0 when neither is present or
    ''' the id is not positive. An id with no matching non-deleted row is passed to DesktopWaits and
    ''' yields 0 instead of an exception.
    ''' </summary>
    Private Shared Function DesktopWorkOrderOf(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction,
                                               device As String, holder As JObject, path As String) As Long
        Dim inline = Present(holder, "work_order_id")
        Dim ref = Present(holder, "work_order_ref")
        If inline AndAlso ref Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", path & "work_order_ref")
        Dim workOrderId As Long = 0
        If ref Then
            Dim ignored As Long
            ' Only the referenced request's document id is kept as the work order; its sheet id is
            ' discarded.
            DesktopRefDocument(c, tx, device, Text(holder, "work_order_ref", 40, path & "work_order_ref"),
                DesktopWorkOrderKindsSql, path & "work_order_ref", ignored, workOrderId)
        ElseIf inline Then
            workOrderId = Id(holder, "work_order_id", path & "work_order_id", True)
        End If
        ' Both keys are removed even when absent or invalid, so the body handed on no longer
        ' contains them.
        holder.Remove("work_order_id") : holder.Remove("work_order_ref")
        If workOrderId <= 0 Then Return 0
        If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblGarmetraAmal WHERE GarmetraAmalID=@w AND DocumentType=7777 " &
            "AND ISNULL(Del,0)<>1", "@w", workOrderId) = 0 Then
            DesktopWaits("WEB_DESKTOP_WORK_ORDER_MISSING", path & "work_order_id")
            Return 0
        End If
        Return workOrderId
    End Function

    ''' <summary>
    ''' The pending state is reset first so nothing from a previous request carries over. Work
    ''' continues only for an active desktop request row. The pending object is published only when
    ''' some work-order, link or role field was present (linksOwn).
    ''' </summary>
    Private Shared Sub DesktopWorkOrderTake(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction,
                                            row As DataRow, body As JObject, user As WebUser)
        desktopWorkOrderPending = Nothing
        If Not desktopRequestActive OrElse Not IsDesktopRow(row) Then Return
        Dim kind = Convert.ToString(row("Kind"), CultureInfo.InvariantCulture)
        Dim device = Convert.ToString(row("OfflineDevice"), CultureInfo.InvariantCulture)
        ' Grant captures the current user so permission checks during RecordLinks run later
        ' against this user.
        Dim pending As New DesktopWorkOrderFields With {.UserNo = user.UserNo,
            .Grant = Function(code) user.Can(code)}
        Dim linksOwn As Boolean = False
        Select Case kind
            Case "sale.invoice", "sale.return", "purchase.invoice", "purchase.return",
                    "sale.quotation", "sale.supplyorder", "purchase.quotation", "purchase.order",
                    "stock.transfer", "stock.issue", "stock.receipt", "stock.opening"
                pending.Family = LockFamilyInvoice
                ' On invoice-family documents, a header work order is optional and is resolved
                ' from the body root.
                If Present(body, "work_order_id") OrElse Present(body, "work_order_ref") Then
                    pending.HeaderWorkOrder = DesktopWorkOrderOf(c, tx, device, body, "") : linksOwn = True
                End If
                If Not Present(body, "order_links") Then Exit Select
                linksOwn = True
                Dim bodyLines = TryCast(body("lines"), JArray)
                If bodyLines IsNot Nothing Then
                    ' line_id values are stored in body order, with "" when absent. After the
                    ' save, a link's target is found by this position in the saved line ids.
                    For Each ln As JObject In bodyLines.OfType(Of JObject)()
                        pending.BodyLines.Add(If(ln("line_id") Is Nothing, "", CStr(ln("line_id"))))
                    Next
                End If
                Dim orderLinks = TryCast(body("order_links"), JArray)
                ' order_links must be an array of at most 2000 entries.
                If orderLinks Is Nothing OrElse orderLinks.Count > 2000 Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "order_links")
                For index = 0 To orderLinks.Count - 1
                    Dim path = "order_links[" & index.ToString(CultureInfo.InvariantCulture) & "]."
                    Dim holder = TryCast(orderLinks(index), JObject)
                    If holder Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "order_links")
                    Allow(holder, path, "source_ref", "source_line", "source_sheet_id", "source_id",
                        "source_line_id", "line_id", "qty", "kind")
                    Dim sourceSheet As Long : Dim sourceFatora As Long
                    Dim link As New SilaDocumentLink With {.Qty = Amount(holder, "qty", path & "qty", True)}
                    Dim requestedKind = Id(holder, "kind", path & "kind", True)
                    ' kind is range-checked to 1–4 before the cast, so no undefined enum value
                    ' reaches the link service.
                    If requestedKind < 1 OrElse requestedKind > 4 Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", path & "kind")
                    link.Kind = CType(requestedKind, SilaDocumentLinkKind)
                    ' A source is given either as a ref to an earlier desktop request plus a
                    ' line_id inside it, or as explicit sheet, document and line ids.
                    If Present(holder, "source_ref") Then
                        Dim payload As String = Nothing
                        DesktopRefDocument(c, tx, device, Text(holder, "source_ref", 40, path & "source_ref"),
                            DesktopInvoiceKindsSql, path & "source_ref", sourceSheet, sourceFatora, payload)
                        link.SourceDocType = sourceSheet : link.SourceFatoraID = sourceFatora
                        link.SourceLineID = DesktopSourceLine(c, tx, payload, sourceSheet, sourceFatora,
                            Text(holder, "source_line", 40, path & "source_line"), path & "source_line")
                    Else
                        link.SourceDocType = Id(holder, "source_sheet_id", path & "source_sheet_id", True)
                        link.SourceFatoraID = Id(holder, "source_id", path & "source_id", True)
                        link.SourceLineID = Id(holder, "source_line_id", path & "source_line_id", True)
                        ' Explicit ids must match exactly one stored line of that document and
                        ' type.
                        If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblFatoraHaraka WHERE IDNumber=@l AND DocumentType=@s " &
                            "AND FatoraID=@f", "@l", link.SourceLineID, "@s", link.SourceDocType,
                            "@f", link.SourceFatoraID) <> 1 Then Throw New SilaWebRejection(DesktopOrderLinkCode, path & "source_line_id")
                    End If
                    Dim lineId = Text(holder, "line_id", 40, path & "line_id")
                    ' IndexOf returns the first body line with that id, so duplicate line_ids all
                    ' map to the first one.
                    Dim index2 = pending.BodyLines.IndexOf(lineId)
                    If index2 < 0 Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", path & "line_id")
                    ' Links and LinkTargetIndex are parallel lists and must always be added to
                    ' together.
                    pending.Links.Add(link) : pending.LinkTargetIndex.Add(index2)
                Next
                ' order_links is removed so the body passed on for saving no longer carries it.
                body.Remove("order_links")
            ' For receipts, only a header work order is possible and no order links are accepted.
            Case "receipt.collection", "receipt.payment"
                pending.Family = LockFamilyReceipt
                If Not Present(body, "work_order_id") AndAlso Not Present(body, "work_order_ref") Then Exit Select
                pending.HeaderWorkOrder = DesktopWorkOrderOf(c, tx, device, body, "") : linksOwn = True
            ' For journals, work orders are per line and keyed by the line's array index. Lines
            ' that resolve to 0 are not stored, but they still set linksOwn.
            Case "journal.entry"
                pending.Family = "journal"
                Dim details = TryCast(body("lines"), JArray)
                If details IsNot Nothing Then
                    For index = 0 To details.Count - 1
                        Dim detail = TryCast(details(index), JObject)
                        If detail IsNot Nothing AndAlso
                           (Present(detail, "work_order_id") OrElse Present(detail, "work_order_ref")) Then
                            Dim wo = DesktopWorkOrderOf(c, tx, device, detail,
                                "lines[" & index.ToString(CultureInfo.InvariantCulture) & "].")
                            If wo > 0 Then pending.LineWorkOrders(index) = wo
                            linksOwn = True
                        End If
                    Next
                End If
                ' work_order_role must be an object with role "cost" or "close". role is removed
                ' before Allow runs, so only the work-order keys are left to check.
                If Present(body, "work_order_role") Then
                    linksOwn = True
                    Dim role = TryCast(body("work_order_role"), JObject)
                    If role Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "work_order_role")
                    Dim roleName = Text(role, "role", 10, "work_order_role.role") : role.Remove("role")
                    If roleName <> "cost" AndAlso roleName <> "close" Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "work_order_role.role")
                    Allow(role, "work_order_role.", "work_order_id", "work_order_ref")
                    pending.RoleWorkOrder = DesktopWorkOrderOf(c, tx, device, role, "work_order_role.")
                    pending.Role = roleName
                    body.Remove("work_order_role")
                End If
        End Select
        If linksOwn Then desktopWorkOrderPending = pending
    End Sub

    ''' <summary>
    ''' Maps a line_id in a stored payload to a database line id by position. The payload line's
    ''' index is found, then the row with the same index is taken from the document's IDNumbers in
    ''' ascending order. For example, payload lines [a,b,c] and "b" give index 1, and ids
    ''' [501,502,503] give 502.
    ''' </summary>
    Private Shared Function DesktopSourceLine(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction,
                                              payload As String, sheet As Long, doc As Long,
                                              lineId As String, field As String) As Long
        Dim body As JObject
        Try
            ' MaxDepth bounds nesting, and DateParseHandling.None keeps date-like strings as text.
            Using reader As New JsonTextReader(New IO.StringReader(If(payload, ""))) With {.MaxDepth = 32,
                                                                                            .DateParseHandling = DateParseHandling.None}
                body = JObject.Load(reader)
            End Using
        Catch ex As JsonException
            ' A malformed stored payload is reported as an order-link error on the field being
            ' resolved.
            Throw New SilaWebRejection(DesktopOrderLinkCode, field)
        End Try
        Dim bodyLines = TryCast(body("lines"), JArray)
        If bodyLines Is Nothing Then Throw New SilaWebRejection(DesktopOrderLinkCode, field)
        Dim index As Integer = -1
        For line = 0 To bodyLines.Count - 1
            Dim item = TryCast(bodyLines(line), JObject)
            ' The first line with a matching line_id wins.
            If item IsNot Nothing AndAlso item("line_id") IsNot Nothing AndAlso CStr(item("line_id")) = lineId Then index = line : Exit For
        Next
        Dim ids = VelratoStoreRepository.Table(c, tx,
            "SELECT IDNumber FROM dbo.TblFatoraHaraka WHERE DocumentType=@s AND FatoraID=@f ORDER BY IDNumber",
            "@s", sheet, "@f", doc)
        ' The positional mapping is valid only when the stored line count equals the payload line
        ' count, so any mismatch is rejected.
        If index < 0 OrElse ids.Rows.Count <> bodyLines.Count Then Throw New SilaWebRejection(DesktopOrderLinkCode, field)
        Return Convert.ToInt64(NumberOf(ids.Rows(index), "IDNumber"))
    End Function

    ''' <summary>
    ''' Runs after a document save. It acts only on invoice-family pending state and a saved
    ''' document with a positive FatoraID.
    ''' </summary>
    Friend Shared Sub DesktopDocumentWritten(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction,
                                             result As VelratoInvoiceEntrySaveResult)
        Dim pending = desktopWorkOrderPending
        If pending IsNot Nothing AndAlso pending.Family = LockFamilyInvoice AndAlso result IsNot Nothing AndAlso
           result.FatoraID > 0 Then
            If pending.HeaderWorkOrder > 0 Then
                VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblFatora SET GarmetraAmalID=@w WHERE FatoraID=@f AND " &
                    "DocumentType=@s", "@w", pending.HeaderWorkOrder, "@f", result.FatoraID, "@s", result.DocumentType)
            End If
            ' LinksRecorded stops a second call for the same pending state from recording the
            ' links twice.
            If pending.Links.Count <> 0 AndAlso Not pending.LinksRecorded Then
                ' Target lines are chosen by position, so the saved line count must match the body
                ' line count recorded in DesktopWorkOrderTake.
                If result.LineIds.Count <> pending.BodyLines.Count Then
                    Throw New SilaWebRejection(DesktopOrderLinkCode, "order_links")
                End If
                For index = 0 To pending.Links.Count - 1
                    pending.Links(index).TargetDocType = result.DocumentType
                    pending.Links(index).TargetFatoraID = result.FatoraID
                    ' For example, with LinkTargetIndex 2 and saved LineIds [9001,9002,9003], the
                    ' link targets 9003.
                    pending.Links(index).TargetLineID = result.LineIds(pending.LinkTargetIndex(index))
                Next
                Dim linked = SilaDocumentLinkService.RecordLinks(c, tx, pending.Links, pending.UserNo, pending.Grant)
                ' Any outcome other than Recorded throws with the service message attached as the
                ' inner exception.
                If linked.Outcome <> SilaDocumentLinkOutcome.Recorded Then
                    Throw New SilaWebRejection(DesktopOrderLinkCode, "order_links", New InvalidOperationException(linked.Message))
                End If
                pending.LinksRecorded = True
            End If
        End If
    End Sub

End Class
