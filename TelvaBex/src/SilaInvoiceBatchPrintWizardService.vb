' Runs a chat wizard that gathers an account, a set of invoice books (document types) and a
' period, then runs an invoice-detail batch print plan with PDF output. TryProcessMessage takes
' free text and ProcessCallback takes inline-keyboard presses of the form
' "invpb|session|action|value". Between steps, the whole draft is serialized to JSON inside a
' pending-plan session in SilaAiSessionStore, which expires after 15 minutes. Most steps remove
' the old session and call Advance, which checks account, books and period in that order,
' authorizes the plan and executes it. If the executor reports the batch limit, the user is asked
' to confirm a limited send or a full send.
Imports System.Globalization
Imports System.Linq
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Telegram.Bot.Types.ReplyMarkups

''' <summary>
''' Only Shared members exist, and the private constructor prevents instances. All wizard state
''' travels in SilaInvoiceBatchPrintDraft objects that are serialized into sessions.
''' </summary>
Public NotInheritable Class SilaInvoiceBatchPrintWizardService
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Stored as RouteType and SemanticSignature on every saved session. A session is treated as
    ''' belonging to this wizard only when its RouteType matches this value case-insensitively.
    ''' </summary>
    Private Const RouteType As String = "invoice_detail_batch_print"
    ''' <summary>
    ''' First segment of every callback string built here. IsCallbackAction checks incoming
    ''' callbacks against it.
    ''' </summary>
    Private Const CallbackPrefix As String = "invpb"
    ''' <summary>
    ''' Besides naming the account prompt, this value is the entity type given to VelratoEntityRef,
    ''' the value of the invoice_account_role filter, and the action segment of the account picker
    ''' buttons built by BuildCustomPicker.
    ''' </summary>
    Private Const PendingAccount As String = "account"
    Private Const PendingBooks As String = "books"
    Private Const PendingPeriodMode As String = "period_mode"
    ''' <summary>
    ''' ContinueFromText handles date_range and invoice_range exactly like period_mode, by passing
    ''' the reply to ApplySmartPeriodAnswer.
    ''' </summary>
    Private Const PendingDateRange As String = "date_range"
    Private Const PendingInvoiceRange As String = "invoice_range"
    ''' <summary>
    ''' Marks a session created by ShowLimitConfirmation. Only such sessions accept the sendlimit
    ''' and sendall actions and the typed confirmation replies.
    ''' </summary>
    Private Const PendingLimitConfirm As String = "limit_confirm"

    ''' <summary>
    ''' A null name is treated as empty, and surrounding spaces are ignored, so " INVPB " matches.
    ''' </summary>
    Public Shared Function IsCallbackAction(actionName As String) As Boolean
        Return String.Equals(If(actionName, "").Trim(), CallbackPrefix, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Returns True when this wizard took the message, and then result holds the reply. Returns
    ''' False to let other handlers try. A pending session of this route for the chat takes priority
    ''' over intent detection, so any non-empty text continues the wizard while such a session is
    ''' the chat's latest.
    ''' </summary>
    Public Shared Function TryProcessMessage(chatId As Long,
                                             userText As String,
                                             logContext As SilaAiLogContext,
                                             ByRef result As SilaProcessResult) As Boolean
        result = Nothing

        Dim text = (If(userText, "")).Trim()
        ' Blank or null text is never handled here.
        If text = "" Then Return False

        Dim pending As SilaPendingPlanSession = Nothing
        Dim reason As String = ""
        ' Only the chat's latest pending plan is checked. If it belongs to another route, control
        ' falls through to intent detection, and a new draft may start without touching that other
        ' session.
        If SilaAiSessionStore.TryGetLatestPendingPlanByChat(chatId, pending, reason) AndAlso pending IsNot Nothing Then
            If String.Equals(If(pending.RouteType, ""), RouteType, StringComparison.OrdinalIgnoreCase) Then
                result = ContinueFromText(chatId, pending, text, logContext)
                Return True
            End If
        End If

        If Not SilaBusinessRules.IsInvoiceDetailBatchRequestText(text) Then
            Return False
        End If

        ' The first message is parsed as far as possible so that Advance can skip steps the user
        ' already answered, such as a named book number or a month.
        Dim draft = BuildInitialDraft(text, logContext)
        result = Advance(chatId, draft, Nothing, logContext)
        Return True
    End Function

    ''' <summary>
    ''' Callback data must split into exactly four "|" separated parts, for example
    ''' "invpb|&lt;12-char id&gt;|book|7". Any other count, or a different prefix, yields the
    ''' invalid-choice failure.
    ''' </summary>
    Public Shared Function ProcessCallback(chatId As Long,
                                           callbackData As String,
                                           logContext As SilaAiLogContext) As SilaProcessResult
        Dim parts = (If(callbackData, "")).Split("|"c)
        If parts.Length <> 4 OrElse Not IsCallbackAction(parts(0)) Then
            Return SilaProcessResult.CreateFailure("بيانات اختيار طباعة الفواتير غير صالحة.", "")
        End If

        Dim sessionId = If(parts(1), "").Trim()
        Dim action = If(parts(2), "").Trim().ToLowerInvariant()
        Dim valueToken = If(parts(3), "").Trim()

        Dim pending As SilaPendingPlanSession = Nothing
        Dim reason As String = ""
        ' The session must exist for this chat. An expired or unknown id produces the "operation
        ' ended, resend" failure.
        If Not SilaAiSessionStore.TryGetPendingPlan(sessionId, chatId, pending, reason) OrElse pending Is Nothing Then
            Return SilaProcessResult.CreateFailure("انتهت هذه العملية. أرسل طلب الطباعة من جديد.", "")
        End If

        If Not String.Equals(If(pending.RouteType, ""), RouteType, StringComparison.OrdinalIgnoreCase) Then
            Return SilaProcessResult.CreateFailure("انتهت هذه العملية. أرسل طلب الطباعة من جديد.", "")
        End If

        ' LoadDraft returns Nothing when the stored JSON is empty or cannot be deserialized. The
        ' broken session is removed before the failure is returned.
        Dim draft = LoadDraft(pending)
        If draft Is Nothing Then
            SilaAiSessionStore.RemovePendingPlan(sessionId)
            Return SilaProcessResult.CreateFailure("تعذر استكمال طباعة الفواتير. أرسل الطلب من جديد.", "")
        End If

        ' Branches that move forward remove the current session before calling Advance or a
        ' picker, which save a new session with a new id. The book and editbooks branches redraw
        ' the picker under a fresh session and leave the current one in place.
        Select Case action
            Case "cancel"
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                Return SilaProcessResult.CreateSuccess("تم إلغاء طباعة الفواتير.", "", 0, "", "", "", "", "application/pdf")

            ' Both account actions accept an id only if it is among the options saved with the
            ' session. This means only a suggestion that was actually offered can be picked. The
            ' option's Label becomes the account name and its SecondaryLabel the account code.
            Case "acct"
                Dim accountId = SafeInt(valueToken)
                If accountId <= 0 Then Return SilaProcessResult.CreateFailure("اختيار الحساب غير صالح.", "")
                Dim option1 = FindOption(pending.Options, accountId)
                If option1 Is Nothing Then Return SilaProcessResult.CreateFailure("اختيار الحساب غير صالح.", "")
                draft.AccountId = accountId
                draft.AccountName = If(option1 Is Nothing, "", If(option1.Label, ""))
                draft.AccountCode = If(option1 Is Nothing, "", If(option1.SecondaryLabel, ""))
                ApplyAccountToPlan(draft)
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                Return Advance(chatId, draft, Nothing, logContext)

            Case "account"
                Dim accountOnlyId = SafeInt(valueToken)
                If accountOnlyId <= 0 Then Return SilaProcessResult.CreateFailure("اختيار الحساب غير صالح.", "")
                Dim option2 = FindOption(pending.Options, accountOnlyId)
                If option2 Is Nothing Then Return SilaProcessResult.CreateFailure("اختيار الحساب غير صالح.", "")
                draft.AccountId = accountOnlyId
                draft.AccountName = If(option2 Is Nothing, "", If(option2.Label, ""))
                draft.AccountCode = If(option2 Is Nothing, "", If(option2.SecondaryLabel, ""))
                ApplyAccountToPlan(draft)
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                Return Advance(chatId, draft, Nothing, logContext)

            ' Toggles the book: an id already selected is removed, otherwise it is added. A
            ' non-positive id changes nothing, but the picker is still redrawn so the marks
            ' reflect the stored selection.
            Case "book"
                Dim bookId = SafeInt(valueToken)
                If bookId > 0 Then
                    If draft.SelectedDocumentTypeIds.Contains(bookId) Then
                        draft.SelectedDocumentTypeIds.Remove(bookId)
                    Else
                        draft.SelectedDocumentTypeIds.Add(bookId)
                    End If
                End If
                Return ShowBookPicker(chatId, draft, logContext)

            ' ApplyBooksToPlan does nothing if a document_type filter already exists, so a single
            ' book already fixed in the plan is kept.
            Case "all"
                SelectAllBooks(draft)
                ApplyBooksToPlan(draft)
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                Return Advance(chatId, draft, Nothing, logContext)

            ' Pressing continue with nothing ticked counts as choosing every offered book.
            Case "done", "continue"
                If draft.SelectedDocumentTypeIds Is Nothing Then draft.SelectedDocumentTypeIds = New List(Of Integer)()
                If draft.SelectedDocumentTypeIds.Count = 0 Then SelectAllBooks(draft)
                ApplyBooksToPlan(draft)
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                Return Advance(chatId, draft, Nothing, logContext)

            Case "editbooks"
                Return ShowBookPicker(chatId, draft, logContext)

            ' Clearing the date range, the invoice-id range and the confirmed marker makes
            ' HasPeriodFilter false, and the period picker is shown directly without going through
            ' Advance.
            Case "editperiod"
                ClearPeriodFilters(draft.Plan)
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                Return ShowPeriodModePicker(chatId, draft, logContext)

            ' The plan is built with a limit one above the batch limit. Here the limit is lowered
            ' to exactly the batch limit and the send-all flag is dropped. Execution passes False,
            ' so a second limit failure is returned as is instead of asking again. A denied
            ' authorization leaves the session in place.
            Case "sendlimit"
                If Not IsLimitConfirmSession(pending) Then Return SilaProcessResult.CreateFailure("اختيار طباعة الفواتير غير صالح.", "")
                RemoveFilter(draft.Plan, "_invoice_batch_send_all")
                draft.Plan.Limit = SilaReportOutputPolicy.InvoiceDetailBatchLimit
                Dim sendLimitAuthFailure = AuthorizeDraft(chatId, draft, logContext)
                If sendLimitAuthFailure IsNot Nothing Then Return sendLimitAuthFailure
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                Return ExecuteBatchPrint(chatId, draft, logContext, False)

            ' ConfirmSendAll sets the send-all flag and raises the limit to the matched count, or
            ' removes it when the count is unknown.
            Case "sendall"
                If Not IsLimitConfirmSession(pending) Then Return SilaProcessResult.CreateFailure("اختيار طباعة الفواتير غير صالح.", "")
                ConfirmSendAll(draft)
                Dim sendAllAuthFailure = AuthorizeDraft(chatId, draft, logContext)
                If sendAllAuthFailure IsNot Nothing Then Return sendAllAuthFailure
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                Return ExecuteBatchPrint(chatId, draft, logContext, False)

            ' Offset 0 is the calendar month of today and offset -1 is the month before it, each
            ' covering the first to the last day.
            Case "pcur"
                ApplyRelativeMonth(draft.Plan, 0)
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                Return Advance(chatId, draft, Nothing, logContext)

            Case "pprev"
                ApplyRelativeMonth(draft.Plan, -1)
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                Return Advance(chatId, draft, Nothing, logContext)

            ' The confirmed marker alone satisfies HasPeriodFilter, so Advance proceeds without
            ' any date or number range.
            Case "pnone"
                SetOrAddFilter(draft.Plan, "invoice_batch_period_confirmed", "=", "all")
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                Return Advance(chatId, draft, Nothing, logContext)

            ' The date and number buttons only change the prompt text. Both save the session as
            ' period_mode, so whichever form the user types next is parsed by
            ' ApplySmartPeriodAnswer.
            Case "pdate"
                Return SaveAndAsk(chatId, draft, PendingPeriodMode,
                                  "اكتب الفترة بصيغة: من 2026-04-01 إلى 2026-04-30 أو شهر 4.",
                                  Nothing, logContext)
            Case "pnum"
                Return SaveAndAsk(chatId, draft, PendingPeriodMode,
                                  "اكتب نطاق الفواتير بصيغة: من فاتورة 10 إلى فاتورة 20.",
                                  Nothing, logContext)
            ' Any value token other than "date" falls back to the invoice-number prompt.
            Case "pmode"
                If String.Equals(valueToken, "date", StringComparison.OrdinalIgnoreCase) Then
                    Return SaveAndAsk(chatId, draft, PendingPeriodMode,
                                      "اكتب الفترة بصيغة: من 2026-04-01 إلى 2026-04-30 أو شهر 4.",
                                      Nothing, logContext)
                End If
                Return SaveAndAsk(chatId, draft, PendingPeriodMode,
                                  "اكتب نطاق الفواتير بصيغة: من فاتورة 10 إلى فاتورة 20.",
                                  Nothing, logContext)
        End Select

        ' Reached only for an action name that none of the cases above matches.
        Return SilaProcessResult.CreateFailure("اختيار طباعة الفواتير غير صالح.", "")
    End Function

    ''' <summary>
    ''' Handles a typed reply to the pending prompt. The branch is chosen by the session's
    ''' LastPromptType, trimmed and lowercased, and compared with the lowercase constants above.
    ''' </summary>
    Private Shared Function ContinueFromText(chatId As Long,
                                             pending As SilaPendingPlanSession,
                                             text As String,
                                             logContext As SilaAiLogContext) As SilaProcessResult
        Dim draft = LoadDraft(pending)
        If draft Is Nothing Then
            SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
            Return SilaProcessResult.CreateFailure("تعذر استكمال طباعة الفواتير. أرسل الطلب من جديد.", "")
        End If

        Select Case (If(pending.LastPromptType, "")).Trim().ToLowerInvariant()
            ' If ExtractAccountText strips the reply to nothing, for example when it contains only
            ' keywords, the raw trimmed reply is used as the name. AccountId is still 0, so
            ' Advance resolves this text.
            Case PendingAccount
                draft.AccountText = ExtractAccountText(text)
                If draft.AccountText = "" Then draft.AccountText = text.Trim()
                SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
                Return Advance(chatId, draft, Nothing, logContext)

            ' On a parse failure a new period_mode prompt is saved, and the draft keeps its
            ' previous period filters.
            Case PendingDateRange
                If Not ApplySmartPeriodAnswer(draft.Plan, text, logContext) Then
                    Return ShowPeriodParseFailure(chatId, draft, logContext)
                End If
                SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
                Return Advance(chatId, draft, Nothing, logContext)

            Case PendingInvoiceRange
                If Not ApplySmartPeriodAnswer(draft.Plan, text, logContext) Then
                    Return ShowPeriodParseFailure(chatId, draft, logContext)
                End If
                SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
                Return Advance(chatId, draft, Nothing, logContext)

            Case PendingPeriodMode
                If Not ApplySmartPeriodAnswer(draft.Plan, text, logContext) Then
                    Return ShowPeriodParseFailure(chatId, draft, logContext)
                End If
                SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
                Return Advance(chatId, draft, Nothing, logContext)

            ' The send-all word list is tested before the limited-send list, so a reply matching
            ' both sends everything. A reply matching neither list but readable as a period
            ' replaces the period and goes back through Advance, where the limit may be hit again.
            ' Anything else redraws the confirmation.
            Case PendingLimitConfirm
                If IsSendAllConfirmationText(text) Then
                    ConfirmSendAll(draft)
                    Dim sendAllAuthFailure = AuthorizeDraft(chatId, draft, logContext)
                    If sendAllAuthFailure IsNot Nothing Then Return sendAllAuthFailure
                    SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
                    Return ExecuteBatchPrint(chatId, draft, logContext, False)
                End If
                If IsLimitConfirmationText(text) Then
                    RemoveFilter(draft.Plan, "_invoice_batch_send_all")
                    draft.Plan.Limit = SilaReportOutputPolicy.InvoiceDetailBatchLimit
                    Dim sendLimitAuthFailure = AuthorizeDraft(chatId, draft, logContext)
                    If sendLimitAuthFailure IsNot Nothing Then Return sendLimitAuthFailure
                    SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
                    Return ExecuteBatchPrint(chatId, draft, logContext, False)
                End If
                If ApplySmartPeriodAnswer(draft.Plan, text, logContext) Then
                    SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
                    Return Advance(chatId, draft, Nothing, logContext)
                End If
                Return ShowLimitConfirmation(chatId, draft, logContext)
        End Select

        ' Any other prompt type, such as books, whose picker only accepts button presses,
        ' re-evaluates the draft as it stands. The pending session is not removed on this path.
        Return Advance(chatId, draft, pending, logContext)
    End Function

    ''' <summary>
    ''' Each step helper returns Nothing when its part is settled and a result when the user must
    ''' answer. The first non-null result stops the chain, so steps are always settled in the order
    ''' account, books, period.
    ''' </summary>
    Private Shared Function Advance(chatId As Long,
                                    draft As SilaInvoiceBatchPrintDraft,
                                    previousSession As SilaPendingPlanSession,
                                    logContext As SilaAiLogContext) As SilaProcessResult
        If draft Is Nothing Then Return SilaProcessResult.CreateFailure("تعذر تجهيز طلب طباعة الفواتير.", "")
        ' A draft restored without a plan gets a fresh base plan from its original text. The plan
        ' then has no period, so the period picker follows.
        If draft.Plan Is Nothing Then draft.Plan = BuildBasePlan(If(draft.OriginalText, ""))

        If draft.AccountId <= 0 Then
            Dim accountStep = ResolveOrAskAccount(chatId, draft, logContext)
            If accountStep IsNot Nothing Then Return accountStep
        End If

        ' A document_type or document_types filter, whether parsed from text or applied earlier,
        ' skips book resolution entirely.
        If Not HasBookFilter(draft.Plan) Then
            Dim booksStep = ResolveOrAskBooks(chatId, draft, logContext)
            If booksStep IsNot Nothing Then Return booksStep
        End If

        ' There is no default period: without a date range, an id range or the confirmed marker,
        ' the user is always asked.
        If Not HasPeriodFilter(draft.Plan) Then
            Return ShowPeriodModePicker(chatId, draft, logContext)
        End If

        ' Account and books are re-applied just before execution. ClearResolutionState then drops
        ' the account, book and sheet resolution markers this wizard has already settled.
        ApplyAccountToPlan(draft)
        ApplyBooksToPlan(draft)
        ClearResolutionState(draft.Plan)

        Dim authError = ""
        If Not SilaPermissionService.AuthorizePlan(chatId, draft.Plan, logContext, authError) Then
            Return SilaProcessResult.CreateFailure(If(String.IsNullOrWhiteSpace(authError), "لا تملك صلاحية تنفيذ هذا الطلب.", authError), "")
        End If

        ' True lets a batch-limit failure turn into the limit confirmation instead of an error.
        Return ExecuteBatchPrint(chatId, draft, logContext, True)
    End Function

    ''' <summary>
    ''' The plan goes through the shared normalizer and enricher first. The local parsers then add a
    ''' date range, an invoice-number range and an explicit book number found in the same text.
    ''' </summary>
    Private Shared Function BuildInitialDraft(text As String, logContext As SilaAiLogContext) As SilaInvoiceBatchPrintDraft
        Dim plan = BuildBasePlan(text)
        plan = SilaQueryPlanNormalizer.Normalize(plan, logContext)
        plan = SilaBusinessRuleEnricher.Enrich(plan, logContext)
        ApplyDateRange(plan, text, logContext)
        ApplyInvoiceNumberRange(plan, text, logContext)
        ApplyDocumentTypeFromText(plan, text)

        Dim draft As New SilaInvoiceBatchPrintDraft() With {
            .OriginalText = text,
            .AccountText = ExtractAccountText(text),
            .DocumentKind = SilaBusinessRules.DetectInvoiceDocumentKind(text),
            .Plan = plan
        }
        ' When the enricher produced an account entity, its text is replaced by the extracted name
        ' so both agree with draft.AccountText.
        If draft.AccountText <> "" AndAlso draft.Plan.Entities IsNot Nothing AndAlso draft.Plan.Entities.Account IsNot Nothing Then
            draft.Plan.Entities.Account.Text = draft.AccountText
        End If
        Return draft
    End Function

    ''' <summary>
    ''' Limit starts one above InvoiceDetailBatchLimit. The sendlimit paths lower it to the exact
    ''' limit and ConfirmSendAll replaces it with the matched count or no limit.
    ''' </summary>
    Private Shared Function BuildBasePlan(text As String) As SilaQueryPlan
        Return New SilaQueryPlan() With {
            .UserText = If(text, ""),
            .IntentType = "query",
            .Domain = "invoices",
            .Action = "print",
            .Measure = "invoice_detail_batch",
            .DetailLevel = "detail",
            .QueryShape = "list_report",
            .OutputPreference = "pdf",
            .RequiresSingleEntity = False,
            .Limit = SilaReportOutputPolicy.InvoiceDetailBatchLimit + 1
        }
    End Function

    ''' <summary>
    ''' Returns Nothing once an account is resolved. Otherwise it asks for a name when none is
    ''' known, shows a picker when the resolver has suggestions, or asks again quoting the name that
    ''' was not found.
    ''' </summary>
    Private Shared Function ResolveOrAskAccount(chatId As Long,
                                                draft As SilaInvoiceBatchPrintDraft,
                                                logContext As SilaAiLogContext) As SilaProcessResult
        If String.IsNullOrWhiteSpace(draft.AccountText) Then
            Return SaveAndAsk(chatId, draft, PendingAccount,
                              "اكتب اسم الحساب المطلوب لطباعة فواتيره.",
                              Nothing, logContext)
        End If

        Dim accountRef As New VelratoEntityRef(PendingAccount) With {.Text = draft.AccountText}
        Dim resolution = SilaTreeResolver.Resolve(accountRef, PendingAccount, logContext)
        If resolution IsNot Nothing AndAlso resolution.IsResolved Then
            ' GetValueOrDefault gives 0 when the resolved entity carries no Id.
            draft.AccountId = resolution.ResolvedEntity.Id.GetValueOrDefault()
            draft.AccountName = If(resolution.ResolvedEntity.Name, "")
            draft.AccountCode = If(resolution.ResolvedEntity.Code, "")
            ApplyAccountToPlan(draft)
            Return Nothing
        End If

        If resolution IsNot Nothing AndAlso resolution.Suggestions IsNot Nothing AndAlso resolution.Suggestions.Count > 0 Then
            ' The suggestions are saved as the session's Options, which is the list
            ' ProcessCallback checks the chosen id against with FindOption.
            Dim session = SaveDraftSession(chatId, draft, PendingAccount, resolution.Suggestions)
            Dim markup = BuildCustomPicker(session.SessionId, PendingAccount, resolution.Suggestions, logContext)
            Return SilaProcessResult.CreateNeedUserPick("اختر الحساب:", markup, session)
        End If

        Return SaveAndAsk(chatId, draft, PendingAccount,
                          "لم أجد الحساب: «" & draft.AccountText & "». اكتب الاسم بشكل أوضح.",
                          Nothing, logContext)
    End Function

    ''' <summary>
    ''' Never prompts. With no book options it fails, with one option it selects that book, and with
    ''' several it keeps an existing selection or selects them all. The picker is reached later only
    ''' through the editbooks button.
    ''' </summary>
    Private Shared Function ResolveOrAskBooks(chatId As Long,
                                              draft As SilaInvoiceBatchPrintDraft,
                                              logContext As SilaAiLogContext) As SilaProcessResult
        ' A book number already parsed from the text (document_type) ends the step without loading
        ' options.
        If SilaSqlFilterBuilder.GetFilterValue(draft.Plan, "document_type") <> "" Then Return Nothing

        Dim options = VelratoSheetResolver.GetInvoiceSheetOptions(If(draft.DocumentKind, ""), If(draft.OriginalText, ""), logContext)
        If options Is Nothing OrElse options.Count = 0 Then
            Return SilaProcessResult.CreateFailure("لم أجد دفاتر فواتير متاحة لهذا الطلب.", "")
        End If

        ' Options are kept on the draft so they survive the JSON round trip and later feed the
        ' book picker, the edit-books buttons and DescribeSelectedBooks.
        draft.BookOptions = options
        If options.Count = 1 Then
            draft.SelectedDocumentTypeIds.Clear()
            draft.SelectedDocumentTypeIds.Add(options(0).EntityId)
            ApplyBooksToPlan(draft)
            Return Nothing
        End If

        If draft.SelectedDocumentTypeIds Is Nothing OrElse draft.SelectedDocumentTypeIds.Count = 0 Then
            SelectAllBooks(draft)
            ApplyBooksToPlan(draft)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds one toggle row per book with a "[x] " or "[ ] " mark taken from the current
    ''' selection. These are followed by a row with all-books and continue, and a cancel row.
    ''' Options with a non-positive id are left out.
    ''' </summary>
    Private Shared Function ShowBookPicker(chatId As Long,
                                           draft As SilaInvoiceBatchPrintDraft,
                                           logContext As SilaAiLogContext) As SilaProcessResult
        ' The book options are stored as the session's Options along with the draft JSON, under a
        ' new session id that every button below embeds.
        Dim session = SaveDraftSession(chatId, draft, PendingBooks, draft.BookOptions)
        Dim rows As New List(Of InlineKeyboardButton())

        For Each option1 In If(draft.BookOptions, New List(Of VelratoSuggestionOption)())
            If option1 Is Nothing OrElse option1.EntityId <= 0 Then Continue For
            Dim selected = draft.SelectedDocumentTypeIds IsNot Nothing AndAlso draft.SelectedDocumentTypeIds.Contains(option1.EntityId)
            Dim label = If(selected, "[x] ", "[ ] ") & option1.Label
            Dim callback = CallbackPrefix & "|" & session.SessionId & "|book|" & option1.EntityId.ToString(CultureInfo.InvariantCulture)
            rows.Add(New InlineKeyboardButton() {
                VelratoTelegramInlinePicker.BuildCallbackButton(label, callback, logContext)
            })
        Next

        rows.Add(New InlineKeyboardButton() {
            VelratoTelegramInlinePicker.BuildCallbackButton("كل الدفاتر", CallbackPrefix & "|" & session.SessionId & "|all|0", logContext),
            VelratoTelegramInlinePicker.BuildCallbackButton("متابعة", CallbackPrefix & "|" & session.SessionId & "|continue|0", logContext)
        })
        rows.Add(New InlineKeyboardButton() {
            VelratoTelegramInlinePicker.BuildCallbackButton("إلغاء", CallbackPrefix & "|" & session.SessionId & "|cancel|0", logContext)
        })

        Return SilaProcessResult.CreateNeedUserPick(
            "اختر الدفاتر المطلوب طباعة الفواتير منها:",
            New InlineKeyboardMarkup(rows),
            session)
    End Function

    ''' <summary>
    ''' Offers current month, previous month, invoice-number range, date range or no period. An
    ''' edit-books row appears only when more than one book was offered. The message names the books
    ''' the print will cover.
    ''' </summary>
    Private Shared Function ShowPeriodModePicker(chatId As Long,
                                                 draft As SilaInvoiceBatchPrintDraft,
                                                 logContext As SilaAiLogContext) As SilaProcessResult
        Dim session = SaveDraftSession(chatId, draft, PendingPeriodMode, Nothing)
        Dim rows = New List(Of InlineKeyboardButton()) From {
            New InlineKeyboardButton() {
                VelratoTelegramInlinePicker.BuildCallbackButton("الشهر الحالي", CallbackPrefix & "|" & session.SessionId & "|pcur|0", logContext),
                VelratoTelegramInlinePicker.BuildCallbackButton("الشهر السابق", CallbackPrefix & "|" & session.SessionId & "|pprev|0", logContext)
            },
            New InlineKeyboardButton() {
                VelratoTelegramInlinePicker.BuildCallbackButton("من رقم فاتورة إلى رقم فاتورة", CallbackPrefix & "|" & session.SessionId & "|pnum|0", logContext)
            },
            New InlineKeyboardButton() {
                VelratoTelegramInlinePicker.BuildCallbackButton("من تاريخ إلى تاريخ", CallbackPrefix & "|" & session.SessionId & "|pdate|0", logContext),
                VelratoTelegramInlinePicker.BuildCallbackButton("بدون فترة", CallbackPrefix & "|" & session.SessionId & "|pnone|0", logContext)
            }
        }

        If draft IsNot Nothing AndAlso draft.BookOptions IsNot Nothing AndAlso draft.BookOptions.Count > 1 Then
            rows.Add(New InlineKeyboardButton() {
                VelratoTelegramInlinePicker.BuildCallbackButton("تعديل الدفاتر", CallbackPrefix & "|" & session.SessionId & "|editbooks|0", logContext)
            })
        End If

        rows.Add(New InlineKeyboardButton() {
            VelratoTelegramInlinePicker.BuildCallbackButton("إلغاء", CallbackPrefix & "|" & session.SessionId & "|cancel|0", logContext)
        })

        Return SilaProcessResult.CreateNeedUserPick(
            "سيتم الطباعة من " & DescribeSelectedBooks(draft) & "." & Environment.NewLine &
            "اختر الفترة أو اكتبها مباشرة، مثل: شهر 4، اليوم، من فاتورة 1 إلى فاتورة 20، أو من 2026-04-01 إلى 2026-04-30.",
            New InlineKeyboardMarkup(rows),
            session)
    End Function

    ''' <summary>
    ''' When the matched count is unknown (zero or less), limit + 1 is shown instead. For a limit of
    ''' N the message then reports N + 1, which is always above the limit.
    ''' </summary>
    Private Shared Function ShowLimitConfirmation(chatId As Long,
                                                  draft As SilaInvoiceBatchPrintDraft,
                                                  logContext As SilaAiLogContext) As SilaProcessResult
        Dim session = SaveDraftSession(chatId, draft, PendingLimitConfirm, Nothing)
        Dim limit = SilaReportOutputPolicy.InvoiceDetailBatchLimit
        Dim matchedCount = If(draft Is Nothing OrElse draft.MatchedCount <= 0, limit + 1, draft.MatchedCount)
        Return BuildLimitConfirmationResult(session, draft, limit, matchedCount, logContext)
    End Function

    ''' <summary>
    ''' Rows are send all, send the first limit invoices, edit period (with edit books beside it
    ''' when more than one book was offered), and cancel. Button and message texts are built with U
    ''' from hex code points. The count is clamped to at least 0 for display.
    ''' </summary>
    Private Shared Function BuildLimitConfirmationResult(session As SilaPendingPlanSession,
                                                         draft As SilaInvoiceBatchPrintDraft,
                                                         limit As Integer,
                                                         matchedCount As Integer,
                                                         logContext As SilaAiLogContext) As SilaProcessResult
        Dim sendLimit = CallbackPrefix & "|" & session.SessionId & "|sendlimit|0"
        Dim editPeriod = CallbackPrefix & "|" & session.SessionId & "|editperiod|0"
        Dim editBooks = CallbackPrefix & "|" & session.SessionId & "|editbooks|0"
        Dim rows = New List(Of InlineKeyboardButton()) From {
            New InlineKeyboardButton() {
                VelratoTelegramInlinePicker.BuildCallbackButton(U("0625 0631 0633 0627 0644 0020 0627 0644 0643 0644"), CallbackPrefix & "|" & session.SessionId & "|sendall|0", logContext)
            },
            New InlineKeyboardButton() {
                VelratoTelegramInlinePicker.BuildCallbackButton(U("0625 0631 0633 0627 0644 0020 0623 0648 0644 0020") & limit.ToString(CultureInfo.InvariantCulture), sendLimit, logContext)
            }
        }

        If draft IsNot Nothing AndAlso draft.BookOptions IsNot Nothing AndAlso draft.BookOptions.Count > 1 Then
            rows.Add(New InlineKeyboardButton() {
                VelratoTelegramInlinePicker.BuildCallbackButton(U(""), editPeriod, logContext),
                VelratoTelegramInlinePicker.BuildCallbackButton(U(""), editBooks, logContext)
            })
        Else
            rows.Add(New InlineKeyboardButton() {
                VelratoTelegramInlinePicker.BuildCallbackButton(U(""), editPeriod, logContext)
            })
        End If

        rows.Add(New InlineKeyboardButton() {
            VelratoTelegramInlinePicker.BuildCallbackButton(U(""), CallbackPrefix & "|" & session.SessionId & "|cancel|0", logContext)
        })

        Return SilaProcessResult.CreateNeedUserPick(
            U("") & Math.Max(0, matchedCount).ToString(CultureInfo.InvariantCulture) & U("") &
            U("") & limit.ToString(CultureInfo.InvariantCulture) & U(""),
            New InlineKeyboardMarkup(rows),
            session)
    End Function

    ''' <summary>
    ''' A plain text prompt with no keyboard. The reply comes back through TryProcessMessage because
    ''' this session becomes the chat's latest pending plan.
    ''' </summary>
    Private Shared Function SaveAndAsk(chatId As Long,
                                       draft As SilaInvoiceBatchPrintDraft,
                                       pendingType As String,
                                       message As String,
                                       options As IEnumerable(Of VelratoSuggestionOption),
                                       logContext As SilaAiLogContext) As SilaProcessResult
        Dim session = SaveDraftSession(chatId, draft, pendingType, options)
        Return SilaProcessResult.CreateNeedUserPick(message, Nothing, session)
    End Function

    ''' <summary>
    ''' Every call creates a new session with a fresh id and a full copy of the draft as JSON,
    ''' expiring 15 minutes after creation in local time. LastPromptType, ExpectedEntityType and
    ''' PendingEntityType all carry the step name.
    ''' </summary>
    Private Shared Function SaveDraftSession(chatId As Long,
                                             draft As SilaInvoiceBatchPrintDraft,
                                             pendingType As String,
                                             options As IEnumerable(Of VelratoSuggestionOption)) As SilaPendingPlanSession
        ' A null options argument produces an empty Options list, so the session never stores
        ' Nothing there.
        Dim optionList As New List(Of VelratoSuggestionOption)()
        If options IsNot Nothing Then optionList.AddRange(options)

        Dim session As New SilaPendingPlanSession() With {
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
            .Options = optionList
        }

        SilaAiSessionStore.SavePendingPlan(session)
        Return session
    End Function

    ''' <summary>
    ''' Null, blank or undeserializable JSON all return Nothing. Callers then remove the session and
    ''' ask the user to start again.
    ''' </summary>
    Private Shared Function LoadDraft(pending As SilaPendingPlanSession) As SilaInvoiceBatchPrintDraft
        If pending Is Nothing OrElse String.IsNullOrWhiteSpace(pending.PendingPlanJson) Then Return Nothing
        Try
            Return JsonConvert.DeserializeObject(Of SilaInvoiceBatchPrintDraft)(pending.PendingPlanJson)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Each label reads "code - name" when a secondary label exists, otherwise just the name. The
    ''' action segment is the pending type, so the account picker emits the "account" action.
    ''' Options with a non-positive id are skipped, and a cancel row is always appended.
    ''' </summary>
    Private Shared Function BuildCustomPicker(sessionId As String,
                                               pendingType As String,
                                               options As IEnumerable(Of VelratoSuggestionOption),
                                               logContext As SilaAiLogContext) As InlineKeyboardMarkup
        Dim buttons As New List(Of InlineKeyboardButton())
        If options IsNot Nothing Then
            For Each option1 In options
                If option1 Is Nothing OrElse option1.EntityId <= 0 Then Continue For
                Dim label = If(option1.SecondaryLabel, "").Trim()
                If label <> "" Then label &= " - "
                label &= option1.Label
                Dim callback = CallbackPrefix & "|" & sessionId & "|" & pendingType & "|" & option1.EntityId.ToString(CultureInfo.InvariantCulture)
                buttons.Add(New InlineKeyboardButton() {
                    VelratoTelegramInlinePicker.BuildCallbackButton(label, callback, logContext)
                })
            Next
        End If
        buttons.Add(New InlineKeyboardButton() {
            VelratoTelegramInlinePicker.BuildCallbackButton("إلغاء", CallbackPrefix & "|" & sessionId & "|cancel|0", logContext)
        })
        Return New InlineKeyboardMarkup(buttons)
    End Function

    ''' <summary>
    ''' No-op until AccountId is positive. Otherwise it replaces any account entity in the plan with
    ''' a resolved reference built from the draft and sets the invoice_account_role filter, so
    ''' calling it repeatedly is harmless.
    ''' </summary>
    Private Shared Sub ApplyAccountToPlan(draft As SilaInvoiceBatchPrintDraft)
        If draft Is Nothing OrElse draft.Plan Is Nothing OrElse draft.AccountId <= 0 Then Return
        If draft.Plan.Entities Is Nothing Then draft.Plan.Entities = New SilaPlanEntities()
        draft.Plan.Entities.EnsureDefaults()
        draft.Plan.Entities.Account = New VelratoEntityRef(PendingAccount) With {
            .Id = draft.AccountId,
            .Name = If(draft.AccountName, ""),
            .Text = If(If(draft.AccountName, ""), If(draft.AccountText, "")),
            .Code = If(draft.AccountCode, ""),
            .Resolved = True,
            .MatchMode = "invoice_batch_print"
        }
        SetOrAddFilter(draft.Plan, "invoice_account_role", "=", PendingAccount)
    End Sub

    ''' <summary>
    ''' Once a document_type filter exists it is never replaced here. Selected ids are reduced to
    ''' distinct positives: ids 3, 7, 3 give document_types "in" "3,7", while a lone id 5 gives
    ''' document_type "=" "5" plus document_type_name taken from the matching option's label.
    ''' </summary>
    Private Shared Sub ApplyBooksToPlan(draft As SilaInvoiceBatchPrintDraft)
        If draft Is Nothing OrElse draft.Plan Is Nothing OrElse HasFilter(draft.Plan, "document_type") Then Return
        If draft.SelectedDocumentTypeIds Is Nothing OrElse draft.SelectedDocumentTypeIds.Count = 0 Then Return

        Dim ids = draft.SelectedDocumentTypeIds.Where(Function(x) x > 0).Distinct().ToList()
        If ids.Count = 1 Then
            SetOrAddFilter(draft.Plan, "document_type", "=", ids(0).ToString(CultureInfo.InvariantCulture))
            Dim option1 = FindOption(draft.BookOptions, ids(0))
            If option1 IsNot Nothing Then
                SetOrAddFilter(draft.Plan, "document_type_name", "=", If(option1.Label, ""))
            End If
        ElseIf ids.Count > 1 Then
            SetOrAddFilter(draft.Plan, "document_types", "in", String.Join(",", ids.Select(Function(x) x.ToString(CultureInfo.InvariantCulture)).ToArray()))
        End If
    End Sub

    ''' <summary>
    ''' The previous selection is cleared first. With no options the selection ends up empty, and
    ''' ResolveOrAskBooks fails earlier in that case.
    ''' </summary>
    Private Shared Sub SelectAllBooks(draft As SilaInvoiceBatchPrintDraft)
        If draft Is Nothing Then Return
        If draft.SelectedDocumentTypeIds Is Nothing Then draft.SelectedDocumentTypeIds = New List(Of Integer)()
        draft.SelectedDocumentTypeIds.Clear()
        For Each option1 In If(draft.BookOptions, New List(Of VelratoSuggestionOption)())
            If option1 IsNot Nothing AndAlso option1.EntityId > 0 Then draft.SelectedDocumentTypeIds.Add(option1.EntityId)
        Next
    End Sub

    ''' <summary>
    ''' Checks are made in order: an explicit document_type gives "book number X", no options or no
    ''' selection give generic wording, and a selection covering every available id means all books.
    ''' Otherwise up to three labels are joined with the Arabic comma, and four or more give a count
    ''' phrase.
    ''' </summary>
    Private Shared Function DescribeSelectedBooks(draft As SilaInvoiceBatchPrintDraft) As String
        If draft Is Nothing Then Return "الدفاتر المتاحة"
        Dim documentTypeText = SilaSqlFilterBuilder.GetFilterValue(draft.Plan, "document_type")
        If documentTypeText <> "" Then Return "دفتر رقم " & documentTypeText
        If draft.BookOptions Is Nothing OrElse draft.BookOptions.Count = 0 Then Return "الدفاتر المتاحة"

        Dim selectedIds As HashSet(Of Integer)
        If draft.SelectedDocumentTypeIds Is Nothing OrElse draft.SelectedDocumentTypeIds.Count = 0 Then
            Return "كل الدفاتر المتاحة"
        End If
        selectedIds = New HashSet(Of Integer)(draft.SelectedDocumentTypeIds.Where(Function(x) x > 0))

        Dim availableIds = draft.BookOptions _
            .Where(Function(x) x IsNot Nothing AndAlso x.EntityId > 0) _
            .Select(Function(x) x.EntityId) _
            .Distinct() _
            .ToList()
        If availableIds.Count > 0 AndAlso availableIds.All(Function(x) selectedIds.Contains(x)) Then
            Return "كل الدفاتر المتاحة"
        End If

        Dim labels As New List(Of String)()
        For Each option1 In draft.BookOptions
            If option1 IsNot Nothing AndAlso selectedIds.Contains(option1.EntityId) Then
                Dim label = If(option1.Label, "").Trim()
                If label <> "" Then labels.Add(label)
            End If
        Next

        If labels.Count = 0 Then Return "الدفاتر المحددة"
        If labels.Count <= 3 Then Return String.Join("، ", labels.ToArray())
        Return labels.Count.ToString(CultureInfo.InvariantCulture) & " دفاتر محددة"
    End Function

    ''' <summary>
    ''' A restricted-reader refusal is returned before anything runs. When askForLimitConfirmation
    ''' is True and the executor reports the batch limit, the matched count from its message is
    ''' stored on the draft and the confirmation is shown instead of the failure.
    ''' </summary>
    Private Shared Function ExecuteBatchPrint(chatId As Long, draft As SilaInvoiceBatchPrintDraft, logContext As SilaAiLogContext, askForLimitConfirmation As Boolean) As SilaProcessResult
        Dim restrictedRefusal = SilaTelegramSecrecy.RestrictedReaderRefusal()
        If restrictedRefusal IsNot Nothing Then Return restrictedRefusal
        Dim executionResult = SilaAiOrchestrator.ExecutePlan(chatId, draft.Plan, logContext)
        If askForLimitConfirmation AndAlso IsBatchLimitFailure(executionResult) Then
            draft.MatchedCount = ExtractMatchedCountFromLimitMessage(executionResult)
            Return ShowLimitConfirmation(chatId, draft, logContext)
        End If
        Return executionResult
    End Function

    ''' <summary>
    ''' Lets sendlimit and sendall work only with the id of a session created by
    ''' ShowLimitConfirmation. Ids from other steps get the invalid-choice failure.
    ''' </summary>
    Private Shared Function IsLimitConfirmSession(pending As SilaPendingPlanSession) As Boolean
        Return pending IsNot Nothing AndAlso
               String.Equals(If(pending.LastPromptType, "").Trim(), PendingLimitConfirm, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Returns Nothing when authorized. Otherwise it returns a failure carrying the permission
    ''' service's message, or a default refusal when that message is blank.
    ''' </summary>
    Private Shared Function AuthorizeDraft(chatId As Long, draft As SilaInvoiceBatchPrintDraft, logContext As SilaAiLogContext) As SilaProcessResult
        If draft Is Nothing OrElse draft.Plan Is Nothing Then Return SilaProcessResult.CreateFailure("تعذر تجهيز طلب طباعة الفواتير.", "")
        Dim authError = ""
        If Not SilaPermissionService.AuthorizePlan(chatId, draft.Plan, logContext, authError) Then
            Return SilaProcessResult.CreateFailure(If(String.IsNullOrWhiteSpace(authError), "لا تملك صلاحية تنفيذ هذا الطلب.", authError), "")
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' A limit overflow is recognised only as a failed result whose ErrorMessage is exactly the
    ''' code "invoice_detail_batch_limit", ignoring case.
    ''' </summary>
    Private Shared Function IsBatchLimitFailure(result As SilaProcessResult) As Boolean
        If result Is Nothing OrElse result.Succeeded Then Return False
        Return String.Equals(If(result.ErrorMessage, ""), "invoice_detail_batch_limit", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Works on text with Arabic letters and digits normalized. It keeps what follows the first
    ''' invoice word, strips a leading "all" word, cuts everything from the first type or period
    ''' keyword to the end, strips a leading command verb, removes remaining invoice words and trims
    ''' spaces and punctuation. For example, "... فواتير X شهر 4" yields X.
    ''' </summary>
    Private Shared Function ExtractAccountText(text As String) As String
        Dim normalized = VelratoCanonicalTerms.NormalizeDigitsToWestern(VelratoCanonicalTerms.NormalizeArabic(If(text, ""))).Trim()
        If normalized = "" Then Return ""

        Dim accountWord = "(?:الفواتير|فواتير|فوايتر)"
        Dim invoiceMatch = Regex.Match(normalized, accountWord & "\s+(.+)$", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        ' Without an invoice word the whole normalized text is used as the starting value.
        Dim value = If(invoiceMatch.Success, invoiceMatch.Groups(1).Value, normalized)
        value = Regex.Replace(value, "^(?:كل|جميع)\s+", "", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant).Trim()

        ' Everything from the first keyword onward is dropped, so a name that contains one of
        ' these words is cut short at that word.
        value = Regex.Replace(value,
                              "\b(?:مبيعات|المبيعات|مشتريات|المشتريات|مردود|مردودات|مرتجع|مرتجعات|بيع|شراء|دفتر|شهر|اليوم|امس|أمس|من\s+فاتورة|من\s+رقم|من\s+تاريخ|بتاريخ)\b.*$",
                              "",
                              RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant).Trim()
        value = Regex.Replace(value, "^(?:اطبع|اطبيع|ارسل|أرسل|هاتي|هات|اريد|أريد)\s+", "", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant).Trim()
        value = Regex.Replace(value, accountWord, "", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant).Trim()
        Return value.Trim(" "c, ":"c, "-"c, ","c)
    End Function

    ''' <summary>
    ''' Tries, in order, a "month N [year]" phrase, a "from date to date" phrase, the resolver's
    ''' custom-range extraction and the resolver's general parsing. It returns True only when a
    ''' range with both ends is set. A missing DateRange is created even when nothing matches.
    ''' </summary>
    Private Shared Function ApplyDateRange(plan As SilaQueryPlan, text As String, logContext As SilaAiLogContext) As Boolean
        If plan Is Nothing Then Return False
        If plan.DateRange Is Nothing Then plan.DateRange = New VelratoPlanDateRange()

        Dim normalized = VelratoCanonicalTerms.NormalizeDigitsToWestern(If(text, ""))
        ' The year is taken only when it is four digits starting 19 or 20, otherwise the current
        ' year is used.
        Dim monthPattern = "(?:شهر|للشهر|الشهر)\s*(\d{1,2})(?:\s*(?:سنة|عام|لعام|لسنة)?\s*((?:19|20)\d{2}))?"
        Dim monthMatch = Regex.Match(normalized, monthPattern, RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If monthMatch.Success Then
            Dim monthNumber = SafeInt(monthMatch.Groups(1).Value)
            ' A month outside 1 to 12 falls through to the other parsers. The last day is found by
            ' moving from the first day to the first of the next month and back one day, so month
            ' 2 of a leap year ends on the 29th.
            If monthNumber >= 1 AndAlso monthNumber <= 12 Then
                Dim year = If(monthMatch.Groups(2).Success, SafeInt(monthMatch.Groups(2).Value), DateTime.Today.Year)
                If year < 1900 Then year = DateTime.Today.Year
                Dim start = New DateTime(year, monthNumber, 1)
                plan.DateRange.Kind = "custom"
                plan.DateRange.From = start.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
                plan.DateRange.To = start.AddMonths(1).AddDays(-1).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
                Return True
            End If
        End If

        Dim fromDate = DateTime.MinValue
        Dim toDate = DateTime.MinValue
        ' TryExtractCleanDateRange normalizes digits itself, so both extractors receive the raw
        ' text.
        If TryExtractCleanDateRange(text, fromDate, toDate) OrElse
           SilaDateRangeResolver.TryExtractCustomRange(text, fromDate, toDate) Then
            plan.DateRange.Kind = "custom"
            plan.DateRange.From = fromDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            plan.DateRange.To = toDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            Return True
        End If

        ' The resolver's result replaces the whole DateRange only when its kind is not "none" and
        ' both ends are filled.
        Dim resolved = SilaDateRangeResolver.Resolve(text, plan.DateRange, logContext)
        If resolved IsNot Nothing AndAlso
           Not String.Equals(If(resolved.Kind, ""), "none", StringComparison.OrdinalIgnoreCase) AndAlso
           Not String.IsNullOrWhiteSpace(resolved.From) AndAlso
           Not String.IsNullOrWhiteSpace(resolved.To) Then
            plan.DateRange = resolved
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Checks run in order: no-period phrases, current month, previous month, invoice-number range
    ''' and finally date range. The first that applies wins, so two plain numbers joined by "to"
    ''' become an invoice-id range rather than dates.
    ''' </summary>
    Private Shared Function ApplySmartPeriodAnswer(plan As SilaQueryPlan, text As String, logContext As SilaAiLogContext) As Boolean
        If plan Is Nothing Then Return False
        Dim normalized = VelratoCanonicalTerms.NormalizeDigitsToWestern(VelratoCanonicalTerms.NormalizeArabic(If(text, ""))).Trim()
        If normalized = "" Then Return False

        ' These phrases clear every period filter and set the confirmed marker, which counts as a
        ' chosen period.
        If VelratoCanonicalTerms.ContainsAny(normalized, New String() {"بدون فترة", "بدون تاريخ", "كل الفترة", "كل الفتره", "كل الفواتير", "الكل"}) Then
            ClearPeriodFilters(plan)
            SetOrAddFilter(plan, "invoice_batch_period_confirmed", "=", "all")
            Return True
        End If

        If VelratoCanonicalTerms.ContainsAny(normalized, New String() {"الشهر الحالي", "الشهر الحالى", "هذا الشهر"}) Then
            ApplyRelativeMonth(plan, 0)
            Return True
        End If

        If VelratoCanonicalTerms.ContainsAny(normalized, New String() {"الشهر السابق", "الشهر الماضي", "الشهر الماضى"}) Then
            ApplyRelativeMonth(plan, -1)
            Return True
        End If

        If ApplyInvoiceNumberRange(plan, normalized, logContext) Then Return True
        If ApplyDateRange(plan, normalized, logContext) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Saving under period_mode sends the next reply back through ApplySmartPeriodAnswer.
    ''' </summary>
    Private Shared Function ShowPeriodParseFailure(chatId As Long,
                                                   draft As SilaInvoiceBatchPrintDraft,
                                                   logContext As SilaAiLogContext) As SilaProcessResult
        Return SaveAndAsk(chatId, draft, PendingPeriodMode,
                          "لم أستطع قراءة الفترة. اكتب مثلاً: شهر 4، من فاتورة 10 إلى فاتورة 20، أو من 2026-04-01 إلى 2026-04-30.",
                          Nothing, logContext)
    End Function

    ''' <summary>
    ''' AddMonths handles the year change, so offset -1 in January gives December of the previous
    ''' year. Existing period filters are cleared first, so the month replaces any id range or
    ''' confirmed marker.
    ''' </summary>
    Private Shared Sub ApplyRelativeMonth(plan As SilaQueryPlan, monthOffset As Integer)
        If plan Is Nothing Then Return
        Dim target = DateTime.Today.AddMonths(monthOffset)
        Dim start = New DateTime(target.Year, target.Month, 1)
        If plan.DateRange Is Nothing Then plan.DateRange = New VelratoPlanDateRange()
        ClearPeriodFilters(plan)
        plan.DateRange.Kind = "custom"
        plan.DateRange.From = start.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        plan.DateRange.To = start.AddMonths(1).AddDays(-1).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
    End Sub

    ''' <summary>
    ''' Afterwards HasPeriodFilter is False. A null DateRange is left as Nothing rather than
    ''' created.
    ''' </summary>
    Private Shared Sub ClearPeriodFilters(plan As SilaQueryPlan)
        If plan Is Nothing Then Return
        If plan.DateRange IsNot Nothing Then
            plan.DateRange.Kind = "none"
            plan.DateRange.From = ""
            plan.DateRange.To = ""
        End If
        RemoveFilter(plan, "invoice_id_from")
        RemoveFilter(plan, "invoice_id_to")
        RemoveFilter(plan, "invoice_batch_period_confirmed")
    End Sub

    ''' <summary>
    ''' Both dates must follow "من" and be joined by one of the listed "to" words. Each token is
    ''' digits with "/", "-" or "." separators, and both must parse. Ends given in reverse order are
    ''' swapped, so fromDate is never later than toDate.
    ''' </summary>
    Private Shared Function TryExtractCleanDateRange(text As String, ByRef fromDate As DateTime, ByRef toDate As DateTime) As Boolean
        fromDate = DateTime.MinValue
        toDate = DateTime.MinValue

        Dim normalized = VelratoCanonicalTerms.NormalizeDigitsToWestern(If(text, "")).Trim()
        Dim dateToken = "([0-9]{1,4}[\/\-\.][0-9]{1,2}(?:[\/\-\.][0-9]{1,4})?)"
        Dim match = Regex.Match(normalized, "من\s+" & dateToken & "\s+(?:إلى|الى|الي|حتى|لغاية)\s+" & dateToken, RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If Not match.Success Then Return False

        Dim first = DateTime.MinValue
        Dim second = DateTime.MinValue
        If Not TryParseDate(match.Groups(1).Value, first) OrElse Not TryParseDate(match.Groups(2).Value, second) Then Return False
        fromDate = If(first <= second, first, second)
        toDate = If(first <= second, second, first)
        Return True
    End Function

    ''' <summary>
    ''' Accepts two numbers joined by a "to" word or a hyphen, each optionally preceded by an
    ''' invoice or number word, with the match bounded by whitespace or the text's ends. For "من
    ''' فاتورة 20 إلى فاتورة 10", invoice_id_from becomes "&gt;=" 10 and invoice_id_to "&lt;=" 20. A
    ''' zero on either side rejects the match.
    ''' </summary>
    Private Shared Function ApplyInvoiceNumberRange(plan As SilaQueryPlan, text As String, Optional logContext As SilaAiLogContext = Nothing) As Boolean
        If plan Is Nothing Then Return False
        Dim normalized = VelratoCanonicalTerms.NormalizeDigitsToWestern(VelratoCanonicalTerms.NormalizeArabic(If(text, ""))).Trim()
        Dim pattern = "(?:^|\s)(?:من\s+)?(?:فاتورة|الفاتورة|رقم|رقم\s+فاتورة)?\s*(\d+)\s*(?:إلى|الى|الي|لغاية|حتى|\-)\s*(?:فاتورة|الفاتورة|رقم|رقم\s+فاتورة)?\s*(\d+)(?:\s|$)"
        Dim match = Regex.Match(normalized, pattern, RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If Not match.Success Then Return False

        Dim first = SafeInt(match.Groups(1).Value)
        Dim second = SafeInt(match.Groups(2).Value)
        If first <= 0 OrElse second <= 0 Then Return False
        SetOrAddFilter(plan, "invoice_id_from", ">=", Math.Min(first, second).ToString(CultureInfo.InvariantCulture))
        SetOrAddFilter(plan, "invoice_id_to", "<=", Math.Max(first, second).ToString(CultureInfo.InvariantCulture))
        Return True
    End Function

    ''' <summary>
    ''' Only the explicit form "book number N" (دفتر رقم N) is recognised, and an existing
    ''' document_type filter is never overwritten.
    ''' </summary>
    Private Shared Sub ApplyDocumentTypeFromText(plan As SilaQueryPlan, text As String)
        If plan Is Nothing OrElse HasFilter(plan, "document_type") Then Return
        Dim normalized = VelratoCanonicalTerms.NormalizeDigitsToWestern(VelratoCanonicalTerms.NormalizeArabic(If(text, ""))).Trim()
        Dim match = Regex.Match(normalized, "(?:دفتر|نوع\s+الدفتر)\s+رقم\s*(\d+)", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If match.Success Then SetOrAddFilter(plan, "document_type", "=", match.Groups(1).Value)
    End Sub

    ''' <summary>
    ''' Any one of a two-ended date range, the confirmed marker, or either end of the invoice-id
    ''' range counts as a period.
    ''' </summary>
    Private Shared Function HasPeriodFilter(plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False
        If plan.DateRange IsNot Nothing AndAlso
           Not String.IsNullOrWhiteSpace(plan.DateRange.From) AndAlso
           Not String.IsNullOrWhiteSpace(plan.DateRange.To) Then Return True
        If SilaSqlFilterBuilder.GetFilterValue(plan, "invoice_batch_period_confirmed") <> "" Then Return True
        Return SilaSqlFilterBuilder.GetFilterValue(plan, "invoice_id_from") <> "" OrElse
               SilaSqlFilterBuilder.GetFilterValue(plan, "invoice_id_to") <> ""
    End Function

    ''' <summary>
    ''' A single-book filter or a multi-book list both count as books already chosen.
    ''' </summary>
    Private Shared Function HasBookFilter(plan As SilaQueryPlan) As Boolean
        Return SilaSqlFilterBuilder.GetFilterValue(plan, "document_type") <> "" OrElse
               SilaSqlFilterBuilder.GetFilterValue(plan, "document_types") <> ""
    End Function

    ''' <summary>
    ''' Removes the "account", "document_type" and "sheet" entries from NeedsResolution (ignoring
    ''' case), empties Ambiguities and sets FollowupMode to "none", since the wizard has already
    ''' supplied these parts of the plan.
    ''' </summary>
    Private Shared Sub ClearResolutionState(plan As SilaQueryPlan)
        If plan Is Nothing Then Return
        If plan.NeedsResolution IsNot Nothing Then
            plan.NeedsResolution.RemoveAll(Function(x)
                                               Return String.Equals(If(x, ""), PendingAccount, StringComparison.OrdinalIgnoreCase) OrElse
                                                      String.Equals(If(x, ""), "document_type", StringComparison.OrdinalIgnoreCase) OrElse
                                                      String.Equals(If(x, ""), "sheet", StringComparison.OrdinalIgnoreCase)
                                           End Function)
        End If
        If plan.Ambiguities IsNot Nothing Then plan.Ambiguities.Clear()
        plan.FollowupMode = "none"
    End Sub

    ''' <summary>
    ''' Updates the first filter whose field matches (ignoring case) in place and returns, so any
    ''' later duplicates are left unchanged. Otherwise it appends a new filter. A null operator
    ''' becomes "=" and a null value becomes empty.
    ''' </summary>
    Private Shared Sub SetOrAddFilter(plan As SilaQueryPlan, fieldName As String, op As String, value As String)
        If plan Is Nothing Then Return
        If plan.Filters Is Nothing Then plan.Filters = New List(Of VelratoPlanFilter)()
        For Each filter As VelratoPlanFilter In plan.Filters
            If filter IsNot Nothing AndAlso String.Equals(If(filter.Field, ""), fieldName, StringComparison.OrdinalIgnoreCase) Then
                filter.Operator = If(op, "=")
                filter.Value = If(value, "")
                Return
            End If
        Next
        plan.Filters.Add(New VelratoPlanFilter() With {.Field = fieldName, .Operator = If(op, "="), .Value = If(value, "")})
    End Sub

    ''' <summary>
    ''' Removes every filter with the field, not only the first one.
    ''' </summary>
    Private Shared Sub RemoveFilter(plan As SilaQueryPlan, fieldName As String)
        If plan IsNot Nothing AndAlso plan.Filters IsNot Nothing Then
            plan.Filters.RemoveAll(Function(x) x IsNot Nothing AndAlso String.Equals(If(x.Field, ""), fieldName, StringComparison.OrdinalIgnoreCase))
        End If
    End Sub

    ''' <summary>
    ''' A filter whose value is empty counts as absent.
    ''' </summary>
    Private Shared Function HasFilter(plan As SilaQueryPlan, fieldName As String) As Boolean
        Return SilaSqlFilterBuilder.GetFilterValue(plan, fieldName) <> ""
    End Function

    ''' <summary>
    ''' The text is normalized for Arabic letters only, and a match on any listed token counts as
    ''' asking for the limited send. This includes the literal "20" and general send, print and
    ''' agreement words.
    ''' </summary>
    Private Shared Function IsLimitConfirmationText(text As String) As Boolean
        Dim normalized = VelratoCanonicalTerms.NormalizeArabic(If(text, "")).Trim()
        If normalized = "" Then Return False
        If VelratoCanonicalTerms.ContainsAny(normalized, New String() {"20", U("0623 0648 0644"), U("0627 0648 0644"), U(""), U("0623 0631 0633 0644"), U("0627 0631 0633 0644"), U("0627 0637 0628 0639")}) Then
            Return True
        End If
        Return VelratoCanonicalTerms.ContainsAny(normalized, New String() {"ارسل", "أرسل", "ارسال", "إرسال", "ابعث", "اطبع", "نعم", "موافق", "تمام"})
    End Function

    ''' <summary>
    ''' Matches the reply against its own word list. ContinueFromText tests this before
    ''' IsLimitConfirmationText.
    ''' </summary>
    Private Shared Function IsSendAllConfirmationText(text As String) As Boolean
        Dim normalized = VelratoCanonicalTerms.NormalizeArabic(If(text, "")).Trim()
        If normalized = "" Then Return False
        Return VelratoCanonicalTerms.ContainsAny(normalized, New String() {
                                             U("0627 0644 0643 0644"),
                                             U("0643 0644 0647 0627"),
                                             U(""),
                                             U("0646 0639 0645"),
                                             U("0645 0648 0627 0641 0642"),
                                             U("")})
    End Function

    ''' <summary>
    ''' A known matched count becomes the limit (57 matched means Limit 57). An unknown count leaves
    ''' Limit as Nothing. A missing plan is replaced by an empty one so the flag can be set.
    ''' </summary>
    Private Shared Sub ConfirmSendAll(draft As SilaInvoiceBatchPrintDraft)
        If draft Is Nothing Then Return
        If draft.Plan Is Nothing Then draft.Plan = New SilaQueryPlan()
        SetOrAddFilter(draft.Plan, "_invoice_batch_send_all", "=", "true")
        If draft.MatchedCount > 0 Then
            draft.Plan.Limit = draft.MatchedCount
        Else
            draft.Plan.Limit = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Whatever digit run appears first in the message, after digit normalization, is taken as the
    ''' count. A message without digits gives InvoiceDetailBatchLimit + 1.
    ''' </summary>
    Private Shared Function ExtractMatchedCountFromLimitMessage(result As SilaProcessResult) As Integer
        Dim message = If(result Is Nothing, "", If(result.MessageText, ""))
        Dim match = Regex.Match(VelratoCanonicalTerms.NormalizeDigitsToWestern(message).Trim(), "\d+", RegexOptions.CultureInvariant)
        If match.Success Then Return SafeInt(match.Value)
        Return SilaReportOutputPolicy.InvoiceDetailBatchLimit + 1
    End Function

    ''' <summary>
    ''' Builds a string from space- or tab-separated hex code points. For example, "0041 0042" gives
    ''' "AB". Tokens that do not parse as hex are skipped, and null or blank input gives an empty
    ''' string.
    ''' </summary>
    Private Shared Function U(hexText As String) As String
        Dim parts = (If(hexText, "")).Trim().Split(New Char() {" "c, ChrW(9)}, StringSplitOptions.RemoveEmptyEntries)
        Dim sb As New StringBuilder()
        For Each part In parts
            Dim value As Integer
            If Integer.TryParse(part, NumberStyles.HexNumber, CultureInfo.InvariantCulture, value) Then
                sb.Append(ChrW(value))
            End If
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Returns the first option with the given EntityId. A null list or no match gives Nothing.
    ''' </summary>
    Private Shared Function FindOption(options As IEnumerable(Of VelratoSuggestionOption), entityId As Integer) As VelratoSuggestionOption
        If options Is Nothing Then Return Nothing
        For Each option1 In options
            If option1 IsNot Nothing AndAlso option1.EntityId = entityId Then Return option1
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Parses with invariant culture and NumberStyles.Any, then truncates toward zero: "7.9" gives
    ''' 7 and "-3.5" gives -3. Null, blank or unparseable text gives 0.
    ''' </summary>
    Private Shared Function SafeInt(value As String) As Integer
        Dim parsed As Decimal = 0D
        If Decimal.TryParse((If(value, "")).Trim(), NumberStyles.Any, CultureInfo.InvariantCulture, parsed) Then
            Return Convert.ToInt32(Decimal.Truncate(parsed))
        End If
        Return 0
    End Function

    ''' <summary>
    ''' The exact formats are tried first. They read year-first with a leading four-digit year and
    ''' day-first otherwise, so "5/4/yyyy" means day 5 of month 4. Anything they reject falls back
    ''' to the invariant culture's general parse, which reads month first, so a day above 12 such as
    ''' "4/25/yyyy" still parses.
    ''' </summary>
    Private Shared Function TryParseDate(token As String, ByRef value As DateTime) As Boolean
        value = DateTime.MinValue
        Dim normalized = (If(token, "")).Trim()
        If normalized = "" Then Return False

        Dim formats = New String() {"yyyy-MM-dd", "yyyy/M/d", "yyyy.M.d", "d/M/yyyy", "d-M-yyyy", "d.M.yyyy", "d/M/yy", "d-M-yy"}
        If DateTime.TryParseExact(normalized, formats, CultureInfo.InvariantCulture, DateTimeStyles.None, value) Then Return True
        Return DateTime.TryParse(normalized, CultureInfo.InvariantCulture, DateTimeStyles.None, value)
    End Function
End Class
