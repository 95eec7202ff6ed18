' Handles invoice entry driven by chat messages and callbacks, and repairs the journal of a
' production receipt after its prices change. TryProcessMessage sends incoming text to one of four
' places: a template, a pending draft, an approval flow or a new draft. While a draft waits for
' input, item lists go through TryProcessItemsInput. It reads the draft back from the chat's
' latest pending session, then either asks again or passes the draft to ContinueDraft. Pending
' state lives in SilaAiSessionStore per chat, with the draft stored as plan JSON and the field
' being waited on recorded as the pending entity type. The repricing part runs inside the caller's
' connection and transaction and does one of two things. It rebuilds the receipt journal, or, when
' the existing journal has a nonzero QaidDon, it adds a pending adjustment journal for the price
' difference.
Imports Newtonsoft.Json

Partial Public NotInheritable Class SilaInvoiceEntryService

    ''' <summary>
    ''' The three short codes are accepted by IsShortInvoiceItemCreateCallbackAction and mapped back
    ''' to the full invoice_item_create_* action names by ExpandShortInvoiceItemCreateAction, so a
    ''' change here affects both.
    ''' </summary>
    Private Const ItemCreateConfirmShortAction As String = "icc"
    Private Const ItemCreateEditShortAction As String = "ice"
    Private Const ItemCreateCancelShortAction As String = "icx"
    Private Const DesktopTotalsTolerance As Decimal = 0.005D
    Private Shared ReadOnly CarStatusKinds As Integer() = New Integer() {1, 3, 5, 17, 14, 13, 18, 15}

#Region " repricing journal "
    ''' <summary>
    ''' Result of RebuildPostedReceiptJournalAfterRepricing: None when nothing was done, Rebuilt
    ''' when the journal was replaced, and LockedPending when a nonzero QaidDon led to a pending
    ''' adjustment journal instead.
    ''' </summary>
    Friend Enum VelratoOrderRepricingJournalOutcome
        None = 0
        Rebuilt = 1
        LockedPending = 2
    End Enum

    ''' <summary>
    ''' يعيد بناء قيد استلام الإنتاج القائم بعد تغيّر أسعار الأصناف في نفس المصدر.
    ''' </summary>
    Friend Shared Function RebuildPostedReceiptJournalAfterRepricing(
            con As System.Data.SqlClient.SqlConnection,
            tx As System.Data.SqlClient.SqlTransaction,
            sheetId As Integer,
            fatoraId As Integer,
            actor As Integer) As VelratoOrderRepricingJournalOutcome

        ' The posting lock is taken before anything is read, so the context and QaidDon checks
        ' below are made while it is held.
        SilaInventoryAtomicOperations.AcquireInvoicePostingLock(con, tx)

        Dim ctx = LoadApprovalContextForUpdate(
            con,
            tx,
            New SilaInvoiceApprovalDraft() With {.FatoraID = fatoraId, .SheetId = sheetId})
        ' Only form type 16 is handled here; a missing context or any other type returns None,
        ' whereas the Friend InsertRepricingPendingAdjustment throws in the same case.
        If ctx Is Nothing OrElse ctx.MainFormType <> 16 Then Return VelratoOrderRepricingJournalOutcome.None

        ' Documents still waiting (DocumentWait = 1), and documents for which
        ' ShouldCreateInvoiceQaid answers no, are not rebuilt.
        If ctx.DocumentWait = 1 OrElse Not ShouldCreateInvoiceQaid(ctx) Then
            Return VelratoOrderRepricingJournalOutcome.None
        End If

        ' Target in local currency, rounded to 3 decimals: Total 100 at CurrSarf 3.75 gives
        ' 375.000. A zero or negative result, for example with CurrSarf 0, means nothing is
        ' rebuilt.
        Dim targetTotal = Decimal.Round(ctx.Total * ctx.CurrSarf, 3)
        If targetTotal <= 0D Then Return VelratoOrderRepricingJournalOutcome.None

        ' A nonzero QaidDon on the current header blocks rewriting it; the difference goes into a
        ' separate pending journal and the old one stays. With no existing journal (QaidID 0) this
        ' check is skipped and a fresh journal is built.
        If ctx.QaidID > 0 Then
            Dim donDebit = ToDecimal(ScalarWithin(con, tx,
                "SELECT ISNULL(QaidDon,0) FROM TblQaidNo WHERE QaidID=@qaid_id",
                New System.Data.SqlClient.SqlParameter("@qaid_id", System.Data.SqlDbType.Int) With {.Value = ctx.QaidID}))
            If donDebit <> 0D Then
                InsertRepricingPendingAdjustment(con, tx, ctx, actor)
                Return VelratoOrderRepricingJournalOutcome.LockedPending
            End If
        End If

        ' Old rows are removed before the new header and lines are written. If validation or an
        ' insert fails after this point, the deletion stands unless the caller rolls back tx.
        DeleteInvoiceQaidRows(con, tx, ctx.FatoraID, ctx.SheetId, ctx.QaidID, True)

        ' The lines below and the refresh use the id returned here, not ctx.QaidID.
        Dim newQaidId = EnsureApprovalQaidNo(con, tx, ctx, actor, DateTime.Now)
        ' All lines are built and validated before the first insert, so a validation failure
        ' writes none of the new rows.
        Dim lines = BuildApprovalQaidLines(ctx)
        ValidateQaidLines(lines)
        For Each line In lines
            InsertInvoiceQaidRow(
                con, tx, newQaidId, ctx.SheetId, ctx.FatoraID, line.TreeID, ctx.TreeCostID,
                line.Ma, line.Da, line.CurrMa, line.CurrDa, ctx.CurrID, ctx.CurrSarf, line.Note)
        Next

        ' The refresh runs only after every line is inserted, so it sees the complete journal.
        SilaInventoryAtomicOperations.RefreshJournal(newQaidId, con, tx)
        Return VelratoOrderRepricingJournalOutcome.Rebuilt
    End Function

    ''' <summary>
    ''' يسجل فرق إعادة التسعير على حساب مخزن الاستلام بقيد معلّق عند قفل قيد الاستلام القديم.
    ''' </summary>
    Friend Shared Sub InsertRepricingPendingAdjustment(
            con As System.Data.SqlClient.SqlConnection,
            tx As System.Data.SqlClient.SqlTransaction,
            sheetId As Integer,
            fatoraId As Integer,
            actor As Integer)

        ' Entry for callers holding only ids. It loads the context itself, takes no posting lock,
        ' and throws for a missing context or a form type other than 16.
        Dim ctx = LoadApprovalContextForUpdate(
            con,
            tx,
            New SilaInvoiceApprovalDraft() With {.FatoraID = fatoraId, .SheetId = sheetId})
        If ctx Is Nothing OrElse ctx.MainFormType <> 16 Then
            Throw New InvalidOperationException("مستند التسوية ليس استلام إنتاج.")
        End If
        ' Same skip rules as the rebuild path: waiting documents, and documents that need no
        ' journal, return silently.
        If ctx.DocumentWait = 1 OrElse Not ShouldCreateInvoiceQaid(ctx) Then Return
        InsertRepricingPendingAdjustment(con, tx, ctx, actor)
    End Sub

    Private Shared Sub InsertRepricingPendingAdjustment(
            con As System.Data.SqlClient.SqlConnection,
            tx As System.Data.SqlClient.SqlTransaction,
            ctx As SilaInvoiceApprovalContext,
            actor As Integer)

        ' The store account falls back to the first stock share's TreeID when the context has
        ' none. RequireTree then rejects an account that is still unset, and nothing is written
        ' before both accounts pass.
        Dim storeTreeId As Integer = ctx.StoreTreeID
        If storeTreeId <= 0 AndAlso ctx.StockShares IsNot Nothing AndAlso ctx.StockShares.Count > 0 Then
            storeTreeId = CInt(ctx.StockShares(0).TreeID)
        End If
        RequireTree(storeTreeId, "حساب مخزن استلام الإنتاج غير مضبوط.")
        RequireTree(ctx.AccountId, "الحساب المقابل لاستلام الإنتاج غير محدد.")

        ' currentDebit has two parts: the debit total of all rows in the existing journal, plus
        ' the net store-account movement of earlier adjustment journals for the same document.
        Dim targetDebit = Decimal.Round(ctx.Total * ctx.CurrSarf, 3)
        Dim currentDebit As Decimal = 0D
        If ctx.QaidID > 0 Then
            currentDebit = ToDecimal(ScalarWithin(con, tx,
                "SELECT ISNULL(SUM(ISNULL(ma,0)),0) FROM TblQaid WHERE QaidID=@qaid_id",
                New System.Data.SqlClient.SqlParameter("@qaid_id", System.Data.SqlDbType.Int) With {
                    .Value = ctx.QaidID}))
        End If
        ' Earlier adjustments are found by document type and id, by the store account and by the
        ' note prefix this method writes below, so changing that note text would stop them being
        ' counted. The existing journal is excluded by id, and Math.Max turns a negative id into
        ' 0.
        currentDebit += ToDecimal(ScalarWithin(con, tx,
            "SELECT ISNULL(SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)),0) FROM TblQaid q JOIN TblQaidNo n ON n.QaidID=q.QaidID WHERE n.DocumentType=" & ctx.SheetId.ToString(System.Globalization.CultureInfo.InvariantCulture) & " AND n.DocumentID=" & ctx.FatoraID.ToString(System.Globalization.CultureInfo.InvariantCulture) & " AND n.QaidID<>@qaid_id AND ISNULL(n.Del,0)=0 AND ISNULL(q.Del,0)=0 AND q.TreeID=" & storeTreeId.ToString(System.Globalization.CultureInfo.InvariantCulture) & " AND n.QaidNote LIKE N'تسوية تسعير استلام إنتاج%'",
            New System.Data.SqlClient.SqlParameter("@qaid_id", System.Data.SqlDbType.Int) With {
                .Value = Math.Max(0, ctx.QaidID)}))

        ' Worked case: a target of 375.000 against an existing debit of 350 plus a prior
        ' adjustment of +10 gives a diff of 15.000, so an adjustment of 15 is written. A diff of
        ' 0.008 in either direction is ignored under the 0.01 tolerance.
        Dim diff = Decimal.Round(targetDebit - currentDebit, 3)
        If Math.Abs(diff) <= 0.01D Then Return

        Dim note = "تسوية تسعير استلام إنتاج رقم " & ctx.FatoraID.ToString(System.Globalization.CultureInfo.InvariantCulture)
        Dim today = DateTime.Now
        ' The header is saved as waiting (DocumentWait 1) with QaidDon 0 and today's date. The
        ' value InsertRow returns for the QaidID column becomes the id of the two rows below.
        Dim qaidId = CInt(InsertRow(con, tx, "TblQaidNo", New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"DocumentNo", If(ctx.DocumentNo, "")},
            {"DocumentType", ctx.SheetId},
            {"DocumentID", ctx.FatoraID},
            {"DocumentDate", today.Date},
            {"QaidDate", today.Date},
            {"QaidNote", note},
            {"SaveDate", today.Date},
            {"SaveTime", today.ToString("HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)},
            {"SaveUser", actor},
            {"DocumentWait", 1},
            {"Del", 0},
            {"QaidDon", 0}}, "QaidID"))

        Dim amount = Math.Abs(diff)
        ' The foreign-currency amount divides by the rate, using 1 when the rate is not positive:
        ' 15 at 3.75 gives 4.000.
        Dim currAmount = Decimal.Round(amount / If(ctx.CurrSarf <= 0D, 1D, ctx.CurrSarf), 3)
        ' A positive diff debits the store and credits the counter account, and a negative diff
        ' swaps both sides, so the pair always balances with equal amounts.
        Dim isDebit = diff > 0D
        InsertPendingQaidRow(con, tx, qaidId, ctx, storeTreeId,
                             If(isDebit, amount, 0D), If(isDebit, 0D, amount),
                             If(isDebit, currAmount, 0D), If(isDebit, 0D, currAmount), note)
        InsertPendingQaidRow(con, tx, qaidId, ctx, ctx.AccountId,
                             If(isDebit, 0D, amount), If(isDebit, amount, 0D),
                             If(isDebit, 0D, currAmount), If(isDebit, currAmount, 0D), note)
    End Sub

    ''' <summary>
    ''' Runs one scalar query on the caller's connection and transaction. The SUM queries wrap their
    ''' results in ISNULL so that no matching rows yields 0 rather than a database null.
    ''' </summary>
    Private Shared Function ScalarWithin(
            con As System.Data.SqlClient.SqlConnection,
            tx As System.Data.SqlClient.SqlTransaction,
            sql As String,
            parameter As System.Data.SqlClient.SqlParameter) As Object
        Using command As New System.Data.SqlClient.SqlCommand(sql, con, tx)
            command.Parameters.Add(parameter)
            Return command.ExecuteScalar()
        End Using
    End Function

    Private Shared Sub InsertPendingQaidRow(
            con As System.Data.SqlClient.SqlConnection,
            tx As System.Data.SqlClient.SqlTransaction,
            qaidId As Integer,
            ctx As SilaInvoiceApprovalContext,
            treeId As Integer,
            ma As Decimal,
            da As Decimal,
            currMa As Decimal,
            currDa As Decimal,
            note As String)
        ' Each row copies document type, id, cost center, currency and rate from the context and
        ' is flagged waiting like its header. The GarmetraAmal fields are fixed at 0, and the
        ' value InsertRow returns is not used.
        InsertRow(con, tx, "TblQaid", New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"QaidID", qaidId},
            {"DocumentType", ctx.SheetId},
            {"DocumentID", ctx.FatoraID},
            {"TreeID", treeId},
            {"TreeCostID", ctx.TreeCostID},
            {"GarmetraAmalID", 0},
            {"GarmetraAmalHarakaType", 0},
            {"ma", ma},
            {"da", da},
            {"Currma", currMa},
            {"Currda", currDa},
            {"CurrID", ctx.CurrID},
            {"CurrSarf", ctx.CurrSarf},
            {"DocumentWait", 1},
            {"Note", note},
            {"RecNote", note},
            {"Del", 0}}, "")
    End Sub
#End Region

    ''' <summary>
    ''' A private constructor means the class cannot be instantiated from outside, and every member
    ''' shown here is shared.
    ''' </summary>
    Private Sub New()
    End Sub

#Region " public facade "

    Public Shared Function SaveDraftFromIntegration(
        draft As VelratoInvoiceEntryDraft,
        ByRef validationMessage As String,
        Optional logContext As SilaAiLogContext = Nothing) As VelratoInvoiceEntrySaveResult

        ' Returns Nothing with a message when the draft is null or fails validation; a failing
        ' validator that leaves no message gets a generic one. Only drafts that pass validation
        ' reach SaveDraft.
        validationMessage = ""

        If draft Is Nothing Then
            validationMessage = "Invoice draft is empty."
            Return Nothing
        End If

        If Not ValidateDraft(draft, validationMessage, logContext) Then
            If String.IsNullOrWhiteSpace(validationMessage) Then
                validationMessage = "Invoice draft validation failed."
            End If
            Return Nothing
        End If

        Return SaveDraft(draft, logContext)
    End Function

    Public Shared Function TryProcessMessage(
        chatId As Long,
        userText As String,
        logContext As SilaAiLogContext,
        ByRef result As SilaProcessResult) As Boolean

        result = Nothing

        ' Null or whitespace-only text is not claimed: the method returns False and result stays
        ' Nothing.
        Dim cleanText = (If(userText, "")).Trim()
        If cleanText = "" Then Return False

        ' The order of checks matters. A template request wins over everything else. Continuing a
        ' pending draft is tried before approval or creation, so a reply to an open draft is not
        ' read as a new command. Only text recognised as a create request starts a new draft.
        If IsInvoiceTemplateRequest(cleanText) Then
            ' The template comes back as a success result tagged invoice_entry_template with a PDF
            ' MIME type.
            result = SilaProcessResult.CreateSuccess(
                BuildInvoiceTemplate(cleanText),
                "",
                0,
                "invoice_entry_template",
                "",
                "",
                "",
                "application/pdf")
            Return True
        End If

        Dim continued As SilaProcessResult = Nothing
        If TryContinuePendingDraft(chatId, cleanText, logContext, continued) Then
            result = continued
            Return True
        End If

        If IsInvoiceApprovalRequest(cleanText) Then
            result = StartInvoiceApproval(chatId, cleanText, logContext)
            Return True
        End If

        If Not IsInvoiceCreateRequest(cleanText) Then Return False

        Dim draft = BuildDraftFromText(chatId, cleanText, logContext)
        result = ContinueDraft(chatId, draft, logContext)
        Return True
    End Function
    ''' <summary>
    ''' Any type starting with invoice_draft_ or invoice_approval_ counts as an invoice pending
    ''' type, compared after trimming and ignoring case.
    ''' </summary>
    Public Shared Function IsInvoiceDraftPendingType(entityType As String) As Boolean
        Dim pendingType = (If(entityType, "")).Trim().ToLowerInvariant()
        Return pendingType.StartsWith("invoice_draft_", StringComparison.OrdinalIgnoreCase) _
            OrElse pendingType.StartsWith("invoice_approval_", StringComparison.OrdinalIgnoreCase)
    End Function

    Public Shared Function IsInvoiceDraftCallbackCompatible(
        pendingEntityType As String,
        callbackEntityType As String,
        actionName As String) As Boolean

        Dim pendingType = (If(pendingEntityType, "")).Trim().ToLowerInvariant()
        Dim callbackType = (If(callbackEntityType, "")).Trim().ToLowerInvariant()
        ' An empty type on either side is never compatible; identical types always are.
        If pendingType = "" OrElse callbackType = "" Then Return False
        If String.Equals(pendingType, callbackType, StringComparison.OrdinalIgnoreCase) Then Return True
        ' Two different types can match only when both are invoice pending types.
        If Not IsInvoiceDraftPendingType(pendingType) OrElse Not IsInvoiceDraftPendingType(callbackType) Then Return False

        ' The only accepted mismatch is a "pick" callback for an item while the draft waits on an
        ' item rename or on one of the item-create steps (confirm, unit, category).
        If String.Equals(actionName, "pick", StringComparison.OrdinalIgnoreCase) _
            AndAlso String.Equals(callbackType, PendingItem, StringComparison.OrdinalIgnoreCase) Then
            Return String.Equals(pendingType, PendingItemRename, StringComparison.OrdinalIgnoreCase) _
                OrElse String.Equals(pendingType, PendingItemCreateConfirm, StringComparison.OrdinalIgnoreCase) _
                OrElse String.Equals(pendingType, PendingItemCreateUnit, StringComparison.OrdinalIgnoreCase) _
                OrElse String.Equals(pendingType, PendingItemCreateCategory, StringComparison.OrdinalIgnoreCase)
        End If

        Return False
    End Function

    ''' <summary>
    ''' The three short codes are accepted regardless of case or surrounding spaces.
    ''' </summary>
    Public Shared Function IsShortInvoiceItemCreateCallbackAction(actionName As String) As Boolean
        Dim action = (If(actionName, "")).Trim().ToLowerInvariant()
        Return String.Equals(action, ItemCreateConfirmShortAction, StringComparison.OrdinalIgnoreCase) _
            OrElse String.Equals(action, ItemCreateEditShortAction, StringComparison.OrdinalIgnoreCase) _
            OrElse String.Equals(action, ItemCreateCancelShortAction, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Shared Function ExpandShortInvoiceItemCreateAction(actionName As String) As String
        Select Case (If(actionName, "")).Trim().ToLowerInvariant()
            Case ItemCreateConfirmShortAction
                Return "invoice_item_create_confirm"
            Case ItemCreateEditShortAction
                Return "invoice_item_create_edit"
            Case ItemCreateCancelShortAction
                Return "invoice_item_create_cancel"
            Case Else
                ' Unknown actions pass through trimmed and lower-cased, so any action name can be
                ' fed through this function.
                Return (If(actionName, "")).Trim().ToLowerInvariant()
        End Select
    End Function

    ''' <summary>
    ''' Picks by entity id are allowed only in an invoice pending state, and only for item or
    ''' account callbacks.
    ''' </summary>
    Public Shared Function CanInvoiceDraftPickByEntityId(pendingEntityType As String, callbackEntityType As String) As Boolean
        Dim callbackType = (If(callbackEntityType, "")).Trim().ToLowerInvariant()
        If Not IsInvoiceDraftPendingType(pendingEntityType) Then Return False
        Return String.Equals(callbackType, PendingItem, StringComparison.OrdinalIgnoreCase) _
            OrElse String.Equals(callbackType, PendingAccount, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Shared Function IsAwaitingInvoiceItems(chatId As Long) As Boolean
        Dim pendingSession As SilaPendingPlanSession = Nothing
        Dim lastError As String = ""

        ' Only the chat's latest pending plan is checked. A failed lookup or a missing session
        ' counts as not waiting, and lastError is dropped.
        If Not SilaAiSessionStore.TryGetLatestPendingPlanByChat(chatId, pendingSession, lastError) OrElse pendingSession Is Nothing Then
            Return False
        End If

        Dim pendingType = (If(pendingSession.PendingEntityType, "")).Trim().ToLowerInvariant()
        ' These four states are the same set TryProcessItemsInput accepts, so the two lists must
        ' change together.
        Return String.Equals(pendingType, PendingItemsList, StringComparison.OrdinalIgnoreCase) _
            OrElse String.Equals(pendingType, PendingItem, StringComparison.OrdinalIgnoreCase) _
            OrElse String.Equals(pendingType, PendingItemRename, StringComparison.OrdinalIgnoreCase) _
            OrElse String.Equals(pendingType, PendingStore, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Shared Function TryProcessItemsInput(
        chatId As Long,
        payload As VelratoInvoiceItemInputPayload,
        logContext As SilaAiLogContext,
        ByRef result As SilaProcessResult) As Boolean

        result = Nothing

        Dim pendingSession As SilaPendingPlanSession = Nothing
        Dim lastError As String = ""
        If Not SilaAiSessionStore.TryGetLatestPendingPlanByChat(chatId, pendingSession, lastError) OrElse pendingSession Is Nothing Then
            Return False
        End If

        Dim pendingType = (If(pendingSession.PendingEntityType, "")).Trim().ToLowerInvariant()
        If Not String.Equals(pendingType, PendingItemsList, StringComparison.OrdinalIgnoreCase) _
           AndAlso Not String.Equals(pendingType, PendingItem, StringComparison.OrdinalIgnoreCase) _
           AndAlso Not String.Equals(pendingType, PendingItemRename, StringComparison.OrdinalIgnoreCase) _
           AndAlso Not String.Equals(pendingType, PendingStore, StringComparison.OrdinalIgnoreCase) Then
            Return False
        End If

        Dim draft = DeserializeDraft(pendingSession.PendingPlanJson)
        ' A draft that does not deserialize, or that belongs to another chat, is not claimed.
        If draft Is Nothing OrElse draft.ChatId <> chatId Then Return False

        Dim extraction = VelratoInvoiceItemInputExtractor.Extract(payload, logContext)
        If extraction Is Nothing OrElse Not extraction.Success Then
            ' On a failed extraction the session is touched, not removed, so the user can resend.
            ' The extractor's own message is shown when it has one.
            SilaAiSessionStore.TouchPendingPlan(pendingSession.SessionId, 0)
            result = SilaProcessResult.CreateNeedUserPick(
                If(extraction Is Nothing OrElse String.IsNullOrWhiteSpace(extraction.UserMessage),
                   "لم أستطع قراءة الأصناف من هذه الرسالة. اكتب الأصناف سطراً لكل صنف.",
                   extraction.UserMessage),
                Nothing,
                pendingSession)
            Return True
        End If

        If String.Equals(pendingType, PendingItem, StringComparison.OrdinalIgnoreCase) _
           OrElse String.Equals(pendingType, PendingItemRename, StringComparison.OrdinalIgnoreCase) Then
            ' The stored missing index is used only if it points into Items; otherwise the first
            ' unresolved item is taken. If there is none, the input is not claimed.
            Dim missingIndex = draft.MissingItemIndex
            If missingIndex < 0 OrElse missingIndex >= draft.Items.Count Then
                missingIndex = FindFirstUnresolvedItemIndex(draft)
            End If
            If missingIndex < 0 Then Return False
            Dim renameInput = ""
            ' The new name comes from the first structured item. Failing that, only the first line
            ' of the extracted text is parsed as an item segment.
            If extraction.StructuredItems IsNot Nothing AndAlso extraction.StructuredItems.Count > 0 Then
                renameInput = extraction.StructuredItems(0).ItemText
            End If
            If String.IsNullOrWhiteSpace(renameInput) Then
                Dim renameLines = System.Text.RegularExpressions.Regex.Split(extraction.ExtractedText, "\r?\n+")
                Dim renameSource = If(renameLines IsNot Nothing AndAlso renameLines.Length > 0, renameLines(0), extraction.ExtractedText)
                If renameSource Is Nothing Then renameSource = extraction.ExtractedText
                Dim parsedRenameItem = ParseItemSegment(renameSource, logContext)
                If parsedRenameItem IsNot Nothing Then
                    renameInput = parsedRenameItem.ItemText
                End If
            End If
            ' When no name can be read, the same item is asked for again with its action keyboard,
            ' and the session is kept.
            If String.IsNullOrWhiteSpace(renameInput) Then
                SilaAiSessionStore.TouchPendingPlan(pendingSession.SessionId, 0)
                result = SilaProcessResult.CreateNeedUserPick(
                    BuildUnresolvedItemMessage(draft.Items(missingIndex), missingIndex, False, logContext),
                    BuildItemActionKeyboard(pendingSession.SessionId, True, logContext, missingIndex, draft.Items(missingIndex).ItemText),
                    pendingSession)
                Return True
            End If
            ' The rename keeps the item's other values. MissingField and MissingItemIndex record
            ' which item was just renamed, and the old session is removed before ContinueDraft
            ' takes over.
            ApplyItemRenamePreservingValues(draft, missingIndex, renameInput, extraction.ExtractedText, logContext)
            draft.MissingField = PendingItemRename
            draft.MissingItemIndex = missingIndex
            SilaAiSessionStore.RemovePendingPlan(pendingSession.SessionId)
            result = ContinueDraft(chatId, draft, logContext)
            Return True
        End If

        ' While a store is awaited, items may arrive first: they are merged into the draft, and
        ' the store picker is shown again.
        If String.Equals(pendingType, PendingStore, StringComparison.OrdinalIgnoreCase) Then
            ApplyExtractedItems(draft, extraction, logContext)
            ' With no usable items, the existing session and its options, or an empty list, are
            ' reused to repeat the store picker.
            If draft.Items Is Nothing OrElse draft.Items.Count = 0 Then
                SilaAiSessionStore.TouchPendingPlan(pendingSession.SessionId, 0)
                Dim options = If(pendingSession.Options, New List(Of VelratoSuggestionOption)())
                Dim keyboard = VelratoTelegramInlinePicker.BuildPicker(
                    pendingSession.SessionId,
                    PendingStore,
                    options,
                    logContext)
                result = SilaProcessResult.CreateNeedUserPick(
                    "اختر مخزن الفاتورة أولاً، ثم أرسل الأصناف مرة أخرى.",
                    keyboard,
                    pendingSession)
                Return True
            End If

            draft.MissingField = PendingStore
            ' The session's own options are preferred, and LoadStoreOptions is called only when it
            ' has none. A new session holds the items, and the picker is built on that new session
            ' id.
            Dim storeOptions = If(pendingSession.Options, LoadStoreOptions(logContext))
            Dim newSession = SaveDraftSession(
                chatId,
                draft,
                PendingStore,
                storeOptions)
            Dim storeKeyboard = VelratoTelegramInlinePicker.BuildPicker(
                newSession.SessionId,
                PendingStore,
                storeOptions,
                logContext)
            result = SilaProcessResult.CreateNeedUserPick(
                "اختر مخزن الفاتورة:",
                storeKeyboard,
                newSession)
            Return True
        End If

        ' In the items-list state the new message replaces the whole list rather than adding to
        ' it.
        draft.Items.Clear()
        ApplyExtractedItems(draft, extraction, logContext)

        If draft.Items Is Nothing OrElse draft.Items.Count = 0 Then
            ' AI extraction runs only when the rule-based pass found no items.
            Dim aiItems = VelratoInvoiceItemInputExtractor.TryExtractItemsWithAi(extraction.ExtractedText, logContext)
            If aiItems IsNot Nothing AndAlso aiItems.Count > 0 Then
                ApplyStructuredItems(draft, aiItems, logContext)
            End If
        End If

        ' The old session is removed in both outcomes below. After a failed extraction, a new
        ' session in the items-list state is saved so the next message is read as items again.
        SilaAiSessionStore.RemovePendingPlan(pendingSession.SessionId)

        If draft.Items Is Nothing OrElse draft.Items.Count = 0 Then
            Dim retrySession = SaveDraftSession(chatId, draft, PendingItemsList, Nothing)
            result = SilaProcessResult.CreateNeedUserPick(
                "لم أستطع استخراج أصناف واضحة. اكتب الأصناف سطراً لكل صنف، مثال:" & Environment.NewLine &
                "طابعة باركود كمية 2 سعر 150" & Environment.NewLine &
                "طابعة فواتير كمية 1 سعر 200",
                Nothing,
                retrySession)
            Return True
        End If

        ' A draft that now has items goes to ContinueDraft, which decides the next step.
        result = ContinueDraft(chatId, draft, logContext)

        Return True
    End Function
#End Region

End Class
