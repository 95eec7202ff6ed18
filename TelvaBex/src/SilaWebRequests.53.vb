' Handles desktop-device requests that create or update work-order cards and change order states,
' all inside the caller's connection and transaction. DesktopWorkOrder checks the envelope, stamps
' the offline request and checks it for a duplicate. It then turns the work_order fields and lines
' into validated text through DesktopWorkOrderValues and DesktopWorkOrderLines, saves through the
' card service and completes the offline record. DesktopWorkOrderFinish consumes and clears the
' shared desktopWorkOrderPending field, applying deferred invoice, receipt or journal links once a
' document ID exists. BatchApproveWorkOrder replaces a document number that is already taken, and
' DesktopOrderState turns confirm, close and reopen results into rejections or an outcome.
Imports System.Data.SqlClient
Imports System.Globalization
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    Private Shared Sub DesktopWorkOrderFinish(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal result As Outcome)
        Dim pending As DesktopWorkOrderFields = desktopWorkOrderPending
        ' The field is cleared before the guard below, so pending data is dropped even when
        ' nothing is applied and cannot carry over to a later call.
        desktopWorkOrderPending = Nothing
        ' Nothing is applied without pending data, without a result, without a saved document (ID
        ' zero or less), or when the result is marked NoSideEffects, as an unchanged order-state
        ' command is.
        If pending Is Nothing OrElse result Is Nothing OrElse result.DocumentID <= 0 OrElse result.NoSideEffects Then Return
        Select Case pending.Family
            Case LockFamilyInvoice
                If pending.LinksRecorded Then
                    ' Each linked source document is locked and recalculated once, in a fixed
                    ' order of doc type then FatoraID, so concurrent transactions take these locks
                    ' in the same sequence.
                    Dim documents = pending.Links.Select(Function(link) New SilaDocumentKey(link.SourceDocType, link.SourceFatoraID)).Distinct().OrderBy(Function(key) key.DocType).ThenBy(Function(key) key.FatoraID).ToList()
                    For Each document As SilaDocumentKey In documents
                        SilaOrderWorkflowSql.LockDocument(c, tx, document.DocType, document.FatoraID)
                        SilaOrderStateService.Recalculate(c, tx, document.DocType, document.FatoraID)
                    Next
                    ' Only Produce links have their work-order state synced, using the user number
                    ' stored with the pending data.
                    For Each source As SilaDocumentKey In pending.Links.Where(Function(link) link.Kind = SilaDocumentLinkKind.Produce).Select(Function(link) New SilaDocumentKey(link.SourceDocType, link.SourceFatoraID)).Distinct()
                        SilaOrderWorkOrderService.SyncState(c, tx, source.DocType, source.FatoraID, pending.UserNo)
                    Next
                End If
            Case LockFamilyReceipt
                If pending.HeaderWorkOrder > 0 Then
                    ' The receipt row matching the new document ID and sheet gets the header work
                    ' order. Its journal rows get it too, but only when the receipt carries a
                    ' QaidID above zero.
                    VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblEsal SET GarmetraAmalID=@w WHERE EsalID=@e AND DocumentType=@s; UPDATE q SET q.GarmetraAmalID=@w FROM dbo.TblQaid q JOIN dbo.TblEsal e ON e.QaidID=q.QaidID AND e.EsalID=@e AND e.DocumentType=@s WHERE ISNULL(e.QaidID,0)>0", New Object() {"@w", pending.HeaderWorkOrder, "@e", result.DocumentID, "@s", result.SheetID})
                End If
            Case "journal"
                ' Takes the newest journal header recorded for this sheet and document, and a
                ' missing row becomes 0 so the block is skipped.
                Dim qaidID As Long = CLng(If(VelratoStoreRepository.Scalar(c, tx, "SELECT TOP(1) QaidID FROM dbo.TblQaidNo WHERE DocumentType=@s AND DocumentID=@d ORDER BY QaidID DESC", New Object() {"@s", result.SheetID, "@d", result.DocumentID}), 0L))
                If qaidID > 0 Then
                    If pending.LineWorkOrders.Count > 0 Then
                        ' Rows are ordered by SilaLineOrder (null as 0) and then IDNumber, so each
                        ' LineWorkOrders key is a zero-based position in this list; key 2 targets
                        ' the third non-deleted line.
                        Dim journalLines As DataTable = VelratoStoreRepository.Table(c, tx, "SELECT IDNumber FROM dbo.TblQaid WHERE QaidID=@q AND ISNULL(Del,0)=0 ORDER BY ISNULL(SilaLineOrder,0),IDNumber", New Object() {"@q", qaidID})
                        For Each line As KeyValuePair(Of Integer, Long) In pending.LineWorkOrders
                            ' Positions at or past the number of journal lines are skipped without
                            ' error.
                            If line.Key < journalLines.Rows.Count Then
                                VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblQaid SET GarmetraAmalID=@w WHERE IDNumber=@i", New Object() {"@w", line.Value, "@i", Convert.ToInt64(NumberOf(journalLines.Rows(line.Key), "IDNumber"))})
                            End If
                        Next
                    End If
                    If pending.RoleWorkOrder > 0 Then
                        ' A role of "cost" fills the cost column and any other role fills the
                        ' close column, only on a non-deleted work order of document type 7777.
                        VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblGarmetraAmal SET " & If(pending.Role = "cost", "QaidID_GarmetraAmalCost", "QaidID_GarmetraAmalClose") & "=@q WHERE GarmetraAmalID=@w AND DocumentType=7777 AND ISNULL(Del,0)<>1", New Object() {"@q", qaidID, "@w", pending.RoleWorkOrder})
                    End If
                End If
        End Select
    End Sub

    Private Shared Function DesktopWorkOrderValues(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal device As String, ByVal holder As JObject, ByVal path As String) As Dictionary(Of String, String)
        ' a named fields object: each name is a work-order-card column, each
        ' value the exact text the runtime reads, a missing field absent.
        Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        ' A missing fields object yields an empty dictionary rather than a rejection.
        If holder Is Nothing Then Return values
        For Each p As JProperty In holder.Properties()
            Dim field = VelratoWorkOrderCardService.FieldOf(p.Name)
            ' An unknown field name or a non-string value rejects with a path such as
            ' "work_order." plus the property name.
            If field Is Nothing OrElse p.Value.Type <> JTokenType.String Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", path & p.Name)
            Dim fieldText = CStr(p.Value)
            ' A value starting with "ref:" is resolved by DesktopRefDocument from the text after
            ' the prefix. Only TreeID (against created accounts) and FatoraID (against invoice
            ' kinds) accept this form.
            If fieldText.StartsWith("ref:", StringComparison.Ordinal) Then
                Dim sourceID As Long
                Dim sourceFatoraID As Long
                Select Case field.Column
                    Case "TreeID"
                        DesktopRefDocument(c, tx, device, fieldText.Substring(4), "'account.create'", path & p.Name, sourceID, sourceFatoraID, Nothing)
                    Case "FatoraID"
                        DesktopRefDocument(c, tx, device, fieldText.Substring(4), DesktopInvoiceKindsSql, path & p.Name, sourceID, sourceFatoraID, Nothing)
                    Case Else
                        Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", path & p.Name)
                End Select
                ' The resolved ID replaces the reference text, so the length and type checks below
                ' run on the numeric string.
                fieldText = sourceFatoraID.ToString(CultureInfo.InvariantCulture)
            End If
            If fieldText.Length > ImportMaxCellChars Then Throw New SilaWebRejection("WEB_TEXT_INVALID", path & p.Name)
            ' The typed value is parsed here only to validate it and is then discarded. Format and
            ' overflow failures become envelope rejections, and other exceptions pass through.
            Try
                VelratoWorkOrderCardService.FieldValue(field.Type, fieldText)
            Catch ex As FormatException
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", path & p.Name)
            Catch ex As OverflowException
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", path & p.Name)
            End Try
            ' Keys are compared ignoring case, so if two properties map to the same column the
            ' later one wins.
            values(field.Column) = fieldText
        Next
        Return values
    End Function

    Private Shared Function DesktopWorkOrderLines(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal device As String, ByVal token As JToken, ByVal path As String, ByVal typed As List(Of Tuple(Of Long, Decimal, String))) As List(Of String)
        ' each line an object (account, amount, note) whose account is given by value
        ' or in ref: form, the typed parts optionally returned to the caller.
        If token Is Nothing OrElse token.Type = JTokenType.Null Then Return Nothing
        Dim items As JArray = TryCast(token, JArray)
        ' Anything other than an array of at most 500 items rejects with the bare path.
        If items Is Nothing OrElse items.Count > 500 Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", path)
        Dim lines As New List(Of String)
        For i As Integer = 0 To items.Count - 1
            Dim row As JObject = TryCast(items(i), JObject)
            Dim rowPath = path & "[" & i.ToString(CultureInfo.InvariantCulture) & "]."
            ' A non-object element rejects with the array path, not the indexed row path.
            If row Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", path)
            Allow(row, rowPath, New String() {"account", "amount", "note"})
            Dim accountText = Text(row, "account", 60, rowPath & "account")
            Dim accountID As Long
            If accountText.StartsWith("ref:", StringComparison.Ordinal) Then
                Dim sourceID As Long
                DesktopRefDocument(c, tx, device, accountText.Substring(4), "'account.create'", rowPath & "account", sourceID, accountID, Nothing)
            Else
                ' NumberStyles.None accepts digits only, so "-5" or " 12" is rejected as an
                ' invalid ID.
                If Not Long.TryParse(accountText, Globalization.NumberStyles.None, CultureInfo.InvariantCulture, accountID) Then Throw New SilaWebRejection("WEB_ID_INVALID", rowPath & "account")
            End If
            Dim amount As Decimal
            ' A leading sign and a decimal point are allowed, but not thousands separators or
            ' exponents: "-12.50" parses and "1,000" rejects.
            If Not Decimal.TryParse(Text(row, "amount", 40, rowPath & "amount"), Globalization.NumberStyles.AllowLeadingSign Or Globalization.NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, amount) Then Throw New SilaWebRejection("WEB_AMOUNT_INVALID", rowPath & "amount")
            Dim note As JToken = row("note")
            ' A missing or null note becomes an empty string.
            Dim noteText As String = If(note Is Nothing OrElse note.Type = JTokenType.Null, "", CStr(note))
            If noteText.Length > ImportMaxCellChars Then Throw New SilaWebRejection("WEB_TEXT_INVALID", rowPath & "note")
            ' The line text is built from the resolved account ID, so a ref account is stored in
            ' numeric form.
            lines.Add(VelratoWorkOrderCardService.LineText(accountID.ToString(CultureInfo.InvariantCulture), amount, noteText))
            ' When the caller supplies a list, it receives the same values in the same order as
            ' the text lines.
            If typed IsNot Nothing Then typed.Add(Tuple.Create(accountID, amount, noteText))
        Next
        Return lines
    End Function

    Private Shared Function DesktopWorkOrder(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal request As DataRow, ByVal user As WebUser, ByVal body As JObject, ByVal create As Boolean) As SilaWebRequests.Outcome
        If Not IsDesktopRow(request) Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "kind")
        Allow(body, String.Empty, DesktopWorkOrderFieldsAllowed)
        Dim offline = OfflineOf(body)
        If offline Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "offline")
        ' document_no is read straight from the offline object, and a missing or non-string value
        ' becomes empty.
        Dim documentNoToken As JToken = DirectCast(body("offline"), JObject)("document_no")
        Dim documentNo As String = If(documentNoToken Is Nothing OrElse documentNoToken.Type <> JTokenType.String, "", CStr(documentNoToken).Trim())
        ' The request is stamped before the duplicate check, and a duplicate returns the earlier
        ' outcome before any body parsing or writes.
        StampOffline(c, tx, request, offline)
        Dim duplicate = OfflineDuplicate(c, tx, request, offline, "workorder", 0)
        If duplicate IsNot Nothing Then Return duplicate
        Dim device = offline.Device
        Dim reasons As New List(Of SilaWebRejection)
        Dim typed As New List(Of Tuple(Of Long, Decimal, String))
        ' Fields and lines are parsed before the create/update branch, so invalid input rejects
        ' before anything is saved.
        Dim values = DesktopWorkOrderValues(c, tx, device, TryCast(body("work_order"), JObject), "work_order.")
        Dim lines = DesktopWorkOrderLines(c, tx, device, body("lines"), "lines", typed)
        Dim saved As VelratoWorkOrderCardResult
        If create Then
            ' A create must not carry any update-only key. Any of them rejects with the path
            ' "old".
            If Present(body, "work_order_id") OrElse Present(body, "work_order_ref") OrElse Present(body, "old") OrElse Present(body, "old_lines") Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "old")
            ' The permission is enforced only when the catalog defines it.
            If Not user.Can("workorders.order.create") AndAlso SilaPermissionCatalog.Find("workorders.order.create") IsNot Nothing Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "kind")
            Dim orderSheetID As Long = 0
            Dim orderID As Long = 0
            ' order_ref takes precedence over order_id, and with neither the card is saved against
            ' sheet 0 and order 0.
            If Present(body, "order_ref") Then
                DesktopRefDocument(c, tx, device, Text(body, "order_ref", 40, "order_ref"), DesktopOrderKindsSql, "order_ref", orderSheetID, orderID, Nothing)
            ElseIf Present(body, "order_id") Then
                orderSheetID = Id(body, "order_sheet_id", "order_sheet_id", True)
                orderID = Id(body, "order_id", "order_id", True)
            End If
            Dim fieldValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            For Each pair As KeyValuePair(Of String, String) In values
                ' Each validated text is converted again to its typed value for SaveWithin.
                fieldValues(pair.Key) = VelratoWorkOrderCardService.FieldValue(VelratoWorkOrderCardService.FieldOf(pair.Key).Type, pair.Value)
            Next
            saved = VelratoWorkOrderCardService.SaveWithin(c, tx, fieldValues, typed, If(documentNo, ""), orderSheetID, orderID, user.UserNo)
            ' A document number already in use does not stop the save. It adds a reason, which
            ' later makes the result unposted.
            If saved.NumberUsed Then reasons.Add(New SilaWebRejection(DesktopNumberUsedCode, "offline.document_no"))
            If user.RequestedClassification.HasValue AndAlso saved.WorkOrderId > 0 Then
                ' A classification is written only when the user requested one and a work order
                ' was actually saved.
                VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblGarmetraAmal SET DocumentClassification=@level WHERE GarmetraAmalID=@w AND DocumentType=7777;", New Object() {"@level", CByte(user.RequestedClassification.Value), "@w", saved.WorkOrderId})
            End If
        Else
            Dim workOrderID = DesktopWorkOrderOf(c, tx, device, body, String.Empty)
            ' Without a resolved work order, the request is recorded as awaiting approval with
            ' document 0 and returns before old values are read.
            If workOrderID <= 0 Then
                TakeDesktopLaneReasons(reasons)
                Dim waiting As New Outcome With {.SheetID = 7777, .DocumentID = 0, .Posted = False, .State = "awaiting_approval", .Family = String.Empty}
                CompleteOffline(c, tx, offline, "TblGarmetraAmal", "GarmetraAmalID", 0L, 7777L, reasons, waiting, Nothing)
                Return waiting
            End If
            ' The old fields and lines are the client's view of the previous card, which
            ' UpdateWithin compares against the stored card. Any conflicts join into one reason.
            Dim oldValues = DesktopWorkOrderValues(c, tx, device, TryCast(body("old"), JObject), "old.")
            Dim oldLines = DesktopWorkOrderLines(c, tx, device, body("old_lines"), "old_lines", Nothing)
            saved = VelratoWorkOrderCardService.UpdateWithin(c, tx, workOrderID, values, oldValues, lines, oldLines, typed, user.UserNo)
            If saved.Conflicts.Count > 0 Then reasons.Add(New SilaWebRejection(DesktopWorkOrderChangedCode, String.Join("، ", saved.Conflicts)))
        End If
        ' Lane reasons are gathered for both branches before Posted is decided.
        TakeDesktopLaneReasons(reasons)
        ' The name comes from the newest row by IDNumber and is used only in the history text.
        Dim workOrderName = Convert.ToString(VelratoStoreRepository.Scalar(c, tx, "SELECT TOP(1) ISNULL(CONVERT(nvarchar(400),GarmetraAmalName),N'') FROM dbo.TblGarmetraAmal WHERE GarmetraAmalID=@w ORDER BY IDNumber DESC", New Object() {"@w", saved.WorkOrderId}), CultureInfo.InvariantCulture)
        ' Posted is true only when no reason was collected, and the history text differs for
        ' create and update.
        Dim result As New Outcome With {.SheetID = 7777, .DocumentID = saved.WorkOrderId, .DocumentNo = saved.DocumentNo, .Posted = reasons.Count = 0, .HistoryText = If(create, "إضافة أمر عمل", "تعديل أمر عمل"), .HistoryWasf = If(create, "إضافة", "تعديل بيانات") & " أمر العمل [ " & saved.WorkOrderId.ToString(CultureInfo.InvariantCulture) & " - " & workOrderName.Trim() & " ] من الفرع"}
        CompleteOffline(c, tx, offline, "TblGarmetraAmal", "GarmetraAmalID", saved.WorkOrderId, 7777L, reasons, result, Nothing)
        Return result
    End Function

    Private Shared Function BatchApproveWorkOrder(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal documentId As Integer) As SilaWebRequests.Outcome
        ' UPDLOCK holds the row until the transaction ends, so concurrent approvals of one work
        ' order run one after another. A missing or deleted order returns no value and is rejected
        ' below.
        Dim current = TryCast(VelratoStoreRepository.Scalar(c, tx, "SELECT TOP(1) ISNULL(CONVERT(nvarchar(60),DocumentNo),N'') FROM dbo.TblGarmetraAmal WITH(UPDLOCK) WHERE GarmetraAmalID=@w AND DocumentType=7777 AND ISNULL(Del,0)<>1 ORDER BY IDNumber DESC", New Object() {"@w", documentId}), String)
        If current Is Nothing Then Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
        Dim number = current.Trim()
        ' When another document already holds this number, the next number is assigned and written
        ' back. Otherwise the stored number is kept, and the outcome is always posted.
        If VelratoWorkOrderCardService.NumberUsed(c, tx, number, documentId) Then
            number = VelratoWorkOrderCardService.NextNumber(c, tx, documentId)
            VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblGarmetraAmal SET DocumentNo=@n WHERE GarmetraAmalID=@w AND DocumentType=7777", New Object() {"@n", number, "@w", documentId})
        End If
        Return New Outcome With {.SheetID = 7777, .DocumentID = documentId, .DocumentNo = number, .Posted = True, .State = "done"}
    End Function


    Private Shared Function DesktopOrderState(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal request As DataRow, ByVal user As WebUser, ByVal body As JObject, ByVal command As String) As SilaWebRequests.Outcome
        Allow(body, String.Empty, New String() {"version", "client_time", "offline", "order_ref", "sheet_id", "document_id"})
        Dim offline = OfflineOf(body)
        If offline Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "offline")
        StampOffline(c, tx, request, offline)
        Dim duplicate = OfflineDuplicate(c, tx, request, offline, "order", 0)
        If duplicate IsNot Nothing Then Return duplicate
        Dim sheetID As Long
        Dim documentID As Long
        ' The order is identified either by an order_ref resolved against order kinds or by an
        ' explicit sheet and document ID.
        If Present(body, "order_ref") Then
            DesktopRefDocument(c, tx, offline.Device, Text(body, "order_ref", 40, "order_ref"), DesktopOrderKindsSql, "order_ref", sheetID, documentID, Nothing)
        Else
            sheetID = Id(body, "sheet_id", "sheet_id", True)
            documentID = Id(body, "document_id", "document_id", True)
        End If
        Dim order = VelratoStoreRepository.Table(c, tx, "SELECT TOP(1) ISNULL(DocumentWait,0) Wait,ISNULL(CONVERT(nvarchar(60),DocumentNo),N'') DocumentNo FROM dbo.TblFatora WHERE DocumentType=@s AND FatoraID=@d AND ISNULL(Del,0)<>1", New Object() {"@s", sheetID, "@d", documentID})
        ' The order must exist in TblFatora and not be deleted.
        If order.Rows.Count = 0 Then Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "order_ref")
        ' An order still waiting on an offline document may not change state from a device.
        If NumberOf(order.Rows(0), "Wait") = 1D Then Throw New SilaWebRejection(OfflineDependencyCode, "order_ref")
        ' The service checks permissions through this delegate, so denials come back as an outcome
        ' instead of being thrown here.
        Dim permitted As Func(Of String, Boolean) = Function(permission) user.Can(permission)
        Dim result As SilaOrderStateResult
        Select Case command
            Case "confirm" : result = SilaOrderStateService.Confirm(c, tx, sheetID, documentID, user.UserNo, permitted)
            Case "close" : result = SilaOrderStateService.Close(c, tx, sheetID, documentID, user.UserNo, permitted)
            ' Any command other than confirm or close is treated as reopen.
            Case Else : result = SilaOrderStateService.Reopen(c, tx, sheetID, documentID, user.UserNo, permitted)
        End Select
        ' The service message is kept as the inner exception of whichever rejection is thrown.
        Dim stateError As New InvalidOperationException(If(result.Message, ""))
        Select Case result.Outcome
            Case SilaOrderCommandOutcome.WorkflowOff : Throw New SilaWebRejection("WEB_ORDER_WORKFLOW_OFF", "order_ref", stateError)
            Case SilaOrderCommandOutcome.NotFound : Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "order_ref", stateError)
            Case SilaOrderCommandOutcome.NotAnOrder : Throw New SilaWebRejection("WEB_NOT_AN_ORDER", "order_ref", stateError)
            Case SilaOrderCommandOutcome.PermissionDenied : Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "kind", stateError)
            Case SilaOrderCommandOutcome.NeedsLargeApproval : Throw New SilaWebRejection("WEB_ORDER_NEEDS_LARGE_APPROVAL", "order_ref", stateError)
            ' Done and NoChange both continue to build a successful outcome.
            Case SilaOrderCommandOutcome.Done, SilaOrderCommandOutcome.NoChange
            Case Else : Throw New SilaWebRejection("WEB_ORDER_STATE_INVALID", "order_ref", stateError)
        End Select
        ' documentNo is read from the order row fetched before the command ran.
        Dim documentNo = Convert.ToString(order.Rows(0)("DocumentNo"), CultureInfo.InvariantCulture)
        Dim action = If(command = "confirm", "تأكيد الأمر", If(command = "close", "إغلاق الأمر", "إعادة فتح الأمر"))
        ' The offline echo is extended with the three numeric states from the service result.
        Dim resultBody = OfflineJson(offline)
        resultBody.Add("order_state", CInt(result.OrderState))
        resultBody.Add("fulfil_state", CInt(result.FulfilState))
        resultBody.Add("bill_state", CInt(result.BillState))
        ' NoChange gives ResultCode "unchanged" and sets NoSideEffects, which makes
        ' DesktopWorkOrderFinish return early. The history text falls back to the document ID when
        ' the number is empty.
        Return New Outcome With {.SheetID = sheetID, .DocumentID = documentID, .DocumentNo = documentNo, .Posted = True, .State = "done", .NoSideEffects = result.Outcome = SilaOrderCommandOutcome.NoChange, .ResultCode = If(result.Outcome = SilaOrderCommandOutcome.NoChange, "unchanged", command), .ResultJson = resultBody.ToString(Newtonsoft.Json.Formatting.None), .Family = String.Empty, .HistoryText = action, .HistoryWasf = action & " رقم: [ " & If(documentNo <> "", documentNo, documentID.ToString(CultureInfo.InvariantCulture)) & " ] من الفرع"}
    End Function

End Class
