' Edits or deletes a branch document's receipt (document types 8 and 9) when it is tied to
' invoices, either through its header invoice columns or through rows in dbo.TblEsalAndFatora.
' BranchDocLinkedReceiptFamily locks and reloads the receipt, compares its version fingerprint and
' checks period locks, branch-mode rules and user rights, then works inside a savepoint. It either
' deletes the receipt or calls BranchDocEditLinkedReceipt, which uses BranchDocLinkedWanted to
' turn the body's invoice references into header and link targets before it rewrites the receipt.
' Most failures roll back to the savepoint and return a waiting outcome, so the outer transaction
' stays usable.
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Returns Nothing to decline a row that is not a linked receipt of family E with a matching
    ''' type; otherwise it returns a finished, already-gone or waiting Outcome.
    ''' </summary>
    Private Shared Function BranchDocLinkedReceiptFamily(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, row As DataRow, user As WebUser, body As JObject, offline As OfflineCapture, facts As BranchDocFacts, force As Boolean) As Outcome
        If facts.Family <> "E"c OrElse Not Present(body, "doc_type") Then Return Nothing
        Dim docType As Integer = Id(body, "doc_type", "doc_type", False)
        ' Only the two receipt form types 8 and 9 are handled here; any other doc_type is
        ' declined.
        If docType <> 8 AndAlso docType <> 9 Then Return Nothing
        Dim deleting As Boolean = facts.Deleting
        ' A delete ignores the payload, so receiptBody stays Nothing and the link test further
        ' down depends only on stored data.
        Dim receiptBody As JObject = If(deleting, Nothing, TryCast(body("body"), JObject))
        ' The invoice posting lock is taken before the receipt is read, so invoice posting cannot
        ' change settlement state between this read and the write.
        SilaInventoryAtomicOperations.AcquireInvoicePostingLock(c, tx)
        Dim receiptReference As Long = BranchDocReceiptKey(c, tx, row, facts)
        ' UPDLOCK,HOLDLOCK keeps the receipt row locked until the transaction ends; FormType comes
        ' from the sheet, so the stored type can be compared with doc_type.
        Dim receiptRows As DataTable = If(receiptReference > 0,
            VelratoStoreRepository.Table(c, tx, "SELECT e.*,s.DocumentType AS FormType FROM dbo.TblEsal e WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblSheet s ON s.SheetID=e.DocumentType WHERE e.IDNumber=@k",
                  "@k", receiptReference), Nothing)
        ' A missing row, more than one row or a nonzero Del flag counts as gone. For a delete that
        ' is an idempotent success; an edit waits instead. The DocumentID is clamped into
        ' 1..Integer.MaxValue, so a reference of 0 reports 1.
        If receiptRows Is Nothing OrElse receiptRows.Rows.Count <> 1 OrElse NumberOf(receiptRows.Rows(0), "Del") <> 0 Then
            If deleting Then
                Return New Outcome With {
                    .State = "done", .Posted = True, .NoSideEffects = True, .SheetID = facts.Book,
                    .DocumentID = CInt(Math.Max(1, Math.Min(Integer.MaxValue, receiptReference))),
                    .ResultCode = BranchDocDeleteKind, .ResultJson = BranchDocResultJson(offline, facts, "already_gone", "", Nothing)
                }
            End If
            Return BranchDocWaiting(row, offline, facts, BranchDocGoneCode, "document_id", "", 0, facts.Book, CInt(Math.Max(1, Math.Min(Integer.MaxValue, receiptReference))), Nothing)
        End If
        Dim receiptRecord As DataRow = receiptRows.Rows(0)
        ' The stored sheet's form type must equal the requested doc_type; a mismatch declines
        ' instead of editing a receipt of the other kind.
        If CInt(NumberOf(receiptRecord, "FormType")) <> docType Then Return Nothing
        Dim sheetId As Integer = CInt(NumberOf(receiptRecord, "DocumentType")), receiptId As Integer = CInt(NumberOf(receiptRecord, "EsalID"))
        SilaReceiptLifecycle.LockReceipt(c, tx, receiptId, sheetId)
        Dim linked As List(Of KeyValuePair(Of Long, Long)) = BranchDocLinkedRows(c, tx, receiptId, sheetId)
        ' A receipt with no header invoice, no link rows and no link named in the body is not
        ' linked, so it is declined and left to the handling for unlinked receipts.
        If NumberOf(receiptRecord, "FatoraID") = 0 AndAlso linked.Count = 0 AndAlso Not BranchDocBodyNamesLink(receiptBody) Then Return Nothing
        facts.Key = receiptReference
        ' The fingerprint from before the change is compared ordinally with the one the branch
        ' saw; force skips the check, and a mismatch returns the changed code with the current
        ' fingerprint.
        Dim beforeVersion As String = SilaBranchDocPrint.Compute(c, tx, "E"c, receiptReference, facts.OriginRef = "")
        If Not force AndAlso Not String.Equals(beforeVersion, facts.Before, StringComparison.Ordinal) Then
            Return BranchDocWaiting(row, offline, facts, BranchDocChangedCode, "document_id", beforeVersion, sheetId, sheetId, receiptId, Nothing)
        End If
        Dim originalDate As Date? = If(IsDBNull(receiptRecord("DocumentDate")), CType(Nothing, Date?),
            Convert.ToDateTime(receiptRecord("DocumentDate"), Globalization.CultureInfo.InvariantCulture).Date)
        Dim newDate As Date? = newDateOf(row)
        ' A locked period on the stored date blocks both edit and delete; the new date is checked
        ' only on edits.
        If (originalDate IsNot Nothing AndAlso DesktopPeriodLocked(c, tx, originalDate.Value)) OrElse (Not deleting AndAlso newDate IsNot Nothing AndAlso DesktopPeriodLocked(c, tx, newDate.Value)) Then Return BranchDocWaiting(row, offline, facts, DesktopPeriodLockedCode, "document_date", beforeVersion, sheetId, sheetId, receiptId, Nothing)
        Dim reason As String = ""
        ' The last argument tells the branch-mode rule whether this is a delete ('D') or an edit
        ' ('E').
        If Not SilaBranchMode.ChangeAllowed(c, tx, "E"c, receiptReference, reason, If(deleting, "D"c, "E"c)) Then Return BranchDocWaiting(row, offline, facts, BranchDocLaterCode, "document_id", beforeVersion, sheetId, sheetId, receiptId, Nothing)
        Dim waiting As Boolean = NumberOf(receiptRecord, "DocumentWait") = 1
        ' Approval defaults to true when the body leaves out "approve", and it never applies to
        ' deletes.
        Dim approve As Boolean = Not deleting AndAlso (Not Present(body, "approve") OrElse OptionalBool(body, "approve", "approve"))
        Dim required As New List(Of String)
        ' Example: editing a posted receipt (DocumentWait not 1) without "approve" requires the
        ' cancel, EditDraft and approve keys; a delete requires only the delete key.
        If deleting Then
            required.Add(SilaPermissionCatalog.ReceiptPermissionKey(docType, "delete"))
        Else
            If Not waiting Then required.Add(SilaPermissionCatalog.ReceiptPermissionKey(docType, "cancel"))
            required.Add(SilaPermissionCatalog.ReceiptPermissionKey(docType, "EditDraft"))
            If approve Then required.Add(SilaPermissionCatalog.ReceiptPermissionKey(docType, "approve"))
        End If
        For Each permission As String In required
            ' An empty permission key means no right is defined for it, and it is treated as
            ' denied.
            If permission = "" OrElse Not user.Can(permission) Then Return BranchDocWaiting(row, offline, facts, DesktopKindRightCode, "kind", beforeVersion, sheetId, sheetId, receiptId, Nothing)
        Next
        Dim target As New DocTarget With {.SheetID = sheetId, .DocumentID = receiptId, .Kind = docType, .Header = receiptRecord, .SheetRow = Sheet(c, tx, user, sheetId, docType), .QaidID = CLng(NumberOf(receiptRecord, "QaidID")), .SaveUser = CLng(NumberOf(receiptRecord, "SaveUser")), .ShiftID = CLng(NumberOf(receiptRecord, "ShiftID")), .Waiting = waiting, .DocumentNo = Convert.ToString(receiptRecord("DocumentNo"), Globalization.CultureInfo.InvariantCulture)}
        ' The count is discarded; the query only locks the journal row before it is replaced.
        If target.QaidID > 0 Then VelratoStoreRepository.Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblQaid WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@q", "@q", target.QaidID)
        ' The savepoint lets every failure below undo only this receipt's writes, while the outer
        ' transaction and the locks already taken remain.
        tx.Save(BranchDocSavePoint)
        Try
            BranchDocLinkedReceiptMutable(c, tx, target)
            If deleting Then
                SilaReceiptEntryService.DeleteWebReceipt(c, tx, sheetId, receiptId, CInt(user.UserNo))
            Else
                ' Validation reasons returned by the edit undo its partial writes, and the first
                ' reason becomes the waiting code and field.
                Dim reasons As List(Of SilaWebRejection) = BranchDocEditLinkedReceipt(c, tx, row, user, receiptBody, target, approve, force, linked)
                If reasons.Count > 0 Then
                    tx.Rollback(BranchDocSavePoint)
                    Return BranchDocWaiting(row, offline, facts, reasons(0).Code, reasons(0).Field, beforeVersion, sheetId, sheetId, receiptId, reasons)
                End If
            End If
            ' The fingerprint is taken after the write so the result carries the new version for
            ' later comparisons.
            Dim after As String = SilaBranchDocPrint.Compute(c, tx, "E"c, receiptReference, True)
            ' The Outcome reads target.QaidID, which BranchDocEditLinkedReceipt updates to the
            ' replaced journal entry.
            Dim output As New Outcome With {.SheetID = sheetId, .DocumentID = receiptId, .DocumentNo = target.DocumentNo, .QaidID = target.QaidID, .Posted = True, .NoSideEffects = True, .ResultCode = If(deleting, BranchDocDeleteKind, BranchDocEditKind), .ResultJson = BranchDocResultJson(offline, facts, If(deleting, "deleted", "edited"), after, Nothing)}
            output.HistoryText = If(deleting, "حذف إيصال من الفرع", "تعديل إيصال من الفرع")
            output.HistoryWasf = output.HistoryText & " رقم [ " & output.DocumentNo & " ]"
            WriteUserHistory(c, tx, user.UserNo, output, If(deleting, "receipt.delete", "receipt.update"))
            Return output
        Catch rejection As SilaWebRejection When rejection.Code <> OfflineDependencyCode AndAlso rejection.Code <> FinancialTxnBusyCode
            tx.Rollback(BranchDocSavePoint)
            Return BranchDocWaiting(row, offline, facts, rejection.Code, rejection.Field, beforeVersion, sheetId, sheetId, receiptId, Nothing)
        Catch ex As InvalidOperationException
            tx.Rollback(BranchDocSavePoint)
            Dim code As String = BranchDocFailureCode(ex, "SilaWebRequests.BranchDocs.Linked")
            Return BranchDocWaiting(row, offline, facts, code, "document_id", beforeVersion, sheetId, sheetId, receiptId, Nothing)
        Catch ex As DBConcurrencyException
            tx.Rollback(BranchDocSavePoint)
            Dim code As String = BranchDocFailureCode(ex, "SilaWebRequests.BranchDocs.Linked")
            Return BranchDocWaiting(row, offline, facts, code, "document_id", beforeVersion, sheetId, sheetId, receiptId, Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Fills invoiceSheet and invoiceId for the header link and rows for the link table. rows stays
    ''' Nothing when the body has no invoice_links, which tells the caller to leave the existing
    ''' links alone.
    ''' </summary>
    Private Shared Sub BranchDocLinkedWanted(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, row As DataRow, body As JObject, h As DataRow, existing As List(Of KeyValuePair(Of Long, Long)), review As List(Of SilaWebRejection), ByRef invoiceSheet As Long, ByRef invoiceId As Long, ByRef rows As List(Of KeyValuePair(Of Long, Long)))
        Dim deviceId As String = Convert.ToString(row("OfflineDevice"), Globalization.CultureInfo.InvariantCulture)
        invoiceSheet = Id(body, "invoice_sheet_id", "invoice_sheet_id", False) : invoiceId = 0 : rows = Nothing
        Dim expenseSheet As Long = CLng(NumberOf(h, "FatoraType")), expenseId As Long = CLng(NumberOf(h, "FatoraID"))
        Dim targetSheet As Long, targetId As Long
        Dim requestedId As Long = If(Present(body, "invoice_id"), Id(body, "invoice_id", "invoice_id", False), 0)
        ' Results 1 and 2 give a resolved target. Result 3 keeps a reference that did not resolve
        ' only if the requested id and sheet equal the receipt's current header invoice; any other
        ' result leaves invoiceId at 0.
        Select Case DesktopInvoiceTarget(c, tx, deviceId, body, "invoice_ref", "invoice_id", "", invoiceSheet, targetSheet, targetId)
            Case 1, 2
                invoiceId = targetId : If invoiceSheet <= 0 Then invoiceSheet = targetSheet
            Case 3
                If requestedId > 0 AndAlso requestedId = expenseId AndAlso invoiceSheet = expenseSheet Then
                    invoiceId = requestedId
                Else
                    review.Add(New SilaWebRejection(DesktopInvoiceMissingCode, "invoice_ref"))
                End If
        End Select
        If Present(body, "invoice_links") Then
            Dim links As JArray = TryCast(body("invoice_links"), JArray)
            ' The link array must be an array of at most 50 objects; anything else rejects the
            ' whole envelope.
            If links Is Nothing OrElse links.Count > 50 Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "invoice_links")
            rows = New List(Of KeyValuePair(Of Long, Long))
            For i As Integer = 0 To links.Count - 1
                Dim item As JObject = TryCast(links(i), JObject), prefix As String = "invoice_links[" & i.ToString(Globalization.CultureInfo.InvariantCulture) & "]."
                If item Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "invoice_links")
                ' Each link object may carry only sheet_id, ref and id, and errors use a prefixed
                ' path such as "invoice_links[2].sheet_id".
                Allow(item, prefix, "sheet_id", "ref", "id")
                Dim linkSheet As Long = Id(item, "sheet_id", prefix & "sheet_id", False), linkId As Long = If(Present(item, "id"), Id(item, "id", prefix & "id", False), 0)
                Select Case DesktopInvoiceTarget(c, tx, deviceId, item, "ref", "id", prefix, linkSheet, targetSheet, targetId)
                    ' A link that names no target at all is a hard error, unlike one that does not
                    ' resolve, which goes to review.
                    Case 0 : Throw New SilaWebRejection("WEB_ID_REQUIRED", prefix & "ref")
                    Case 1, 2 : rows.Add(New KeyValuePair(Of Long, Long)(targetSheet, targetId))
                    Case Else
                        ' A link that does not resolve survives only if the same (sheet, id) pair
                        ' is already linked; otherwise it is queued for review under invoice_ref.
                        If linkId > 0 AndAlso existing.Contains(New KeyValuePair(Of Long, Long)(linkSheet, linkId)) Then
                            rows.Add(New KeyValuePair(Of Long, Long)(linkSheet, linkId))
                        Else
                            review.Add(New SilaWebRejection(DesktopInvoiceMissingCode, "invoice_ref"))
                        End If
                End Select
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the collected review reasons, or stops early with the blocking ones before any
    ''' write; structural problems are thrown as SilaWebRejection.
    ''' </summary>
    Private Shared Function BranchDocEditLinkedReceipt(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, row As DataRow, user As WebUser, body As JObject, t As DocTarget, post As Boolean, force As Boolean, existing As List(Of KeyValuePair(Of Long, Long))) As List(Of SilaWebRejection)
        Dim reviews As New List(Of SilaWebRejection), h As DataRow = t.Header
        If body Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "body")
        Dim offline As OfflineCapture = OfflineOf(body)
        If offline Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "body.offline")
        ' account_txn is dropped before the Allow check, so a body that carries it is not
        ' rejected.
        body.Remove("account_txn")
        ' Expense-invoice and driver fields are refused with the later code instead of being
        ' applied through this path.
        For Each field As String In {"expense_invoice_ref", "expense_invoice_id", "driver_id", "driver_reservation"}
            If Present(body, field) Then Throw New SilaWebRejection(BranchDocLaterCode, field)
        Next
        Allow(body, "", ReceiptFieldNames(True))
        ResolveHeaderRef(c, tx, row, body, offline, "account_ref")
        ResolveHeaderRef(c, tx, row, body, offline, "party_ref")
        Dim invoiceSheet As Long, invoiceId As Long, links As List(Of KeyValuePair(Of Long, Long)) = Nothing
        BranchDocLinkedWanted(c, tx, row, body, h, existing, reviews, invoiceSheet, invoiceId, links)
        ' Stored values serve as edit defaults; the cash-box column depends on the kind, TreeID_ma
        ' for 8 and TreeID_da for 9.
        Dim defaults As New EditDefaults With {.CostCenterID = CInt(NumberOf(h, "TreeCostID")), .CashBoxID = CInt(NumberOf(h, If(t.Kind = 8, "TreeID_ma", "TreeID_da"))), .DebitCostCenterID = CInt(NumberOf(h, "TreeCostID_ma")), .CreditCostCenterID = CInt(NumberOf(h, "TreeCostID_da")), .CurrencyID = CInt(NumberOf(h, "CurrID")), .Rate = NumberOf(h, "CurrSarf")}
        Dim receiptData As VelratoReceiptEntryDraft = PrepareReceipt(c, tx, user, body, t.Kind, t.SheetID, defaults, reviews)
        TakeDesktopLaneReasons(reviews)
        ' The replay's reasons go to a throwaway list, and its invoice fields are zeroed because
        ' the header link and link rows are written separately below.
        Dim linksBeforeDates As SilaReceiptReplayFields = DesktopReceiptReplay(c, tx, row, body, receiptData, New List(Of SilaWebRejection))
        If linksBeforeDates Is Nothing Then linksBeforeDates = New SilaReceiptReplayFields()
        linksBeforeDates.InvoiceSheetId = 0
        linksBeforeDates.InvoiceId = 0
        linksBeforeDates.ExpenseInvoiceId = 0
        linksBeforeDates.InvoiceLinks = Nothing
        Dim receiptDims As DocDims = DocDimsOf(h), resolvedDims As DocDims = ResolveDimensions(c, tx, user, body, "", receiptDims)
        TakeDesktopLaneReasons(reviews)
        DemandRequiredProject(user, resolvedDims, "project_id", receiptData.DebitAccountId, receiptData.CreditAccountId)
        Dim creditAccountName As String = Nothing
        If body("credit_account_name") IsNot Nothing AndAlso body("credit_account_name").Type = JTokenType.String Then creditAccountName = CStr(body("credit_account_name"))
        Dim reminder As JObject = TryCast(body("reminder"), JObject)
        Dim newReminderDate As Date? = Nothing, newReminderTime As TimeSpan? = Nothing, newReminderNote As String = Nothing
        If reminder IsNot Nothing Then
            If Present(reminder, "date") Then newReminderDate = HeaderDateValue(reminder("date"), "reminder.date", False)
            If Present(reminder, "time") Then newReminderTime = DesktopReminderTime(reminder, "reminder.time")
            If Present(reminder, "note") Then newReminderNote = Text(reminder, "note", 500, "reminder.note")
        End If
        ' The blocking check runs before the first write, so a blocked edit changes nothing beyond
        ' what the caller's savepoint already covers.
        Dim blocking As List(Of SilaWebRejection) = BranchDocBlocking(reviews, force, row)
        If blocking.Count > 0 Then Return blocking
        Dim projectItemQuantity As Decimal = If(resolvedDims.ProjectItemID > 0, SilaProjectItemService.DocumentItemAmount(c, tx, user.ConnectionString, t.SheetID, t.DocumentID, resolvedDims.ProjectItemID), 0D)
        ' The budget amount is converted at the receipt rate and rounded to 3 places; for example,
        ' 100 at rate 3.75 gives 375.000.
        MarkBudgetAlerts(c, tx, {BudgetAlert(user, resolvedDims, "project_item_id", receiptData.DebitAccountId, receiptData.CreditAccountId, Decimal.Round(receiptData.Amount.GetValueOrDefault() * receiptData.CurrSarf, 3), projectItemQuantity)})
        ' A posted receipt is moved out of its posted state before replacement and is posted again
        ' below only when post is true.
        If Not t.Waiting Then BranchDocReceiptState(c, tx, user, t, False)
        Dim result As VelratoReceiptEntrySaveResult = SilaReceiptEntryService.ReplaceWebReceipt(c, tx, t.DocumentID, receiptData, CInt(user.UserNo), linksBeforeDates)
        TagReceipt(c, tx, t.SheetID, t.DocumentID, result.QaidID, resolvedDims, Not receiptDims.IsEmpty)
        Dim receiptDate As Date? = newDateOf(row)
        ' The new date is written to both the receipt and its journal header, so the two stay in
        ' step.
        If receiptDate IsNot Nothing Then VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblEsal SET DocumentDate=@d WHERE EsalID=@e AND DocumentType=@s; UPDATE dbo.TblQaidNo SET DocumentDate=@d WHERE QaidID=@q;",
            "@d", newDateOf(row).Value, "@e", t.DocumentID, "@s", t.SheetID, "@q", result.QaidID)
        ' Each update runs only if its column exists. Reminder fields the body leaves out are
        ' written as NULL, so leaving out a reminder clears any stored one, and a missing credit
        ' account name stores an empty string.
        VelratoStoreRepository.Exec(c, tx, "IF COL_LENGTH(N'dbo.TblEsal',N'TreeName_da') IS NOT NULL EXEC sys.sp_executesql N'UPDATE dbo.TblEsal SET TreeName_da=@n WHERE EsalID=@e AND DocumentType=@s',N'@n nvarchar(max),@e bigint,@s bigint',@n=@n,@e=@e,@s=@s;" &
            "IF COL_LENGTH(N'dbo.TblEsal',N'ReminderDate') IS NOT NULL EXEC sys.sp_executesql N'UPDATE dbo.TblEsal SET ReminderDate=@rd,ReminderTime=@rt,ReminderNote=@rn WHERE EsalID=@e AND DocumentType=@s',N'@rd date,@rt time,@rn nvarchar(max),@e bigint,@s bigint',@rd=@rd,@rt=@rt,@rn=@rn,@e=@e,@s=@s;" &
            "IF COL_LENGTH(N'dbo.TblQaidNo',N'ReminderDate') IS NOT NULL EXEC sys.sp_executesql N'UPDATE dbo.TblQaidNo SET ReminderDate=@rd,ReminderTime=@rt,ReminderNote=@rn WHERE QaidID=@q',N'@rd date,@rt time,@rn nvarchar(max),@q bigint',@rd=@rd,@rt=@rt,@rn=@rn,@q=@q;",
            "@n", If(creditAccountName, ""), "@rd", If(newReminderDate, CObj(DBNull.Value)), "@rt", If(newReminderTime, CObj(DBNull.Value)), "@rn", If(newReminderNote, CObj(DBNull.Value)), "@e", t.DocumentID, "@s", t.SheetID, "@q", result.QaidID)
        ApplyReceiptCurrency(c, tx, receiptData, result, Nothing)
        PreserveReceiptDraft(c, tx, t.SheetID, t.DocumentID, result.QaidID, BaseCurrency(c, tx))
        ' The header link is always overwritten; an invoiceId of 0 clears it.
        VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblEsal SET FatoraType=@t,FatoraID=@f WHERE EsalID=@e AND DocumentType=@s", "@t", invoiceSheet, "@f", invoiceId, "@e", t.DocumentID, "@s", t.SheetID)
        Dim removed As New List(Of KeyValuePair(Of Long, Long))
        ' Link rows change only when the body listed links: pairs no longer listed are deleted and
        ' remembered, and new pairs are deduplicated before insertion.
        If links IsNot Nothing Then
            For Each item As KeyValuePair(Of Long, Long) In existing
                If Not links.Contains(item) Then
                    VelratoStoreRepository.Exec(c, tx, "DELETE FROM dbo.TblEsalAndFatora WHERE EsalID=@e AND EsalDocumentType=@s AND FatoraID=@f AND FatoraDocumentType=@t", "@e", t.DocumentID, "@s", t.SheetID, "@f", item.Value, "@t", item.Key)
                    removed.Add(item)
                End If
            Next
            Dim added As List(Of KeyValuePair(Of Long, Long)) = links.Where(Function(item) Not existing.Contains(item)).Distinct().ToList()
            If added.Count > 0 Then SilaReceiptEntryService.WriteReceiptInvoiceLinks(c, tx, t.DocumentID, t.SheetID, 0L, 0L, 0L, added)
        End If
        If post Then BranchDocReceiptState(c, tx, user, t, True)
        ' Settlement status is refreshed after all link changes, first for the receipt and then
        ' for each invoice that lost its link, so unlinked invoices drop this receipt's
        ' settlement.
        VelratoInvoiceSettlementStatus.RefreshForReceipt(c, tx, t.DocumentID, t.SheetID, True)
        For Each item As KeyValuePair(Of Long, Long) In removed
            VelratoInvoiceSettlementStatus.Refresh(c, tx, item.Value, item.Key, True)
        Next
        ' The caller's target gets the new journal id that the replacement produced.
        t.QaidID = result.QaidID
        Return reviews
    End Function

    ''' <summary>
    ''' Administrators pass at once; anyone else needs a nonzero value in the named column of their
    ''' security group, and the count must be exactly 1. Brackets in the column name are escaped
    ''' before it is placed in the SQL.
    ''' </summary>
    Private Shared Function BranchDocReservationRight(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, user As WebUser, column As String) As Boolean
        If SilaOfflineActor.IsSilaAdministrator(user.UserNo) Then Return True
        Return CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblUser u JOIN dbo.TblSecurity g ON g.GroupNo=u.GroupNo WHERE u.UserNo=@u AND ISNULL(g.[" & If(column, "").Replace("]", "]]") & "],0)<>0", "@u", user.UserNo) = 1
    End Function

End Class
