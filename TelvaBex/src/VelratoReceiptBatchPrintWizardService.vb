' Runs a multi-step chat wizard that collects an account, a set of receipt books and a period,
' then executes a batch receipt-detail print plan that outputs a PDF. Between steps the whole
' draft is serialized as JSON into a pending session that expires after 15 minutes. Typed replies
' resume through TryProcessMessage, which finds the chat's latest pending plan. Button presses
' resume through ProcessCallback, which parses data of the form prefix|session|action|value.
' Advance checks account, then books, then period, asks for the first one missing, and otherwise
' authorizes and executes. If execution fails on the batch limit, a confirmation step lets the
' user send all receipts or only the capped number.
Option Strict On

Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Telegram.Bot.Types.ReplyMarkups

''' <summary>
''' Stateless wizard: every member is Shared and all per-user state travels in the serialized draft
''' stored on SilaPendingPlanSession.
''' </summary>
Public NotInheritable Class VelratoReceiptBatchPrintWizardService

    ''' <summary>
    ''' Written to RouteType and SemanticSignature of every saved session. Both entry points compare
    ''' against it case-insensitively to decide whether a pending plan belongs to this wizard.
    ''' </summary>
    Private Const RouteType As String = "receipt_detail_batch_print"
    ''' <summary>
    ''' First segment of every callback string. The button builders below hard-code the same
    ''' "rcptpb" literal, so changing this value also means changing those strings.
    ''' </summary>
    Private Const CallbackPrefix As String = "rcptpb"
    ''' <summary>
    ''' Prompt types stored as LastPromptType, ExpectedEntityType and PendingEntityType.
    ''' ContinueFromText dispatches on them when a typed reply arrives.
    ''' </summary>
    Private Const PendingAccount As String = "account"
    ''' <summary>
    ''' "account" also serves as the entity type given to the tree resolver and as the callback
    ''' action built by BuildCustomPicker.
    ''' </summary>
    Private Const PendingBooks As String = "books"
    Private Const PendingPeriodMode As String = "period_mode"
    Private Const PendingLimitConfirm As String = "limit_confirm"

    ''' <summary>
    ''' Private constructor so the class is only used through its Shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' A null name becomes "" and the match is trimmed and case-insensitive, so " RCPTPB " counts
    ''' but null never does.
    ''' </summary>
    Public Shared Function IsCallbackAction(actionName As String) As Boolean
        Return String.Equals(If(actionName, "").Trim(), CallbackPrefix, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Returns True when the wizard took the message, with result set. Returns False when the text
    ''' should go to other handlers. An open session for this route is checked before the request
    ''' test, so any reply to an open step is consumed even if it does not read like a print
    ''' request.
    ''' </summary>
    Public Shared Function TryProcessMessage(chatId As Long,
                                             userText As String,
                                             logContext As SilaAiLogContext,
                                             ByRef result As SilaProcessResult) As Boolean
        result = Nothing
        Dim text = If(userText, "").Trim()
        ' Blank input is never handled here and leaves result as Nothing.
        If text = "" Then Return False

        Dim pending As SilaPendingPlanSession = Nothing
        Dim pendingMessage As String = ""
        ' Only the chat's most recent pending plan is considered. If it belongs to a different
        ' route, the text falls through to the fresh-request test below.
        If SilaAiSessionStore.TryGetLatestPendingPlanByChat(chatId, pending, pendingMessage) AndAlso
           pending IsNot Nothing AndAlso
           String.Equals(If(pending.RouteType, ""), RouteType, StringComparison.OrdinalIgnoreCase) Then
            result = ContinueFromText(chatId, pending, text, logContext)
            Return True
        End If

        ' Text without an open session starts a new wizard only if it passes the keyword test.
        If Not IsReceiptBatchPrintRequest(text) Then Return False

        ' A new draft has no previous session, so Advance begins from the account check.
        Dim draft = BuildInitialDraft(text, logContext)
        result = Advance(chatId, draft, Nothing, logContext)
        Return True
    End Function

    ''' <summary>
    ''' Handles a press on any button built by this class. Every state change re-saves the draft
    ''' under a new session id through the next prompt, so each button only acts on the session it
    ''' was built for.
    ''' </summary>
    Public Shared Function ProcessCallback(chatId As Long,
                                           callbackData As String,
                                           logContext As SilaAiLogContext) As SilaProcessResult
        Dim parts = If(callbackData, "").Split("|"c)
        ' Exactly four pipe-separated parts are required. A session id or value containing "|"
        ' would change the count and be rejected as invalid.
        If parts.Length <> 4 OrElse Not IsCallbackAction(parts(0)) Then
            Return SilaProcessResult.CreateFailure(T("invalid_callback"), "")
        End If

        Dim sessionId = If(parts(1), "").Trim()
        ' The action is lowercased, so the Select below compares against lowercase literals and
        ' the lowercase Pending constants.
        Dim action = If(parts(2), "").Trim().ToLowerInvariant()
        Dim value = If(parts(3), "").Trim()

        Dim pending As SilaPendingPlanSession = Nothing
        Dim pendingMessage As String = ""
        ' The lookup is keyed by session id and chat id together. A missing session, one from
        ' another chat, and one from another route (checked below) all give the same "expired"
        ' reply.
        If Not SilaAiSessionStore.TryGetPendingPlan(sessionId, chatId, pending, pendingMessage) OrElse pending Is Nothing Then
            Return SilaProcessResult.CreateFailure(T("expired"), "")
        End If

        If Not String.Equals(If(pending.RouteType, ""), RouteType, StringComparison.OrdinalIgnoreCase) Then
            Return SilaProcessResult.CreateFailure(T("expired"), "")
        End If

        ' A stored draft that is empty or fails to deserialize cannot be resumed, so its session
        ' is deleted instead of being left to expire.
        Dim draft = LoadDraft(pending)
        If draft Is Nothing Then
            SilaAiSessionStore.RemovePendingPlan(sessionId)
            Return SilaProcessResult.CreateFailure(T("cannot_continue"), "")
        End If

        Select Case action
            Case "cancel"
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                Return SilaProcessResult.CreateSuccess(T("cancelled"), "", 0, "", "", "", "", "application/pdf")

            ' Account choice from the suggestion picker; "acct" is an accepted alias. Name and
            ' code come from the options saved with the session. If the id is not among them, the
            ' id is still used and name and code are left empty.
            Case PendingAccount, "acct"
                Dim accountId = SafeInt(value)
                If accountId <= 0 Then Return SilaProcessResult.CreateFailure(T("invalid_account"), "")
                Dim selectedAccount = FindOption(pending.Options, accountId)
                draft.AccountId = accountId
                draft.AccountName = If(If(selectedAccount Is Nothing, "", selectedAccount.Label), "")
                draft.AccountCode = If(If(selectedAccount Is Nothing, "", selectedAccount.SecondaryLabel), "")
                ApplyAccountToPlan(draft)
                ' The old session is removed before Advance, because Advance saves a fresh one for
                ' whichever prompt comes next.
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                Return Advance(chatId, draft, Nothing, logContext)

            ' Toggles one book in or out of the selection and redraws the picker. A value of zero
            ' or less only redraws. The current session is not removed here; ShowBookPicker saves
            ' a new one.
            Case "book"
                Dim bookId = SafeInt(value)
                If bookId > 0 Then
                    If draft.SelectedDocumentTypeIds.Contains(bookId) Then
                        draft.SelectedDocumentTypeIds.Remove(bookId)
                    Else
                        draft.SelectedDocumentTypeIds.Add(bookId)
                    End If
                End If
                Return ShowBookPicker(chatId, draft, logContext)

            ' Selects every offered book and moves on.
            Case "all"
                SelectAllBooks(draft)
                ApplyBooksToPlan(draft)
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                Return Advance(chatId, draft, Nothing, logContext)

            ' "continue" is the action on the picker's continue button. An empty selection is
            ' treated as all books, so the plan never leaves this step without a book filter when
            ' options exist.
            Case "done", "continue"
                If draft.SelectedDocumentTypeIds Is Nothing OrElse draft.SelectedDocumentTypeIds.Count = 0 Then
                    SelectAllBooks(draft)
                End If
                ApplyBooksToPlan(draft)
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                Return Advance(chatId, draft, Nothing, logContext)

            Case "editbooks"
                Return ShowBookPicker(chatId, draft, logContext)

            ' Clears dates, receipt-number range, the no-period marker and both send flags, then
            ' goes straight to the period picker without running Advance.
            Case "editperiod"
                ClearPeriodFilters(draft.Plan)
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                Return ShowPeriodModePicker(chatId, draft, logContext)

            ' Caps the plan at exactly InvoiceDetailBatchLimit instead of the base plan's limit
            ' plus one, and executes with askForLimitConfirmation False so the limit prompt is not
            ' shown again.
            Case "sendlimit"
                RemoveFilter(draft.Plan, "_receipt_batch_send_all")
                SetOrAddFilter(draft.Plan, "_receipt_batch_send_limit", "=", "true")
                draft.Plan.Limit = SilaReportOutputPolicy.InvoiceDetailBatchLimit
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                Return ExecuteBatchPrint(chatId, draft, logContext, False)

            ' ConfirmSendAll sets the limit to the last matched count. Execution skips the limit
            ' prompt so this cannot loop back into confirmation.
            Case "sendall"
                ConfirmSendAll(draft)
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                Return ExecuteBatchPrint(chatId, draft, logContext, False)

            ' Offset 0 sets the current calendar month; "pprev" below uses -1 for the previous
            ' month. Both replace any earlier period.
            Case "pcur"
                ApplyRelativeMonth(draft.Plan, 0)
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                Return Advance(chatId, draft, Nothing, logContext)

            Case "pprev"
                ApplyRelativeMonth(draft.Plan, -1)
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                Return Advance(chatId, draft, Nothing, logContext)

            ' Writes the "all" marker filter. HasPeriodFilter treats it as a period, so Advance
            ' stops asking even though no dates are set.
            Case "pnone"
                ClearPeriodFilters(draft.Plan)
                SetOrAddFilter(draft.Plan, "receipt_batch_period_confirmed", "=", "all")
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                Return Advance(chatId, draft, Nothing, logContext)

            ' Both "pdate" and "pnum" save the PendingPeriodMode prompt type. The typed answer
            ' therefore goes through ApplySmartPeriodAnswer, which accepts a date range or a
            ' receipt-number range whichever button was pressed.
            Case "pdate"
                Return SaveAndAsk(chatId, draft, PendingPeriodMode, T("ask_date_range"), Nothing)

            Case "pnum"
                Return SaveAndAsk(chatId, draft, PendingPeriodMode, T("ask_receipt_range"), Nothing)

            Case Else
                Return SilaProcessResult.CreateFailure(T("invalid_callback"), "")
        End Select
    End Function

    ''' <summary>
    ''' Resumes the wizard from typed text, using the prompt type saved with the session to decide
    ''' what the text answers.
    ''' </summary>
    Private Shared Function ContinueFromText(chatId As Long,
                                             pending As SilaPendingPlanSession,
                                             text As String,
                                             logContext As SilaAiLogContext) As SilaProcessResult
        Dim draft = LoadDraft(pending)
        If draft Is Nothing Then
            SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
            Return SilaProcessResult.CreateFailure(T("cannot_continue"), "")
        End If

        Select Case (If(pending.LastPromptType, "")).Trim().ToLowerInvariant()
            ' Answers the account question. Wizard keywords are stripped from the text; if nothing
            ' remains, the raw reply is used. The AccountId is not set here, so Advance runs the
            ' account resolver on this text next.
            Case PendingAccount
                draft.AccountText = ExtractAccountText(text)
                If draft.AccountText = "" Then draft.AccountText = text.Trim()
                SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
                Return Advance(chatId, draft, Nothing, logContext)

            Case PendingPeriodMode
                ' An unparseable period answer re-asks and saves a new session. The current one is
                ' not removed here.
                If Not ApplySmartPeriodAnswer(draft.Plan, text, logContext) Then
                    Return ShowPeriodParseFailure(chatId, draft)
                End If
                SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
                Return Advance(chatId, draft, Nothing, logContext)

            Case PendingLimitConfirm
                ' The send-all check runs before the limit check. A reply matching both lists is
                ' treated as send all.
                If IsSendAllConfirmationText(text) Then
                    ConfirmSendAll(draft)
                    SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
                    Return ExecuteBatchPrint(chatId, draft, logContext, False)
                End If
                ' A reply containing the limit's digits or one of the listed words caps the batch
                ' exactly like the "sendlimit" button.
                If IsLimitConfirmationText(text) Then
                    RemoveFilter(draft.Plan, "_receipt_batch_send_all")
                    SetOrAddFilter(draft.Plan, "_receipt_batch_send_limit", "=", "true")
                    draft.Plan.Limit = SilaReportOutputPolicy.InvoiceDetailBatchLimit
                    SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
                    Return ExecuteBatchPrint(chatId, draft, logContext, False)
                End If
                ' Any other reply is tried as a new period. On success Advance re-executes with
                ' confirmation enabled, so a narrower period can fall under the limit without a
                ' prompt.
                If ApplySmartPeriodAnswer(draft.Plan, text, logContext) Then
                    SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
                    Return Advance(chatId, draft, Nothing, logContext)
                End If
                ' Unrecognized replies redraw the confirmation. MatchedCount kept in the draft
                ' lets the message repeat the earlier count.
                Return ShowLimitConfirmation(chatId, draft, logContext)
        End Select

        ' Other prompt types, such as "books", run Advance again without removing the session.
        Return Advance(chatId, draft, pending, logContext)
    End Function

    ''' <summary>
    ''' Central step order: account, then books, then period. Each resolver returns Nothing when its
    ''' part is satisfied and a prompt result otherwise. The first prompt returned ends this call.
    ''' </summary>
    Private Shared Function Advance(chatId As Long,
                                    draft As SilaReceiptBatchPrintDraft,
                                    previousSession As SilaPendingPlanSession,
                                    logContext As SilaAiLogContext) As SilaProcessResult
        If draft Is Nothing Then Return SilaProcessResult.CreateFailure(T("cannot_prepare"), "")

        ' A draft whose plan is missing after deserialization gets a fresh base plan built from
        ' the original text.
        If draft.Plan Is Nothing Then draft.Plan = BuildBasePlan(If(draft.OriginalText, ""))

        If draft.AccountId <= 0 Then
            Dim accountResult = ResolveOrAskAccount(chatId, draft, logContext)
            If accountResult IsNot Nothing Then Return accountResult
        End If

        If Not HasBookFilter(draft.Plan) Then
            Dim bookResult = ResolveOrAskBooks(chatId, draft, logContext)
            If bookResult IsNot Nothing Then Return bookResult
        End If

        ' A period is required before execution: a date range, a receipt-number range, or the
        ' explicit "all" marker.
        If Not HasPeriodFilter(draft.Plan) Then
            Return ShowPeriodModePicker(chatId, draft, logContext)
        End If

        ' Account and books are written into the plan again right before authorization, so it
        ' carries the final selections. The resolution state is then cleared so the plan no longer
        ' lists account, document type or sheet as unresolved.
        ApplyAccountToPlan(draft)
        ApplyBooksToPlan(draft)
        ClearResolutionState(draft.Plan)

        Dim authError As String = ""
        ' Authorization sees the fully assembled plan. A non-empty error from the permission
        ' service is shown as is.
        If Not SilaPermissionService.AuthorizePlan(chatId, draft.Plan, logContext, authError) Then
            Return SilaProcessResult.CreateFailure(If(String.IsNullOrWhiteSpace(authError), U(""), authError), "")
        End If

        ' The first execution passes True so that an over-limit result becomes the confirmation
        ' step instead of a plain failure.
        Return ExecuteBatchPrint(chatId, draft, logContext, True)
    End Function

    ''' <summary>
    ''' The base plan goes through the shared normalizer and enricher before the wizard's own
    ''' parsers run. The date range is applied before the receipt-number range. Because the number
    ''' range clears period filters on success, text containing both ends up with the number range
    ''' only.
    ''' </summary>
    Private Shared Function BuildInitialDraft(text As String,
                                              logContext As SilaAiLogContext) As SilaReceiptBatchPrintDraft
        Dim plan = BuildBasePlan(text)
        plan = SilaQueryPlanNormalizer.Normalize(plan, logContext)
        plan = SilaBusinessRuleEnricher.Enrich(plan, logContext)
        ApplyDateRange(plan, text, logContext)
        ApplyReceiptNumberRange(plan, text, logContext)
        ApplyDocumentTypeFromText(plan, text)

        Dim draft As New SilaReceiptBatchPrintDraft With {
            .OriginalText = text,
            .AccountText = ExtractAccountText(text),
            .ReceiptKind = DetectReceiptKind(text),
            .Plan = plan
        }
        ' A detected receipt or payment kind becomes a receipt_book_type filter and also narrows
        ' the book options fetched later.
        If draft.ReceiptKind <> "" Then SetOrAddFilter(draft.Plan, "receipt_book_type", "=", draft.ReceiptKind)
        ' The extracted account text is only copied onto an account entity that normalization or
        ' enrichment already created; none is created here.
        If draft.AccountText <> "" AndAlso draft.Plan.Entities IsNot Nothing AndAlso draft.Plan.Entities.Account IsNot Nothing Then
            draft.Plan.Entities.Account.Text = draft.AccountText
        End If
        Return draft
    End Function

    ''' <summary>
    ''' The plan limit is one above InvoiceDetailBatchLimit; the "sendlimit" path lowers it to
    ''' exactly the limit. All other fields describe a detail-level PDF list report for receipts.
    ''' </summary>
    Private Shared Function BuildBasePlan(text As String) As SilaQueryPlan
        Return New SilaQueryPlan With {
            .UserText = If(text, ""),
            .IntentType = "query",
            .Domain = "receipts",
            .Action = "print",
            .Measure = "receipt_detail_batch",
            .DetailLevel = "detail",
            .QueryShape = "list_report",
            .OutputPreference = "pdf",
            .RequiresSingleEntity = False,
            .Limit = SilaReportOutputPolicy.InvoiceDetailBatchLimit + 1
        }
    End Function

    ''' <summary>
    ''' Returns Nothing when the account is resolved. Otherwise returns a prompt: a free-text
    ''' question when no text exists, a picker when suggestions exist, or a not-found question.
    ''' </summary>
    Private Shared Function ResolveOrAskAccount(chatId As Long,
                                                draft As SilaReceiptBatchPrintDraft,
                                                logContext As SilaAiLogContext) As SilaProcessResult
        If String.IsNullOrWhiteSpace(draft.AccountText) Then
            Return SaveAndAsk(chatId, draft, PendingAccount, T("ask_account"), Nothing)
        End If

        Dim resolved = SilaTreeResolver.Resolve(
            New VelratoEntityRef(PendingAccount) With {.Text = draft.AccountText},
            PendingAccount,
            logContext)

        If resolved IsNot Nothing AndAlso resolved.IsResolved Then
            ' A resolved entity with a null Id yields 0. ApplyAccountToPlan then writes nothing
            ' because it requires an id above zero.
            draft.AccountId = resolved.ResolvedEntity.Id.GetValueOrDefault()
            draft.AccountName = If(resolved.ResolvedEntity.Name, "")
            draft.AccountCode = If(resolved.ResolvedEntity.Code, "")
            ApplyAccountToPlan(draft)
            Return Nothing
        End If

        If resolved IsNot Nothing AndAlso resolved.Suggestions IsNot Nothing AndAlso resolved.Suggestions.Count > 0 Then
            ' The suggestions are stored as session options so the "account" callback can recover
            ' each pick's label and code with FindOption.
            Dim pendingAccounts = SaveDraftSession(chatId, draft, PendingAccount, resolved.Suggestions)
            Dim keyboard = BuildCustomPicker(pendingAccounts.SessionId, PendingAccount, resolved.Suggestions, logContext)
            Return SilaProcessResult.CreateNeedUserPick(T("choose_account"), keyboard, pendingAccounts)
        End If

        Return SaveAndAsk(chatId, draft, PendingAccount, T("account_not_found"), Nothing)
    End Function

    ''' <summary>
    ''' Returns only Nothing or a no_books failure. It never shows the book picker, which is reached
    ''' only through the "editbooks" and "book" callbacks. With several books and no selection, all
    ''' books are chosen by default.
    ''' </summary>
    Private Shared Function ResolveOrAskBooks(chatId As Long,
                                              draft As SilaReceiptBatchPrintDraft,
                                              logContext As SilaAiLogContext) As SilaProcessResult
        ' A document_type filter taken from the text already fixes the book, so no options are
        ' fetched.
        If SilaSqlFilterBuilder.GetFilterValue(draft.Plan, "document_type") <> "" Then Return Nothing

        Dim options = VelratoSheetResolver.GetReceiptSheetOptions(If(draft.ReceiptKind, ""), If(draft.OriginalText, ""), logContext)
        If options Is Nothing OrElse options.Count = 0 Then Return SilaProcessResult.CreateFailure(T("no_books"), "")

        draft.BookOptions = options
        ' With one offered book, that book is always selected, replacing any earlier selection.
        If options.Count = 1 Then
            draft.SelectedDocumentTypeIds.Clear()
            draft.SelectedDocumentTypeIds.Add(options(0).EntityId)
            ApplyBooksToPlan(draft)
            Return Nothing
        End If

        ' An existing selection, for example one restored from a session, is kept. Advance writes
        ' it into the plan later.
        If draft.SelectedDocumentTypeIds Is Nothing OrElse draft.SelectedDocumentTypeIds.Count = 0 Then
            SelectAllBooks(draft)
            ApplyBooksToPlan(draft)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The session is saved before the buttons are built, because every callback string embeds its
    ''' new session id. Options with no positive id get no button.
    ''' </summary>
    Private Shared Function ShowBookPicker(chatId As Long,
                                           draft As SilaReceiptBatchPrintDraft,
                                           logContext As SilaAiLogContext) As SilaProcessResult
        Dim pending = SaveDraftSession(chatId, draft, PendingBooks, draft.BookOptions)
        Dim rows As New List(Of InlineKeyboardButton())
        ' Each row is one book, marked "[x] " when selected and "[ ] " otherwise. Pressing it
        ' sends the "book" action with the book id.
        For Each bookOption As VelratoSuggestionOption In If(draft.BookOptions, New List(Of VelratoSuggestionOption))
            If bookOption Is Nothing OrElse bookOption.EntityId <= 0 Then Continue For
            Dim selected = (draft.SelectedDocumentTypeIds IsNot Nothing AndAlso draft.SelectedDocumentTypeIds.Contains(bookOption.EntityId))
            Dim text = (If(selected, "[x] ", "[ ] ") & bookOption.Label)
            Dim data = "rcptpb|" & pending.SessionId & "|book|" & bookOption.EntityId.ToString(CultureInfo.InvariantCulture)
            Dim buttonItem = VelratoTelegramInlinePicker.BuildCallbackButton(text, data, logContext)
            rows.Add(New InlineKeyboardButton() {buttonItem})
        Next
        rows.Add(New InlineKeyboardButton() {
            VelratoTelegramInlinePicker.BuildCallbackButton(T("all_books"), "rcptpb|" & pending.SessionId & "|all|0", logContext),
            VelratoTelegramInlinePicker.BuildCallbackButton(T("continue"), "rcptpb|" & pending.SessionId & "|continue|0", logContext)
        })
        rows.Add(New InlineKeyboardButton() {VelratoTelegramInlinePicker.BuildCallbackButton(T("cancel"), "rcptpb|" & pending.SessionId & "|cancel|0", logContext)})
        Return SilaProcessResult.CreateNeedUserPick(T("choose_books"), New InlineKeyboardMarkup(rows), pending)
    End Function

    ''' <summary>
    ''' Saves a period-mode session and offers current month, previous month, receipt-number range,
    ''' date range or no period. An edit-books button appears only when more than one book was
    ''' offered.
    ''' </summary>
    Private Shared Function ShowPeriodModePicker(chatId As Long,
                                                 draft As SilaReceiptBatchPrintDraft,
                                                 logContext As SilaAiLogContext) As SilaProcessResult
        Dim pending = SaveDraftSession(chatId, draft, PendingPeriodMode, Nothing)
        Dim rows As New List(Of InlineKeyboardButton())
        rows.Add(New InlineKeyboardButton() {
            VelratoTelegramInlinePicker.BuildCallbackButton(T("current_month"), "rcptpb|" & pending.SessionId & "|pcur|0", logContext),
            VelratoTelegramInlinePicker.BuildCallbackButton(T("previous_month"), "rcptpb|" & pending.SessionId & "|pprev|0", logContext)
        })
        rows.Add(New InlineKeyboardButton() {VelratoTelegramInlinePicker.BuildCallbackButton(T("receipt_range_button"), "rcptpb|" & pending.SessionId & "|pnum|0", logContext)})
        rows.Add(New InlineKeyboardButton() {
            VelratoTelegramInlinePicker.BuildCallbackButton(T("date_range_button"), "rcptpb|" & pending.SessionId & "|pdate|0", logContext),
            VelratoTelegramInlinePicker.BuildCallbackButton(T("no_period"), "rcptpb|" & pending.SessionId & "|pnone|0", logContext)
        })
        If draft IsNot Nothing AndAlso draft.BookOptions IsNot Nothing AndAlso draft.BookOptions.Count > 1 Then
            rows.Add(New InlineKeyboardButton() {VelratoTelegramInlinePicker.BuildCallbackButton(T("edit_books"), "rcptpb|" & pending.SessionId & "|editbooks|0", logContext)})
        End If
        rows.Add(New InlineKeyboardButton() {VelratoTelegramInlinePicker.BuildCallbackButton(T("cancel"), "rcptpb|" & pending.SessionId & "|cancel|0", logContext)})
        ' period_message is used as a composite format string, with the description of the
        ' selected books as its only argument.
        Return SilaProcessResult.CreateNeedUserPick(
            String.Format(CultureInfo.InvariantCulture, T("period_message"), DescribeSelectedBooks(draft)),
            New InlineKeyboardMarkup(rows),
            pending)
    End Function

    ''' <summary>
    ''' Shown after execution reports the batch limit. Offers sending everything, sending only the
    ''' capped number, or changing the period or books.
    ''' </summary>
    Private Shared Function ShowLimitConfirmation(chatId As Long,
                                                  draft As SilaReceiptBatchPrintDraft,
                                                  logContext As SilaAiLogContext) As SilaProcessResult
        Dim pending = SaveDraftSession(chatId, draft, PendingLimitConfirm, Nothing)
        Dim limit = SilaReportOutputPolicy.InvoiceDetailBatchLimit
        ' An unknown or non-positive match count is shown as limit plus one. With a limit of 100,
        ' for example, the message would report 101.
        Dim matchedCount = If(draft Is Nothing OrElse draft.MatchedCount <= 0, limit + 1, draft.MatchedCount)
        Dim sendLimitText = T("send_first") & limit.ToString(CultureInfo.InvariantCulture)
        Dim sendLimitData = "rcptpb|" & pending.SessionId & "|sendlimit|0"
        Dim rows As New List(Of InlineKeyboardButton())
        rows.Add(New InlineKeyboardButton() {VelratoTelegramInlinePicker.BuildCallbackButton(T("send_all"), "rcptpb|" & pending.SessionId & "|sendall|0", logContext)})
        rows.Add(New InlineKeyboardButton() {VelratoTelegramInlinePicker.BuildCallbackButton(sendLimitText, sendLimitData, logContext)})
        ' The edit-books button pairs with edit-period only when more than one book was offered,
        ' matching the period picker.
        If draft IsNot Nothing AndAlso draft.BookOptions IsNot Nothing AndAlso draft.BookOptions.Count > 1 Then
            rows.Add(New InlineKeyboardButton() {
                VelratoTelegramInlinePicker.BuildCallbackButton(T("edit_period"), "rcptpb|" & pending.SessionId & "|editperiod|0", logContext),
                VelratoTelegramInlinePicker.BuildCallbackButton(T("edit_books"), "rcptpb|" & pending.SessionId & "|editbooks|0", logContext)
            })
        Else
            rows.Add(New InlineKeyboardButton() {VelratoTelegramInlinePicker.BuildCallbackButton(T("edit_period"), "rcptpb|" & pending.SessionId & "|editperiod|0", logContext)})
        End If
        rows.Add(New InlineKeyboardButton() {VelratoTelegramInlinePicker.BuildCallbackButton(T("cancel"), "rcptpb|" & pending.SessionId & "|cancel|0", logContext)})
        ' The message is built from fixed pieces around the match count and the limit. Math.Max
        ' keeps a negative parsed count from appearing.
        Dim message = T("found_prefix") & Math.Max(0, matchedCount).ToString(CultureInfo.InvariantCulture) & T("safe_limit_mid") & limit.ToString(CultureInfo.InvariantCulture) & T("safe_limit_suffix")
        Return SilaProcessResult.CreateNeedUserPick(message, New InlineKeyboardMarkup(rows), pending)
    End Function

    ''' <summary>
    ''' Saves the draft under the given prompt type and asks with no keyboard, so the answer must be
    ''' typed and comes back through ContinueFromText.
    ''' </summary>
    Private Shared Function SaveAndAsk(chatId As Long,
                                       draft As SilaReceiptBatchPrintDraft,
                                       pendingType As String,
                                       message As String,
                                       options As IEnumerable(Of VelratoSuggestionOption)) As SilaProcessResult
        Dim pending = SaveDraftSession(chatId, draft, pendingType, options)
        Return SilaProcessResult.CreateNeedUserPick(message, Nothing, pending)
    End Function

    ''' <summary>
    ''' Each call creates a new session. The id is the first 12 hex characters of a GUID in "N"
    ''' format, and the session expires 15 minutes after creation in local time. The whole draft,
    ''' plan included, is serialized into PendingPlanJson. Options are copied into a new list, so a
    ''' null input is stored as an empty list.
    ''' </summary>
    Private Shared Function SaveDraftSession(chatId As Long,
                                             draft As SilaReceiptBatchPrintDraft,
                                             pendingType As String,
                                             options As IEnumerable(Of VelratoSuggestionOption)) As SilaPendingPlanSession
        Dim list As New List(Of VelratoSuggestionOption)
        If options IsNot Nothing Then list.AddRange(options)

        Dim session As New SilaPendingPlanSession With {
            .SessionId = Guid.NewGuid().ToString("N").Substring(0, 12),
            .ChatId = chatId,
            .UserText = If(draft.OriginalText, ""),
            .OriginalUserText = If(draft.OriginalText, ""),
            .RouteType = RouteType,
            .ExpectedEntityType = pendingType,
            .LastPromptType = pendingType,
            .SemanticSignature = RouteType,
            .PendingPlanJson = JsonConvert.SerializeObject(draft),
            .PendingEntityType = pendingType,
            .CreatedAt = DateTime.Now,
            .ExpiresAt = DateTime.Now.AddMinutes(15),
            .Options = list
        }
        SilaAiSessionStore.SavePendingPlan(session)
        Return session
    End Function

    ''' <summary>
    ''' Returns Nothing for a missing session, blank JSON or any deserialization exception. Callers
    ''' then delete the session and report that the wizard cannot continue.
    ''' </summary>
    Private Shared Function LoadDraft(pending As SilaPendingPlanSession) As SilaReceiptBatchPrintDraft
        If pending Is Nothing OrElse String.IsNullOrWhiteSpace(pending.PendingPlanJson) Then Return Nothing
        Try
            Return JsonConvert.DeserializeObject(Of SilaReceiptBatchPrintDraft)(pending.PendingPlanJson)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Button text is "secondary - label" when a secondary label exists, otherwise just the label.
    ''' The callback action is pendingType, so with "account" the press is handled by the account
    ''' case of ProcessCallback.
    ''' </summary>
    Private Shared Function BuildCustomPicker(sessionId As String,
                                              pendingType As String,
                                              options As IEnumerable(Of VelratoSuggestionOption),
                                              logContext As SilaAiLogContext) As InlineKeyboardMarkup
        Dim rows As New List(Of InlineKeyboardButton())
        If options IsNot Nothing Then
            For Each optionItem As VelratoSuggestionOption In options
                If optionItem Is Nothing OrElse optionItem.EntityId <= 0 Then Continue For
                Dim text = If(optionItem.SecondaryLabel, "").Trim()
                If text <> "" Then text += " - "
                text += optionItem.Label
                Dim data = "rcptpb|" & sessionId & "|" & pendingType & "|" & optionItem.EntityId.ToString(CultureInfo.InvariantCulture)
                rows.Add(New InlineKeyboardButton() {VelratoTelegramInlinePicker.BuildCallbackButton(text, data, logContext)})
            Next
        End If
        rows.Add(New InlineKeyboardButton() {VelratoTelegramInlinePicker.BuildCallbackButton(T("cancel"), "rcptpb|" & sessionId & "|cancel|0", logContext)})
        Return New InlineKeyboardMarkup(rows)
    End Function

    ''' <summary>
    ''' Replaces the plan's account entity on every call from the draft's id, name and code, marked
    ''' as resolved. Does nothing until AccountId is positive.
    ''' </summary>
    Private Shared Sub ApplyAccountToPlan(draft As SilaReceiptBatchPrintDraft)
        If draft Is Nothing OrElse draft.Plan Is Nothing OrElse draft.AccountId <= 0 Then Return
        If draft.Plan.Entities Is Nothing Then draft.Plan.Entities = New SilaPlanEntities()
        ' EnsureDefaults runs before the account is set, so the entity container is prepared even
        ' if it was just created.
        draft.Plan.Entities.EnsureDefaults()
        draft.Plan.Entities.Account = New VelratoEntityRef(PendingAccount) With {
            .Id = draft.AccountId,
            .Name = If(draft.AccountName, ""),
            .Text = If(If(draft.AccountName, ""), If(draft.AccountText, "")),
            .Code = If(draft.AccountCode, ""),
            .Resolved = True,
            .MatchMode = "receipt_batch_print"
        }
    End Sub

    ''' <summary>
    ''' An empty selection leaves the plan's book filters unchanged. Ids are reduced to distinct
    ''' positive values. One id sets document_type, plus document_type_name when the option is
    ''' known. Several ids set a single "in" filter with comma-joined ids; for example, ids 3, 7, 3
    ''' and 0 give "3,7".
    ''' </summary>
    Private Shared Sub ApplyBooksToPlan(draft As SilaReceiptBatchPrintDraft)
        If draft Is Nothing OrElse draft.Plan Is Nothing Then Return

        If draft.SelectedDocumentTypeIds Is Nothing OrElse draft.SelectedDocumentTypeIds.Count = 0 Then Return

        Dim selected = draft.SelectedDocumentTypeIds.Where(Function(x) x > 0).Distinct().ToList()
        ' All three book filters are dropped before writing, so switching between one and several
        ' books leaves no stale filter of the other form.
        If selected.Count > 0 Then RemoveFilter(draft.Plan, "document_type") : RemoveFilter(draft.Plan, "document_type_name") : RemoveFilter(draft.Plan, "document_types")
        If selected.Count = 1 Then
            SetOrAddFilter(draft.Plan, "document_type", "=", selected(0).ToString(CultureInfo.InvariantCulture))
            Dim selectedOption = FindOption(draft.BookOptions, selected(0))
            If selectedOption IsNot Nothing Then SetOrAddFilter(draft.Plan, "document_type_name", "=", If(selectedOption.Label, ""))
        ElseIf selected.Count > 1 Then
            SetOrAddFilter(draft.Plan, "document_types", "in", String.Join(",", selected.Select(Function(x) x.ToString(CultureInfo.InvariantCulture)).ToArray()))
        End If
    End Sub

    ''' <summary>
    ''' Replaces the selection with every offered book id above zero. With no options the selection
    ''' ends up empty.
    ''' </summary>
    Private Shared Sub SelectAllBooks(draft As SilaReceiptBatchPrintDraft)
        If draft Is Nothing Then Return
        If draft.SelectedDocumentTypeIds Is Nothing Then draft.SelectedDocumentTypeIds = New List(Of Integer)()
        draft.SelectedDocumentTypeIds.Clear()
        For Each bookOption As VelratoSuggestionOption In If(draft.BookOptions, New List(Of VelratoSuggestionOption))
            If bookOption IsNot Nothing AndAlso bookOption.EntityId > 0 Then draft.SelectedDocumentTypeIds.Add(bookOption.EntityId)
        Next
    End Sub

    ''' <summary>
    ''' Checks in order: a single document_type filter shows the book number; no options or no
    ''' selection shows a generic phrase; a selection covering every offered id shows the all-books
    ''' phrase. Otherwise up to three labels are joined with a separator; more than three are shown
    ''' as a count followed by a suffix.
    ''' </summary>
    Private Shared Function DescribeSelectedBooks(draft As SilaReceiptBatchPrintDraft) As String
        If draft Is Nothing Then Return T("available_books")
        Dim filteredDocumentType = SilaSqlFilterBuilder.GetFilterValue(draft.Plan, "document_type")
        If filteredDocumentType <> "" Then Return T("book_no") & filteredDocumentType
        If draft.BookOptions Is Nothing OrElse draft.BookOptions.Count = 0 Then Return T("available_books")
        If draft.SelectedDocumentTypeIds Is Nothing OrElse draft.SelectedDocumentTypeIds.Count = 0 Then Return T("all_receipt_books")

        Dim selectedIds As New HashSet(Of Integer)(draft.SelectedDocumentTypeIds.Where(Function(x) x > 0))
        Dim availableIds As List(Of Integer) = draft.BookOptions _
            .Where(Function(x) x IsNot Nothing AndAlso x.EntityId > 0) _
            .Select(Function(x) x.EntityId) _
            .Distinct() _
            .ToList()
        ' Coverage is tested against offered ids only, so extra selected ids not among the options
        ' do not prevent the all-books phrase.
        If availableIds.Count > 0 AndAlso availableIds.All(Function(x) selectedIds.Contains(x)) Then Return T("all_receipt_books")

        Dim names As New List(Of String)()
        For Each bookOption As VelratoSuggestionOption In draft.BookOptions
            If bookOption IsNot Nothing AndAlso selectedIds.Contains(bookOption.EntityId) Then
                Dim label = (If(bookOption.Label, "")).Trim()
                If label <> "" Then names.Add(label)
            End If
        Next

        If names.Count = 0 Then Return T("selected_books")
        If names.Count <= 3 Then Return String.Join(U("060C 0020"), names.ToArray())
        Return names.Count.ToString(CultureInfo.InvariantCulture) & T("selected_books_count")
    End Function

    ''' <summary>
    ''' The restricted-reader refusal is checked before the plan is touched or executed. Only a
    ''' first attempt with askForLimitConfirmation True turns a batch-limit failure into the
    ''' confirmation prompt. Every other result is returned as is.
    ''' </summary>
    Private Shared Function ExecuteBatchPrint(chatId As Long,
                                              draft As SilaReceiptBatchPrintDraft,
                                              logContext As SilaAiLogContext,
                                              askForLimitConfirmation As Boolean) As SilaProcessResult
        Dim refusal = SilaTelegramSecrecy.RestrictedReaderRefusal()
        If refusal IsNot Nothing Then Return refusal
        LockBatchPlan(draft, logContext)
        Dim result = SilaAiOrchestrator.ExecutePlan(chatId, draft.Plan, logContext)
        If askForLimitConfirmation AndAlso IsBatchLimitFailure(result) Then
            ' The count is read from the failure message so the confirmation can show it and "send
            ' all" can size the limit from it.
            draft.MatchedCount = ExtractMatchedCountFromLimitMessage(result)
            Return ShowLimitConfirmation(chatId, draft, logContext)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Re-asserts the batch-print shape on the plan, whatever the normalizer or enricher set
    ''' earlier. A missing or non-positive limit becomes limit plus one. This is also what happens
    ''' after ConfirmSendAll clears the limit when no count was known.
    ''' </summary>
    Private Shared Sub LockBatchPlan(draft As SilaReceiptBatchPrintDraft,
                                     logContext As SilaAiLogContext)
        If draft Is Nothing Then Return
        If draft.Plan Is Nothing Then draft.Plan = BuildBasePlan(If(draft.OriginalText, ""))

        draft.Plan.Measure = "receipt_detail_batch"
        draft.Plan.QueryShape = "list_report"
        draft.Plan.Action = "print"
        draft.Plan.DetailLevel = "detail"
        draft.Plan.OutputPreference = "pdf"
        draft.Plan.RequiresSingleEntity = False
        If Not draft.Plan.Limit.HasValue OrElse draft.Plan.Limit.Value <= 0 Then
            draft.Plan.Limit = SilaReportOutputPolicy.InvoiceDetailBatchLimit + 1
        End If
    End Sub

    ''' <summary>
    ''' A batch-limit failure is an unsuccessful result whose ErrorMessage equals the code
    ''' "receipt_detail_batch_limit", compared ignoring case.
    ''' </summary>
    Private Shared Function IsBatchLimitFailure(result As SilaProcessResult) As Boolean
        If result Is Nothing OrElse result.Succeeded Then Return False
        Return String.Equals(If(result.ErrorMessage, ""), "receipt_detail_batch_limit", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Keyword test on Arabic-normalized text. Receipt movement report requests and texts
    ''' containing any of the first exclusion words are rejected. The text must contain one of a
    ''' required word group. A keyword directly followed by digits is rejected unless a word from
    ''' another group also appears. Finally one of the print, send or "all" words must be present.
    ''' </summary>
    Private Shared Function IsReceiptBatchPrintRequest(text As String) As Boolean
        Dim n = VelratoCanonicalTerms.NormalizeArabic(If(text, "")).Trim()
        If n = "" Then Return False
        If SilaBusinessRules.IsReceiptMovementReportRequestText(n) Then Return False
        If ContainsAny(n, U("0627 0646 0634 0627 0621"), U("0625 0646 0634 0627 0621"), U(""), U("0627 0639 0645 0644")) Then Return False
        If Not ContainsAny(n, U(""), U("")) Then Return False
        If Regex.IsMatch(n, U("0631 0642 0645") & "\s*[0-9]", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant) AndAlso
           Not ContainsAny(n, U("0643 0644"), U(""), U(""), U("")) Then Return False
        Return ContainsAny(n, U("0627 0637 0628 0639"), U(""), U("0623 0637 0628 0639"), U("0627 0631 0633 0644"), U("0623 0631 0633 0644"), U("0643 0644"), U(""))
    End Function

    ''' <summary>
    ''' The receipt word list is checked first, so text matching both lists is classified as
    ''' "receipt". Text matching neither gives "" and no kind filter is added.
    ''' </summary>
    Private Shared Function DetectReceiptKind(text As String) As String
        Dim n = VelratoCanonicalTerms.NormalizeArabic(If(text, ""))
        If ContainsAny(n, U("0642 0628 0636"), U("")) Then Return "receipt"
        If ContainsAny(n, U(""), U("0635 0631 0641")) Then Return "payment"
        Return ""
    End Function

    ''' <summary>
    ''' Leaves the account name by cutting the text at stop words and then deleting wizard keywords.
    ''' </summary>
    Private Shared Function ExtractAccountText(text As String) As String
        Dim cleaned = VelratoCanonicalTerms.NormalizeDigitsToWestern(VelratoCanonicalTerms.NormalizeArabic(If(text, ""))).Trim()
        If cleaned = "" Then Return ""
        For Each stopWord As String In New String() {
            U("0634 0647 0631"),
            U(""),
            U(""),
            U(""),
            U("0645 0646 0020 0631 0642 0645"),
            U(""),
            U("")
        }
            ' Each stop word found truncates the text before it. Truncation only shortens, so the
            ' result ends before the earliest stop word still present when its turn comes.
            Dim index = cleaned.IndexOf(stopWord, StringComparison.OrdinalIgnoreCase)
            If index >= 0 Then cleaned = cleaned.Substring(0, index).Trim()
        Next
        For Each token As String In New String() {
            U("0627 0637 0628 0639"),
            U(""),
            U("0623 0637 0628 0639"),
            U("0627 0631 0633 0644"),
            U("0623 0631 0633 0644"),
            U(""),
            U(""),
            U(""),
            U("0643 0644"),
            U(""),
            U(""),
            U(""),
            U(""),
            U(""),
            U(""),
            U("0642 0628 0636"),
            U(""),
            U("0635 0631 0641")
        }
            ' Tokens are removed only as whole space-delimited words. The match consumes the
            ' surrounding whitespace and puts back a single space, so a token inside a longer word
            ' is kept.
            cleaned = Regex.Replace(cleaned,
                                    "(^|\s)" & Regex.Escape(token) & "(\s|$)",
                                    " ",
                                    RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant).Trim()
        Next
        cleaned = Regex.Replace(cleaned, "\s+", " ").Trim()
        ' Leading and trailing spaces, colons, dashes and commas are trimmed, so a reply like
        ' "account: X," is reduced to the name.
        Return cleaned.Trim(" "c, ":"c, "-"c, ","c)
    End Function

    ''' <summary>
    ''' Interprets a period reply in fixed order: the all keywords, then current month, then
    ''' previous month, then a receipt-number range, then a date range. Number ranges are tried
    ''' before dates, so input matching both is read as receipt numbers. Returns False when nothing
    ''' matches and leaves the plan unchanged.
    ''' </summary>
    Private Shared Function ApplySmartPeriodAnswer(plan As SilaQueryPlan,
                                                   text As String,
                                                   logContext As SilaAiLogContext) As Boolean
        If plan Is Nothing Then Return False
        Dim n = VelratoCanonicalTerms.NormalizeDigitsToWestern(VelratoCanonicalTerms.NormalizeArabic(If(text, ""))).Trim()
        If n = "" Then Return False
        If ContainsAny(n, U(""), U(""), U(""), U("0627 0644 0643 0644")) Then
            ClearPeriodFilters(plan)
            SetOrAddFilter(plan, "receipt_batch_period_confirmed", "=", "all")
            Return True
        End If
        If ContainsAny(n, U(""), U("0647 0630 0627 0020 0627 0644 0634 0647 0631")) Then
            ApplyRelativeMonth(plan, 0)
            Return True
        End If
        If ContainsAny(n, U("0627 0644 0634 0647 0631 0020 0627 0644 0633 0627 0628 0642"), U("")) Then
            ApplyRelativeMonth(plan, -1)
            Return True
        End If
        If ApplyReceiptNumberRange(plan, n, logContext) Then Return True
        If ApplyDateRange(plan, n, logContext) Then Return True
        Return False
    End Function

    Private Shared Function ShowPeriodParseFailure(chatId As Long,
                                                   draft As SilaReceiptBatchPrintDraft) As SilaProcessResult
        Return SaveAndAsk(chatId, draft, PendingPeriodMode, T("period_parse_failed"), Nothing)
    End Function

    ''' <summary>
    ''' Sets a custom range from the first to the last day of the month offset from today. For
    ''' example, offset -1 during the third month gives the whole second month, ending on its 28th
    ''' or 29th day. Any number range, marker or send flag is cleared first.
    ''' </summary>
    Private Shared Sub ApplyRelativeMonth(plan As SilaQueryPlan, monthOffset As Integer)
        If plan Is Nothing Then Return
        Dim targetMonth = DateTime.Today.AddMonths(monthOffset)
        Dim first = New DateTime(targetMonth.Year, targetMonth.Month, 1)
        Dim last = first.AddMonths(1).AddDays(-1)
        If plan.DateRange Is Nothing Then plan.DateRange = New VelratoPlanDateRange()
        ClearPeriodFilters(plan)
        plan.DateRange.Kind = "custom"
        plan.DateRange.From = first.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        plan.DateRange.To = last.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
    End Sub

    ''' <summary>
    ''' Resets the date range to kind "none" with empty bounds, and removes the number range, the
    ''' no-period marker and both send flags. An earlier send choice therefore does not carry over
    ''' to a new period.
    ''' </summary>
    Private Shared Sub ClearPeriodFilters(plan As SilaQueryPlan)
        If plan Is Nothing Then Return
        If plan.DateRange IsNot Nothing Then
            plan.DateRange.Kind = "none"
            plan.DateRange.From = ""
            plan.DateRange.To = ""
        End If
        RemoveFilter(plan, "receipt_id_from")
        RemoveFilter(plan, "receipt_id_to")
        RemoveFilter(plan, "receipt_batch_period_confirmed")
        RemoveFilter(plan, "_receipt_batch_send_limit")
        RemoveFilter(plan, "_receipt_batch_send_all")
    End Sub

    ''' <summary>
    ''' Three attempts, first success wins. First a month keyword with a month number and an
    ''' optional year; then an explicit from-to pair; then the shared date resolver. Each success
    ''' clears other period filters first.
    ''' </summary>
    Private Shared Function ApplyDateRange(plan As SilaQueryPlan,
                                           text As String,
                                           logContext As SilaAiLogContext) As Boolean
        If plan Is Nothing Then Return False
        If plan.DateRange Is Nothing Then plan.DateRange = New VelratoPlanDateRange()

        Dim cleaned = VelratoCanonicalTerms.NormalizeDigitsToWestern(If(text, "")).Trim()
        ' Matches the month keyword, a 1- or 2-digit month, and an optional 19xx or 20xx year,
        ' optionally preceded by a year word. Only digits are normalized here, not the rest of the
        ' text.
        Dim monthPattern = U("0634 0647 0631") & "\s*(\d{1,2})(?:\s*(?:" & U("0633 0646 0629") & "|" & U("0639 0627 0645") & ")?\s*((?:19|20)\d{2}))?"
        Dim monthMatch = Regex.Match(cleaned, monthPattern, RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If monthMatch.Success Then
            Dim monthIndex = SafeInt(monthMatch.Groups(1).Value)
            ' A month outside 1 to 12 falls through to the later attempts. A missing year means
            ' the current year; month 2, for example, spans day 1 to the month's last day.
            If monthIndex >= 1 AndAlso monthIndex <= 12 Then
                Dim monthYear = If(monthMatch.Groups(2).Success, SafeInt(monthMatch.Groups(2).Value), DateTime.Today.Year)
                If monthYear < 1900 Then monthYear = DateTime.Today.Year
                Dim monthStart = New DateTime(monthYear, monthIndex, 1)
                Dim monthEnd = monthStart.AddMonths(1).AddDays(-1)
                ClearPeriodFilters(plan)
                plan.DateRange.Kind = "custom"
                plan.DateRange.From = monthStart.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
                plan.DateRange.To = monthEnd.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
                Return True
            End If
        End If

        Dim fromDate As DateTime = Nothing
        Dim toDate As DateTime = Nothing
        ' The local pattern parser is tried before SilaDateRangeResolver.TryExtractCustomRange.
        ' Both fill the same fromDate and toDate.
        If TryExtractCleanDateRange(text, fromDate, toDate) OrElse SilaDateRangeResolver.TryExtractCustomRange(text, fromDate, toDate) Then
            ClearPeriodFilters(plan)
            plan.DateRange.Kind = "custom"
            plan.DateRange.From = fromDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            plan.DateRange.To = toDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            Return True
        End If

        Dim resolved = SilaDateRangeResolver.Resolve(text, plan.DateRange, logContext)
        ' The resolver's range is used only when its kind is not "none" and both bounds are
        ' non-blank. It then replaces the plan's DateRange object entirely.
        If resolved IsNot Nothing AndAlso
           Not String.Equals(If(resolved.Kind, ""), "none", StringComparison.OrdinalIgnoreCase) AndAlso
           Not String.IsNullOrWhiteSpace(resolved.From) AndAlso
           Not String.IsNullOrWhiteSpace(resolved.To) Then
            ClearPeriodFilters(plan)
            plan.DateRange = resolved
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Matches a from-keyword, a date, one of the to-words, and a second date. Each date has 1–4
    ''' digits, a separator of "/", "-" or ".", 1–2 digits, and an optional third part.
    ''' </summary>
    Private Shared Function TryExtractCleanDateRange(text As String,
                                                     ByRef fromDate As DateTime,
                                                     ByRef toDate As DateTime) As Boolean
        fromDate = Nothing
        toDate = Nothing
        Dim cleaned = VelratoCanonicalTerms.NormalizeDigitsToWestern(If(text, "")).Trim()
        Dim datePattern = "([0-9]{1,4}[\/\-\.][0-9]{1,2}(?:[\/\-\.][0-9]{1,4})?)"
        Dim dayToPattern = U("0645 0646") & "\s+" & datePattern & "\s+(?:" & U("0625 0644 0649") & "|" & U("0627 0644 0649") & "|" & U("") & "|" & U("") & ")\s+" & datePattern
        Dim dayToMatch = Regex.Match(cleaned, dayToPattern, RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If dayToMatch.Success Then
            Dim left As DateTime = Nothing
            Dim right As DateTime = Nothing
            ' If either captured token fails to parse, the whole extraction fails, even though the
            ' pattern matched.
            If Not TryParseDate(dayToMatch.Groups(1).Value, left) OrElse
               Not TryParseDate(dayToMatch.Groups(2).Value, right) Then
                Return False
            End If
            ' Bounds given in reverse order are swapped, so the earlier date always becomes
            ' fromDate.
            fromDate = If(left <= right, left, right)
            toDate = If(left <= right, right, left)
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Reads a pair of numbers joined by a to-word or a dash, each optionally preceded by a number
    ''' word. For example, "15 - 3" gives receipt_id_from &gt;= 3 and receipt_id_to &lt;= 15.
    ''' Returns False when there is no match or either number is not positive.
    ''' </summary>
    Private Shared Function ApplyReceiptNumberRange(plan As SilaQueryPlan,
                                                    text As String,
                                                    Optional logContext As SilaAiLogContext = Nothing) As Boolean
        If plan Is Nothing Then Return False
        Dim cleaned = VelratoCanonicalTerms.NormalizeDigitsToWestern(VelratoCanonicalTerms.NormalizeArabic(If(text, "")) _
                                                           ).Trim()
        Dim prefixWords = {U(""), U(""), U(""), U("0631 0642 0645")}
        ' All separators except the dash are inserted into the pattern without escaping; only the
        ' dash is written as an escaped regex literal.
        Dim rangeSeparators = {U("0625 0644 0649"), U("0627 0644 0649"), U(""), U(""), U(""), "\-"}
        Dim prefix = "(?:" & String.Join("|", prefixWords) & ")"
        Dim rangeSeparator = "(?:" & String.Join("|", rangeSeparators) & ")"
        ' The pair must start at the beginning of the text or after whitespace, and end at
        ' whitespace or the end. A number attached to other characters does not match.
        Dim pattern = "(?:^|\s)(?:" & U("0645 0646") & "\s+)?" & prefix & "?\s*(\d+)\s*" & rangeSeparator & "\s*" & prefix & "?\s*(\d+)(?:\s|$)"
        Dim match = Regex.Match(cleaned, pattern, RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If Not match.Success Then Return False

        Dim firstNumber = SafeInt(match.Groups(1).Value)
        Dim secondNumber = SafeInt(match.Groups(2).Value)
        If firstNumber <= 0 OrElse secondNumber <= 0 Then Return False

        Dim numberFrom = Math.Min(firstNumber, secondNumber)
        Dim numberTo = Math.Max(firstNumber, secondNumber)

        ClearPeriodFilters(plan)
        SetOrAddFilter(plan, "receipt_id_from", ">=", numberFrom.ToString(CultureInfo.InvariantCulture))
        SetOrAddFilter(plan, "receipt_id_to", "<=", numberTo.ToString(CultureInfo.InvariantCulture))
        Return True
    End Function

    ''' <summary>
    ''' Sets document_type from the digits after the keyword pattern, unless a document_type filter
    ''' already exists. ResolveOrAskBooks then skips fetching book options.
    ''' </summary>
    Private Shared Sub ApplyDocumentTypeFromText(plan As SilaQueryPlan,
                                                 text As String)
        If plan Is Nothing OrElse HasFilter(plan, "document_type") Then Return
        Dim cleaned = VelratoCanonicalTerms.NormalizeDigitsToWestern(VelratoCanonicalTerms.NormalizeArabic(If(text, ""))).Trim()
        Dim match = Regex.Match(cleaned,
                                "(?:" & U("") & "|" & U("") & ")\s+" &
                                U("0631 0642 0645") & "\s*(\d+)",
                                RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If match.Success Then
            SetOrAddFilter(plan, "document_type", "=", match.Groups(1).Value)
        End If
    End Sub

    ''' <summary>
    ''' A period counts as set with both date bounds filled, with the "all" marker, or with either
    ''' end of a receipt-number range.
    ''' </summary>
    Private Shared Function HasPeriodFilter(plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False
        If plan.DateRange IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(plan.DateRange.From) AndAlso Not String.IsNullOrWhiteSpace(plan.DateRange.To) Then Return True
        If SilaSqlFilterBuilder.GetFilterValue(plan, "receipt_batch_period_confirmed") <> "" Then Return True
        Return SilaSqlFilterBuilder.GetFilterValue(plan, "receipt_id_from") <> "" OrElse
               SilaSqlFilterBuilder.GetFilterValue(plan, "receipt_id_to") <> ""
    End Function

    ''' <summary>
    ''' Either the single-book filter or the multi-book "in" filter counts as a book choice.
    ''' </summary>
    Private Shared Function HasBookFilter(plan As SilaQueryPlan) As Boolean
        Return SilaSqlFilterBuilder.GetFilterValue(plan, "document_type") <> "" OrElse
               SilaSqlFilterBuilder.GetFilterValue(plan, "document_types") <> ""
    End Function

    ''' <summary>
    ''' Drops account, document_type and sheet from NeedsResolution, clears all ambiguities and sets
    ''' FollowupMode to "none". The executor then receives the plan as fully resolved.
    ''' </summary>
    Private Shared Sub ClearResolutionState(plan As SilaQueryPlan)
        If plan Is Nothing Then Return
        If plan.NeedsResolution IsNot Nothing Then
            plan.NeedsResolution.RemoveAll(Function(x) String.Equals(If(x, ""), PendingAccount, StringComparison.OrdinalIgnoreCase) OrElse
                                                       String.Equals(If(x, ""), "document_type", StringComparison.OrdinalIgnoreCase) OrElse
                                                       String.Equals(If(x, ""), "sheet", StringComparison.OrdinalIgnoreCase))
        End If
        If plan.Ambiguities IsNot Nothing Then plan.Ambiguities.Clear()
        plan.FollowupMode = "none"
    End Sub

    ''' <summary>
    ''' Updates the first filter whose field matches, ignoring case, or appends a new one. A field
    ''' is therefore never duplicated by this method. A null operator becomes "=" and a null value
    ''' becomes "".
    ''' </summary>
    Private Shared Sub SetOrAddFilter(plan As SilaQueryPlan,
                                      fieldName As String,
                                      op As String,
                                      value As String)
        If plan Is Nothing Then Return
        If plan.Filters Is Nothing Then plan.Filters = New List(Of VelratoPlanFilter)()
        For Each filterItem As VelratoPlanFilter In plan.Filters
            If filterItem IsNot Nothing AndAlso
               String.Equals(If(filterItem.Field, ""), fieldName, StringComparison.OrdinalIgnoreCase) Then
                filterItem.Operator = If(op, "=")
                filterItem.Value = If(value, "")
                Return
            End If
        Next
        plan.Filters.Add(New VelratoPlanFilter With {.Field = fieldName, .Operator = If(op, "="), .Value = If(value, "")})
    End Sub

    ''' <summary>
    ''' Removes every filter with the field name, ignoring case, including duplicates added
    ''' elsewhere.
    ''' </summary>
    Private Shared Sub RemoveFilter(plan As SilaQueryPlan, fieldName As String)
        If plan Is Nothing OrElse plan.Filters Is Nothing Then Return
        plan.Filters.RemoveAll(Function(x) x IsNot Nothing AndAlso String.Equals(If(x.Field, ""), fieldName, StringComparison.OrdinalIgnoreCase))
    End Sub

    Private Shared Function HasFilter(plan As SilaQueryPlan, fieldName As String) As Boolean
        Return SilaSqlFilterBuilder.GetFilterValue(plan, fieldName) <> ""
    End Function

    ''' <summary>
    ''' True when the reply contains the limit written in digits, or one of the first, send or print
    ''' words.
    ''' </summary>
    Private Shared Function IsLimitConfirmationText(text As String) As Boolean
        Dim n = VelratoCanonicalTerms.NormalizeArabic(If(text, "")).Trim()
        If n = "" Then Return False
        If n.Contains(SilaReportOutputPolicy.InvoiceDetailBatchLimit.ToString(CultureInfo.InvariantCulture)) Then Return True
        Return ContainsAny(n, U("0623 0648 0644"), U("0627 0648 0644"), U(""), U("0623 0631 0633 0644"), U("0627 0631 0633 0644"), U("0627 0637 0628 0639"))
    End Function

    ''' <summary>
    ''' True when the reply contains one of the all, yes or agree words.
    ''' </summary>
    Private Shared Function IsSendAllConfirmationText(text As String) As Boolean
        Dim n = VelratoCanonicalTerms.NormalizeArabic(If(text, "")).Trim()
        If n = "" Then Return False
        Return ContainsAny(n, U("0627 0644 0643 0644"), U("0643 0644 0647 0627"), U(""), U("0646 0639 0645"), U("0645 0648 0627 0641 0642"), U(""))
    End Function

    ''' <summary>
    ''' Sets the send-all flag, removes the send-limit flag and sizes the limit to the last matched
    ''' count. Without a known count the limit is cleared, and LockBatchPlan later restores it to
    ''' limit plus one.
    ''' </summary>
    Private Shared Sub ConfirmSendAll(draft As SilaReceiptBatchPrintDraft)
        If draft Is Nothing Then Return
        If draft.Plan Is Nothing Then draft.Plan = New SilaQueryPlan()
        RemoveFilter(draft.Plan, "_receipt_batch_send_limit")
        SetOrAddFilter(draft.Plan, "_receipt_batch_send_all", "=", "true")
        If draft.MatchedCount > 0 Then
            draft.Plan.Limit = draft.MatchedCount
        Else
            draft.Plan.Limit = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Takes the first run of digits in the failure message after normalizing digits. For example,
    ''' a message reading "found 120 ... limit 50" gives 120. With no digits the result is limit
    ''' plus one.
    ''' </summary>
    Private Shared Function ExtractMatchedCountFromLimitMessage(result As SilaProcessResult) As Integer
        Dim text = If(result Is Nothing, "", If(result.MessageText, ""))
        Dim match = Regex.Match(VelratoCanonicalTerms.NormalizeDigitsToWestern(text).Trim(), "\d+", RegexOptions.CultureInvariant)
        If match.Success Then Return SafeInt(match.Value)
        Return SilaReportOutputPolicy.InvoiceDetailBatchLimit + 1
    End Function

    ''' <summary>
    ''' Substring test using ordinal comparison that ignores case. Empty needles never match and
    ''' null text is treated as empty.
    ''' </summary>
    Private Shared Function ContainsAny(text As String, ParamArray needles As String()) As Boolean
        Dim value = If(text, "")
        For Each needle As String In needles
            If needle <> "" AndAlso value.IndexOf(needle, StringComparison.OrdinalIgnoreCase) >= 0 Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns the first option with the given entity id, or Nothing for a null list or no match.
    ''' </summary>
    Private Shared Function FindOption(options As IEnumerable(Of VelratoSuggestionOption),
                                       entityId As Integer) As VelratoSuggestionOption
        If options Is Nothing Then Return Nothing
        For Each optionItem As VelratoSuggestionOption In options
            If optionItem IsNot Nothing AndAlso optionItem.EntityId = entityId Then Return optionItem
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Parses with NumberStyles.Any and truncates toward zero, so "12.9" gives 12 and "-3.5" gives
    ''' -3. Unparseable text gives 0, which callers treat as invalid.
    ''' </summary>
    Private Shared Function SafeInt(value As String) As Integer
        Dim d As Decimal = Nothing
        If Decimal.TryParse(If(value, "").Trim(), NumberStyles.Any, CultureInfo.InvariantCulture, d) Then Return CInt(Decimal.Truncate(d))
        Return 0
    End Function

    Private Shared Function TryParseDate(token As String, ByRef value As DateTime) As Boolean
        value = Nothing
        Dim cleaned = If(token, "").Trim()
        If cleaned = "" Then Return False
        ' The exact formats are tried first and only day-first or year-first layouts are listed.
        ' The general invariant-culture parse is a fallback used only when none of them fits.
        Dim formats() As String = {"yyyy-MM-dd", "yyyy/M/d", "yyyy.M.d", "dd-MM-yyyy", "d-M-yyyy", "dd/MM/yyyy", "d/M/yyyy", "dd.MM.yyyy", "d.M.yyyy"}
        If DateTime.TryParseExact(cleaned, formats, CultureInfo.InvariantCulture, DateTimeStyles.None, value) Then Return True
        Return DateTime.TryParse(cleaned, CultureInfo.InvariantCulture, DateTimeStyles.None, value)
    End Function

    ''' <summary>
    ''' Maps a message key to display text assembled with U. An unknown key is returned unchanged,
    ''' so a mistyped key shows up as the key itself.
    ''' </summary>
    Private Shared Function T(key As String) As String
        Select Case key
            Case "invalid_callback" : Return U("") & U("")
            Case "expired" : Return U("") & U("") & U("")
            Case "cannot_continue" : Return U("") & U("") & U("002E")
            Case "cancelled" : Return U("")
            Case "invalid_account" : Return U("")
            Case "cannot_prepare" : Return U("") & U("")
            Case "ask_account" : Return U("") & U("")
            Case "choose_account" : Return U("")
            Case "account_not_found" : Return U("") & U("")
            Case "no_books" : Return U("") & U("")
            Case "all_books" : Return U("")
            Case "continue" : Return U("")
            Case "cancel" : Return U("")
            Case "choose_books" : Return U("") & U("")
            Case "current_month" : Return U("")
            Case "previous_month" : Return U("0627 0644 0634 0647 0631 0020 0627 0644 0633 0627 0628 0642")
            Case "receipt_range_button" : Return U("")
            Case "date_range_button" : Return U("")
            Case "no_period" : Return U("")
            Case "edit_books" : Return U("")
            Case "edit_period" : Return U("")
            Case "period_message" : Return U("") & U("") & U("") & U("") & U("") & U("")
            Case "send_all" : Return U("0625 0631 0633 0627 0644 0020 0627 0644 0643 0644")
            Case "send_first" : Return U("0625 0631 0633 0627 0644 0020 0623 0648 0644 0020")
            Case "found_prefix" : Return U("")
            Case "safe_limit_mid" : Return U("") & U("")
            Case "safe_limit_suffix" : Return U("")
            Case "ask_date_range" : Return U("") & U("") & U("")
            Case "ask_receipt_range" : Return U("") & U("") & U("")
            Case "period_parse_failed" : Return U("") & U("") & U("") & U("") & U("")
            Case "available_books" : Return U("")
            Case "all_receipt_books" : Return U("")
            Case "book_no" : Return U("")
            Case "selected_books" : Return U("")
            Case "selected_books_count" : Return U("")
            Case Else : Return key
        End Select
    End Function

    ''' <summary>
    ''' Each space- or tab-separated token is parsed as hexadecimal and appended as one UTF-16
    ''' character through ChrW. Tokens that are not hex are skipped silently, and null or blank
    ''' input gives an empty string.
    ''' </summary>
    Private Shared Function U(hexText As String) As String
        Dim tokens = (If(hexText, "")).Trim().Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
        Dim sb As New StringBuilder()
        For Each token In tokens
            Dim code As Integer
            If Integer.TryParse(token, NumberStyles.HexNumber, CultureInfo.InvariantCulture, code) Then sb.Append(ChrW(code))
        Next
        Return sb.ToString()
    End Function

End Class
