' Builds receipt and payment vouchers from chat text as a draft, then fills in the missing pieces
' one turn at a time. The draft is stored as JSON in SilaAiSessionStore, under a pending type that
' says which field the next turn fills. TryProcessMessage handles free text, ProcessDraftPick
' handles picker selections, and ProcessReceiptCallback handles the confirm, cancel and edit
' buttons. Each of these updates the draft, removes the old pending session and re-enters
' ContinueDraft. ContinueDraft checks items in a fixed order: sheet, currency, accounts, cost
' center, amount and validation. It then stores a confirm-stage session and asks the user to
' confirm.
Imports System.Globalization
Imports System.IO
Imports System.Text.Json
Imports System.Text.RegularExpressions
Imports Telegram.Bot.Types.ReplyMarkups

Partial Public NotInheritable Class SilaReceiptEntryService
    ''' <summary>
    ''' Pending entity type keys; the stored session's type decides which field the user's next
    ''' answer or pick fills. All of them start with "receipt_draft_", which
    ''' IsReceiptDraftPendingType relies on.
    ''' </summary>
    Private Const PendingSheet As String = "receipt_draft_sheet"
    Private Const PendingCreditAccount As String = "receipt_draft_credit_account"
    Private Const PendingDebitAccount As String = "receipt_draft_debit_account"
    Private Const PendingCostCenter As String = "receipt_draft_cost_center"
    Private Const PendingCurrency As String = "receipt_draft_currency"
    Private Const PendingAmount As String = "receipt_draft_amount"
    Private Const PendingConfirm As String = "receipt_draft_confirm"
    Private Const PendingEdit As String = "receipt_draft_edit"

    Private Const WaitingDesktopSaleWhere As String = "e.EsalID=@e AND e.DocumentType=@s AND ISNULL(e.Del,0)=0 AND ISNULL(e.DocumentWait,0)=1 AND e.OfflineRef IS NOT NULL AND e.EditUser IS NULL"

    ''' <summary>
    ''' Regex source text, not compiled here, for an Arabic small-number word from zero to ten
    ''' followed by a thousand word, allowing several spellings of each.
    ''' </summary>
    Private Shared ReadOnly SmallNumberThousandWordsPattern As String = "(?:صفر|واحد|واحدة|واحده|اثنين|اثنان|اثنتين|اثنتان|ثلاثة|ثلاثه|اربعة|أربعة|اربعه|خمسة|خمسه|ستة|سته|سبعة|سبعه|ثمانية|ثمانيه|تسعة|تسعه|عشرة|عشره)\s+(?:الف|ألف|آلاف|الاف)"
    ''' <summary>
    ''' Regex alternation of Arabic hundreds words, including colloquial spellings, kept as a string
    ''' so it can be embedded in larger patterns.
    ''' </summary>
    Private Shared ReadOnly HundredWordsPattern As String = "(?:مئة|مئه|مية|ميه|مئتين|مائتين|ميتين|ثلاثمائة|ثلاثمية|اربعمائة|اربعمية|خمسمائة|خمسميه|خمسمية|ستمائة|ستمية|سبعمائة|سبعمية|ثمانمائة|ثمانمية|تسعمائة|تسعمية)"
    ''' <summary>
    ''' Matches an account-kind word (bank, treasury, cash box) as a whole word: it must be at the
    ''' start or after whitespace, and a lookahead requires whitespace or the end after it without
    ''' consuming it.
    ''' </summary>
    Private Shared ReadOnly AccountKindWords As New Regex("(^|\s)(?:مصرف|بنك|خزينة|خزينه|خزنة|خزنه|صندوق)(?=\s|$)", RegexOptions.Compiled)


    ''' <summary>
    ''' Private constructor; every member shown is Shared, so the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns False to let other handlers take the text; True means result holds the reply. The
    ''' checks run in order: journal keywords, read/print requests, continuation of a pending draft,
    ''' then a new create request.
    ''' </summary>
    Public Shared Function TryProcessMessage(chatId As Long, userText As String, logContext As SilaAiLogContext, ByRef result As SilaProcessResult) As Boolean
        result = Nothing

        Dim text = If(userText, "").Trim()
        If text = "" Then Return False
        ' Journal routing takes priority, so text that mentions a journal is never treated as a
        ' receipt.
        If ContainsJournalRouteKeyword(text) Then Return False

        ' A read or print request discards any pending draft, so a later answer is not applied to
        ' a stale draft. It still returns False so another handler serves the request.
        If IsReceiptReadOrPrintRequest(text) Then
            ClearPendingReceiptDraftForNewRequest(chatId, text, logContext)
            Return False
        End If


        Dim pendingResult As SilaProcessResult = Nothing
        ' The pending continuation is checked before create detection, so a bare answer such as
        ' "5000" reaches the waiting draft rather than being tested as a new request.
        If TryContinuePendingDraft(chatId, text, logContext, pendingResult) Then
            result = pendingResult
            Return True
        End If

        If Not IsReceiptCreateRequest(text) Then Return False

        Dim draft = BuildDraftFromText(chatId, text, logContext)
        result = ContinueDraft(chatId, draft, logContext)
        Return True
    End Function

    ''' <summary>
    ''' Same path as a new create request, but with preset account ids; negative ids are clamped to
    ''' 0, which means no preset.
    ''' </summary>
    Public Shared Function TryProcessDraftWithAccounts(chatId As Long, userText As String, creditAccountId As Integer, debitAccountId As Integer, logContext As SilaAiLogContext, ByRef result As SilaProcessResult) As Boolean
        result = Nothing

        Dim text = If(userText, "").Trim()
        If text = "" OrElse Not IsReceiptCreateRequest(text) Then Return False

        Dim draft = BuildDraftFromText(chatId, text, logContext)
        draft.PresetCreditAccountId = Math.Max(0, creditAccountId)
        draft.PresetDebitAccountId = Math.Max(0, debitAccountId)
        result = ContinueDraft(chatId, draft, logContext)
        Return True
    End Function

    ''' <summary>
    ''' A null type yields False; any type starting with the "receipt_draft_" prefix counts as a
    ''' receipt draft.
    ''' </summary>
    Public Shared Function IsReceiptDraftPendingType(entityType As String) As Boolean
        Return If(entityType, "").Trim().ToLowerInvariant().StartsWith("receipt_draft_", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' callbackData must have exactly four pipe-separated parts, e.g. "receipt_confirm|abc|x|y";
    ''' only the action and the session id are read here.
    ''' </summary>
    Public Shared Function ProcessReceiptCallback(chatId As Long, callbackData As String, logContext As SilaAiLogContext) As SilaProcessResult
        Dim parts = If(callbackData, "").Split("|"c)
        If parts.Length <> 4 Then Return SilaProcessResult.CreateFailure("بيانات تأكيد الإيصال غير صالحة.", "")

        Dim action = If(parts(0), "").Trim().ToLowerInvariant()
        Dim sessionId = If(parts(1), "").Trim()

        If Not String.Equals(action, "receipt_confirm", StringComparison.OrdinalIgnoreCase) AndAlso
           Not String.Equals(action, "receipt_cancel", StringComparison.OrdinalIgnoreCase) AndAlso
           Not String.Equals(action, "receipt_edit", StringComparison.OrdinalIgnoreCase) Then
            Return SilaProcessResult.CreateFailure("أمر الإيصال غير معروف.", "")
        End If

        Dim pending As SilaPendingPlanSession = Nothing
        Dim consumedChatId = ""
        ' The session is taken by id together with the chat; if that fails or returns nothing, the
        ' draft is reported as expired.
        If Not SilaAiSessionStore.TryConsumePendingPlan(sessionId, chatId, pending, consumedChatId) OrElse pending Is Nothing Then
            Return SilaProcessResult.CreateFailure("انتهت مسودة الإيصال. أرسل الطلب مرة أخرى.", "")
        End If

        ' Only confirm-stage sessions are accepted. A button from an older keyboard whose draft is
        ' now waiting on, say, the amount is rejected.
        If Not String.Equals(pending.PendingEntityType, PendingConfirm, StringComparison.OrdinalIgnoreCase) Then
            Return SilaProcessResult.CreateFailure("مسودة الإيصال ليست جاهزة للحفظ. أرسل الطلب مرة أخرى.", "")
        End If

        Dim draft = DeserializeDraft(pending.PendingPlanJson)
        If draft Is Nothing Then Return SilaProcessResult.CreateFailure("تعذر قراءة مسودة الإيصال. أرسل الطلب مرة أخرى.", "")
        ' The draft's own ChatId must match the calling chat, as a second check on top of the
        ' session lookup.
        If draft.ChatId <> chatId Then Return SilaProcessResult.CreateFailure("مسودة الإيصال لا تخص هذه المحادثة.", "")

        Select Case action
            Case "receipt_confirm"
                Dim validationMessage = ""
                ' Validation runs again at save time because data may have changed between showing
                ' the confirmation and pressing the button.
                If Not ValidateDraft(draft, validationMessage, logContext) Then
                    Return SilaProcessResult.CreateFailure(validationMessage, "")
                End If

                ' Save comes first, then history, balances and PDF. Balance and PDF problems do
                ' not undo the save; they only add notices to the message.
                Dim saved = SaveDraft(draft, logContext)
                SilaUserHistoryService.WriteReceiptSaved(draft, saved, logContext)
                Dim balanceNotice = ""
                UpdateAccountBalancesAfterCommit(saved, logContext, balanceNotice)
                Dim pdfError = ""
                Dim pdfFile = GenerateReceiptPdfAfterSave(saved, logContext, pdfError)

                Dim message = "تم حفظ الإيصال بنجاح." & Environment.NewLine &
                              "رقم الإيصال: " & saved.DocumentNo & Environment.NewLine &
                              "الرقم الآلي: " & saved.EsalID.ToString(CultureInfo.InvariantCulture) & Environment.NewLine &
                              "رقم القيد: " & saved.QaidID.ToString(CultureInfo.InvariantCulture)
                If balanceNotice <> "" Then
                    message &= Environment.NewLine & balanceNotice
                End If

                ' The PDF is attached only if the generated path exists on disk; otherwise the
                ' text reply explains that the PDF could not be produced.
                If pdfFile IsNot Nothing AndAlso File.Exists(pdfFile.DocumentPath) Then
                    message &= Environment.NewLine & "جاري إرسال نسخة PDF..."
                    Return SilaProcessResult.CreateSuccess(message, "", 1, "receipt_entry_saved", pdfFile.DocumentPath, message, pdfFile.DocumentFileName, "application/pdf")
                End If

                message &= Environment.NewLine & "تم حفظ الإيصال، لكن تعذر توليد PDF."
                If pdfError <> "" Then
                    message &= Environment.NewLine & pdfError
                End If
                ' Still a success with count 1: the receipt is saved even when no PDF is
                ' available.
                Return SilaProcessResult.CreateSuccess(message, "", 1, "receipt_entry_saved", "", "", "", "application/pdf")

            Case "receipt_cancel"
                ' Cancel stores nothing new, so no pending receipt session is left for this draft.
                Return SilaProcessResult.CreateSuccess("تم إلغاء مسودة الإيصال.", "", 0, "receipt_entry_cancelled", "", "", "", "application/pdf")

            Case "receipt_edit"
                ' Edit re-stores the draft under PendingEdit. The user's next free text is then
                ' routed by TryContinuePendingDraft to ApplyDraftEditText.
                draft.MissingField = PendingEdit
                Dim session = SaveDraftSession(chatId, draft, PendingEdit, Nothing)
                Return SilaProcessResult.CreateNeedUserPick("اكتب التعديل المطلوب مثل: القيمة 5000، البيان دفعة، خصم 20، مركز تكلفة فرع 1.", Nothing, session)

            Case Else
                Return SilaProcessResult.CreateFailure("أمر الإيصال غير معروف.", "")
        End Select
    End Function

    ''' <summary>
    ''' Applies one picker choice to the draft according to entityType, then removes the old session
    ''' and re-enters ContinueDraft. That either asks for the next missing item or shows the
    ''' confirmation.
    ''' </summary>
    Public Shared Function ProcessDraftPick(chatId As Long, pending As SilaPendingPlanSession, entityType As String, entityId As Integer, logContext As SilaAiLogContext) As SilaProcessResult
        If pending Is Nothing Then Return SilaProcessResult.CreateFailure("انتهت جلسة الاختيار.", "")

        Dim draft = DeserializeDraft(pending.PendingPlanJson)
        If draft Is Nothing Then
            ' A session whose JSON cannot be read is removed so it stops matching later turns.
            SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
            Return SilaProcessResult.CreateFailure("تعذر استرجاع مسودة الإيصال.", "")
        End If

        Select Case If(entityType, "").Trim().ToLowerInvariant()
            Case PendingSheet
                ' The permission check runs before the sheet is loaded; an unauthorized pick
                ' leaves the session in place.
                If Not SilaPermissionService.CanUseSheetForCurrentContext(entityId, logContext) Then Return SilaProcessResult.CreateFailure("لا تملك صلاحية استخدام هذا الدفتر.", "")
                Dim sheet = LoadReceiptSheetById(entityId, logContext)
                If sheet Is Nothing Then Return SilaProcessResult.CreateFailure("الدفتر المختار غير صالح.", "")
                ApplySheet(draft, sheet, logContext)

            Case PendingCreditAccount
                Dim account = LoadAccountById(entityId, logContext)
                If account Is Nothing Then Return SilaProcessResult.CreateFailure("الحساب المختار غير صالح.", "")
                ApplyAccount(draft, "credit", account, logContext)

            Case PendingDebitAccount
                Dim account = LoadAccountById(entityId, logContext)
                If account Is Nothing Then Return SilaProcessResult.CreateFailure("الحساب المختار غير صالح.", "")
                ApplyAccount(draft, "debit", account, logContext)

            Case PendingCostCenter
                Dim center = VelratoCostCenterResolver.LookupById(entityId, logContext)
                ' A cost center is accepted only if its Id has a value; name and code default to
                ' empty.
                If center Is Nothing OrElse Not center.Id.HasValue Then Return SilaProcessResult.CreateFailure("مركز التكلفة المختار غير صالح.", "")
                draft.CostCenterId = center.Id.Value
                draft.CostCenterName = If(center.Name, "")
                draft.CostCenterCode = If(center.Code, "")

            Case PendingCurrency
                Dim currency = LoadCurrencyById(entityId, logContext)
                If currency Is Nothing Then Return SilaProcessResult.CreateFailure("العملة المختارة غير صالحة.", "")
                ApplyCurrency(draft, currency, logContext)

            Case Else
                Return SilaProcessResult.CreateFailure("نوع اختيار مسودة الإيصال غير صالح.", "")
        End Select

        ' The old session is removed only after a successful pick. On the failures above it stays,
        ' so the user can pick again.
        SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
        Return ContinueDraft(chatId, draft, logContext)
    End Function

    ''' <summary>
    ''' Works on the chat's latest pending plan. Returns False when no receipt draft is pending or
    ''' the pending stage does not take this text, leaving TryProcessMessage to try create
    ''' detection.
    ''' </summary>
    Private Shared Function TryContinuePendingDraft(chatId As Long, userText As String, logContext As SilaAiLogContext, ByRef result As SilaProcessResult) As Boolean
        result = Nothing

        Dim pending As SilaPendingPlanSession = Nothing
        Dim chatIdText = ""
        If Not SilaAiSessionStore.TryGetLatestPendingPlanByChat(chatId, pending, chatIdText) OrElse pending Is Nothing Then Return False
        If Not IsReceiptDraftPendingType(pending.PendingEntityType) Then Return False

        Dim draft = DeserializeDraft(pending.PendingPlanJson)
        If draft Is Nothing Then Return False

        Select Case If(pending.PendingEntityType, "").Trim().ToLowerInvariant()
            Case PendingAmount
                Dim amount As Decimal = 0D
                ' An unparsable amount still returns True with a failure reply, and the session is
                ' kept so the next message is tried as the amount again.
                If Not TryExtractAmount(userText, amount, Nothing) Then
                    result = SilaProcessResult.CreateFailure("اكتب قيمة الإيصال كرقم واضح، مثل: 5000", "")
                    Return True
                End If
                draft.Amount = amount
                SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
                result = ContinueDraft(chatId, draft, logContext)
                Return True

            Case PendingCreditAccount
                ' On web turns, an answer that resolves to the same account already on the other
                ' side is refused, and the same pending session is returned unchanged.
                If SilaAssistantGateway.IsWebTurn AndAlso AnswerIsOtherSide(draft, "credit", CleanAccountPhrase(userText), logContext) Then
                    result = SilaProcessResult.CreateNeedUserPick(SameSideMessage(draft, "credit"), Nothing, pending)
                    Return True
                End If
                ' Stores the raw phrase and clears the resolved id, code and name so
                ' EnsureAccountResolved resolves it again from text.
                draft.CreditAccountText = CleanAccountPhrase(userText)
                draft.CreditAccountId = 0
                draft.CreditAccountCode = ""
                draft.CreditAccountName = ""
                SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
                result = ContinueDraft(chatId, draft, logContext)
                Return True

            Case PendingDebitAccount
                If SilaAssistantGateway.IsWebTurn AndAlso AnswerIsOtherSide(draft, "debit", CleanAccountPhrase(userText), logContext) Then
                    result = SilaProcessResult.CreateNeedUserPick(SameSideMessage(draft, "debit"), Nothing, pending)
                    Return True
                End If
                draft.DebitAccountText = CleanAccountPhrase(userText)
                draft.DebitAccountId = 0
                draft.DebitAccountCode = ""
                draft.DebitAccountName = ""
                SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
                result = ContinueDraft(chatId, draft, logContext)
                Return True

            Case PendingEdit
                ApplyDraftEditText(draft, userText, logContext)
                SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
                result = ContinueDraft(chatId, draft, logContext)
                Return True

            ' In the confirm stage, only web-turn text that looks like an edit is applied.
            ' Anything else falls through to False and is handled as a possible new request.
            Case PendingConfirm
                If SilaAssistantGateway.IsWebTurn AndAlso IsDraftEditRequest(userText) Then
                    ApplyDraftEditText(draft, userText, logContext)
                    SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
                    result = ContinueDraft(chatId, draft, logContext)
                    Return True
                End If
        End Select

        Return False
    End Function

    ''' <summary>
    ''' Example: resolving credit while the debit id is 0 but its text is set; the debit text
    ''' resolves to TreeId 42. The new phrase is resolved as credit and returns True only if it is
    ''' also 42.
    ''' </summary>
    Private Shared Function AnswerIsOtherSide(draft As VelratoReceiptEntryDraft, side As String, phrase As String, logContext As SilaAiLogContext) As Boolean
        If draft Is Nothing OrElse String.IsNullOrWhiteSpace(phrase) Then Return False

        Dim resolvingCredit = String.Equals(side, "credit", StringComparison.OrdinalIgnoreCase)
        Dim otherTreeId = If(resolvingCredit, draft.DebitAccountId, draft.CreditAccountId)
        Dim otherText = If(resolvingCredit, draft.DebitAccountText, draft.CreditAccountText)

        If otherTreeId <= 0 AndAlso Not String.IsNullOrWhiteSpace(otherText) Then
            Dim otherResolution = ResolveLeafAccount(CleanAccountPhrase(otherText), If(resolvingCredit, PendingDebitAccount, PendingCreditAccount), logContext, Nothing, Nothing, "")
            If otherResolution IsNot Nothing AndAlso otherResolution.ResolvedAccount IsNot Nothing Then
                otherTreeId = otherResolution.ResolvedAccount.TreeId
            End If
        End If

        ' Without a known other-side account there is nothing to compare, so the answer is
        ' accepted.
        If otherTreeId <= 0 Then Return False

        Dim resolution = ResolveLeafAccount(phrase, If(resolvingCredit, PendingCreditAccount, PendingDebitAccount), logContext, Nothing, Nothing, "")
        Return resolution IsNot Nothing AndAlso resolution.ResolvedAccount IsNot Nothing AndAlso resolution.ResolvedAccount.TreeId = otherTreeId
    End Function

    ''' <summary>
    ''' In a payment, debit is the recipient and credit the treasury or bank; in a receipt, credit
    ''' is the payer and debit the treasury or bank. The prompt wording follows that split.
    ''' </summary>
    Private Shared Function SameSideMessage(draft As VelratoReceiptEntryDraft, side As String) As String
        Dim resolvingCredit = String.Equals(side, "credit", StringComparison.OrdinalIgnoreCase)
        If IsPaymentReceipt(draft) Then
            Return If(resolvingCredit, "هذا هو حساب المستلم نفسه؛ من أي خزينة أو مصرف يُصرف؟", "هذا هو حساب الخزينة/المصرف نفسه؛ إلى من يُصرف؟")
        End If
        Return If(resolvingCredit, "هذا هو حساب الخزينة/المصرف نفسه؛ من الدافع؟", "هذا هو حساب الدافع نفسه؛ في أي خزينة أو مصرف يُقبض؟")
    End Function

    ''' <summary>
    ''' Only extracts from text and resolves nothing; ids, sheet and currency are settled later by
    ''' ContinueDraft.
    ''' </summary>
    Private Shared Function BuildDraftFromText(chatId As Long, userText As String, logContext As SilaAiLogContext) As VelratoReceiptEntryDraft
        Dim draft As New VelratoReceiptEntryDraft() With {
            .ChatId = chatId,
            .OriginalText = userText,
            .ReceiptKind = DetectReceiptKind(userText),
            .CreatedAt = DateTime.Now
        }

        ' The extractors run in a fixed order, with accounts and note extracted last.
        ExtractCostCenterText(draft, userText)
        ExtractCurrencyText(draft, userText)
        ExtractAmounts(draft, userText, logContext)
        ExtractAccountsAndNote(draft, userText, logContext)


        Return draft
    End Function

    ''' <summary>
    ''' Returns the prompt for the first unresolved item; each Ensure step returns Nothing once its
    ''' item is settled. It is re-run after every change, and already resolved steps short-circuit,
    ''' e.g. when SheetId &gt; 0.
    ''' </summary>
    Private Shared Function ContinueDraft(chatId As Long, draft As VelratoReceiptEntryDraft, logContext As SilaAiLogContext) As SilaProcessResult
        If draft Is Nothing Then Return SilaProcessResult.CreateFailure("تعذر تجهيز مسودة الإيصال.", "")

        ' The draft is bound to the chat currently driving it before any session is saved.
        draft.ChatId = chatId

        Dim sheetResult = EnsureSheetResolved(chatId, draft, logContext)
        If sheetResult IsNot Nothing Then Return sheetResult

        ' The default currency is applied first, so the resolution check only prompts when no
        ' default can be found.
        EnsureDefaultCurrency(draft, logContext)
        Dim currencyResult = EnsureCurrencyResolved(chatId, draft, logContext)
        If currencyResult IsNot Nothing Then Return currencyResult

        ' The side order comes from GetReceiptAccountResolutionOrder; the first unresolved side
        ' stops the loop with its prompt.
        For Each accountKey In GetReceiptAccountResolutionOrder(draft)
            Dim accountResult = EnsureAccountResolved(chatId, draft, accountKey, logContext)
            If accountResult IsNot Nothing Then Return accountResult
        Next

        Dim costResult = EnsureCostCenterResolved(chatId, draft, logContext)
        If costResult IsNot Nothing Then Return costResult
        ' The amount is checked after every lookup; a missing amount or one of 0 or less stores a
        ' PendingAmount session and asks for a value.
        If Not draft.Amount.HasValue OrElse draft.Amount.Value <= 0 Then
            draft.MissingField = PendingAmount
            Dim amountSession = SaveDraftSession(chatId, draft, PendingAmount, Nothing)
            Return SilaProcessResult.CreateNeedUserPick("أدخل قيمة الإيصال.", Nothing, amountSession)
        End If


        Dim validationMessage = ""
        If Not ValidateDraft(draft, validationMessage, logContext) Then
            Return SilaProcessResult.CreateFailure(validationMessage, "")
        End If

        ' The confirm session is saved before the keyboard is built because its SessionId goes
        ' into the button data read by ProcessReceiptCallback.
        Dim confirmationSession = SaveDraftSession(chatId, draft, PendingConfirm, Nothing)
        Dim message = BuildConfirmationMessage(draft)
        Dim keyboard = BuildConfirmationKeyboard(confirmationSession.SessionId)
        Return SilaProcessResult.CreateNeedUserPick(message, keyboard, confirmationSession)
    End Function

    ''' <summary>
    ''' Resolution order: the kind-based book resolver, then a canonical pick on web turns, then a
    ''' text search. A single option is applied directly; otherwise a sheet picker is shown.
    ''' </summary>
    Private Shared Function EnsureSheetResolved(chatId As Long, draft As VelratoReceiptEntryDraft, logContext As SilaAiLogContext) As SilaProcessResult
        If draft.SheetId > 0 Then Return Nothing

        Dim options As List(Of VelratoSuggestionOption) = Nothing

        If draft.ReceiptKind <> "" Then
            Dim kindRes = VelratoSheetResolver.ResolveReceiptBookType(draft.ReceiptKind, draft.OriginalText, logContext)
            If kindRes IsNot Nothing AndAlso kindRes.ResolvedEntity IsNot Nothing AndAlso kindRes.ResolvedEntity.Id.HasValue Then
                Dim info = LoadReceiptSheetById(kindRes.ResolvedEntity.Id.Value, logContext)
                If info IsNot Nothing Then
                    ApplySheet(draft, info, logContext)
                    Return Nothing
                End If
            End If

            If kindRes IsNot Nothing AndAlso kindRes.Suggestions IsNot Nothing AndAlso kindRes.Suggestions.Count > 0 Then
                options = ConvertOptions(kindRes.Suggestions, PendingSheet)
                ' Only web turns try to narrow several suggestions to one canonical sheet instead
                ' of prompting.
                If SilaAssistantGateway.IsWebTurn Then
                    Dim canonical = PickCanonicalSheet(options, draft, logContext)
                    If canonical IsNot Nothing Then
                        ApplySheet(draft, canonical, logContext)
                        Return Nothing
                    End If
                End If
            End If
        End If

        ' A text search over sheets is the fallback when there is no kind or the kind gives no
        ' suggestions.
        If options Is Nothing OrElse options.Count = 0 Then
            options = SearchReceiptSheets(draft.OriginalText, logContext)
        End If

        ' Exactly one option is applied without asking. If loading it fails, the picker is shown
        ' with that single option.
        If options.Count = 1 Then
            Dim sheet = LoadReceiptSheetById(options(0).EntityId, logContext)
            If sheet IsNot Nothing Then
                ApplySheet(draft, sheet, logContext)
                Return Nothing
            End If
        End If

        draft.MissingField = PendingSheet
        Dim session = SaveDraftSession(chatId, draft, PendingSheet, options)
        Dim keyboard = VelratoTelegramInlinePicker.BuildPicker(session.SessionId, PendingSheet, options, logContext)
        Return SilaProcessResult.CreateNeedUserPick("اختر نوع الإيصال/الدفتر.", keyboard, session)
    End Function

    ''' <summary>
    ''' Needs at least two options and returns the only option whose TblNoName equals the kind's
    ''' canonical name. It returns Nothing when none or several match, or when a preset account
    ''' breaks the candidate sheet's side rule.
    ''' </summary>
    Private Shared Function PickCanonicalSheet(options As List(Of VelratoSuggestionOption), draft As VelratoReceiptEntryDraft, logContext As SilaAiLogContext) As SilaReceiptSheetInfo
        If options Is Nothing OrElse options.Count < 2 OrElse draft Is Nothing Then Return Nothing

        Dim canonicalName = SilaBusinessRules.GetReceiptCanonicalTblNoName(If(draft.ReceiptKind, "").Trim().ToLowerInvariant())
        If canonicalName = "" Then Return Nothing

        Dim match As SilaReceiptSheetInfo = Nothing
        For Each opt In options
            Dim info = LoadReceiptSheetById(opt.EntityId, logContext)
            If info Is Nothing OrElse Not String.Equals(info.TblNoName, canonicalName, StringComparison.OrdinalIgnoreCase) Then Continue For
            ' A second canonical match makes the choice ambiguous, so no sheet is picked
            ' automatically.
            If match IsNot Nothing Then Return Nothing
            match = info
        Next

        If match Is Nothing Then Return Nothing

        ' The probe draft carries only the sheet fields that LoadSideRule needs, so the rules are
        ' checked without changing the real draft.
        Dim probe As New VelratoReceiptEntryDraft() With {.SheetId = match.SheetId, .SheetName = match.SheetName, .FormTypeNumber = match.DocumentType, .ReceiptKind = draft.ReceiptKind}
        For Each sideInfo In New Tuple(Of String, Integer)() {Tuple.Create("credit", draft.PresetCreditAccountId), Tuple.Create("debit", draft.PresetDebitAccountId)}
            If sideInfo.Item2 <= 0 Then Continue For
            Dim account = LoadAccountById(sideInfo.Item2, logContext)
            If account IsNot Nothing AndAlso Not RuleAllows(account, LoadSideRule(probe, sideInfo.Item1, logContext), logContext) Then Return Nothing
        Next

        Return match
    End Function

    ''' <summary>
    ''' Copies the sheet fields onto the draft. The kind is inferred only when it is still empty:
    ''' DocumentType 9 gives "payment", and 8, 12 or any other value gives "receipt".
    ''' </summary>
    Private Shared Sub ApplySheet(draft As VelratoReceiptEntryDraft, sheet As SilaReceiptSheetInfo, logContext As SilaAiLogContext)
        draft.SheetId = sheet.SheetId
        draft.SheetName = sheet.SheetName
        draft.SheetTblNoName = sheet.TblNoName
        draft.FormTypeNumber = sheet.DocumentType

        If draft.ReceiptKind = "" Then
            If sheet.DocumentType = 9 Then
                draft.ReceiptKind = "payment"
            ElseIf sheet.DocumentType = 8 OrElse sheet.DocumentType = 12 Then
                draft.ReceiptKind = "receipt"
            Else
                draft.ReceiptKind = "receipt"
            End If
        End If
    End Sub

End Class
