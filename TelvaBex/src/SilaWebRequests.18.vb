' Implements web-request handlers that delete, edit, post, suspend and lock receipts, journals and
' invoices inside a caller-supplied SqlConnection and SqlTransaction. Most handlers follow one
' path: Allow restricts the body's fields, a Load...Target method reads and row-locks the header
' and checks visibility, classification and permission, then mutability and the concurrency stamp
' are checked before a domain service changes the data. Journal handlers share LoadJournalTarget
' and DemandJournalMutable. Posting, suspending and deleting a journal refresh its balances unless
' SkipBalances says not to, and posting and suspending also recompute each currency's cost.
' HistoryLabel and LockPermissionKey turn request kinds and states into history text and
' permission keys.
Imports System.Data.SqlClient
Imports System.Globalization
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Marks the receipt, its journal header and its journal lines as waiting in one batch. It then
    ''' refreshes the journal's balances and recomputes the cost of every currency found on the
    ''' journal lines. All of this runs in the caller's transaction, so the refresh and recompute
    ''' happen after the flags are set and roll back with them.
    ''' </summary>
    Private Shared Sub PreserveReceiptDraft(
        c As SqlConnection, tx As SqlTransaction, sheet As Long,
        receipt As Long, journal As Long, baseCurrency As Integer)
        ' The receipt update matches both EsalID and DocumentType, so the same EsalID under a
        ' different sheet is left untouched.
        VelratoStoreRepository.Exec(c, tx,
            "UPDATE dbo.TblEsal SET DocumentWait=1 WHERE EsalID=@id AND DocumentType=@s; " &
            "UPDATE dbo.TblQaidNo SET DocumentWait=1 WHERE QaidID=@q; " &
            "UPDATE dbo.TblQaid SET DocumentWait=1 WHERE QaidID=@q;",
            "@id", receipt, "@s", sheet, "@q", journal)
        SilaInventoryAtomicOperations.RefreshJournal(journal, c, tx)
        ' DISTINCT means each currency is recomputed once, even when many lines share it.
        For Each currencyRow As DataRow In VelratoStoreRepository.Table(c, tx,
            "SELECT DISTINCT CurrID FROM dbo.TblQaid WHERE QaidID=@q", "@q", journal).Rows
            SilaInventoryAtomicOperations.RefreshCurrencyCost(
                Convert.ToInt64(NumberOf(currencyRow, "CurrID")), baseCurrency, c, tx)
        Next
    End Sub

    ''' <summary>
    ''' The order of checks is load and lock the target, check it is mutable, check the stamp, then
    ''' delete. Any failed check throws before DeleteWebReceipt runs. The outcome reuses the number
    ''' and QaidID read before deletion.
    ''' </summary>
    Private Shared Function DeleteReceipt(c As SqlConnection, tx As SqlTransaction,
            user As WebUser, body As JObject) As Outcome
        Allow(body, "", ActionFields)
        Dim doc As DocTarget = LoadReceiptTarget(c, tx, user, body, "delete")
        DemandReceiptMutable(c, tx, doc, False)
        DemandStamp(c, tx, "v1_core_receipt_stamp", doc.SheetID, doc.DocumentID, body)
        SilaReceiptEntryService.DeleteWebReceipt(c, tx, doc.SheetID, doc.DocumentID, CInt(user.UserNo))
        Return New Outcome With {.SheetID = doc.SheetID, .DocumentID = doc.DocumentID,
            .DocumentNo = doc.DocumentNo, .QaidID = doc.QaidID, .Posted = True}
    End Function
    ''' <summary>
    ''' Loads a journal header for an action and enforces every access rule before returning it.
    ''' UPDLOCK,HOLDLOCK keeps the header row locked until the transaction ends, and soft-deleted
    ''' headers (Del=1) are treated as absent. Zero rows is a client-facing not-found rejection.
    ''' More than one row throws InvalidOperationException instead, because the sheet and document
    ''' pair is expected to be unique.
    ''' </summary>
    Private Shared Function LoadJournalTarget(c As SqlConnection, tx As SqlTransaction,
            user As WebUser, body As JObject, action As String,
            Optional justSaved As Boolean = False) As DocTarget
        Dim sheetID As Integer = Id(body, "sheet_id", "sheet_id", True)
        Dim documentID As Integer = Id(body, "document_id", "document_id", True)
        Dim dt As DataTable = VelratoStoreRepository.Table(c, tx,
            "SELECT n.*,s.DocumentType AS FormType FROM dbo.TblQaidNo n WITH(UPDLOCK,HOLDLOCK) " &
            "JOIN dbo.TblSheet s ON s.SheetID=n.DocumentType " &
            "WHERE n.DocumentType=@s AND n.DocumentID=@d AND ISNULL(n.Del,0)<>1",
            "@s", sheetID, "@d", documentID)
        If dt.Rows.Count = 0 Then Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
        If dt.Rows.Count > 1 Then Throw New InvalidOperationException("WEB_JOURNAL_IDENTITY")
        Dim h As DataRow = dt.Rows(0)
        DemandBranchVisible(c, tx, user, h)
        DemandClassifiedLevel(user, h)
        ' Only headers whose sheet has form type 11 are accepted here; other form types are
        ' rejected as not available.
        If Convert.ToInt32(NumberOf(h, "FormType")) <> 11 Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "document_id")
        Dim sheetRow As DataRow = Sheet(c, tx, user, sheetID, 11)
        ' justSaved skips DemandFromWeb; PostJournal passes its originKnown flag here for journals
        ' the caller already knows the origin of.
        If Not justSaved Then DemandFromWeb(c, tx, sheetID, documentID, "journal")
        ' The resolver trims and lower-cases the state and returns "" when the catalog has no such
        ' key. The next line then falls back to accounting.journal.<action>. StateAwareKey also
        ' receives whether the header is waiting.
        Dim permissionKey As String = StateAwareKey(
            Function(state As String) As String
                Dim key As String = "accounting.journal." & state.Trim.ToLowerInvariant
                Return If(SilaPermissionCatalog.Find(key) Is Nothing, "", key)
            End Function, action, NumberOf(h, "DocumentWait") = 1D)
        Demand(user, If(permissionKey <> "", permissionKey, "accounting.journal." & action), "kind")
        Dim t As New DocTarget With {.SheetID = sheetID, .DocumentID = documentID,
            .Kind = 11, .Header = h, .SheetRow = sheetRow, .QaidID = Convert.ToInt64(NumberOf(h, "QaidID")),
            .SaveUser = Convert.ToInt64(NumberOf(h, "SaveUser")),
            .ShiftID = Convert.ToInt64(NumberOf(h, "ShiftID")), .Waiting = NumberOf(h, "DocumentWait") = 1D,
            .DocumentNo = Convert.ToString(h("DocumentNo"), CultureInfo.InvariantCulture)}
        DemandOwnerOrManager(user, t.SaveUser, "accounting.journal")
        ' The count is discarded. The query is there to take update locks on every line of this
        ' journal for the rest of the transaction, so later reads and writes of those lines in
        ' this request cannot be raced.
        VelratoStoreRepository.Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblQaid WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@q", "@q", t.QaidID)
        Return t
    End Function
    ''' <summary>
    ''' Only a waiting journal can be changed. A nonzero QaidDon means the document is locked, and
    ''' its shift must still be open. SuspendJournal does its own checks instead, because it works
    ''' on posted journals.
    ''' </summary>
    Private Shared Sub DemandJournalMutable(c As SqlConnection, tx As SqlTransaction, t As DocTarget)
        If Not t.Waiting Then Throw New SilaWebRejection("WEB_EDIT_POSTED_IN_DESKTOP", "document_id")
        If NumberOf(t.Header, "QaidDon") <> 0D Then Throw New SilaWebRejection(BranchDocLockedCode, "document_id")
        DemandShiftOpen(c, tx, t.ShiftID)
    End Sub
    ''' <summary>
    ''' The update path is: load and check the target, build a draft, resolve dimensions, replace
    ''' the lines, tag them, and optionally post in the same transaction.
    ''' </summary>
    Private Shared Function UpdateJournal(c As SqlConnection, tx As SqlTransaction,
            user As WebUser, body As JObject) As Outcome
        Allow(body, "", WithTarget(JournalFields, New String() {}))
        Dim doc As DocTarget = LoadJournalTarget(c, tx, user, body, "edit", False)
        DemandClassifiedEditTarget(user, doc)
        DemandJournalMutable(c, tx, doc)
        DemandStamp(c, tx, "v1_core_journal_stamp", doc.SheetID, doc.DocumentID, body)
        ' The first existing line by IDNumber supplies the tree cost, currency and currency rate
        ' carried into the new draft. A journal with no lines passes zeros instead.
        Dim existing As DataTable = VelratoStoreRepository.Table(c, tx,
            "SELECT TOP(1) ISNULL(TreeCostID,0) TreeCostID,ISNULL(CurrID,0) CurrID,ISNULL(CurrSarf,0) CurrSarf " &
            "FROM dbo.TblQaid WHERE QaidID=@q ORDER BY IDNumber", "@q", doc.QaidID)
        Dim remoteTreeID As Integer = If(existing.Rows.Count = 0, 0, CInt(NumberOf(existing.Rows(0), "TreeCostID")))
        Dim draft As SilaJournalEntryDraft = If(existing.Rows.Count = 0,
            PrepareJournal(c, tx, user, body, doc.SheetID, remoteTreeID, 0, 0D),
            PrepareJournal(c, tx, user, body, doc.SheetID, remoteTreeID,
                CInt(NumberOf(existing.Rows(0), "CurrID")), NumberOf(existing.Rows(0), "CurrSarf")))
        ' The header's current branch is the starting point that ResolveDimensions may override
        ' from the body.
        Dim current As New DocDims With {.BranchID = Convert.ToInt64(NumberOf(doc.Header, "BranchID"))}
        Dim dims As DocDims = ResolveDimensions(c, tx, user, body, "", current)
        ' The project/item pairs are collected before ReplaceWebJournal rewrites the lines, so
        ' they reflect the journal as it was before this edit.
        Dim existingPairs As New HashSet(Of String)(StringComparer.Ordinal)
        For Each pairRow As DataRow In VelratoStoreRepository.Table(c, tx,
            "SELECT DISTINCT ISNULL(ProjectID,0) P,ISNULL(ProjectItemID,0) I " &
            "FROM dbo.TblQaid WHERE QaidID=@q", "@q", doc.QaidID).Rows
            existingPairs.Add(PairKey(Convert.ToInt64(NumberOf(pairRow, "P")),
                Convert.ToInt64(NumberOf(pairRow, "I"))))
        Next
        Dim lineDims As List(Of DocDims) = JournalLineDims(c, tx, user, body, dims, draft, existingPairs)
        Dim response As SilaJournalEntrySaveResult = VelratoJournalEntryService.ReplaceWebJournal(
            c, tx, CInt(doc.QaidID), doc.DocumentID, draft, CInt(user.UserNo))
        ' The last argument is True when the header already had a branch or any old line had a
        ' nonzero project or item. For example, a header with BranchID 0 whose lines all have
        ' project 0 and item 0 yields only PairKey(0, 0), so it is False.
        TagJournal(c, tx, doc.QaidID, dims.BranchID, lineDims,
            current.BranchID > 0 OrElse existingPairs.Any(
                Function(pair) pair <> PairKey(0, 0)))
        ' AndAlso short-circuits, so PostSavedJournal runs only when the body asks to post. Posted
        ' then reflects that call's own result.
        Dim posted As Boolean = JournalIntentPost(body) AndAlso
            PostSavedJournal(c, tx, user, doc.SheetID, doc.DocumentID).Posted
        ' The number and QaidID come from the replace result, not from the header read before the
        ' edit.
        Return New Outcome With {.SheetID = doc.SheetID, .DocumentID = doc.DocumentID,
            .DocumentNo = response.DocumentNo, .QaidID = response.QaidID, .Posted = posted}
    End Function
    ''' <summary>
    ''' Soft-deletes a waiting, unlocked journal. A non-empty return from SoftDeleteWithin means the
    ''' delete did not apply, and it is reported as a concurrent change.
    ''' </summary>
    Private Shared Function DeleteJournal(c As SqlConnection, tx As SqlTransaction,
            user As WebUser, body As JObject) As Outcome
        Allow(body, "", ActionFields)
        Dim doc As DocTarget = LoadJournalTarget(c, tx, user, body, "delete", False)
        DemandJournalMutable(c, tx, doc)
        DemandStamp(c, tx, "v1_core_journal_stamp", doc.SheetID, doc.DocumentID, body)
        If SilaQaidDocumentCommandService.SoftDeleteWithin(c, tx, doc.QaidID) <> "" _
                Then Throw New SilaWebRejection("WEB_DOCUMENT_CHANGED", "document_id")
        If Not SkipBalances(c, tx) Then SilaInventoryAtomicOperations.RefreshJournal(doc.QaidID, c, tx)

        Return New Outcome With {.SheetID = doc.SheetID, .DocumentID = doc.DocumentID,
            .DocumentNo = doc.DocumentNo, .QaidID = doc.QaidID, .Posted = True}
    End Function
    ''' <summary>
    ''' Moves a posted invoice or manufacturing document back to waiting. A document that is already
    ''' waiting is rejected as changed. The work then branches by kind: manufacturing goes through
    ''' the posting service as the web user, kinds 1 to 3 go through SuspendWithin, kinds 5, 13, 17
    ''' and 18 get a direct flag update, and the rest go through the legacy unpost path.
    ''' </summary>
    Private Shared Function SuspendInvoice(c As SqlConnection, tx As SqlTransaction,
            user As WebUser, body As JObject) As Outcome
        Allow(body, "", ActionFields)
        Dim doc As DocTarget = If(IsManufacturingRequest(c, tx, body),
            LoadManufacturingTarget(c, tx, user, body, "cancel"),
            LoadInvoiceTarget(c, tx, user, body, "cancel"))
        DemandInvoiceMutable(c, tx, doc, False)
        DemandStamp(c, tx, "v1_core_invoice_stamp", doc.SheetID, doc.DocumentID, body)
        If doc.Waiting Then Throw New SilaWebRejection("WEB_DOCUMENT_CHANGED", "document_id")
        ' Kind 14 skips the web-posting check because it goes through the manufacturing posting
        ' below, run as the web user.
        If doc.Kind <> 14 AndAlso Not CanPostFromWeb(c, tx, doc.Kind, doc.SheetID) _
            Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "kind")
        If doc.Kind = 14 Then
            RunAsWebUser(c, tx, user, user.ConnectionString,
                Sub()
                    ' Posted (0) back to waiting (1), against the snapshot and the valuation
                    ' preview read in this transaction.
                    Dim unpost = ManufacturingRequest(c, tx, user, doc, 0, 1,
                        VelratoManufacturingWebPosting.DocumentSnapshot(c, tx, doc.DocumentID, doc.SheetID), Nothing)
                    unpost.RevaluationPreviewToken = VelratoManufacturingWebPosting.Preview(c, tx, doc.DocumentID, doc.SheetID, False, unpost.CostAsLastPurchase).Snapshot
                    VelratoManufacturingWebPosting.Save(c, tx, unpost)
                End Sub, "WEB_MANUFACTURING_REJECTED")
        ElseIf doc.Kind = 1 OrElse doc.Kind = 2 OrElse doc.Kind = 3 Then
            VelratoInvoiceDocumentLifecycleService.SuspendWithin(
                c, tx, doc.DocumentID, doc.SheetID, user.UserNo)
        ElseIf doc.Kind = 5 OrElse doc.Kind = 13 OrElse doc.Kind = 17 OrElse doc.Kind = 18 Then
            ' Sets waiting and records the editing user, date and time. CONVERT style 108 yields
            ' the time as hh:mm:ss.
            VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblFatora SET DocumentWait=1,EditUser=@u,EditDate=GETDATE(),EditTime=CONVERT(varchar(8),GETDATE(),108) WHERE FatoraID=@d AND DocumentType=@s",
                "@u", user.UserNo, "@d", doc.DocumentID, "@s", doc.SheetID)
        Else
            SilaInvoiceEntryService.UnpostWebLegacyDocument(
                c, tx, doc.SheetID, doc.DocumentID, CInt(user.UserNo))
        End If
        ' The backdated-cost notification runs only for kinds handled by SuspendWithin or
        ' UnpostWebLegacyDocument. Any exception it throws is swallowed, so a failed notification
        ' never undoes the suspension.
        If doc.Kind <> 14 AndAlso doc.Kind <> 5 AndAlso doc.Kind <> 13 AndAlso
           doc.Kind <> 17 AndAlso doc.Kind <> 18 Then
            Try
                SilaBackdatedCostReplay.NotifySaved(c.ConnectionString, doc.DocumentID, doc.SheetID, user.UserNo)
            Catch
            End Try
        End If
        Return New Outcome With {.State = "done", .SheetID = doc.SheetID, .DocumentID = doc.DocumentID,
            .DocumentNo = doc.DocumentNo, .QaidID = doc.QaidID, .Posted = False}
    End Function

    ''' <summary>
    ''' post=True approves and post=False cancels. The document's waiting flag must equal post:
    ''' approving needs a waiting receipt, and cancelling needs a posted one, otherwise it is
    ''' rejected as changed. The permission check is handed to TransitionWithin as a callback, so it
    ''' can be judged against the posting context the lifecycle builds.
    ''' </summary>
    Private Shared Function ChangeReceiptState(
            c As SqlConnection, tx As SqlTransaction, user As WebUser,
            body As JObject, post As Boolean) As Outcome
        Allow(body, "", ActionFields)
        Dim action As String = If(post, "approve", "cancel")
        Dim doc As DocTarget = LoadReceiptTarget(c, tx, user, body, action)
        DemandReceiptMutable(c, tx, doc, False)
        DemandStamp(c, tx, "v1_core_receipt_stamp", doc.SheetID, doc.DocumentID, body)
        If doc.Waiting <> post Then Throw New SilaWebRejection("WEB_DOCUMENT_CHANGED", "document_id")
        Dim permissionKey As String =
            SilaPermissionCatalog.ReceiptPermissionKey(doc.Kind, action)
        SilaReceiptLifecycle.TransitionWithin(
            c, tx, doc.DocumentID, doc.SheetID, doc.Kind,
            If(post, 1, 0), user.UserNo, BaseCurrency(c, tx),
            Function(postingContext) user.CanContext(permissionKey, postingContext))
        Return New Outcome With {.State = "done", .SheetID = doc.SheetID,
            .DocumentID = doc.DocumentID, .DocumentNo = doc.DocumentNo,
            .QaidID = doc.QaidID, .Posted = post}
    End Function

    ''' <summary>
    ''' Suspends a posted journal. It does not use DemandJournalMutable, which requires a waiting
    ''' document. Instead it checks the stamp, the open shift and the lock flag itself, in that
    ''' order.
    ''' </summary>
    Private Shared Function SuspendJournal(c As SqlConnection, tx As SqlTransaction,
            user As WebUser, body As JObject) As Outcome
        Allow(body, "", ActionFields)
        Dim doc As DocTarget = LoadJournalTarget(c, tx, user, body, "cancel", False)
        If doc.Waiting Then Throw New SilaWebRejection("WEB_DOCUMENT_CHANGED", "document_id")
        DemandStamp(c, tx, "v1_core_journal_stamp", doc.SheetID, doc.DocumentID, body)
        DemandShiftOpen(c, tx, doc.ShiftID)
        If NumberOf(doc.Header, "QaidDon") <> 0D Then Throw New SilaWebRejection(BranchDocLockedCode, "document_id")
        ' State 1 is passed to SetPostingStateWithin here, and PostJournalTarget passes 0. A
        ' non-empty return means the state change did not apply.
        If SilaQaidDocumentCommandService.SetPostingStateWithin(
            c, tx, doc.QaidID, doc.SheetID, 1, user.UserNo) <> "" Then
            Throw New SilaWebRejection("WEB_DOCUMENT_CHANGED", "document_id")
        End If
        If Not SkipBalances(c, tx) Then SilaInventoryAtomicOperations.RefreshJournal(doc.QaidID, c, tx)
        ' Costs are recomputed for each distinct currency on the non-deleted lines after the
        ' posting state changes.
        For Each currency As DataRow In VelratoStoreRepository.Table(c, tx,
            "SELECT DISTINCT CurrID FROM dbo.TblQaid WHERE QaidID=@q AND ISNULL(Del,0)<>1",
            "@q", doc.QaidID).Rows
            SilaReceiptEntryService.RecalculateCurrencyCost(
                c, tx, Convert.ToInt32(NumberOf(currency, "CurrID")), BaseCurrency(c, tx))
        Next
        Return New Outcome With {.State = "done", .SheetID = doc.SheetID, .DocumentID = doc.DocumentID,
            .DocumentNo = doc.DocumentNo, .QaidID = doc.QaidID, .Posted = False}
    End Function
    ''' <summary>
    ''' Runs the full origin check through LoadJournalTarget by passing originKnown=False.
    ''' </summary>
    Private Shared Function PostJournal(c As SqlConnection, tx As SqlTransaction,
            user As WebUser, body As JObject) As Outcome
        Return PostJournal(c, tx, user, body, False)
    End Function
    Private Shared Function PostJournal(c As SqlConnection, tx As SqlTransaction,
            user As WebUser, body As JObject, originKnown As Boolean) As Outcome
        Allow(body, "", ActionFields)
        Dim doc As DocTarget = LoadJournalTarget(c, tx, user, body, "approve", originKnown)
        DemandJournalMutable(c, tx, doc)
        DemandStamp(c, tx, "v1_core_journal_stamp", doc.SheetID, doc.DocumentID, body)
        Return PostJournalTarget(c, tx, user, doc)
    End Function
    ''' <summary>
    ''' Before posting, the journal needs at least two non-deleted lines, and the sums of ma and da
    ''' must be equal. For example, lines of ma 150 / da 0 and ma 0 / da 150 pass, while a single
    ''' line or totals of 150 and 149 are rejected.
    ''' </summary>
    Private Shared Function PostJournalTarget(c As SqlConnection, tx As SqlTransaction,
            user As WebUser, t As DocTarget) As Outcome
        Dim totals As DataRow = VelratoStoreRepository.Table(c, tx,
            "SELECT COUNT(*) N,ISNULL(SUM(ma),0) Ma,ISNULL(SUM(da),0) Da," &
            "ISNULL(SUM(Currma),0) CMa,ISNULL(SUM(Currda),0) CDa," &
            "ISNULL(SUM(CASE WHEN ISNULL(CurrID,0)<>@base THEN 1 ELSE 0 END),0) ForeignLines " &
            "FROM dbo.TblQaid WHERE QaidID=@q AND ISNULL(Del,0)<>1",
            "@q", t.QaidID, "@base", BaseCurrency(c, tx)).Rows(0)
        If Convert.ToInt32(totals("N"), CultureInfo.InvariantCulture) < 2 Then Throw New SilaWebRejection("WEB_LINES_REQUIRED", "lines")
        If Convert.ToDecimal(totals("Ma"), CultureInfo.InvariantCulture) <> Convert.ToDecimal(totals("Da"), CultureInfo.InvariantCulture) _
                Then Throw New SilaWebRejection("WEB_JOURNAL_NOT_BALANCED", "lines")
        ' A shift from OpenShift is written only to a header with no shift yet, so an existing
        ' ShiftID is kept.
        Dim sh As Long = OpenShift(c, tx, user, Nothing)
        If sh > 0 Then VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblQaidNo SET ShiftID=@sh WHERE QaidID=@q AND ISNULL(ShiftID,0)=0", "@sh", sh, "@q", t.QaidID)
        Dim postingStateError As String =
            SilaQaidDocumentCommandService.SetPostingStateWithin(
                c, tx, t.QaidID, t.SheetID, 0, user.UserNo)
        ' NO_PERSISTED_LINES gets its own lines-required rejection; any other non-empty error is
        ' reported as a concurrent change.
        If postingStateError = "NO_PERSISTED_LINES" Then Throw New SilaWebRejection("WEB_LINES_REQUIRED", "lines")
        If postingStateError <> "" Then Throw New SilaWebRejection("WEB_DOCUMENT_CHANGED", "document_id")
        If Not SkipBalances(c, tx) Then SilaInventoryAtomicOperations.RefreshJournal(t.QaidID, c, tx)
        ' ISNULL maps lines with no currency to 0, so they are recalculated under currency 0.
        For Each currValue As DataRow In VelratoStoreRepository.Table(c, tx,
            "SELECT DISTINCT ISNULL(CurrID,0) CurrID FROM dbo.TblQaid WHERE QaidID=@q AND ISNULL(Del,0)<>1",
            "@q", t.QaidID).Rows
            SilaReceiptEntryService.RecalculateCurrencyCost(c, tx, Convert.ToInt32(currValue("CurrID"), CultureInfo.InvariantCulture), BaseCurrency(c, tx))
        Next

        Return New Outcome With {.SheetID = t.SheetID, .DocumentID = t.DocumentID,
            .DocumentNo = t.DocumentNo, .QaidID = t.QaidID, .Posted = True}
    End Function

    ''' <summary>
    ''' Locks or unlocks a posted document by flipping QaidDon on its journal header. The family
    ''' picks which header table is read and row-locked, and which permission key and stamp surface
    ''' apply. The journal family uses TblQaidNo directly with kind 11.
    ''' </summary>
    Private Shared Function ChangeDocumentLock(
            c As SqlConnection, tx As SqlTransaction, user As WebUser,
            body As JObject, family As String, lock As Boolean) As Outcome
        Allow(body, "", ActionFields)
        Dim sheetID As Integer = Id(body, "sheet_id", "sheet_id", True)
        Dim documentID As Integer = Id(body, "document_id", "document_id", True)
        Dim header As DataRow
        Dim kindSheet As Integer
        Dim permissionKey As String
        Dim stampSurface As String
        Select Case family
            Case LockFamilyInvoice
                Dim dt As DataTable = VelratoStoreRepository.Table(c, tx,
                    "SELECT f.*,s.DocumentType AS FormType FROM dbo.TblFatora f WITH(UPDLOCK,HOLDLOCK) " &
                    "JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.FatoraID=@d AND f.DocumentType=@s",
                    "@d", documentID, "@s", sheetID)
                ' The invoice query does not filter on Del, so a deleted invoice is rejected here
                ' as not found, as are zero or multiple rows.
                If dt.Rows.Count <> 1 OrElse NumberOf(dt.Rows(0), "Del") = 1D _
                    Then Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
                header = dt.Rows(0)
                DemandBranchVisible(c, tx, user, header)
                DemandClassifiedLevel(user, header)
                DemandInvoiceVisible(c, tx, user, header)
                kindSheet = Convert.ToInt32(NumberOf(header, "FormType"))
                permissionKey = LockPermissionKey(
                    Function(state As String) "accounting.invoice." & state &
                        "." & kindSheet.ToString(CultureInfo.InvariantCulture), lock)
                stampSurface = "v1_core_invoice_stamp"
            Case LockFamilyReceipt
                Dim dt As DataTable = VelratoStoreRepository.Table(c, tx,
                    "SELECT e.*,s.DocumentType AS FormType FROM dbo.TblEsal e WITH(UPDLOCK,HOLDLOCK) " &
                    "JOIN dbo.TblSheet s ON s.SheetID=e.DocumentType " &
                    "WHERE e.EsalID=@d AND e.DocumentType=@s AND ISNULL(e.Del,0)<>1",
                    "@d", documentID, "@s", sheetID)
                If dt.Rows.Count <> 1 _
                    Then Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
                header = dt.Rows(0)
                DemandBranchVisible(c, tx, user, header)
                DemandClassifiedLevel(user, header)
                kindSheet = Convert.ToInt32(NumberOf(header, "FormType"))
                permissionKey = LockPermissionKey(
                    Function(state As String) "accounting.receipt." & state &
                        "." & kindSheet.ToString(CultureInfo.InvariantCulture), lock)
                stampSurface = "v1_core_receipt_stamp"
            Case Else
                Dim dt As DataTable = VelratoStoreRepository.Table(c, tx,
                    "SELECT n.*,s.DocumentType AS FormType FROM dbo.TblQaidNo n WITH(UPDLOCK,HOLDLOCK) " &
                    "JOIN dbo.TblSheet s ON s.SheetID=n.DocumentType " &
                    "WHERE n.DocumentType=@s AND n.DocumentID=@d AND ISNULL(n.Del,0)<>1",
                    "@s", sheetID, "@d", documentID)
                If dt.Rows.Count <> 1 _
                    Then Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
                header = dt.Rows(0)
                DemandBranchVisible(c, tx, user, header)
                DemandClassifiedLevel(user, header)
                ' Unlike the invoice and receipt resolvers, the journal resolver returns "" for
                ' keys missing from the catalog. This is what can make permissionKey empty below.
                kindSheet = 11
                permissionKey = LockPermissionKey(
                    Function(state As String) If(SilaPermissionCatalog.Find("accounting.journal." & state) IsNot Nothing,
                        "accounting.journal." & state, ""), lock)
                stampSurface = "v1_core_journal_stamp"
        End Select
        ' No xxx.lock / xxx.unlock in permission catalog ⇒
        ' ChangeDocumentLock makes no sense, treat as kind-not-available.
        If permissionKey = "" Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "kind")
        Demand(user, permissionKey, "kind")
        DemandStamp(c, tx, stampSurface, sheetID, documentID, body)
        ' Only posted documents (DocumentWait=0) can be locked or unlocked.
        If NumberOf(header, "DocumentWait") <> 0D Then
            Throw New SilaWebRejection("WEB_DOCUMENT_WAITING", "document_id")
        End If
        Dim qaidID As Long = Convert.ToInt64(NumberOf(header, "QaidID"))
        ' The lock flag lives on the journal header, so a document without a positive QaidID has
        ' nothing to lock.
        If qaidID <= 0 Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "document_id")
        ' Atomic flip + count, single RTT. Aborts if the cursor's view of
        ' `QaidDon` is stale (someone else toggled the lock between read
        ' and UPDATE) — About state-mismatch.
        Dim targetLock As Integer = If(lock, 1, 0)
        ' The update matches only rows still in the opposite state. For example, locking requires
        ' QaidDon 0 (or NULL) and sets it to 1, and unlocking requires 1 and sets it to 0.
        Dim sourceLock As Integer = If(lock, 0, 1)
        Dim affected As Integer = Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx,
            "DECLARE @n TABLE(QaidID bigint NOT NULL); " &
            "UPDATE dbo.TblQaidNo SET QaidDon=@t OUTPUT INSERTED.QaidID INTO @n " &
            "WHERE QaidID=@q AND ISNULL(Del,0)<>1 AND ISNULL(QaidDon,0)=@e; " &
            "SELECT COUNT(*) FROM @n;",
            "@t", targetLock, "@q", qaidID, "@e", sourceLock), CultureInfo.InvariantCulture)
        If affected <> 1 _
            Then Throw New SilaWebRejection("WEB_DOCUMENT_CHANGED", "document_id")
        ' Some header tables may lack a DocumentNo column, in which case the number is returned as
        ' "".
        Dim documentNo As String = Convert.ToString(
            If(header.Table.Columns.Contains("DocumentNo"), header("DocumentNo"), ""),
            CultureInfo.InvariantCulture)
        Return New Outcome With {.State = "done", .SheetID = sheetID, .DocumentID = documentID,
            .DocumentNo = documentNo, .QaidID = qaidID, .Posted = True,
            .HistoryText = If(lock, "قفل مستند", "فتح قفل مستند"),
            .HistoryWasf = If(lock, "قفل المستند [ ", "فتح قفل المستند [ ") & documentNo &
                " ] من سيلا ويب"}
    End Function

    ''' <summary>
    ''' When locking, the result is the "lock" key. When unlocking, the "unlock" key is used only if
    ''' it is non-empty and in the catalog; otherwise the "lock" key applies. For example, with
    ''' kindSheet 4 and no accounting.invoice.unlock.4 in the catalog, unlocking demands
    ''' accounting.invoice.lock.4.
    ''' </summary>
    Private Shared Function LockPermissionKey(
            resolve As Func(Of String, String), lock As Boolean) As String
        If lock Then Return resolve("lock")
        Dim unlockKey As String = resolve("unlock")
        Return If(unlockKey <> "" AndAlso
                SilaPermissionCatalog.Find(unlockKey) IsNot Nothing,
            unlockKey, resolve("lock"))
    End Function

    ''' <summary>
    ''' The checks run in order: update kinds, delete kinds, the two approve kinds, any kind ending
    ''' in ".cancel", journal.post, and finally the save labels chosen by posted. The first match
    ''' wins.
    ''' </summary>
    Private Shared Function HistoryLabel(kind As String, posted As Boolean) As String
        If UpdateKinds.Contains(kind) Then Return If(posted, "تعديل واعتماد من سيلا ويب", "تعديل معلّق من سيلا ويب")
        If DeleteKinds.Contains(kind) Then Return "حذف من سيلا ويب"
        If String.Equals(kind, "invoice.approve", StringComparison.Ordinal) OrElse String.Equals(kind, "receipt.approve", StringComparison.Ordinal) Then Return "ترحيل من سيلا ويب"
        If kind.EndsWith(".cancel", StringComparison.Ordinal) Then Return "تعليق من سيلا ويب"
        If String.Equals(kind, "journal.post", StringComparison.Ordinal) Then Return "ترحيل من سيلا ويب"
        Return If(posted, "حفظ واعتماد من سيلا ويب", "حفظ معلّق من سيلا ويب")
    End Function

    ''' <summary>
    ''' Builds the accounting.financialtxn permission key for an action by plain concatenation.
    ''' </summary>
    Private Shared Function FinancialTxnKey(action As String) As String
        Return "accounting.financialtxn." & action
    End Function
End Class
