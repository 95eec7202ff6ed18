' Turns free chat text, inline-button callbacks and structured web lines into balanced
' double-entry journal drafts, and writes them as one TblQaidNo header row plus TblQaid detail
' rows. Between user turns the whole draft is serialized to JSON in a pending-plan session, and
' the session's entity type records the step reached. The next message or callback reloads the
' draft and passes it back to ContinueDraft. ContinueDraft resumes at the first gap in a fixed
' order: sheet, line amounts, line accounts, balance, validation, then the save prompt. The web
' region reuses the numbering lock, column discovery and InsertRow, but writes inside a
' transaction the caller owns.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports ZaldaTor.Core
Imports Telegram.Bot.Types.ReplyMarkups

Public NotInheritable Class VelratoJournalEntryService

    ''' <summary>
    ''' Step markers stored as the session's PendingEntityType. Incoming types are trimmed and
    ''' lower-cased before Select Case compares them with these constants, so the values must stay
    ''' lower-case. The PendingEdit and PendingConfirm values also appear as literal text inside the
    ''' callback data that StartAdvisorDraft and ContinueDraft build, so renaming a constant means
    ''' changing those strings too.
    ''' </summary>
    Private Const PendingSheet As String = "journal_draft_sheet"
    Private Const PendingAccount As String = "journal_draft_account"
    Private Const PendingAmount As String = "journal_draft_amount"
    Private Const PendingConfirm As String = "journal_draft_confirm"
    Private Const PendingEdit As String = "journal_draft_edit"
    Private Const PendingParentAccount As String = "journal_draft_parent_account"
    Private Const PendingAccountCreateConfirm As String = "journal_draft_account_create_confirm"
    ''' <summary>
    ''' Short action codes. ProcessJournalCallback accepts them alongside the long action names, and
    ''' IsShortJournalCallbackAction lets callers recognize them. The buttons that use them put a
    ''' one-letter placeholder and a zero in the last two callback fields. ProcessJournalCallback
    ''' only counts those fields and never reads them.
    ''' </summary>
    Private Const ShortCreateAccountAction As String = "jca"
    Private Const ShortChooseParentAction As String = "jcp"
    Private Const ShortConfirmAccountCreateAction As String = "jcc"
    Private Const ShortCancelAction As String = "jc"

    ''' <summary>
    ''' Every member is Shared and the constructor is private, so the class holds no draft state of
    ''' its own. Draft state lives only in the serialized session between turns.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns False when the text is not for this service, so the caller can route it elsewhere.
    ''' Returns True whenever result has been set, including permission failures. A pending draft
    ''' for the chat is tried before intent detection. Replies such as a bare amount or an account
    ''' name carry no journal keyword, and IsJournalCreateRequest would otherwise reject them.
    ''' </summary>
    Public Shared Function TryProcessMessage(chatId As Long, userText As String, logContext As SilaAiLogContext, ByRef result As SilaProcessResult) As Boolean
        result = Nothing

        ' Null or whitespace-only input is declined at once, before any session lookup or database
        ' access.
        Dim text = If(userText, "").Trim()
        If text = "" Then Return False

        Dim pendingResult As SilaProcessResult = Nothing
        If TryContinuePendingDraft(chatId, text, logContext, pendingResult) Then
            result = pendingResult
            Return True
        End If

        If Not IsJournalCreateRequest(text, logContext) Then
            Return False
        End If

        ' UserCanCreateJournal needs a current auth session and at least one permitted journal
        ' sheet. This check runs only for new requests; a pending draft found above has already
        ' been handled without it.
        If Not UserCanCreateJournal(logContext) Then
            result = SilaProcessResult.CreateFailure("لا تملك صلاحية إنشاء القيود المالية.", "")
            Return True
        End If

        ' A fresh draft is parsed from the whole message and handed to ContinueDraft.
        ' ContinueDraft decides whether to ask for a sheet, an amount, an account or the final
        ' confirmation.
        Dim draft = BuildDraftFromText(chatId, text, logContext)
        result = ContinueDraft(chatId, draft, logContext)
        Return True
    End Function

    ''' <summary>
    ''' Variant for callers that already know both accounts. Returns False with no result when the
    ''' text is blank, when either id is zero or negative, or when both ids are the same. The caller
    ''' can then fall back to another path.
    ''' </summary>
    Public Shared Function TryProcessDraftWithAccounts(chatId As Long, userText As String, debitAccountId As Integer, creditAccountId As Integer, logContext As SilaAiLogContext, ByRef result As SilaProcessResult) As Boolean
        result = Nothing
        Dim text = If(userText, "").Trim()
        If text = "" OrElse debitAccountId <= 0 OrElse creditAccountId <= 0 OrElse debitAccountId = creditAccountId Then Return False
        If Not UserCanCreateJournal(logContext) Then
            result = SilaProcessResult.CreateFailure("لا تملك صلاحية إنشاء القيود المالية.", "")
            Return True
        End If

        Dim draft = BuildDraftFromText(chatId, text, logContext)
        Dim lines = If(draft.Lines, New List(Of SilaJournalEntryLineDraft))
        Dim debitLines = lines.FindAll(Function(line) line IsNot Nothing AndAlso String.Equals(line.Side, "debit", StringComparison.OrdinalIgnoreCase))
        Dim creditLines = lines.FindAll(Function(line) line IsNot Nothing AndAlso String.Equals(line.Side, "credit", StringComparison.OrdinalIgnoreCase))

        ' If parsing did not give exactly one debit line and one credit line, the parsed lines are
        ' replaced by a rebuilt two-line entry using the last number in the text. For example,
        ' "سداد 1,250 للمورد" gives a debit of 1250 and a credit of 1250. When that amount is not
        ' positive, False is returned.
        If lines.Count <> 2 OrElse debitLines.Count <> 1 OrElse creditLines.Count <> 1 Then
            Dim amount = ExtractAmount(NormalizeDigits(text))
            If amount <= 0D Then Return False
            debitLines = New List(Of SilaJournalEntryLineDraft) From {New SilaJournalEntryLineDraft With {.Side = "debit", .Amount = amount, .Note = CleanJournalNote(text)}}
            creditLines = New List(Of SilaJournalEntryLineDraft) From {New SilaJournalEntryLineDraft With {.Side = "credit", .Amount = amount, .Note = CleanJournalNote(text)}}
            draft.Lines = New List(Of SilaJournalEntryLineDraft) From {debitLines(0), creditLines(0)}
        End If

        ' Each given id is loaded under the user's visibility rules, and only a visible leaf
        ' account is copied onto its line. A missing or non-leaf account leaves the parsed account
        ' text in place. ContinueDraft then searches for that text and prompts in the usual way.
        For Each item In {
            Tuple.Create(debitLines(0), debitAccountId),
            Tuple.Create(creditLines(0), creditAccountId)
        }
            Dim account = LoadAccountById(item.Item2, logContext)
            If account IsNot Nothing AndAlso account.IsLeaf Then
                item.Item1.AccountId = account.TreeId
                item.Item1.AccountCode = account.TreeNum
                item.Item1.AccountName = account.TreeName
                item.Item1.AccountParentName = account.TreeParentName
                item.Item1.AccountText = account.TreeName
            End If
        Next

        result = ContinueDraft(chatId, draft, logContext)
        Return True
    End Function

    ''' <summary>
    ''' Entry point for drafts built by the advisor. It fills in the chat id and the original text
    ''' only when the draft lacks them. It then regenerates the note before either branch, so the
    ''' summary shown matches the draft's lines.
    ''' </summary>
    Public Shared Function StartAdvisorDraft(chatId As Long, draft As SilaJournalEntryDraft, adviceText As String, adviceOnly As Boolean, logContext As SilaAiLogContext) As SilaProcessResult
        If draft Is Nothing Then Return SilaProcessResult.CreateFailure("تعذر تجهيز مسودة القيد.", "")
        If draft.ChatId = 0 Then draft.ChatId = chatId
        If String.IsNullOrWhiteSpace(draft.OriginalText) Then draft.OriginalText = If(adviceText, "")
        NormalizeJournalDraftNote(draft, draft.OriginalText, logContext)

        ' With adviceOnly, the draft is parked under PendingEdit and only create and cancel
        ' buttons are shown. Pressing create sends journal_tpl_create, which rechecks permission
        ' before ContinueDraft. If the user types text instead, TryContinuePendingDraft rebuilds
        ' the draft from that text.
        If adviceOnly Then
            Dim session = SaveDraftSession(chatId, draft, PendingEdit, Nothing)
            Dim buttons As New List(Of InlineKeyboardButton()) From {
                New InlineKeyboardButton() {VelratoTelegramInlinePicker.BuildCallbackButton("إنشاء هذا القيد", "journal_tpl_create|" & session.SessionId & "|journal_draft_edit|0", logContext)},
                New InlineKeyboardButton() {VelratoTelegramInlinePicker.BuildCallbackButton("إلغاء", "journal_cancel|" & session.SessionId & "|journal_draft_edit|0", logContext)}
            }
            Return SilaProcessResult.CreateNeedUserPick(CombineAdvisorText(adviceText, "هل تريد إنشاء هذا القيد كمسودة؟"), New InlineKeyboardMarkup(buttons), session)
        End If

        ' Otherwise the draft is advanced at once, and the advice text is placed above whatever
        ' prompt ContinueDraft produced, separated by a blank line.
        Dim result = ContinueDraft(chatId, draft, logContext)
        If result IsNot Nothing Then result.MessageText = CombineAdvisorText(adviceText, result.MessageText)
        Return result
    End Function

    ''' <summary>
    ''' Handles inline-button callbacks of the form action|sessionId|entityType|id. Exactly four
    ''' parts are required, but only the action and the session id are read. The session is looked
    ''' up by id and chat together, so an expired session or a button pressed from another chat gets
    ''' the expired-session failure.
    ''' </summary>
    Public Shared Function ProcessJournalCallback(chatId As Long, callbackData As String, logContext As SilaAiLogContext) As SilaProcessResult
        Dim parts = If(callbackData, "").Split("|"c)
        If parts.Length <> 4 Then
            Return SilaProcessResult.CreateFailure("بيانات القيد غير صالحة.", "")
        End If

        Dim action = If(parts(0), "").Trim().ToLowerInvariant()
        Dim sessionId = If(parts(1), "").Trim()
        Dim pending As SilaPendingPlanSession = Nothing
        Dim errors As String = ""
        If Not SilaAiSessionStore.TryGetPendingPlan(sessionId, chatId, pending, errors) OrElse pending Is Nothing Then
            Return SilaProcessResult.CreateFailure("انتهت جلسة القيد. أرسل القيد مرة أخرى.", "")
        End If

        ' A session whose JSON can no longer be turned into a draft is removed, so later messages
        ' and buttons do not keep reaching it.
        Dim draft = DeserializeDraft(pending.PendingPlanJson)
        If draft Is Nothing Then
            SilaAiSessionStore.RemovePendingPlan(sessionId)
            Return SilaProcessResult.CreateFailure("تعذر استرجاع مسودة القيد.", "")
        End If

        Select Case action
            ' Cancel only drops the session; nothing has been written to the journal tables at
            ' this point.
            Case "journal_cancel", ShortCancelAction
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                Return SilaProcessResult.CreateSuccess("تم إلغاء مسودة القيد المالي.", "", 0, "", "", "", "", "application/pdf")
            ' Re-saving under PendingEdit makes the next typed message go through
            ' BuildDraftFromText in TryContinuePendingDraft. That rebuilds the draft from the new
            ' text alone, and none of the current lines are kept.
            Case "journal_edit"
                SaveDraftSession(chatId, draft, PendingEdit, Nothing)
                Return SilaProcessResult.CreateSuccess("اكتب القيد مرة أخرى بالتعديل المطلوب، وسأكمل على نفس المسودة.", "", 0, "", "", "", "", "application/pdf")
            ' Account creation is allowed only while the session is waiting for an account pick.
            ' This refuses a stale create button left over from another step.
            ' PromptJournalAccountParent may still pick the parent automatically.
            Case "journal_create_account", ShortCreateAccountAction
                If Not String.Equals(If(pending.PendingEntityType, ""), PendingAccount, StringComparison.OrdinalIgnoreCase) Then
                    Return SilaProcessResult.CreateFailure("إنشاء الحساب متاح فقط عند اختيار حساب غير موجود في مسودة القيد.", "")
                End If
                Return PromptJournalAccountParent(chatId, draft, logContext, False)
            ' Choosing the parent again has no stage check. It passes forceManualChoice, which
            ' skips both kinds of automatic selection and widens the picker to eight parents.
            Case "journal_choose_parent", ShortChooseParentAction
                Return PromptJournalAccountParent(chatId, draft, logContext, True)
            ' The account is created only from the stage that
            ' PromptJournalAccountCreateConfirmation saves. Pressing confirm on any other session
            ' is refused.
            Case "journal_confirm_account_create", ShortConfirmAccountCreateAction
                If Not String.Equals(If(pending.PendingEntityType, ""), PendingAccountCreateConfirm, StringComparison.OrdinalIgnoreCase) Then
                    Return SilaProcessResult.CreateFailure("لم تصل جلسة إنشاء الحساب إلى مرحلة التأكيد.", "")
                End If
                Return CreatePendingJournalAccount(chatId, draft, logContext)
            ' The advice-only prompt did not check permission, so it is checked here before the
            ' draft moves on.
            Case "journal_tpl_create"
                If Not UserCanCreateJournal(logContext) Then
                    Return SilaProcessResult.CreateFailure("لا تملك صلاحية إنشاء القيود المالية.", "")
                End If
                Return ContinueDraft(chatId, draft, logContext)
            ' Both save buttons require the confirmation stage. ValidateDraft runs again because
            ' it reloads every account from the database. An account that stopped being a visible
            ' leaf after the prompt sends the draft back to PendingEdit and is not saved.
            Case "journal_confirm", "journal_post"
                If Not String.Equals(If(pending.PendingEntityType, ""), PendingConfirm, StringComparison.OrdinalIgnoreCase) Then
                    Return SilaProcessResult.CreateFailure("هذا القيد لم يصل إلى مرحلة التأكيد.", "")
                End If
                Dim postNow = String.Equals(action, "journal_post", StringComparison.OrdinalIgnoreCase)
                Dim validationMessage = ""
                If Not ValidateDraft(draft, validationMessage, logContext) Then
                    SaveDraftSession(chatId, draft, PendingEdit, Nothing)
                    Return SilaProcessResult.CreateFailure(validationMessage, "")
                End If

                ' SaveDraft either commits or rolls back and rethrows. The session is removed only
                ' after a successful commit, so a failed save leaves the draft and its buttons
                ' usable. Balances are refreshed only for posted entries. A failed refresh only
                ' adds a warning line to the message.
                Try
                    Dim saveResult = SaveDraft(draft, postNow, logContext)
                    SilaAiSessionStore.RemovePendingPlan(sessionId)
                    Dim updateFailure = ""
                    If postNow Then UpdateAccountBalancesAfterCommit(saveResult, logContext, updateFailure)
                    SilaUserHistoryService.WriteJournalEntrySaved(draft, saveResult, logContext)

                    Dim msg As New StringBuilder()
                    msg.AppendLine(If(postNow, "تم حفظ وترحيل القيد المالي بنجاح.", "تم حفظ القيد المالي كغير مرحّل بنجاح."))
                    msg.AppendLine("رقم القيد: " & saveResult.QaidID.ToString(CultureInfo.InvariantCulture))
                    msg.AppendLine("رقم المستند: " & saveResult.DocumentNo)
                    If updateFailure <> "" Then
                        msg.AppendLine()
                        msg.AppendLine(updateFailure)
                    End If

                    ' A PDF is attached only when the export produced an existing, non-empty file.
                    ' Otherwise the save is still reported as a success, together with the reason
                    ' the PDF is missing.
                    Dim failureMessage = ""
                    Dim pdfResult = GenerateJournalPdfAfterSave(saveResult, logContext, failureMessage)
                    If pdfResult IsNot Nothing AndAlso File.Exists(pdfResult.DocumentPath) Then
                        msg.AppendLine("جاري إرسال PDF القيد...")
                        Return SilaProcessResult.CreateSuccess(msg.ToString().Trim(), "", 1, "journal_entry_saved", pdfResult.DocumentPath, msg.ToString().Trim(), pdfResult.DocumentFileName, "application/pdf")
                    End If

                    msg.AppendLine("تم حفظ القيد، لكن تعذر توليد PDF.")
                    If failureMessage <> "" Then msg.AppendLine(failureMessage)
                    Return SilaProcessResult.CreateSuccess(msg.ToString().Trim(), "", 1, "journal_entry_saved", "", "", "", "application/pdf")
                Catch ex As Exception
                    Return SilaProcessResult.CreateFailure("تعذر حفظ القيد المالي. لم يتم حفظ قيد ناقص.", ex.Message)
                End Try

            Case Else
                Return SilaProcessResult.CreateFailure("بيانات القيد غير صالحة.", "")
        End Select
    End Function

    ''' <summary>
    ''' Applies a choice from an inline picker to the stored draft. Sheet and account picks set
    ''' fields and then fall through to ContinueDraft. A parent pick jumps to the account-creation
    ''' confirmation instead. An entity type not listed here changes nothing and simply re-runs
    ''' ContinueDraft.
    ''' </summary>
    Public Shared Function ProcessDraftPick(chatId As Long, pending As SilaPendingPlanSession, entityType As String, entityId As Integer, logContext As SilaAiLogContext) As SilaProcessResult
        If pending Is Nothing Then Return SilaProcessResult.CreateFailure("انتهت جلسة الاختيار.", "")
        Dim draft = DeserializeDraft(pending.PendingPlanJson)
        If draft Is Nothing Then
            SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
            Return SilaProcessResult.CreateFailure("تعذر استرجاع مسودة القيد.", "")
        End If

        Select Case If(entityType, "").Trim().ToLowerInvariant()
            Case PendingSheet
                ' The chosen sheet is rechecked against permissions and reloaded through the
                ' permission-filtered sheet list. It must also have document type 11, the only
                ' type LoadJournalSheets queries.
                If Not SilaPermissionService.CanUseSheetForCurrentContext(entityId, logContext) Then
                    Return SilaProcessResult.CreateFailure("لا تملك صلاحية استخدام دفتر القيود المحدد.", "")
                End If

                Dim sheet = LoadJournalSheetById(entityId, logContext)
                If sheet Is Nothing Then Return SilaProcessResult.CreateFailure("دفتر القيد المختار غير متاح.", "")
                If sheet.DocumentType <> 11 Then Return SilaProcessResult.CreateFailure("دفتر القيد المختار غير صالح للقيود المالية.", "")
                draft.SheetId = sheet.SheetId
                draft.SheetName = sheet.SheetName
                draft.SheetTblNoName = sheet.TblNoName
            Case PendingAccount
                ' The option's Payload holds the line index that BuildAccountOptions stored. If no
                ' matching option exists, or the payload is not an integer, the draft's
                ' PendingLineIndex is used.
                Dim option_ = FindOption(pending, entityType, entityId)
                Dim lineIndex = If(option_ Is Nothing, draft.PendingLineIndex, SafeToInt(option_.Payload, draft.PendingLineIndex))
                If lineIndex < 0 OrElse draft.Lines Is Nothing OrElse lineIndex >= draft.Lines.Count Then
                    Return SilaProcessResult.CreateFailure("تعذر تطبيق الحساب المختار على القيد.", "")
                End If

                ' Only a visible leaf account may be placed on a line. Clearing the pending
                ' markers afterwards lets ContinueDraft move on to the next line that still needs
                ' work.
                Dim account = LoadAccountById(entityId, logContext)
                If account Is Nothing OrElse Not account.IsLeaf Then
                    Return SilaProcessResult.CreateFailure("يجب اختيار حساب تحليلي للقيد.", "")
                End If

                ApplyAccount(draft.Lines(lineIndex), account)
                draft.PendingLineIndex = -1
                draft.PendingSide = ""

            Case PendingParentAccount
                Dim option_ = FindOption(pending, entityType, entityId)
                Dim lineIndex = If(option_ Is Nothing, draft.PendingLineIndex, SafeToInt(option_.Payload, draft.PendingLineIndex))
                If lineIndex < 0 OrElse draft.Lines Is Nothing OrElse lineIndex >= draft.Lines.Count Then
                    Return SilaProcessResult.CreateFailure("تعذر تحديد سطر الحساب المطلوب إنشاؤه.", "")
                End If

                ' The parent is only recorded here; nothing is created until the confirm button
                ' reaches CreatePendingJournalAccount. Passing Nothing as the placement clears any
                ' intermediate group left over from an earlier automatic choice.
                Dim parent = SilaAccountEntryService.LoadParent(entityId, logContext)
                If parent Is Nothing OrElse parent.TreeId <= 0 Then
                    Return SilaProcessResult.CreateFailure("الحساب الأب المختار غير متاح.", "")
                End If

                draft.PendingCreateLineIndex = lineIndex
                draft.PendingCreateAccountName = CleanAccountText(draft.Lines(lineIndex).AccountText)
                draft.PendingCreateParentTreeId = parent.TreeId
                Return PromptJournalAccountCreateConfirmation(chatId, draft, parent, logContext, False, 0D, Nothing)
        End Select

        Return ContinueDraft(chatId, draft, logContext)
    End Function

    ''' <summary>
    ''' Lets the caller tell whether a callback action belongs to this service's short codes before
    ''' it calls ProcessJournalCallback.
    ''' </summary>
    Public Shared Function IsShortJournalCallbackAction(actionName As String) As Boolean
        Dim action = If(actionName, "").Trim().ToLowerInvariant()
        Return action = ShortCreateAccountAction OrElse
               action = ShortChooseParentAction OrElse
               action = ShortConfirmAccountCreateAction OrElse
               action = ShortCancelAction
    End Function

    ''' <summary>
    ''' True for any of the seven step markers, compared after trimming and lower-casing.
    ''' TryContinuePendingDraft uses it to ignore sessions that belong to other features.
    ''' </summary>
    Public Shared Function IsJournalDraftPendingType(entityType As String) As Boolean
        Dim normalizedType = If(entityType, "").Trim().ToLowerInvariant()
        Return normalizedType = PendingSheet OrElse normalizedType = PendingAccount OrElse normalizedType = PendingAmount OrElse
               normalizedType = PendingConfirm OrElse normalizedType = PendingEdit OrElse normalizedType = PendingParentAccount OrElse
               normalizedType = PendingAccountCreateConfirm
    End Function

    ''' <summary>
    ''' Continues the chat's most recent pending plan with a typed reply. Returns False, leaving the
    ''' session untouched, when there is no plan, when the plan belongs to another feature, or when
    ''' the stored JSON cannot be read.
    ''' </summary>
    Private Shared Function TryContinuePendingDraft(chatId As Long, userText As String, logContext As SilaAiLogContext, ByRef result As SilaProcessResult) As Boolean
        result = Nothing

        Dim pending As SilaPendingPlanSession = Nothing
        Dim errors As String = ""
        If Not SilaAiSessionStore.TryGetLatestPendingPlanByChat(chatId, pending, errors) OrElse pending Is Nothing Then
            Return False
        End If
        If Not IsJournalDraftPendingType(pending.PendingEntityType) Then Return False
        ' A reply that names another domain (receipt, invoice, report, movement, statement, print)
        ' and has no journal word is left for other handlers. The draft stays stored.
        If ShouldRejectPendingJournalText(pending.PendingEntityType, userText, logContext) Then Return False

        Dim draft = DeserializeDraft(pending.PendingPlanJson)
        If draft Is Nothing Then Return False

        Select Case If(pending.PendingEntityType, "").Trim().ToLowerInvariant()
            ' A typed account name replaces the line's search text and wipes any resolved account,
            ' so ContinueDraft searches again with the new words. If the pending index is out of
            ' range, the first line without an account is used. When there is no such line, the
            ' draft is left as it is.
            Case PendingAccount
                Dim lineIndex = draft.PendingLineIndex
                If lineIndex < 0 OrElse draft.Lines Is Nothing OrElse lineIndex >= draft.Lines.Count Then
                    lineIndex = FindFirstUnresolvedAccountLine(draft)
                End If
                If lineIndex < 0 Then Exit Select
                draft.Lines(lineIndex).AccountText = CleanAccountText(userText)
                draft.Lines(lineIndex).AccountId = 0
                draft.Lines(lineIndex).AccountCode = ""
                draft.Lines(lineIndex).AccountName = ""
                draft.Lines(lineIndex).AccountParentName = ""
            ' The typed amount fills every line whose amount is still zero or negative. For
            ' example, with two lines missing amounts, a reply of "750" sets both to 750. A reply
            ' with no usable number changes nothing, and ContinueDraft asks again.
            Case PendingAmount
                Dim amount = ExtractAmount(userText)
                If amount <= 0D Then Exit Select
                For Each line In draft.Lines
                    If line IsNot Nothing AndAlso line.Amount <= 0D Then line.Amount = amount
                Next
            Case PendingEdit
                draft = BuildDraftFromText(chatId, userText, logContext)
            ' At the confirmation step, only a message that is exactly a cancel word ends the
            ' draft. Any other text falls through to ContinueDraft, which shows the same
            ' confirmation again.
            Case PendingConfirm
                If IsCancelText(userText) Then
                    SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
                    result = SilaProcessResult.CreateSuccess("تم إلغاء مسودة القيد المالي.", "", 0, "", "", "", "", "application/pdf")
                    Return True
                End If
        End Select

        ' The sheet, parent-account and create-confirmation steps have no text handling. A typed
        ' reply there re-runs ContinueDraft, which prompts for whatever the draft still lacks.
        result = ContinueDraft(chatId, draft, logContext)
        Return True
    End Function

    ''' <summary>
    ''' The single place that decides the next step. Each return either saves the draft under a step
    ''' marker and prompts, or reports a failure. The checks run in this order: sheet, then each
    ''' line's amount and account, then balance, then validation. Only a draft that passes all of
    ''' them reaches the save buttons.
    ''' </summary>
    Private Shared Function ContinueDraft(chatId As Long, draft As SilaJournalEntryDraft, logContext As SilaAiLogContext) As SilaProcessResult
        If draft Is Nothing Then Return SilaProcessResult.CreateFailure("مسودة القيد غير صالحة.", "")
        If draft.ChatId = 0 Then draft.ChatId = chatId
        NormalizeJournalDraftNote(draft, draft.OriginalText, logContext)

        If draft.SheetId <= 0 Then
            Dim sheets = LoadJournalSheets(logContext)
            If sheets.Count = 0 Then Return SilaProcessResult.CreateFailure("لا يوجد دفتر قيود مالية متاح لهذا المستخدم.", "")
            ' A lone sheet is used without asking. With several sheets, a default is guessed from
            ' the text only on web turns. Other turns get the sheet picker.
            Dim defaultSheet As SilaJournalSheetInfo = If(sheets.Count = 1, sheets(0), (If(SilaAssistantGateway.IsWebTurn, PickDefaultJournalSheet(sheets, draft.OriginalText), Nothing)))
            If defaultSheet IsNot Nothing Then
                draft.SheetId = defaultSheet.SheetId
                draft.SheetName = defaultSheet.SheetName
                draft.SheetTblNoName = defaultSheet.TblNoName
            Else
                Dim options = BuildSheetOptions(sheets)
                Dim session = SaveDraftSession(chatId, draft, PendingSheet, options)
                Dim markup = VelratoTelegramInlinePicker.BuildPicker(session.SessionId, PendingSheet, options, logContext)
                Return SilaProcessResult.CreateNeedUserPick("اختر دفتر القيد المالي:", markup, session)
            End If
        End If

        ' With no parsed lines, the draft is parked under PendingEdit with an example of the
        ' expected wording. The next message then rebuilds the draft.
        If draft.Lines Is Nothing OrElse draft.Lines.Count = 0 Then
            SaveDraftSession(chatId, draft, PendingEdit, Nothing)
            Return SilaProcessResult.CreateSuccess("اكتب سطور القيد، مثل: مدين مصروف كهرباء 500 دائن الخزينة الرئيسية 500", "", 0, "", "", "", "", "application/pdf")
        End If

        ' Lines are checked in order and the first gap wins. A line's missing amount is asked for
        ' before its account, and later lines are not looked at until the current one is complete.
        ' Null entries are skipped.
        For i = 0 To draft.Lines.Count - 1
            Dim line = draft.Lines(i)
            If line Is Nothing Then Continue For

            If line.Amount <= 0D Then
                draft.PendingLineIndex = i
                SaveDraftSession(chatId, draft, PendingAmount, Nothing)
                Return SilaProcessResult.CreateSuccess("ما قيمة السطر رقم " & (i + 1).ToString(CultureInfo.InvariantCulture) & " في القيد؟", "", 0, "", "", "", "", "application/pdf")
            End If

            ' ResolveLineAccount gets no options list, so when it fails the search runs again here
            ' to build the picker. PendingLineIndex and PendingSide tell later text replies and
            ' the create-account flow which line they apply to.
            If line.AccountId <= 0 AndAlso Not ResolveLineAccount(draft, i, chatId, logContext, Nothing) Then
                Dim accountMatches = FindAccounts(line.AccountText, logContext, line.AccountGroupHint)
                Dim options = BuildAccountOptions(accountMatches, i, logContext)
                draft.PendingLineIndex = i
                draft.PendingSide = line.Side
                Dim session = SaveDraftSession(chatId, draft, PendingAccount, options)
                Dim label = If(String.Equals(line.Side, "debit", StringComparison.OrdinalIgnoreCase), "اختر الحساب المدين:", "اختر الحساب الدائن:")
                ' When the parsed text asked for a new account and the user may create accounts,
                ' the picker gets extra create and cancel rows. Otherwise it is the standard
                ' picker.
                Dim markup = If(line.PreferCreateAccount AndAlso SilaAccountEntryService.CanCreateAccounts(logContext),
                    BuildAccountPickerWithCreateButton(session.SessionId, options, logContext),
                    VelratoTelegramInlinePicker.BuildPicker(session.SessionId, PendingAccount, options, logContext))
                ' With no matches at all, a user who may create accounts gets create and cancel
                ' buttons, as long as the line has account text. Everyone else is asked to type a
                ' correct name, which PendingAccount handling then applies.
                If options.Count = 0 Then
                    If SilaAccountEntryService.CanCreateAccounts(logContext) AndAlso
                       Not String.IsNullOrWhiteSpace(line.AccountText) Then
                        Dim createButtons As New List(Of InlineKeyboardButton()) From {
                            New InlineKeyboardButton() {VelratoTelegramInlinePicker.BuildCallbackButton("إنشاء حساب جديد", "jca|" & session.SessionId & "|a|0", logContext)},
                            New InlineKeyboardButton() {VelratoTelegramInlinePicker.BuildCallbackButton("إلغاء", "jc|" & session.SessionId & "|a|0", logContext)}
                        }
                        Return SilaProcessResult.CreateNeedUserPick(label & vbCrLf &
                                                                   "لم أجد حساباً تحليلياً مطابقاً لـ «" & line.AccountText & "»." & vbCrLf &
                                                                   "يمكنك كتابة اسم حساب موجود، أو إنشاء حساب جديد بعد اختيار الحساب الأب والتأكيد.",
                                                                   New InlineKeyboardMarkup(createButtons), session)
                    End If
                    Return SilaProcessResult.CreateSuccess(label & vbCrLf &
                                                          "لم أجد حساباً تحليلياً مطابقاً لـ «" & line.AccountText & "». اكتب اسم الحساب الصحيح.", "", 0, "", "", "", "", "application/pdf")
                End If
                ' Matches exist, but the text asked for a new account, so the user chooses between
                ' an existing account and creating one.
                If line.PreferCreateAccount AndAlso SilaAccountEntryService.CanCreateAccounts(logContext) Then
                    Return SilaProcessResult.CreateNeedUserPick(label & vbCrLf &
                                                               "وجدت حسابات قريبة، لكن الطلب يبدو حساباً جديداً: «" & line.AccountText & "»." & vbCrLf &
                                                               "اختر حساباً موجوداً أو اضغط إنشاء حساب جديد.",
                                                               markup, session)
                End If
                Return SilaProcessResult.CreateNeedUserPick(label, markup, session)
            End If
        Next

        ' The note is regenerated after accounts are resolved, because the summary uses the
        ' resolved account names rather than the user's wording.
        NormalizeJournalDraftNote(draft, draft.OriginalText, logContext)

        Dim balanceMessage = ""
        ' IsBalanced runs before ValidateDraft so an unbalanced draft gets the totals message plus
        ' a retype hint. ValidateDraft then covers the sheet, the number table and the leaf
        ' checks, and repeats the balance check.
        If Not IsBalanced(draft, balanceMessage, logContext) Then
            SaveDraftSession(chatId, draft, PendingEdit, Nothing)
            Return SilaProcessResult.CreateFailure(balanceMessage & vbCrLf & "اكتب القيد مرة أخرى بعد التصحيح.", "")
        End If

        Dim validation = ""
        If Not ValidateDraft(draft, validation, logContext) Then
            SaveDraftSession(chatId, draft, PendingEdit, Nothing)
            Return SilaProcessResult.CreateFailure(validation, "")
        End If

        ' The four buttons share one session. "Save only" sends journal_confirm and stores the
        ' entry unposted; "save and post" sends journal_post; edit parks the draft for retyping;
        ' cancel drops it.
        Dim confirmSession = SaveDraftSession(chatId, draft, PendingConfirm, Nothing)
        Dim confirmButtons As New List(Of InlineKeyboardButton()) From {
            New InlineKeyboardButton() {VelratoTelegramInlinePicker.BuildCallbackButton("حفظ فقط", "journal_confirm|" & confirmSession.SessionId & "|journal_draft_confirm|0", logContext)},
            New InlineKeyboardButton() {VelratoTelegramInlinePicker.BuildCallbackButton("حفظ وترحيل", "journal_post|" & confirmSession.SessionId & "|journal_draft_confirm|0", logContext)},
            New InlineKeyboardButton() {VelratoTelegramInlinePicker.BuildCallbackButton("تعديل القيد", "journal_edit|" & confirmSession.SessionId & "|journal_draft_confirm|0", logContext)},
            New InlineKeyboardButton() {VelratoTelegramInlinePicker.BuildCallbackButton("إلغاء", "journal_cancel|" & confirmSession.SessionId & "|journal_draft_confirm|0", logContext)}
        }
        Return SilaProcessResult.CreateNeedUserPick(BuildConfirmationMessage(draft), New InlineKeyboardMarkup(confirmButtons), confirmSession)
    End Function

    ''' <summary>
    ''' The Note set here is replaced by NormalizeJournalDraftNote right away. Only the
    ''' compound-entry branch of BuildJournalEntrySummary reads the earlier value.
    ''' </summary>
    Private Shared Function BuildDraftFromText(chatId As Long, text As String, logContext As SilaAiLogContext) As SilaJournalEntryDraft
        Dim draft As New SilaJournalEntryDraft With {
            .ChatId = chatId,
            .OriginalText = If(text, "").Trim(),
            .Note = CleanJournalNote(text),
            .Lines = ParseJournalLines(text, logContext)
        }
        NormalizeJournalDraftNote(draft, text, logContext)
        Return draft
    End Function

    ''' <summary>
    ''' Tries parsing strategies from most to least explicit and returns the first that gives lines.
    ''' Eastern Arabic digits are converted first, so later regexes see only ASCII digits. An empty
    ''' list tells ContinueDraft to ask for the lines.
    ''' </summary>
    Private Shared Function ParseJournalLines(text As String, logContext As SilaAiLogContext) As List(Of SilaJournalEntryLineDraft)
        Dim lines As New List(Of SilaJournalEntryLineDraft)
        Dim normalized = NormalizeDigits(If(text, "")).Replace(vbCrLf, vbLf).Trim()
        Dim rows = normalized.Split(New Char() {ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)

        ' With several rows, each row must name its own side. Rows without a debit or credit word
        ' are dropped. If no row qualifies, the whole text is tried with the single-sentence
        ' patterns.
        If rows.Length > 1 Then
            For Each row In rows
                Dim parsed = ParseExplicitSideLine(row)
                If parsed IsNot Nothing Then lines.Add(parsed)
            Next
            If lines.Count > 0 Then Return lines
        End If

        ' For example, "مدين مصروف كهرباء 500 دائن الخزينة الرئيسية 500" splits into a debit part
        ' "مصروف كهرباء 500" and a credit part "الخزينة الرئيسية 500". Each part gets 500.
        Dim oneLine = normalized
        If ContainsDebitCredit(oneLine) Then
            Dim sentenceLines = ParseDebitCreditSentence(oneLine)
            If sentenceLines.Count > 0 Then Return sentenceLines
        End If

        ' The remaining patterns need a positive amount. The last number in the text becomes the
        ' amount on both sides.
        Dim amount = ExtractAmount(oneLine)
        If amount <= 0D Then Return lines

        Dim debitText = ""
        Dim creditText = ""
        ' The order matters. Any "X من Y" text also fits the expense-from pattern, so the more
        ' specific على…من and من…إلى forms are tried first; otherwise they would be split at the
        ' wrong word.
        If TryParseAlaMinPattern(oneLine, debitText, creditText) Then
            lines.Add(New SilaJournalEntryLineDraft With {.Side = "debit", .AccountText = CleanAccountText(debitText), .Amount = amount, .Note = CleanJournalNote(oneLine)})
            lines.Add(New SilaJournalEntryLineDraft With {.Side = "credit", .AccountText = CleanAccountText(creditText), .Amount = amount, .Note = CleanJournalNote(oneLine)})
            Return lines
        End If

        If TryParseMinIlaPattern(oneLine, debitText, creditText) Then
            lines.Add(New SilaJournalEntryLineDraft With {.Side = "debit", .AccountText = CleanAccountText(debitText), .Amount = amount, .Note = CleanJournalNote(oneLine)})
            lines.Add(New SilaJournalEntryLineDraft With {.Side = "credit", .AccountText = CleanAccountText(creditText), .Amount = amount, .Note = CleanJournalNote(oneLine)})
            Return lines
        End If

        If TryParseExpenseFromPattern(oneLine, debitText, creditText) Then
            lines.Add(New SilaJournalEntryLineDraft With {.Side = "debit", .AccountText = CleanAccountText(debitText), .Amount = amount, .Note = CleanJournalNote(oneLine)})
            lines.Add(New SilaJournalEntryLineDraft With {.Side = "credit", .AccountText = CleanAccountText(creditText), .Amount = amount, .Note = CleanJournalNote(oneLine)})
        End If

        Return lines
    End Function

    ''' <summary>
    ''' Parses one row that names its side. The row's last number becomes the amount and may be
    ''' zero, in which case ContinueDraft asks for it later. The account text is what remains after
    ''' the numbers, value words and side words are removed.
    ''' </summary>
    Private Shared Function ParseExplicitSideLine(rawLine As String) As SilaJournalEntryLineDraft
        Dim line = If(rawLine, "").Trim()
        If line = "" Then Return Nothing
        Dim normalized = VelratoCanonicalTerms.NormalizeArabic(line)
        Dim side = ""
        If normalized.Contains("مدين") Then side = "debit"
        ' If a row contains both side words, credit wins because it is checked second.
        If normalized.Contains("دائن") OrElse normalized.Contains("داين") Then side = "credit"
        If side = "" Then Return Nothing

        Dim amount = ExtractAmount(line)
        Dim accountText = RemoveAmountText(line, amount)
        accountText = Regex.Replace(accountText, "(?i)\b(قيد|مدين|دائن|داين)\b", " ").Trim()

        Return New SilaJournalEntryLineDraft With {.Side = side, .AccountText = CleanAccountText(accountText), .Amount = amount, .Note = CleanJournalNote(line)}
    End Function

    ''' <summary>
    ''' Splits one sentence at the first credit word after the debit word. For example, "مدين
    ''' الصندوق دائن البنك 200" has no number in its debit part, so the whole text's last number
    ''' gives a debit of 200. The credit part gives 200 as well.
    ''' </summary>
    Private Shared Function ParseDebitCreditSentence(text As String) As List(Of SilaJournalEntryLineDraft)
        Dim result As New List(Of SilaJournalEntryLineDraft)
        ' The credit-word pattern matches "دائن" or "دان". If this regex does not match, the empty
        ' list sends ParseJournalLines on to its amount-based patterns.
        Dim match = Regex.Match(text, "مدين\s+(.+?)\s+دائ?ن\s+(.+)$", RegexOptions.IgnoreCase)
        If Not match.Success Then Return result

        Dim debitRaw = match.Groups(1).Value
        Dim creditRaw = match.Groups(2).Value
        Dim amount = ExtractAmount(debitRaw)
        Dim creditAmount = ExtractAmount(creditRaw)
        ' A debit part without a number takes the last number of the whole sentence. A credit part
        ' without a number mirrors the debit amount, so a single amount gives a balanced pair.
        If amount <= 0D Then amount = ExtractAmount(text)
        If creditAmount <= 0D Then creditAmount = amount

        result.Add(New SilaJournalEntryLineDraft With {.Side = "debit", .AccountText = CleanAccountText(RemoveAmountText(debitRaw, amount)), .Amount = amount, .Note = CleanJournalNote(text)})
        result.Add(New SilaJournalEntryLineDraft With {.Side = "credit", .AccountText = CleanAccountText(RemoveAmountText(creditRaw, creditAmount)), .Amount = creditAmount, .Note = CleanJournalNote(text)})
        Return result
    End Function

    ''' <summary>
    ''' Reads "X من Y" as "spent on X from Y". For example, "مصروف صيانة 300 من الخزينة" gives debit
    ''' "مصروف صيانة" and credit "الخزينة". The debit side also loses create and journal words, and
    ''' the credit side is cut at the first value word or number.
    ''' </summary>
    Private Shared Function TryParseExpenseFromPattern(text As String, ByRef debitText As String, ByRef creditText As String) As Boolean
        debitText = ""
        creditText = ""
        Dim amount = ExtractAmount(text)
        If amount <= 0D Then Return False

        Dim match = Regex.Match(text, "(.+?)\s+من\s+(.+)$", RegexOptions.IgnoreCase)
        If Not match.Success Then Return False

        debitText = RemoveCreateWords(RemoveAmountText(match.Groups(1).Value, amount))
        creditText = RemoveTailAfterValue(match.Groups(2).Value)
        Return debitText.Trim() <> "" AndAlso creditText.Trim() <> ""
    End Function

    ''' <summary>
    ''' Reads "على X من Y": X is debited and Y is credited. For example, "قيد على مصروف الإيجار من
    ''' البنك بقيمة 900" gives debit "مصروف الإيجار" and credit "البنك".
    ''' </summary>
    Private Shared Function TryParseAlaMinPattern(text As String, ByRef debitText As String, ByRef creditText As String) As Boolean
        debitText = ""
        creditText = ""
        Dim amount = ExtractAmount(text)
        Dim match = Regex.Match(text, "على\s+(.+?)\s+من\s+(.+)$", RegexOptions.IgnoreCase)
        If Not match.Success Then Return False
        debitText = RemoveAmountText(match.Groups(1).Value, amount)
        creditText = RemoveTailAfterValue(match.Groups(2).Value)
        Return debitText.Trim() <> "" AndAlso creditText.Trim() <> ""
    End Function

    ''' <summary>
    ''' Reads "من X إلى Y" as a transfer: the source X is credited and the destination Y is debited.
    ''' For example, "تحويل من البنك إلى الخزينة 1000" gives credit "البنك" and debit "الخزينة". The
    ''' destination stops at a value word, at the amount as written, or at the end of the text.
    ''' </summary>
    Private Shared Function TryParseMinIlaPattern(text As String, ByRef debitText As String, ByRef creditText As String) As Boolean
        debitText = ""
        creditText = ""
        Dim amount = ExtractAmount(text)
        Dim match = Regex.Match(text, "من\s+(.+?)\s+إ?لى\s+(.+?)(?:\s+بقيمة|\s+قيمه|\s+" & amount.ToString(CultureInfo.InvariantCulture) & "|$)", RegexOptions.IgnoreCase)
        If Not match.Success Then Return False
        creditText = CleanAccountText(match.Groups(1).Value)
        debitText = CleanAccountText(match.Groups(2).Value)
        Return debitText.Trim() <> "" AndAlso creditText.Trim() <> ""
    End Function

    ''' <summary>
    ''' Auto-applies an account when the search gives exactly one leaf, or when the top-ranked
    ''' match's name or code equals the term after Arabic normalization. Lines that asked for a new
    ''' account are never auto-resolved, so the user always sees the choice. On failure, options go
    ''' to optionsSink when one is given.
    ''' </summary>
    Private Shared Function ResolveLineAccount(draft As SilaJournalEntryDraft, lineIndex As Integer, chatId As Long, logContext As SilaAiLogContext, optionsSink As List(Of VelratoSuggestionOption)) As Boolean
        If draft Is Nothing OrElse draft.Lines Is Nothing OrElse lineIndex < 0 OrElse lineIndex >= draft.Lines.Count Then Return False
        Dim line = draft.Lines(lineIndex)
        If line Is Nothing Then Return False

        Dim matches = FindAccounts(line.AccountText, logContext, line.AccountGroupHint)
        If line.PreferCreateAccount Then
            If optionsSink IsNot Nothing Then optionsSink.AddRange(BuildAccountOptions(matches, lineIndex, logContext))
            Return False
        End If
        If matches.Count = 1 OrElse (matches.Count > 1 AndAlso IsStrongSingleAccountMatch(line.AccountText, matches)) Then
            ApplyAccount(line, matches(0))
            Return True
        End If

        If optionsSink IsNot Nothing Then optionsSink.AddRange(BuildAccountOptions(matches, lineIndex, logContext))
        Return False
    End Function

    ''' <summary>
    ''' Searches visible leaf accounts for a term and returns them best first. It returns an empty
    ''' list for blank text or when there is no connection string. Non-leaf rows are dropped after
    ''' reading, so fewer than twenty results can come back even when more leaves exist.
    ''' </summary>
    Private Shared Function FindAccounts(term As String, logContext As SilaAiLogContext, Optional groupHint As String = "") As List(Of SilaJournalAccountInfo)
        Dim result As New List(Of SilaJournalAccountInfo)
        Dim text = CleanAccountText(term)
        If text = "" Then Return result

        Dim connectionString = SilaSqlExecutor.GetConnectionString()
        If String.IsNullOrWhiteSpace(connectionString) Then Return result
        Dim visibilityCondition = SilaPermissionService.BuildCurrentTreeVisibilityCondition("a", logContext)
        Dim safeGroupHint = CleanAccountText(groupHint)
        ' The schema inspector returns "1 = 1" when the table has no soft-delete column. In that
        ' case no extra predicate is added to the child-exists test.
        Dim aDeletePredicate = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "a", "Del")
        Dim childDeletePredicate = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "child", "Del")
        Dim childExistsCondition = "child.TreeParentID=a.TreeID"
        If childDeletePredicate <> "1 = 1" Then childExistsCondition &= " AND " & childDeletePredicate
        ' The group hint is matched against all five ancestor-name columns of ViewTree. The search
        ' filter below checks the term only against the first three.
        Dim hintContainsCondition = "ISNULL(v.TreeName_1,N'') LIKE @hintContains OR ISNULL(v.TreeName_2,N'') LIKE @hintContains OR ISNULL(v.TreeName_3,N'') LIKE @hintContains OR ISNULL(v.TreeName_4,N'') LIKE @hintContains OR ISNULL(v.TreeName_5,N'') LIKE @hintContains"

        ' TreeParentName takes the deepest non-empty ancestor name among levels 3, 2 and 1. IsLeaf
        ' is 1 only when no non-deleted child row points at the account.
        Dim sql = "SELECT TOP 20 " &
                  "a.TreeID, a.TreeNum, a.TreeName, " &
                  "COALESCE(NULLIF(v.TreeName_3,N''), NULLIF(v.TreeName_2,N''), NULLIF(v.TreeName_1,N''), N'') AS TreeParentName, " &
                  "CASE WHEN EXISTS (SELECT 1 FROM TblTree child WHERE " & childExistsCondition & ") THEN 0 ELSE 1 END AS IsLeaf, " &
                  "CASE WHEN " & SilaTreeResolver.SqlNameExpr("a.TreeName") & "=" & SilaTreeResolver.SqlNameExpr("@term") & " OR a.TreeNum=@term THEN 100 " &
                  "WHEN " & SilaTreeResolver.SqlNameExpr("a.TreeName") & " LIKE " & SilaTreeResolver.SqlNameExpr("@term") & " + N'%' THEN 80 " &
                  "WHEN " & SilaTreeResolver.SqlNameExpr("a.TreeName") & " LIKE N'%' + " & SilaTreeResolver.SqlNameExpr("@term") & " + N'%' THEN 60 " &
                  "WHEN @hint<>N'' AND (" & hintContainsCondition & ") THEN 45 ELSE 10 END AS MatchScore " &
                  "FROM TblTree a WITH (NOLOCK) " &
                  "LEFT JOIN ViewTree v WITH (NOLOCK) ON v.TreeID=a.TreeID " &
                  "WHERE " & aDeletePredicate & " "
        ' The permission service's visibility clause is added only when it is non-empty. An empty
        ' clause leaves every non-deleted account searchable.
        If visibilityCondition <> "" Then sql &= " AND " & visibilityCondition
        sql &= " AND (" & SilaTreeResolver.SqlNameExpr("a.TreeName") & " LIKE N'%' + " & SilaTreeResolver.SqlNameExpr("@term") & " + N'%' OR a.TreeNum LIKE @contains " &
               "OR ISNULL(v.TreeName_1,N'') LIKE @contains OR ISNULL(v.TreeName_2,N'') LIKE @contains OR ISNULL(v.TreeName_3,N'') LIKE @contains " &
               "OR (@hint<>N'' AND (" & hintContainsCondition & "))) " &
               "ORDER BY MatchScore DESC, a.TreeNum, a.TreeName"

        Using con As New SqlConnection(connectionString)
            con.Open()
            Using cmd As New SqlCommand(sql, con)
                ' @term is the cleaned text and @contains wraps it in % wildcards. @hint and
                ' @hintContains carry the group hint, and an empty hint turns every hint condition
                ' off through the @hint<>N'' guard.
                cmd.Parameters.Add(New SqlParameter("@term", SqlDbType.NVarChar, 250) With {.Value = text})
                cmd.Parameters.Add(New SqlParameter("@prefix", SqlDbType.NVarChar, 250) With {.Value = text & "%"})
                cmd.Parameters.Add(New SqlParameter("@contains", SqlDbType.NVarChar, 250) With {.Value = "%" & text & "%"})
                cmd.Parameters.Add(New SqlParameter("@hint", SqlDbType.NVarChar, 250) With {.Value = safeGroupHint})
                cmd.Parameters.Add(New SqlParameter("@hintContains", SqlDbType.NVarChar, 250) With {.Value = "%" & safeGroupHint & "%"})

                Using dr = cmd.ExecuteReader()
                    While dr.Read()
                        Dim account As New SilaJournalAccountInfo With {
                            .TreeId = SafeReaderInt(dr, "TreeID"),
                            .TreeNum = SafeReaderString(dr, "TreeNum"),
                            .TreeName = SilaTreeResolver.OneLine(SafeReaderString(dr, "TreeName")),
                            .TreeParentName = SafeReaderString(dr, "TreeParentName"),
                            .IsLeaf = SafeReaderInt(dr, "IsLeaf") <> 0
                        }
                        ' Only leaf accounts with a positive id are returned, because journal
                        ' lines may post only to leaf accounts.
                        If account.TreeId > 0 AndAlso account.IsLeaf Then result.Add(account)
                    End While
                End Using
            End Using
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Loads one account with the same leaf flag and visibility rules as the search. Returns
    ''' Nothing for a non-positive id, a missing connection string, or an account that is missing,
    ''' deleted or hidden. A visible non-leaf account is returned with IsLeaf False, and callers
    ''' decide what to do with it.
    ''' </summary>
    Private Shared Function LoadAccountById(treeId As Integer, logContext As SilaAiLogContext) As SilaJournalAccountInfo
        If treeId <= 0 Then Return Nothing
        Dim connectionString = SilaSqlExecutor.GetConnectionString()
        If String.IsNullOrWhiteSpace(connectionString) Then Return Nothing
        Using con As New SqlConnection(connectionString)
            con.Open()
            Dim aDeletePredicate = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "a", "Del")
            Dim childDeletePredicate = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "child", "Del")
            Dim childExistsCondition = "child.TreeParentID=a.TreeID"
            If childDeletePredicate <> "1 = 1" Then childExistsCondition &= " AND " & childDeletePredicate
            Dim sql = "SELECT TOP 1 a.TreeID, a.TreeNum, a.TreeName, " &
                      "COALESCE(NULLIF(v.TreeName_3,N''), NULLIF(v.TreeName_2,N''), NULLIF(v.TreeName_1,N''), N'') AS TreeParentName, " &
                      "CASE WHEN EXISTS (SELECT 1 FROM TblTree child WHERE " & childExistsCondition & ") THEN 0 ELSE 1 END AS IsLeaf " &
                      "FROM TblTree a WITH (NOLOCK) " &
                      "LEFT JOIN ViewTree v WITH (NOLOCK) ON v.TreeID=a.TreeID " &
                      "WHERE " & aDeletePredicate & " AND a.TreeID=@tree_id"
            Dim visibilityCondition = SilaPermissionService.BuildCurrentTreeVisibilityCondition("a", logContext)
            If visibilityCondition <> "" Then sql &= " AND " & visibilityCondition
            Using cmd As New SqlCommand(sql, con)
                cmd.Parameters.Add(New SqlParameter("@tree_id", SqlDbType.Int) With {.Value = treeId})
                Using dr = cmd.ExecuteReader()
                    If Not dr.Read() Then Return Nothing
                    Return New SilaJournalAccountInfo With {
                        .TreeId = SafeReaderInt(dr, "TreeID"),
                        .TreeNum = SafeReaderString(dr, "TreeNum"),
                        .TreeName = SilaTreeResolver.OneLine(SafeReaderString(dr, "TreeName")),
                        .TreeParentName = SafeReaderString(dr, "TreeParentName"),
                        .IsLeaf = SafeReaderInt(dr, "IsLeaf") <> 0
                    }
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Guesses the sheet from the request text. A single sheet whose name appears in the text wins.
    ''' Several name matches return Nothing, so the caller shows the picker. With no name match, the
    ''' one sheet using TblQaidMalyNo is chosen, if there is exactly one. A sheet whose name
    ''' normalizes to "قيد مالي" is never chosen by name.
    ''' </summary>
    Private Shared Function PickDefaultJournalSheet(sheets As List(Of SilaJournalSheetInfo), text As String) As SilaJournalSheetInfo
        If sheets Is Nothing OrElse sheets.Count = 0 Then Return Nothing
        Dim normalized = VelratoCanonicalTerms.NormalizeArabic(If(text, ""))
        Dim matches = sheets.FindAll(Function(s) s.SheetName <> "" AndAlso normalized.Contains(VelratoCanonicalTerms.NormalizeArabic(s.SheetName)) AndAlso VelratoCanonicalTerms.NormalizeArabic(s.SheetName) <> VelratoCanonicalTerms.NormalizeArabic("قيد مالي"))
        If matches.Count = 1 Then Return matches(0)
        If matches.Count > 1 Then Return Nothing
        Dim generic = sheets.FindAll(Function(s) String.Equals(s.TblNoName, "TblQaidMalyNo", StringComparison.OrdinalIgnoreCase))
        Return If(generic.Count = 1, generic(0), Nothing)
    End Function

    ''' <summary>
    ''' Lists the journal sheets (document type 11, not deleted) that the permission service leaves
    ''' for this user, ordered by name. Each call queries the database. Rows with a non-positive id
    ''' or a different document type are skipped.
    ''' </summary>
    Private Shared Function LoadJournalSheets(logContext As SilaAiLogContext) As List(Of SilaJournalSheetInfo)
        Dim result As New List(Of SilaJournalSheetInfo)
        Dim connectionString = SilaSqlExecutor.GetConnectionString()
        If String.IsNullOrWhiteSpace(connectionString) Then Return result

        Dim documentType = 11
        Dim table As New DataTable()
        Using con As New SqlConnection(connectionString)
            con.Open()
            Dim sql As String = "SELECT SheetID, SheetName, TblNoName, DocumentType FROM TblSheet WITH (NOLOCK) " &
                                "WHERE ISNULL(Del,0)<>1 AND DocumentType=@document_type ORDER BY SheetName, SheetID"
            Using cmd As New SqlCommand(sql, con)
                cmd.Parameters.Add(New SqlParameter("@document_type", SqlDbType.Int) With {.Value = documentType})
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(table)
                End Using
            End Using
        End Using

        ' Filtering happens after the query, on the DataTable, so only sheets this user may use
        ' are turned into options.
        table = SilaPermissionService.FilterSheetRows(table, logContext)
        Dim availableDocumentTypes As New List(Of Integer)
        For Each row As DataRow In table.Rows
            availableDocumentTypes.Add(SafeRowInt(row, "DocumentType"))
        Next

        For Each row As DataRow In table.Rows
            Dim currentDocumentType = SafeRowInt(row, "DocumentType")
            If currentDocumentType <> documentType Then Continue For
            Dim info As New SilaJournalSheetInfo With {
                .SheetId = SafeRowInt(row, "SheetID"),
                .SheetName = SafeRowString(row, "SheetName"),
                .TblNoName = SafeRowString(row, "TblNoName"),
                .DocumentType = currentDocumentType
            }
            If info.SheetId > 0 Then result.Add(info)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Searches the permission-filtered list, so a sheet outside the user's permissions gives
    ''' Nothing, the same as a sheet that does not exist.
    ''' </summary>
    Private Shared Function LoadJournalSheetById(sheetId As Integer, logContext As SilaAiLogContext) As SilaJournalSheetInfo
        Dim sheets = LoadJournalSheets(logContext)
        For Each sheet In sheets
            If sheet IsNot Nothing AndAlso sheet.SheetId = sheetId Then Return sheet
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Writes one entry inside its own transaction. It takes the sheet lock, inserts a row into the
    ''' sheet's number table to get QaidMalyID, computes the document number, inserts the TblQaidNo
    ''' header, then inserts one TblQaid row per line. Any failure rolls back and rethrows, so
    ''' either every row exists or none does.
    ''' </summary>
    Private Shared Function SaveDraft(draft As SilaJournalEntryDraft, postNow As Boolean, logContext As SilaAiLogContext) As SilaJournalEntrySaveResult
        Dim connectionString = SilaSqlExecutor.GetConnectionString()
        If String.IsNullOrWhiteSpace(connectionString) Then Throw New Exception("تعذر قراءة اتصال قاعدة البيانات.")

        Dim result As New SilaJournalEntrySaveResult With {.DocumentType = draft.SheetId, .Posted = postNow}
        Dim userId = SafeCurrentUserId()
        SilaUserHistoryService.LogUserContextAppliedToSave("journal_entry", userId, logContext)
        Dim nowTime = DateTime.Now
        NormalizeJournalDraftNote(draft, draft.OriginalText, logContext)
        Dim cleanNote = CleanJournalNote(draft.Note)
        ' DocumentWait is 1 for a saved-only (unposted) entry and 0 for a posted one. It is
        ' written on the header and on every line.
        Dim documentWait = If(postNow, 0, 1)

        Using con As New SqlConnection(connectionString)
            con.Open()
            Using tx = con.BeginTransaction()
                Try
                    ' The sheet's table name is concatenated into SQL, so it must be plain
                    ' letters, digits and underscores with the TblQaid prefix. Anything else
                    ' throws before any row is written.
                    Dim tableName = SafeSqlTableName(draft.SheetTblNoName)
                    If Not IsSafeJournalNoTable(tableName) Then Throw New Exception("جدول أرقام القيود غير صالح.")

                    ' Same sheet numbering lock as the web save path, held until commit or rollback.
                    Using q = New SqlCommand("DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@res,@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=20000; IF @r<0 THROW 51420,'WEB_DOCUMENT_NUMBER_BUSY',1;", con, tx)
                        q.Parameters.AddWithValue("@res", "Velrato:WebDocNo:" & draft.SheetId.ToString(CultureInfo.InvariantCulture))
                        q.ExecuteNonQuery()
                    End Using

                    ' The number-table row only supplies QaidMalyID. That id becomes the
                    ' DocumentID on the header and on every line.
                    result.QaidMalyID = CInt(InsertRow(con, tx, tableName, New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                        {"SaveUser", userId}
                    }, "QaidMalyID"))

                    ' When no document number can be derived, QaidMalyID is used as the visible
                    ' document number.
                    Dim documentNo = GetNextJournalDocumentNo(con, tx, draft.SheetId)
                    If documentNo = "" Then documentNo = result.QaidMalyID.ToString(CultureInfo.InvariantCulture)
                    result.DocumentNo = documentNo

                    ' Dates come from the server's local clock and are stored without time.
                    ' SaveTime is stored as HH:mm:ss text. The DocumentType column receives the
                    ' sheet id, not a fixed document type.
                    Dim qaidHeader As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                        {"DocumentNo", documentNo},
                        {"DocumentType", draft.SheetId},
                        {"DocumentID", result.QaidMalyID},
                        {"DocumentDate", nowTime.Date},
                        {"QaidDate", nowTime.Date},
                        {"QaidNote", cleanNote},
                        {"SaveDate", nowTime.Date},
                        {"SaveTime", nowTime.ToString("HH:mm:ss", CultureInfo.InvariantCulture)},
                        {"SaveUser", userId},
                        {"DocumentWait", documentWait},
                        {"Del", 0},
                        {"QaidDon", 0},
                        {"IsQaidLast", 0}
                    }
                    result.QaidID = CInt(InsertRow(con, tx, "TblQaidNo", qaidHeader, "QaidID"))

                    For Each line In draft.Lines
                        If line Is Nothing Then Continue For
                        Dim isDebit = String.Equals(line.Side, "debit", StringComparison.OrdinalIgnoreCase)
                        ' Amounts are rounded to three decimals, then converted at the draft's
                        ' rate. For example, a debit of 100.12345 at CurrSarf 3.75 gives Currma
                        ' 100.123 and ma 375.461. The credit columns stay zero.
                        Dim currMa = If(isDebit, Math.Round(line.Amount, 3), 0D)
                        Dim currDa = If(isDebit, 0D, Math.Round(line.Amount, 3))
                        Dim ma = Math.Round(currMa * draft.CurrSarf, 3)
                        Dim da = Math.Round(currDa * draft.CurrSarf, 3)

                        ' A line's own cost center is used when it is positive. Otherwise the
                        ' draft's cost center is used.
                        Dim row As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                            {"QaidID", result.QaidID},
                            {"DocumentType", draft.SheetId},
                            {"DocumentID", result.QaidMalyID},
                            {"TreeID", line.AccountId},
                            {"TreeCostID", If(line.CostCenterId > 0, line.CostCenterId, draft.CostCenterId)},
                            {"Currma", currMa},
                            {"Currda", currDa},
                            {"ma", ma},
                            {"da", da},
                            {"DocumentWait", documentWait},
                            {"Note", If(String.IsNullOrWhiteSpace(line.Note), cleanNote, CleanJournalNote(line.Note))},
                            {"CurrID", draft.CurrID},
                            {"CurrSarf", draft.CurrSarf},
                            {"Del", 0},
                            {"GarmetraAmalID", 0},
                            {"GarmetraAmalHarakaType", 0}
                        }
                        InsertRow(con, tx, "TblQaid", row, "")
                    Next

                    tx.Commit()
                Catch
                    ' An error during rollback is swallowed so the original exception is the one
                    ' rethrown to the caller.
                    Try
                        tx.Rollback()
                    Catch
                    End Try

                    Throw
                End Try
            End Using
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Runs after commit and outside the transaction. A failure never undoes the saved entry. It
    ''' returns False and sets a warning that the caller appends to its reply.
    ''' </summary>
    Private Shared Function UpdateAccountBalancesAfterCommit(saveResult As SilaJournalEntrySaveResult, logContext As SilaAiLogContext, ByRef failureMessage As String) As Boolean
        failureMessage = ""
        If saveResult Is Nothing OrElse saveResult.QaidID <= 0 Then Return False
        Try
            TelvaBexModule.SetTreeMelsavelByQaidSync(CLng(saveResult.QaidID))
            Return True
        Catch ex As Exception
            failureMessage = "تم حفظ القيد، لكن تعذر تحديث أرصدة الحسابات."
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the export result only when its file exists and is not empty. Otherwise it returns
    ''' Nothing, and failureMessage says why: incomplete save data, an empty file, a missing file,
    ''' no result, or the exception text.
    ''' </summary>
    Private Shared Function GenerateJournalPdfAfterSave(saveResult As SilaJournalEntrySaveResult, logContext As SilaAiLogContext, ByRef failureMessage As String) As SilaPdfExportResult
        failureMessage = ""
        If saveResult Is Nothing OrElse saveResult.QaidID <= 0 OrElse saveResult.DocumentType <= 0 Then
            failureMessage = "بيانات القيد المحفوظ غير مكتملة لتوليد PDF."
            Return Nothing
        End If

        Try
            Dim result = SilaJournalEntryPdfExporter.Export(saveResult.QaidID, saveResult.DocumentType, logContext)
            If result IsNot Nothing AndAlso File.Exists(result.DocumentPath) Then
                Dim info As New FileInfo(result.DocumentPath)
                If info.Length > 0 Then Return result
                failureMessage = "تم إنشاء مسار PDF للقيد لكن الملف فارغ."
            ElseIf result IsNot Nothing Then
                failureMessage = "لم يتم العثور على ملف PDF الناتج للقيد."
            Else
                failureMessage = "تعذر توليد ملف PDF للقيد."
            End If
        Catch ex As Exception
            failureMessage = ex.Message
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Checks in order and stops at the first failure: a draft exists, a sheet with a number table
    ''' is set, the number table passes the TblQaid check, there are at least two lines, and every
    ''' line has an account, a positive amount and a visible leaf account. It finishes with the
    ''' balance check.
    ''' </summary>
    Private Shared Function ValidateDraft(draft As SilaJournalEntryDraft, ByRef message As String, logContext As SilaAiLogContext) As Boolean
        message = ""
        If draft Is Nothing Then
            message = "مسودة القيد غير صالحة."
            Return False
        End If
        If draft.SheetId <= 0 OrElse String.IsNullOrWhiteSpace(draft.SheetTblNoName) Then
            message = "لم يتم تحديد دفتر القيد المالي."
            Return False
        End If
        If Not IsSafeJournalNoTable(draft.SheetTblNoName) Then
            message = "جدول أرقام القيد غير صالح للحفظ من Telegram."
            Return False
        End If
        ' The two-line minimum counts list entries. Null entries are then skipped by the loop.
        If draft.Lines Is Nothing OrElse draft.Lines.Count < 2 Then
            message = "القيد المالي يحتاج سطرين على الأقل: مدين ودائن."
            Return False
        End If

        For Each line In draft.Lines
            If line Is Nothing Then Continue For
            If line.AccountId <= 0 Then
                message = "يوجد سطر بدون حساب محدد."
                Return False
            End If
            If line.Amount <= 0D Then
                message = "يوجد سطر بدون قيمة صحيحة."
                Return False
            End If
            ' Each account is reloaded from the database, so an account deleted, hidden or given
            ' children since it was picked fails here.
            Dim account = LoadAccountById(line.AccountId, logContext)
            If account Is Nothing OrElse Not account.IsLeaf Then
                message = "يجب استخدام حسابات تحليلية فقط في القيد."
                Return False
            End If
        Next

        Return IsBalanced(draft, message, logContext)
    End Function

    ''' <summary>
    ''' Totals debit and credit lines; lines with any other side text are ignored. Both totals are
    ''' rounded to three decimals and must differ by at most 0.001, with the debit total above zero.
    ''' For example, 100.0004 against 100.0 rounds to 100.000 each and balances, while 100.001
    ''' against 100.003 does not.
    ''' </summary>
    Private Shared Function IsBalanced(draft As SilaJournalEntryDraft, ByRef message As String, logContext As SilaAiLogContext) As Boolean
        Dim debit = 0D
        Dim credit = 0D
        If draft IsNot Nothing AndAlso draft.Lines IsNot Nothing Then
            For Each line In draft.Lines
                If line Is Nothing Then Continue For
                If String.Equals(line.Side, "debit", StringComparison.OrdinalIgnoreCase) Then
                    debit += line.Amount
                ElseIf String.Equals(line.Side, "credit", StringComparison.OrdinalIgnoreCase) Then
                    credit += line.Amount
                End If
            Next
        End If

        debit = Math.Round(debit, 3)
        credit = Math.Round(credit, 3)
        If Math.Abs(debit - credit) <= 0.001D AndAlso debit > 0D Then
            message = ""
            Return True
        End If

        message = "القيد غير متوازن. إجمالي المدين " & debit.ToString("0.000", CultureInfo.InvariantCulture) & " وإجمالي الدائن " & credit.ToString("0.000", CultureInfo.InvariantCulture) & "."
        Return False
    End Function

    ''' <summary>
    ''' Builds the text shown before saving. Any line whose side is not "debit" is labeled and
    ''' totaled as credit. Amounts and totals are shown with three decimals.
    ''' </summary>
    Private Shared Function BuildConfirmationMessage(draft As SilaJournalEntryDraft) As String
        Dim debitTotal = 0D
        Dim creditTotal = 0D

        Dim text As New StringBuilder()
        text.AppendLine("سيتم إنشاء قيد مالي:")
        text.AppendLine()
        text.AppendLine("الدفتر:")
        text.AppendLine(draft.SheetId.ToString(CultureInfo.InvariantCulture) & " - " & draft.SheetName)
        text.AppendLine()
        text.AppendLine("البيان:")
        text.AppendLine(If(draft.Note, ""))
        text.AppendLine()
        text.AppendLine("السطور:")

        For i = 0 To draft.Lines.Count - 1
            Dim line = draft.Lines(i)
            Dim side = If(String.Equals(line.Side, "debit", StringComparison.OrdinalIgnoreCase), "مدين", "دائن")
            If side = "مدين" Then debitTotal += line.Amount Else creditTotal += line.Amount
            Dim accountLabel = BuildAccountDisplayName(line)
            text.AppendLine((i + 1).ToString(CultureInfo.InvariantCulture) & ". " & side & " | " & accountLabel & " | " & line.Amount.ToString("0.000", CultureInfo.InvariantCulture))
        Next

        text.AppendLine()
        text.AppendLine("الإجمالي:")
        text.AppendLine("مدين: " & debitTotal.ToString("0.000", CultureInfo.InvariantCulture))
        text.AppendLine("دائن: " & creditTotal.ToString("0.000", CultureInfo.InvariantCulture))
        text.AppendLine()
        text.AppendLine("هل تريد الحفظ؟")
        Return text.ToString().Trim()
    End Function

    Private Shared Function BuildAccountDisplayName(account As SilaJournalAccountInfo) As String
        If account Is Nothing Then Return ""
        Return BuildAccountDisplayName(account.TreeParentName, account.TreeNum, account.TreeName)
    End Function

    Private Shared Function BuildAccountDisplayName(line As SilaJournalEntryLineDraft) As String
        If line Is Nothing Then Return ""
        Return BuildAccountDisplayName(line.AccountParentName, line.AccountCode, line.AccountName)
    End Function

    ''' <summary>
    ''' Prefers "parent - code name". Without a parent it uses "code - name", and otherwise
    ''' whichever part is present. For example, parent "المصروفات", code "5101" and name "كهرباء"
    ''' give "المصروفات - 5101 كهرباء". Without the parent they give "5101 - كهرباء".
    ''' </summary>
    Private Shared Function BuildAccountDisplayName(parentName As String, accountCode As String, accountName As String) As String
        Dim codeAndName = ((If(accountCode, "").Trim() & " " & If(accountName, "").Trim())).Trim()
        Dim parent = If(parentName, "").Trim()
        If parent <> "" AndAlso codeAndName <> "" Then Return parent & " - " & codeAndName
        If (If(accountCode, "").Trim()) <> "" AndAlso (If(accountName, "").Trim()) <> "" Then Return (If(accountCode, "").Trim()) & " - " & (If(accountName, "").Trim())
        If codeAndName <> "" Then Return codeAndName
        Return (If(accountName, "").Trim())
    End Function

    Private Shared Function CombineAdvisorText(adviceText As String, bodyText As String) As String
        Dim advice = (If(adviceText, "")).Trim()
        Dim body = (If(bodyText, "")).Trim()
        If advice = "" Then Return body
        If body = "" Then Return advice
        Return advice & vbCrLf & vbCrLf & body
    End Function

    ''' <summary>
    ''' Decides where a new account for the pending line should be created. A confident placement
    ''' result is used first. Next, the best suggested parent is used if its score passes
    ''' ShouldAutoSelectParent. Otherwise the user gets a picker of three parents, or eight when
    ''' forceManualChoice is set. Auto-selection only leads to a confirmation prompt; nothing is
    ''' created here.
    ''' </summary>
    Private Shared Function PromptJournalAccountParent(chatId As Long, draft As SilaJournalEntryDraft, logContext As SilaAiLogContext, Optional forceManualChoice As Boolean = False) As SilaProcessResult
        If Not SilaAccountEntryService.CanCreateAccounts(logContext) Then
            Return SilaProcessResult.CreateFailure("لا تملك صلاحية إنشاء حساب جديد في دليل الحسابات.", "")
        End If

        ' A stale pending index falls back to the first line without an account. Both indexes are
        ' stored so the confirmation step knows which line receives the new account.
        Dim lineIndex = draft.PendingLineIndex
        If lineIndex < 0 OrElse draft.Lines Is Nothing OrElse lineIndex >= draft.Lines.Count Then
            lineIndex = FindFirstUnresolvedAccountLine(draft)
        End If
        If lineIndex < 0 Then Return SilaProcessResult.CreateFailure("لا يوجد حساب ناقص في مسودة القيد.", "")

        draft.PendingLineIndex = lineIndex
        draft.PendingCreateLineIndex = lineIndex
        draft.PendingCreateAccountName = CleanAccountText(draft.Lines(lineIndex).AccountText)
        If draft.PendingCreateAccountName = "" Then Return SilaProcessResult.CreateFailure("اسم الحساب الجديد غير واضح.", "")

        Dim placement = SilaChartAccountPlacementService.Resolve(draft.PendingCreateAccountName, draft.Lines(lineIndex).AccountGroupHint, logContext)
        Dim parents As List(Of SilaAccountParentInfo) = Nothing
        ' Placement candidates take priority. A placement that reports itself handled but has no
        ' candidates gives an empty list and suppresses the generic parent suggestions.
        If placement IsNot Nothing AndAlso placement.Candidates IsNot Nothing AndAlso placement.Candidates.Count > 0 Then
            parents = placement.Candidates
        ElseIf placement IsNot Nothing AndAlso placement.IsHandled Then
            parents = New List(Of SilaAccountParentInfo)
        Else
            parents = SilaAccountEntryService.FindSuggestedParentsForAccount(draft.PendingCreateAccountName, draft.Lines(lineIndex).AccountGroupHint, logContext)
        End If

        ' forceManualChoice skips this branch, so the "choose parent" button always shows a picker
        ' even when a confident target exists.
        If placement IsNot Nothing AndAlso placement.TargetParent IsNot Nothing AndAlso placement.TargetParent.TreeId > 0 AndAlso Not forceManualChoice Then
            If ShouldAutoSelectPlacement(placement) Then
                Dim message = "تم اختيار مكان إنشاء الحساب حسب التصنيف المحاسبي ومسار دليل الحسابات."
                SilaAiRuntimeLogger.WriteRuntimeEvent(
                    "ACCOUNT_PLACEMENT_SELECTED",
                    message,
                    New Dictionary(Of String, Object) From {
                        {"chat_id", chatId},
                        {"account_name", draft.PendingCreateAccountName},
                        {"account_class", placement.AccountClass},
                        {"parent_tree_id", placement.TargetParent.TreeId},
                        {"parent_name", placement.TargetParent.TreeName},
                        {"requires_group", placement.RequiresIntermediateGroup},
                        {"group_name", placement.IntermediateGroupName},
                        {"confidence", placement.Confidence},
                        {"path", placement.PathPreview}
                    }
                )
                Return PromptJournalAccountCreateConfirmation(chatId, draft, placement.TargetParent, logContext, True, placement.Confidence, placement)
            End If

            ' A rejected automatic target is only logged. The flow goes on to the suggestion list
            ' or the picker.
            Dim rejectMessage = "رفض اختيار مكان إنشاء الحساب تلقائياً لانخفاض الثقة أو عدم اكتمال المسار."
            SilaAiRuntimeLogger.WriteRuntimeEvent(
                "ACCOUNT_PLACEMENT_REJECTED",
                rejectMessage,
                New Dictionary(Of String, Object) From {
                    {"chat_id", chatId},
                    {"account_name", draft.PendingCreateAccountName},
                    {"account_class", placement.AccountClass},
                    {"parent_tree_id", placement.TargetParent.TreeId},
                    {"parent_name", placement.TargetParent.TreeName},
                    {"confidence", placement.Confidence},
                    {"path", placement.PathPreview}
                }
            )
        End If

        ' Suggested parents are considered for auto-selection only when the placement service did
        ' not handle the name. Only the first suggestion is tested.
        If parents IsNot Nothing AndAlso parents.Count > 0 AndAlso Not forceManualChoice AndAlso
           (placement Is Nothing OrElse Not placement.IsHandled) Then
            Dim bestParent = parents(0)
            If ShouldAutoSelectParent(bestParent, draft.PendingCreateAccountName, draft.Lines(lineIndex).AccountGroupHint) Then
                SilaAiRuntimeLogger.WriteRuntimeEvent(
                    "JOURNAL_ACCOUNT_PARENT_AUTO_SELECTED",
                    "تم اختيار الحساب الأب تلقائياً لمسودة قيد Telegram.",
                    New Dictionary(Of String, Object) From {
                        {"chat_id", chatId},
                        {"account_name", draft.PendingCreateAccountName},
                        {"parent_tree_id", bestParent.TreeId},
                        {"parent_name", bestParent.TreeName},
                        {"score", bestParent.Score}
                    }
                )
                Return PromptJournalAccountCreateConfirmation(chatId, draft, bestParent, logContext, True, bestParent.Score, Nothing)
            End If

            SilaAiRuntimeLogger.WriteRuntimeEvent(
                "JOURNAL_ACCOUNT_PARENT_LOW_CONFIDENCE",
                "لم تكن ثقة اختيار الحساب الأب كافية للإنشاء التلقائي.",
                New Dictionary(Of String, Object) From {
                    {"chat_id", chatId},
                    {"account_name", draft.PendingCreateAccountName},
                    {"best_parent_tree_id", bestParent.TreeId},
                    {"best_parent_name", bestParent.TreeName},
                    {"score", bestParent.Score}
                }
            )
        End If

        ' With no usable parents the request fails and no session is saved, so the previous
        ' session step remains stored.
        Dim parentOptions = BuildParentAccountOptions(LimitParentOptions(parents, If(forceManualChoice, 8, 3)), lineIndex)
        If parentOptions.Count = 0 Then
            Return SilaProcessResult.CreateFailure("لم أجد حسابات أب مناسبة لإنشاء الحساب الجديد. افتح الحساب من دليل الحسابات أو اكتب حساباً موجوداً.", "")
        End If

        Dim session = SaveDraftSession(chatId, draft, PendingParentAccount, parentOptions)
        Dim markup = VelratoTelegramInlinePicker.BuildPicker(session.SessionId, PendingParentAccount, parentOptions, logContext)
        Return SilaProcessResult.CreateNeedUserPick("لم أستطع تحديد مكان إنشاء الحساب بثقة كافية." & vbCrLf &
                                                   "اختر أقرب مكان لإنشاء الحساب الجديد: «" & draft.PendingCreateAccountName & "»", markup, session)
    End Function

    ''' <summary>
    ''' Records the chosen parent on the draft and asks for explicit confirmation. The session is
    ''' saved under PendingAccountCreateConfirm, which is the only stage where the jcc button
    ''' creates anything.
    ''' </summary>
    Private Shared Function PromptJournalAccountCreateConfirmation(chatId As Long, draft As SilaJournalEntryDraft, parent As SilaAccountParentInfo, logContext As SilaAiLogContext, Optional autoSelected As Boolean = False, Optional confidenceScore As Decimal = 0D, Optional placement As SilaAccountPlacementResult = Nothing) As SilaProcessResult
        If draft Is Nothing OrElse parent Is Nothing Then
            Return SilaProcessResult.CreateFailure("تعذر تجهيز تأكيد إنشاء الحساب.", "")
        End If

        Dim accountName = CleanAccountText(draft.PendingCreateAccountName)
        If accountName = "" Then Return SilaProcessResult.CreateFailure("اسم الحساب الجديد غير واضح.", "")

        ' The placement extras are cleared before being set, so a manual parent choice never
        ' inherits an intermediate group or path from an earlier automatic choice.
        draft.PendingCreateParentTreeId = parent.TreeId
        draft.PendingCreateIntermediateGroupName = ""
        draft.PendingCreatePathPreview = ""
        draft.PendingCreatePlacementClass = ""
        If placement IsNot Nothing Then
            draft.PendingCreateIntermediateGroupName = CleanAccountText(placement.IntermediateGroupName)
            draft.PendingCreatePathPreview = If(placement.PathPreview, "").Trim()
            draft.PendingCreatePlacementClass = If(placement.AccountClass, "").Trim()
        End If
        Dim session = SaveDraftSession(chatId, draft, PendingAccountCreateConfirm, Nothing)
        Dim buttons As New List(Of InlineKeyboardButton()) From {
            New InlineKeyboardButton() {VelratoTelegramInlinePicker.BuildCallbackButton("تأكيد إنشاء الحساب", "jcc|" & session.SessionId & "|c|0", logContext)},
            New InlineKeyboardButton() {VelratoTelegramInlinePicker.BuildCallbackButton("تعديل مكان الحساب", "jcp|" & session.SessionId & "|c|0", logContext)},
            New InlineKeyboardButton() {VelratoTelegramInlinePicker.BuildCallbackButton("إلغاء", "jc|" & session.SessionId & "|c|0", logContext)}
        }

        Dim sb As New StringBuilder()
        sb.AppendLine("سيتم إنشاء حساب جديد في دليل الحسابات:")
        sb.AppendLine("اسم الحساب: " & accountName)
        If draft.PendingCreateIntermediateGroupName <> "" Then
            sb.AppendLine("سيتم أولاً إنشاء مجموعة: " & draft.PendingCreateIntermediateGroupName)
            sb.AppendLine("تحت الحساب الأب: " & parent.TreeNum & " - " & parent.TreeName)
        Else
            sb.AppendLine("الحساب الأب: " & parent.TreeNum & " - " & parent.TreeName)
        End If
        If draft.PendingCreatePathPreview <> "" Then
            sb.AppendLine("المسار المقترح: " & draft.PendingCreatePathPreview)
        End If
        If autoSelected Then
            sb.AppendLine("اخترت هذا المكان تلقائياً حسب نوع العملية ودليل الحسابات.")
        End If
        sb.Append("لن يتم إنشاء الحساب إلا بعد ضغط تأكيد إنشاء الحساب.")

        SilaAiRuntimeLogger.WriteRuntimeEvent(
            "JOURNAL_ACCOUNT_CREATE_CONFIRMATION_READY",
            "تم تجهيز تأكيد إنشاء حساب جديد من مسودة قيد Telegram.",
            New Dictionary(Of String, Object) From {
                {"chat_id", chatId},
                {"account_name", accountName},
                {"parent_tree_id", parent.TreeId},
                {"parent_name", parent.TreeName},
                {"auto_selected", autoSelected},
                {"score", confidenceScore},
                {"intermediate_group", draft.PendingCreateIntermediateGroupName},
                {"placement_class", draft.PendingCreatePlacementClass},
                {"path", draft.PendingCreatePathPreview}
            }
        )

        Return SilaProcessResult.CreateNeedUserPick(sb.ToString(), New InlineKeyboardMarkup(buttons), session)
    End Function

    ''' <summary>
    ''' Creates the confirmed account and puts it on its line. It uses PendingCreateLineIndex, not
    ''' PendingLineIndex. When the placement named an intermediate group, that group is created
    ''' under the parent first, and the account is then created under the group.
    ''' </summary>
    Private Shared Function CreatePendingJournalAccount(chatId As Long, draft As SilaJournalEntryDraft, logContext As SilaAiLogContext) As SilaProcessResult
        If Not SilaAccountEntryService.CanCreateAccounts(logContext) Then
            Return SilaProcessResult.CreateFailure("لا تملك صلاحية إنشاء حساب جديد في دليل الحسابات.", "")
        End If

        Dim lineIndex = draft.PendingCreateLineIndex
        If lineIndex < 0 OrElse draft.Lines Is Nothing OrElse lineIndex >= draft.Lines.Count Then
            Return SilaProcessResult.CreateFailure("تعذر تحديد سطر الحساب المطلوب إنشاؤه.", "")
        End If

        Dim accountName = CleanAccountText(draft.PendingCreateAccountName)
        If accountName = "" Then accountName = CleanAccountText(draft.Lines(lineIndex).AccountText)
        If accountName = "" Then Return SilaProcessResult.CreateFailure("اسم الحساب الجديد غير واضح.", "")
        If draft.PendingCreateParentTreeId <= 0 Then Return SilaProcessResult.CreateFailure("يجب اختيار الحساب الأب قبل إنشاء الحساب.", "")

        Try
            Dim parent = SilaAccountEntryService.LoadParent(draft.PendingCreateParentTreeId, logContext)
            If parent Is Nothing OrElse parent.TreeId <= 0 Then
                Return SilaProcessResult.CreateFailure("الحساب الأب المختار غير متاح.", "")
            End If

            Dim intermediateGroupName = CleanAccountText(draft.PendingCreateIntermediateGroupName)
            ' The group and the account are created by separate SaveAccount calls, both marked as
            ' usable on debit and credit. The group is reloaded as a parent so the account gets
            ' the group's number, name and tree type.
            If intermediateGroupName <> "" Then
                Dim groupDraft As New SilaAccountCreateDraft With {
                    .ChatId = chatId,
                    .AccountName = intermediateGroupName,
                    .ParentTreeId = parent.TreeId,
                    .ParentTreeNum = parent.TreeNum,
                    .ParentTreeName = parent.TreeName,
                    .TreeType = parent.TreeType,
                    .IsMa = True,
                    .IsDa = True
                }
                SilaAiRuntimeLogger.WriteRuntimeEvent(
                    "JOURNAL_ACCOUNT_CREATE_ATTEMPT",
                    "محاولة إنشاء مجموعة وسيطة من مسودة قيد Telegram.",
                    New Dictionary(Of String, Object) From {
                        {"chat_id", chatId},
                        {"account_name", intermediateGroupName},
                        {"parent_tree_id", parent.TreeId},
                        {"parent_tree_num", parent.TreeNum},
                        {"parent_name", parent.TreeName},
                        {"placement_class", draft.PendingCreatePlacementClass},
                        {"path", draft.PendingCreatePathPreview},
                        {"is_intermediate_group", True}
                    }
                )
                Dim createdParentGroup = SilaAccountEntryService.SaveAccount(groupDraft, logContext)
                If createdParentGroup Is Nothing OrElse createdParentGroup.TreeId <= 0 Then
                    Return SilaProcessResult.CreateFailure("تعذر إنشاء المجموعة الوسيطة في دليل الحسابات.", "")
                End If
                parent = SilaAccountEntryService.LoadParent(createdParentGroup.TreeId, logContext)
                If parent Is Nothing OrElse parent.TreeId <= 0 Then
                    Return SilaProcessResult.CreateFailure("تم إنشاء المجموعة الوسيطة لكن تعذر تحميلها.", "")
                End If
            End If

            Dim accountDraft As New SilaAccountCreateDraft With {
                .ChatId = chatId,
                .AccountName = accountName,
                .ParentTreeId = parent.TreeId,
                .ParentTreeNum = parent.TreeNum,
                .ParentTreeName = parent.TreeName,
                .TreeType = parent.TreeType,
                .IsMa = True,
                .IsDa = True
            }
            SilaAiRuntimeLogger.WriteRuntimeEvent(
                "JOURNAL_ACCOUNT_CREATE_ATTEMPT",
                "محاولة إنشاء حساب جديد من مسودة قيد Telegram.",
                New Dictionary(Of String, Object) From {
                    {"chat_id", chatId},
                    {"account_name", accountName},
                    {"parent_tree_id", parent.TreeId},
                    {"parent_tree_num", parent.TreeNum},
                    {"parent_name", parent.TreeName},
                    {"tree_type", parent.TreeType},
                    {"line_index", lineIndex},
                    {"can_create_accounts", SilaAccountEntryService.CanCreateAccounts(logContext)},
                    {"intermediate_group", intermediateGroupName},
                    {"placement_class", draft.PendingCreatePlacementClass},
                    {"path", draft.PendingCreatePathPreview}
                }
            )
            Dim result = SilaAccountEntryService.SaveAccount(accountDraft, logContext)
            If result Is Nothing OrElse result.TreeId <= 0 Then
                Return SilaProcessResult.CreateFailure("تعذر إنشاء الحساب الجديد.", "")
            End If

            ' The new account is reloaded under visibility rules. If it cannot be read back, the
            ' values from the save result are used and it is treated as a leaf.
            Dim account = LoadAccountById(result.TreeId, logContext)
            If account Is Nothing Then
                account = New SilaJournalAccountInfo With {
                    .TreeId = result.TreeId,
                    .TreeNum = result.TreeNum,
                    .TreeName = result.TreeName,
                    .TreeParentName = result.ParentTreeName,
                    .IsLeaf = True
                }
            End If
            ' After the line is filled, every pending marker is reset. ContinueDraft then moves on
            ' to the next unresolved line or to confirmation.
            ApplyAccount(draft.Lines(lineIndex), account)
            draft.PendingLineIndex = -1
            draft.PendingSide = ""
            draft.PendingCreateAccountName = ""
            draft.PendingCreateParentTreeId = 0
            draft.PendingCreateLineIndex = -1
            draft.PendingCreateIntermediateGroupName = ""
            draft.PendingCreatePathPreview = ""
            draft.PendingCreatePlacementClass = ""
            SilaAiRuntimeLogger.WriteRuntimeEvent(
                "JOURNAL_ACCOUNT_CREATED_FROM_DRAFT",
                "تم إنشاء حساب جديد من مسودة قيد Telegram.",
                New Dictionary(Of String, Object) From {
                    {"chat_id", chatId},
                    {"tree_id", result.TreeId},
                    {"account_name", result.TreeName},
                    {"tree_num", result.TreeNum},
                    {"parent_tree_id", result.ParentTreeId},
                    {"parent_name", result.ParentTreeName},
                    {"created_new", result.Created},
                    {"line_index", lineIndex},
                    {"intermediate_group", intermediateGroupName}
                }
            )
            Return ContinueDraft(chatId, draft, logContext)
        Catch ex As Exception
            ' Failures are logged with the pending placement details. The exception text goes back
            ' as the failure's second field.
            SilaAiRuntimeLogger.WriteRuntimeEvent(
                "JOURNAL_ACCOUNT_CREATE_FAILED",
                ex.Message,
                New Dictionary(Of String, Object) From {
                    {"chat_id", chatId},
                    {"account_name", accountName},
                    {"parent_tree_id", draft.PendingCreateParentTreeId},
                    {"line_index", lineIndex},
                    {"intermediate_group", draft.PendingCreateIntermediateGroupName},
                    {"placement_class", draft.PendingCreatePlacementClass},
                    {"path", draft.PendingCreatePathPreview}
                }
            )
            Return SilaProcessResult.CreateFailure("تعذر إنشاء الحساب الجديد في دليل الحسابات.", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Auto-selects a suggested parent only with a score of at least 90 plus a keyword class found
    ''' in the account name, hint and parent names. Vehicle words need 100, asset or equipment words
    ''' need 95, and expense, revenue, supplier or customer words need 100. For example, score 96
    ''' passes for "معدات مكتبية" but not for "معدات نقل", because vehicle words are checked first.
    ''' </summary>
    Private Shared Function ShouldAutoSelectParent(parent As SilaAccountParentInfo, accountName As String, groupHint As String) As Boolean
        If parent Is Nothing OrElse parent.TreeId <= 0 OrElse parent.Score < 90D Then Return False

        Dim normalized = VelratoCanonicalTerms.NormalizeArabic(accountName & " " & groupHint & " " & parent.TreeName & " " & parent.ParentName).ToLowerInvariant()

        If normalized.Contains("سيارة") OrElse normalized.Contains("سياره") OrElse
           normalized.Contains("سيارات") OrElse normalized.Contains("وسائل نقل") OrElse
           normalized.Contains("معدات نقل") OrElse normalized.Contains("مركبات") Then
            Return parent.Score >= 100D
        End If

        If normalized.Contains("اصل") OrElse normalized.Contains("اصول") OrElse
           normalized.Contains("أصل") OrElse normalized.Contains("أصول") OrElse
           normalized.Contains("معدات") Then
            Return parent.Score >= 95D
        End If

        If normalized.Contains("مصروف") OrElse normalized.Contains("اهلاك") OrElse normalized.Contains("إهلاك") OrElse
           normalized.Contains("ايراد") OrElse normalized.Contains("إيراد") OrElse normalized.Contains("مورد") OrElse
           normalized.Contains("عميل") Then
            Return parent.Score >= 100D
        End If

        Return False
    End Function

    ''' <summary>
    ''' Needs a confidence of at least 90. A fixed-asset class is accepted from 90 only when the
    ''' path names fixed assets, the target path has no customer, supplier or company words, and the
    ''' target has no movement. Every other class needs 100 and a target without movement. For
    ''' example, 92 passes for fixed_asset but not for an expense class.
    ''' </summary>
    Private Shared Function ShouldAutoSelectPlacement(placement As SilaAccountPlacementResult) As Boolean
        If placement Is Nothing OrElse placement.TargetParent Is Nothing OrElse placement.TargetParent.TreeId <= 0 Then Return False
        If placement.Confidence < 90D Then Return False

        If String.Equals(If(placement.AccountClass, "").Trim().ToLowerInvariant(), "fixed_asset", StringComparison.OrdinalIgnoreCase) Then
            Dim targetPath = NormalizePlacementPath(placement.TargetParent.HierarchyPath & " " & placement.TargetParent.TreeName)
            If Not IsFixedAssetPlacementPath(NormalizePlacementPath(targetPath & " " & placement.PathPreview)) Then Return False
            If HasForbiddenFixedAssetParentPath(targetPath) Then Return False
            If placement.TargetParent.HasMovement Then Return False
            Return True
        End If

        Return placement.Confidence >= 100D AndAlso Not placement.TargetParent.HasMovement
    End Function

    ''' <summary>
    ''' Folds the hamza forms of alef to a bare alef after normalization, so "الأصول" and "الاصول"
    ''' compare equal in the path checks.
    ''' </summary>
    Private Shared Function NormalizePlacementPath(value As String) As String
        Return VelratoCanonicalTerms.NormalizeArabic(If(value, "")).ToLowerInvariant() _
            .Replace("أ", "ا").Replace("إ", "ا").Replace("آ", "ا")
    End Function

    ''' <summary>
    ''' True when the path names fixed assets directly, or names assets together with any form of
    ''' the word for fixed.
    ''' </summary>
    Private Shared Function IsFixedAssetPlacementPath(value As String) As Boolean
        Dim path = NormalizePlacementPath(value)
        Return path.Contains("الاصول الثابتة") OrElse path.Contains("اصول ثابتة") OrElse (path.Contains("الاصول") AndAlso path.Contains("ثابت"))
    End Function

    ''' <summary>
    ''' Plain substring tests, so any path segment containing these customer, supplier or company
    ''' words rules a fixed-asset target out.
    ''' </summary>
    Private Shared Function HasForbiddenFixedAssetParentPath(value As String) As Boolean
        Dim path = NormalizePlacementPath(value)
        Return path.Contains("عملاء") OrElse path.Contains("عميل") OrElse path.Contains("موردين") OrElse
               path.Contains("مورد") OrElse path.Contains("مدينون النشاط") OrElse path.Contains("شركة")
    End Function

    ''' <summary>
    ''' Keeps parents in their given order, skipping null entries and ids of zero or less. At least
    ''' one parent is kept even when maxCount is zero or negative.
    ''' </summary>
    Private Shared Function LimitParentOptions(parents As List(Of SilaAccountParentInfo), maxCount As Integer) As List(Of SilaAccountParentInfo)
        Dim result As New List(Of SilaAccountParentInfo)
        If parents Is Nothing Then Return result

        Dim safeTake = Math.Max(1, maxCount)
        For Each parent In parents
            If parent Is Nothing OrElse parent.TreeId <= 0 Then Continue For
            result.Add(parent)
            If result.Count >= safeTake Then Exit For
        Next

        Return result
    End Function

    ''' <summary>
    ''' Each option's Payload is the line index, so ProcessDraftPick knows which line the chosen
    ''' parent applies to.
    ''' </summary>
    Private Shared Function BuildParentAccountOptions(parents As List(Of SilaAccountParentInfo), lineIndex As Integer) As List(Of VelratoSuggestionOption)
        Dim result As New List(Of VelratoSuggestionOption)
        If parents Is Nothing Then Return result

        For Each parent In parents
            If parent Is Nothing OrElse parent.TreeId <= 0 Then Continue For
            Dim label = (parent.TreeNum & " - " & parent.TreeName).Trim()
            If parent.ParentName <> "" Then label &= " / " & parent.ParentName
            result.Add(New VelratoSuggestionOption With {
                .EntityType = PendingParentAccount,
                .EntityId = parent.TreeId,
                .Label = label,
                .SecondaryLabel = parent.TreeNum,
                .Payload = lineIndex.ToString(CultureInfo.InvariantCulture),
                .MatchMode = "journal_account_parent"
            })
        Next

        Return result
    End Function

    ''' <summary>
    ''' Each account button carries pick|session|journal_draft_account|treeId. Create and cancel
    ''' rows using the short codes follow. Options with no label show their account id instead.
    ''' </summary>
    Private Shared Function BuildAccountPickerWithCreateButton(sessionId As String, options As List(Of VelratoSuggestionOption), logContext As SilaAiLogContext) As InlineKeyboardMarkup
        Dim rows As New List(Of InlineKeyboardButton())
        If options IsNot Nothing Then
            For Each option_ In options
                If option_ Is Nothing OrElse option_.EntityId <= 0 Then Continue For
                Dim label = If(option_.Label, "").Trim()
                If label = "" Then label = option_.EntityId.ToString(CultureInfo.InvariantCulture)
                Dim callbackData = "pick|" & If(sessionId, "").Trim() & "|" & PendingAccount & "|" & option_.EntityId.ToString(CultureInfo.InvariantCulture)
                rows.Add({VelratoTelegramInlinePicker.BuildCallbackButton(label, callbackData, logContext)})
            Next
        End If

        rows.Add({VelratoTelegramInlinePicker.BuildCallbackButton("إنشاء حساب جديد", "jca|" & If(sessionId, "").Trim() & "|a|0", logContext)})
        rows.Add({VelratoTelegramInlinePicker.BuildCallbackButton("إلغاء", "jc|" & If(sessionId, "").Trim() & "|a|0", logContext)})
        Return New InlineKeyboardMarkup(rows)
    End Function

    ''' <summary>
    ''' Labels read "id - name". The same entity type is used as the picker's type, so
    ''' ProcessDraftPick's sheet branch handles the choice.
    ''' </summary>
    Private Shared Function BuildSheetOptions(sheets As List(Of SilaJournalSheetInfo)) As List(Of VelratoSuggestionOption)
        Dim result As New List(Of VelratoSuggestionOption)
        If sheets Is Nothing Then Return result
        For Each sheet In sheets
            If sheet Is Nothing OrElse sheet.SheetId <= 0 Then Continue For
            result.Add(New VelratoSuggestionOption With {
                .EntityType = PendingSheet,
                .EntityId = sheet.SheetId,
                .Label = sheet.SheetId.ToString(CultureInfo.InvariantCulture) & " - " & sheet.SheetName,
                .SecondaryLabel = sheet.SheetName,
                .MatchMode = "sheet"
            })
        Next
        Return result
    End Function

    ''' <summary>
    ''' Each option's Payload is the line index as invariant text, which ProcessDraftPick reads back
    ''' with SafeToInt.
    ''' </summary>
    Private Shared Function BuildAccountOptions(accounts As List(Of SilaJournalAccountInfo), lineIndex As Integer, logContext As SilaAiLogContext) As List(Of VelratoSuggestionOption)
        Dim result As New List(Of VelratoSuggestionOption)
        If accounts Is Nothing Then Return result
        For Each account In accounts
            If account Is Nothing OrElse account.TreeId <= 0 Then Continue For
            Dim label = BuildAccountDisplayName(account)
            result.Add(New VelratoSuggestionOption With {
                .EntityType = PendingAccount,
                .EntityId = account.TreeId,
                .Label = label,
                .SecondaryLabel = "",
                .Payload = lineIndex.ToString(CultureInfo.InvariantCulture),
                .MatchMode = "account"
            })
        Next
        Return result
    End Function

    ''' <summary>
    ''' A draft gets a twelve-character id from a GUID the first time it is saved, and every later
    ''' save of the same draft reuses it. ExpiresAt is set fifteen minutes after each save, so each
    ''' step starts a new window. A null options list is stored as empty.
    ''' </summary>
    Private Shared Function SaveDraftSession(chatId As Long, draft As SilaJournalEntryDraft, pendingEntityType As String, options As List(Of VelratoSuggestionOption)) As SilaPendingPlanSession
        If draft.SessionId = "" Then draft.SessionId = Guid.NewGuid().ToString("N").Substring(0, 12)
        Dim session As New SilaPendingPlanSession With {
            .SessionId = draft.SessionId,
            .ChatId = chatId,
            .UserText = draft.OriginalText,
            .PendingPlanJson = JsonConvert.SerializeObject(draft),
            .PendingEntityType = pendingEntityType,
            .CreatedAt = DateTime.Now,
            .ExpiresAt = DateTime.Now.AddMinutes(15)
        }
        session.Options = If(options, New List(Of VelratoSuggestionOption))
        SilaAiSessionStore.SavePendingPlan(session)
        Return session
    End Function

    ''' <summary>
    ''' Any deserialization exception gives Nothing. Callers treat that as an expired or damaged
    ''' draft.
    ''' </summary>
    Private Shared Function DeserializeDraft(json As String) As SilaJournalEntryDraft
        Try
            Return JsonConvert.DeserializeObject(Of SilaJournalEntryDraft)(If(json, ""))
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes only the keys that exist as columns in the target table, matched case-insensitively.
    ''' The same dictionary therefore works across schema variants, and absent columns are silently
    ''' dropped. Null values become DBNull. If no key matches, it throws so the transaction rolls
    ''' back.
    ''' </summary>
    Private Shared Function InsertRow(con As SqlConnection, tx As SqlTransaction, tableName As String, values As IDictionary(Of String, Object), outputColumn As String) As Object
        Dim columns = LoadColumns(con, tx, tableName)
        Dim names As New List(Of String)()
        Dim parameters As New List(Of SqlParameter)()
        Dim index = 0
        For Each item In values
            If Not columns.Contains(item.Key) Then Continue For
            Dim paramName = "@p" & index.ToString(CultureInfo.InvariantCulture)
            names.Add("[" & item.Key & "]")
            parameters.Add(New SqlParameter(paramName, If(item.Value Is Nothing, DBNull.Value, item.Value)))
            index += 1
        Next
        If names.Count = 0 Then Throw New Exception("لا توجد حقول صالحة للحفظ في " & tableName & ".")

        ' With an existing output column, the generated id is captured with OUTPUT INTO a table
        ' variable and returned by ExecuteScalar. This form stays valid on tables with enabled
        ' triggers, where SQL Server rejects an OUTPUT clause without INTO. Otherwise Nothing is
        ' returned.
        Dim hasOutputColumn = (Not String.IsNullOrWhiteSpace(outputColumn)) AndAlso columns.Contains(outputColumn)
        Dim sql = If(hasOutputColumn,
            "DECLARE @velratoInsertedIds TABLE([ID] bigint); ",
            "") &
            "INSERT INTO [" & SafeSqlTableName(tableName) & "] (" & String.Join(",", names.ToArray()) & ") "
        If hasOutputColumn Then
            sql &= "OUTPUT INSERTED.[" & outputColumn.Replace("]", "]]") & "] INTO @velratoInsertedIds([ID]) "
        End If
        sql &= "VALUES (" & String.Join(",", parameters.ConvertAll(Function(p) p.ParameterName).ToArray()) & ");"
        If hasOutputColumn Then sql &= " SELECT [ID] FROM @velratoInsertedIds;"

        Using cmd As New SqlCommand(sql, con, tx)
            cmd.Parameters.AddRange(parameters.ToArray())
            If hasOutputColumn Then Return cmd.ExecuteScalar()
            cmd.ExecuteNonQuery()
            Return Nothing
        End Using
    End Function

    ''' <summary>
    ''' Reads column names by table name from INFORMATION_SCHEMA within the transaction. Finding
    ''' none throws, which aborts the save.
    ''' </summary>
    Private Shared Function LoadColumns(con As SqlConnection, tx As SqlTransaction, tableName As String) As HashSet(Of String)
        Dim table = SafeSqlTableName(tableName)
        Dim result As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Using cmd As New SqlCommand("SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME=@table_name", con, tx)
            cmd.Parameters.Add(New SqlParameter("@table_name", SqlDbType.NVarChar, 128) With {.Value = table})
            Using dr = cmd.ExecuteReader()
                While dr.Read()
                    result.Add(Convert.ToString(dr("COLUMN_NAME"), CultureInfo.InvariantCulture))
                End While
            End Using
        End Using
        If result.Count = 0 Then Throw New Exception("الجدول غير موجود أو لا يمكن قراءة حقوله: " & table)
        Return result
    End Function

    ''' <summary>
    ''' Takes the document number of the newest header for this sheet, ordered by QaidID, and
    ''' increments it. It passes that value with the connection and transaction to
    ''' VelratoDocumentNumbering.NextOrClassic, whose result is returned. With no earlier header the
    ''' incremented value is empty.
    ''' </summary>
    Private Shared Function GetNextJournalDocumentNo(con As SqlConnection, tx As SqlTransaction, documentType As Integer) As String
        Using cmd As New SqlCommand("SELECT TOP(1) DocumentNo FROM TblQaidNo WHERE DocumentType=@document_type ORDER BY QaidID DESC",
            con, tx)
            cmd.Parameters.Add(New SqlParameter("@document_type", SqlDbType.Int) With {.Value = documentType})
            Dim currentSerial = Convert.ToString(cmd.ExecuteScalar(), CultureInfo.InvariantCulture).Trim()
            Return VelratoDocumentNumbering.NextOrClassic(
                con,
                tx,
                documentType,
                GetNextSerial(currentSerial),
                Nothing
            )
        End Using
    End Function

    ''' <summary>
    ''' Increments the last run of digits, keeping its width and the text around it. For example,
    ''' "JV-0099" becomes "JV-0100" and "Q9" becomes "Q10". Text without digits, or a digit run too
    ''' long for Long, gives an empty result.
    ''' </summary>
    Private Shared Function GetNextSerial(serial As String) As String
        Dim raw = If(serial, "").Trim()
        If raw = "" Then Return ""
        Dim match = Regex.Match(raw, "(\d+)(?!.*\d)")
        If Not match.Success Then Return ""
        Dim digits = match.Value
        Dim value As Long = 0
        If Not Long.TryParse(digits, value) Then Return ""
        Dim nextDigits = (value + 1).ToString(New String("0"c, digits.Length), CultureInfo.InvariantCulture)
        Return raw.Substring(0, match.Index) & nextDigits & raw.Substring(match.Index + match.Length)
    End Function

    ''' <summary>
    ''' Another-domain word blocks a new draft even when the word for entry is present. For example,
    ''' "اطبع قيد 15" is left for printing.
    ''' </summary>
    Private Shared Function IsJournalCreateRequest(text As String, logContext As SilaAiLogContext) As Boolean
        Dim normalized = VelratoCanonicalTerms.NormalizeArabic(If(text, "")).ToLowerInvariant()
        If ContainsOtherDomainIntent(normalized) Then Return False
        If HasExplicitJournalIntent(normalized) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Any text containing the word for entry (قيد) or its plural (قيود), even inside a longer
    ''' word, counts as journal intent.
    ''' </summary>
    Private Shared Function HasExplicitJournalIntent(normalizedText As String) As Boolean
        Dim value = If(normalizedText, "")
        If value.Contains("قيد") OrElse value.Contains("قيود") Then Return True
        If value.Contains("القيد المناسب") OrElse value.Contains("قيد مناسب") Then Return True
        If value.Contains("اقترح") AndAlso value.Contains("قيد") Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Substring tests for receipt, invoice, report, movement, statement and print words. They
    ''' route text away from journal handling.
    ''' </summary>
    Private Shared Function ContainsOtherDomainIntent(normalizedText As String) As Boolean
        Dim value = If(normalizedText, "")
        Return value.Contains("ايصال") OrElse value.Contains("إيصال") OrElse
               value.Contains("فاتورة") OrElse value.Contains("فواتير") OrElse
               value.Contains("تقرير") OrElse value.Contains("حركة") OrElse
               value.Contains("كشف") OrElse value.Contains("اطبع")
    End Function

    ''' <summary>
    ''' While a draft is pending, a journal word always keeps the text here, and an other-domain
    ''' word without one sends it elsewhere. For example, "حركة الخزينة" is rejected, and the draft
    ''' stays stored.
    ''' </summary>
    Private Shared Function ShouldRejectPendingJournalText(pendingEntityType As String, userText As String, logContext As SilaAiLogContext) As Boolean
        Dim normalized = VelratoCanonicalTerms.NormalizeArabic(If(userText, "")).ToLowerInvariant()
        If HasExplicitJournalIntent(normalized) Then Return False
        If ContainsOtherDomainIntent(normalized) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Needs a current auth session and at least one permitted journal sheet. Each call queries the
    ''' sheets again.
    ''' </summary>
    Private Shared Function UserCanCreateJournal(logContext As SilaAiLogContext) As Boolean
        Dim session As SilaTelegramAuthSession = Nothing
        If Not SilaPermissionService.TryGetCurrentSession(session, logContext) Then Return False
        Return LoadJournalSheets(logContext).Count > 0
    End Function

    ''' <summary>
    ''' Both side words must be present, with the credit word in either of its two spellings, before
    ''' the single-sentence parser is tried.
    ''' </summary>
    Private Shared Function ContainsDebitCredit(text As String) As Boolean
        Dim normalized = VelratoCanonicalTerms.NormalizeArabic(If(text, ""))
        Return normalized.Contains("مدين") AndAlso (normalized.Contains("دائن") OrElse normalized.Contains("داين"))
    End Function

    ''' <summary>
    ''' Uses the last number-like token in the text, so "فاتورة 15 بمبلغ 300" gives 300. Thousands
    ''' commas are dropped, so "1,250.5" gives 1250.5. A number glued to Latin letters or digits, as
    ''' in "INV2024", is not matched. With no digits, Arabic number words are tried.
    ''' </summary>
    Private Shared Function ExtractAmount(text As String) As Decimal
        Dim normalized = NormalizeDigits(If(text, ""))
        Dim matches = Regex.Matches(normalized, "(?<![A-Za-z0-9])\d+(?:,\d{3})*(?:[,.]\d+)?")
        If matches.Count > 0 Then
            Dim raw = matches(matches.Count - 1).Value.Replace(",", "")
            Dim parsed As Decimal = 0D
            If Decimal.TryParse(raw, NumberStyles.Any, CultureInfo.InvariantCulture, parsed) Then
                Return parsed
            End If
        End If

        Return ParseArabicNumberWords(normalized)
    End Function

    ''' <summary>
    ''' Adds unit and tens words into a running value. A hundred word multiplies it by 100, and a
    ''' thousand word moves it into the thousands total. As tokens, "خمسة مئة" gives 500 and "ثلاثة
    ''' ألف خمسة مئة" gives 3500. Written "خمسمائة" is split into "خمسة مئة" first. Without any
    ''' number word the result is 0.
    ''' </summary>
    Private Shared Function ParseArabicNumberWords(text As String) As Decimal
        Dim words = Regex.Split(VelratoCanonicalTerms.NormalizeArabic(If(text, "")).ToLowerInvariant().Replace("خمسمائة", "خمسة مئة").Replace("خمسماية", "خمسة مئة").Replace("الف", "ألف"), "\s+")
        Dim thousands As Decimal = 0D
        Dim current As Decimal = 0D
        Dim found = False

        For Each word In words
            Dim value = WordNumberValue(word)
            If value > 0D Then
                current += value
                found = True
            ElseIf word = "مئة" OrElse word = "ميه" OrElse word = "مائة" Then
                If current = 0D Then current = 1D
                current *= 100D
                found = True
            ElseIf word = "ألف" OrElse word = "الاف" OrElse word = "آلاف" OrElse word = "الف" Then
                If current = 0D Then current = 1D
                thousands += current * 1000D
                current = 0D
                found = True
            End If
        Next

        If Not found Then Return 0D
        Return thousands + current
    End Function

    ''' <summary>
    ''' Knows the words for one through ten and the tens from twenty to ninety, in the listed
    ''' spellings. Any other token is 0.
    ''' </summary>
    Private Shared Function WordNumberValue(token As String) As Decimal
        Select Case If(token, "").Trim()
            Case "واحد", "واحدة" : Return 1D
            Case "اثنين", "اثنان", "اتنين" : Return 2D
            Case "ثلاثة", "ثلاث" : Return 3D
            Case "أربعة", "اربعة", "اربع" : Return 4D
            Case "خمسة", "خمس" : Return 5D
            Case "ستة", "ست" : Return 6D
            Case "سبعة", "سبع" : Return 7D
            Case "ثمانية", "ثمان" : Return 8D
            Case "تسعة", "تسع" : Return 9D
            Case "عشرة", "عشر" : Return 10D
            Case "عشرين" : Return 20D
            Case "ثلاثين" : Return 30D
            Case "اربعين", "أربعين" : Return 40D
            Case "خمسين" : Return 50D
            Case "ستين" : Return 60D
            Case "سبعين" : Return 70D
            Case "ثمانين" : Return 80D
            Case "تسعين" : Return 90D
            Case Else : Return 0D
        End Select
    End Function

    ''' <summary>
    ''' Converts Arabic-Indic and Extended Arabic-Indic digits to ASCII, so "٥٠٠" becomes "500"
    ''' before any regex or decimal parsing.
    ''' </summary>
    Private Shared Function NormalizeDigits(value As String) As String
        Dim text = If(value, "")
        Dim arabic = "٠١٢٣٤٥٦٧٨٩"
        Dim persian = "۰۱۲۳۴۵۶۷۸۹"
        For i = 0 To 9
            text = text.Replace(arabic(i), ChrW(48 + i))
            text = text.Replace(persian(i), ChrW(48 + i))
        Next
        Return text
    End Function

    ''' <summary>
    ''' Removes the amount as written, then every other standalone number, then value words. For
    ''' example, "مصروف كهرباء 500 بقيمة" becomes "مصروف كهرباء".
    ''' </summary>
    Private Shared Function RemoveAmountText(text As String, amount As Decimal) As String
        Dim result = NormalizeDigits(If(text, ""))
        If amount > 0D Then result = Regex.Replace(result, "\b" & Regex.Escape(amount.ToString(CultureInfo.InvariantCulture)) & "\b", " ")
        result = Regex.Replace(result, "\b\d+(?:[,.]\d+)?\b", " ")
        result = Regex.Replace(result, "(بقيمة|قيمه|قيمة)", " ", RegexOptions.IgnoreCase)
        Return NormalizeSpaces(result)
    End Function

    ''' <summary>
    ''' Deletes create, record and journal words as plain substrings, without word boundaries. For
    ''' example, "سجل قيد مصروف" becomes "مصروف".
    ''' </summary>
    Private Shared Function RemoveCreateWords(text As String) As String
        Return NormalizeSpaces(Regex.Replace(If(text, ""), "(أنشئ|انشئ|سجل|اعمل|إنشاء|انشاء|قيد|مالي|مالية|حمّل|حمل)", " ", RegexOptions.IgnoreCase))
    End Function

    ''' <summary>
    ''' Cuts the text at the first value word, or else at the first standalone number. For example,
    ''' "البنك 200 اليوم" becomes "البنك".
    ''' </summary>
    Private Shared Function RemoveTailAfterValue(text As String) As String
        Return NormalizeSpaces(Regex.Replace(Regex.Replace(If(text, ""), "\s+(بقيمة|قيمه|قيمة).*$", "", RegexOptions.IgnoreCase), "\s+\d+(?:[,.]\d+)?.*$", "", RegexOptions.IgnoreCase))
    End Function

    ''' <summary>
    ''' After SilaTreeResolver.CleanNameTerm, removes the words for account, number and "named", and
    ''' one trailing preposition. The result is what FindAccounts and the create-account flow use as
    ''' the account name.
    ''' </summary>
    Private Shared Function CleanAccountText(text As String) As String
        Dim t = NormalizeDigits(SilaTreeResolver.CleanNameTerm(text))
        t = Regex.Replace(t, "(حساب|الحساب|رقم|باسم)", " ", RegexOptions.IgnoreCase)
        t = Regex.Replace(t, "(من|إلى|الى|في|على)$", " ", RegexOptions.IgnoreCase)
        Return NormalizeSpaces(t)
    End Function

    ''' <summary>
    ''' Commas and single quotes become spaces before spaces are collapsed.
    ''' </summary>
    Private Shared Function CleanJournalNote(text As String) As String
        Return NormalizeSpaces((If(text, "")).Replace(",", " ").Replace("'", " ").Trim())
    End Function

    ''' <summary>
    ''' Replaces draft.Note and every line's Note with one generated summary, replacing any per-line
    ''' notes. When the summary is empty it falls back to the original text cut to 120 characters,
    ''' then to a generic title. Many steps call it, so the note keeps up with the draft's lines and
    ''' resolved accounts.
    ''' </summary>
    Public Shared Sub NormalizeJournalDraftNote(draft As SilaJournalEntryDraft, originalText As String, logContext As SilaAiLogContext)
        If draft Is Nothing Then Exit Sub

        Dim generatedNote = BuildJournalEntrySummary(draft, originalText)
        If generatedNote = "" Then generatedNote = TruncateJournalNote(CleanJournalNote(If(originalText, "")), 120)
        If generatedNote = "" Then generatedNote = "قيد مالي"

        Dim currentNote = (If(draft.Note, "")).Trim()
        draft.Note = generatedNote
        If draft.Lines IsNot Nothing Then
            For Each line In draft.Lines
                If line Is Nothing Then Continue For
                line.Note = generatedNote
            Next
        End If
    End Sub

    ''' <summary>
    ''' Checks run in order and the first match wins: bad-debt write-off, cash shortage or
    ''' surplus, salaries, settlement, compound entry, expense debit, payment, collection, two
    ''' named accounts, then the text itself. Any text containing a shortage, surplus or
    ''' cash-difference word gets the cash-shortage title before the expense rule is reached. Results
    ''' are capped at 120 characters.
    ''' </summary>
    Private Shared Function BuildJournalEntrySummary(draft As SilaJournalEntryDraft, originalText As String) As String
        Dim normalizedOriginal = VelratoCanonicalTerms.NormalizeArabic(If(originalText, "")).ToLowerInvariant()
        Dim debitLine = FirstLineBySide(draft, "debit")
        Dim creditLine = FirstLineBySide(draft, "credit")
        Dim debitName = SimplifyJournalAccountLabel(debitLine)
        Dim creditName = SimplifyJournalAccountLabel(creditLine)
        Dim hasCompoundLines = IsCompoundJournalDraft(draft)

        If IsBadDebtWriteOffDraft(draft, normalizedOriginal) Then
            Return If(hasCompoundLines, "إعدام ديون عملاء", "إعدام دين عميل")
        End If

        If ContainsAnyText(normalizedOriginal, {"عجز", "فائض", "فروقات نقدية"}) Then
            Return "قيد تسوية عجز وفائض الخزائن"
        End If

        If ContainsAnyText(normalizedOriginal, {"مرتب", "مرتبات", "راتب", "رواتب"}) Then
            Return "قيد مرتبات الموظفين"
        End If

        If ContainsAnyText(normalizedOriginal, {"تسوية", "تسويه"}) Then
            ' The settlement title names the credit account first, then the debit account.
            If debitName <> "" AndAlso creditName <> "" Then Return TruncateJournalNote("قيد تسوية بين " & creditName & " و" & debitName, 120)
            Return "قيد تسوية"
        End If

        If hasCompoundLines Then
            Dim existingCompoundNote = CleanJournalNote(If(draft.Note, ""))
            If IsUsableCompoundJournalNote(existingCompoundNote, originalText) Then
                Return TruncateJournalNote(existingCompoundNote, 120)
            End If
            Return "قيد يومية مركب"
        End If

        ' The expense rule looks only at the debit account's name, not at the original text. A
        ' debit account called "كهرباء" becomes "قيد مصروف كهرباء من" followed by the credit
        ' account.
        If ContainsAnyText(VelratoCanonicalTerms.NormalizeArabic(debitName).ToLowerInvariant(), {"مصروف", "مصروفات", "كهرباء", "صيانة", "صيانه", "عمولة", "عموله"}) Then
            Dim expenseName = NormalizeExpenseSummaryName(debitName)
            If creditName <> "" Then Return TruncateJournalNote("قيد " & expenseName & " من " & creditName, 120)
            Return TruncateJournalNote("قيد " & expenseName, 120)
        End If

        If ContainsAnyText(normalizedOriginal, {"سداد", "دفع مورد"}) Then
            If debitName <> "" AndAlso creditName <> "" Then Return TruncateJournalNote("قيد سداد " & debitName & " من " & creditName, 120)
            Return "قيد سداد"
        End If

        If ContainsAnyText(normalizedOriginal, {"تحصيل", "قبض من عميل"}) Then
            ' The collection title names the paying account (credit) and then the receiving
            ' account (debit).
            If debitName <> "" AndAlso creditName <> "" Then Return TruncateJournalNote("قيد تحصيل " & creditName & " في " & debitName, 120)
            Return "قيد تحصيل"
        End If

        If debitName <> "" AndAlso creditName <> "" Then
            Return TruncateJournalNote("قيد مالي بين " & debitName & " و" & creditName, 120)
        End If

        ' As a last resort, the original text without its amount, numbers and create words is
        ' used, cut to 120 characters.
        Return TruncateJournalNote(CleanJournalNote(RemoveCreateWords(RemoveAmountText(If(originalText, ""), ExtractAmount(originalText)))), 120)
    End Function

    ''' <summary>
    ''' Counts only lines with a positive amount. More than two such lines, or more than one on
    ''' either side, makes the draft compound. For example, two debit lines and one credit line, or
    ''' two debit lines alone, both qualify.
    ''' </summary>
    Private Shared Function IsCompoundJournalDraft(draft As SilaJournalEntryDraft) As Boolean
        If draft Is Nothing OrElse draft.Lines Is Nothing Then Return False

        Dim totalLines = 0
        Dim debitLines = 0
        Dim creditLines = 0
        For Each line In draft.Lines
            If line Is Nothing OrElse line.Amount <= 0D Then Continue For
            totalLines += 1
            If String.Equals(line.Side, "debit", StringComparison.OrdinalIgnoreCase) Then
                debitLines += 1
            ElseIf String.Equals(line.Side, "credit", StringComparison.OrdinalIgnoreCase) Then
                creditLines += 1
            End If
        Next

        Return totalLines > 2 OrElse debitLines > 1 OrElse creditLines > 1
    End Function

    ''' <summary>
    ''' True when the text has a write-off verb together with a debt noun, or when any line's
    ''' account text, name, group hint or note contains one of the bad-debt phrases.
    ''' </summary>
    Private Shared Function IsBadDebtWriteOffDraft(draft As SilaJournalEntryDraft, normalizedOriginal As String) As Boolean
        Dim original = If(normalizedOriginal, "")
        If ContainsAnyText(original, {"اعدام", "إعدام", "اشطب", "شطب"}) AndAlso ContainsAnyText(original, {"دين", "ديون", "ذمم", "مديون"}) Then Return True
        If draft Is Nothing OrElse draft.Lines Is Nothing Then Return False

        For Each line In draft.Lines
            If line Is Nothing Then Continue For
            Dim lineText = VelratoCanonicalTerms.NormalizeArabic(String.Join(" ", {
                If(line.AccountText, ""),
                If(line.AccountName, ""),
                If(line.AccountGroupHint, ""),
                If(line.Note, "")
            })).ToLowerInvariant()
            If ContainsAnyText(lineText, {"ديون معدومة", "ديون مشكوك", "مخصص ديون", "مصروف ديون"}) Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' Rejects notes that are empty, longer than 120 characters, or the same as the original text
    ''' after normalization. It also rejects notes shaped like this summary's own two-account
    ''' titles: one containing "بين" or "من" together with "قيد مالي" or "مصروف". Other notes are
    ''' kept as the compound entry's title.
    ''' </summary>
    Private Shared Function IsUsableCompoundJournalNote(existingNote As String, originalText As String) As Boolean
        Dim note = CleanJournalNote(existingNote)
        If note = "" Then Return False
        If note.Length > 120 Then Return False

        Dim normalizedNote = VelratoCanonicalTerms.NormalizeArabic(note).ToLowerInvariant()
        Dim normalizedOriginal = VelratoCanonicalTerms.NormalizeArabic(If(originalText, "")).ToLowerInvariant()
        If normalizedNote = normalizedOriginal Then Return False
        If ContainsAnyText(normalizedNote, {" بين ", " من "}) AndAlso ContainsAnyText(normalizedNote, {"قيد مالي", "مصروف"}) Then Return False
        Return True
    End Function

    Private Shared Function FirstLineBySide(draft As SilaJournalEntryDraft, side As String) As SilaJournalEntryLineDraft
        If draft Is Nothing OrElse draft.Lines Is Nothing Then Return Nothing
        For Each line In draft.Lines
            If line IsNot Nothing AndAlso String.Equals(line.Side, side, StringComparison.OrdinalIgnoreCase) Then Return line
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Prefers the resolved name over the typed text. It strips a leading code, a dash-led owner,
    ''' company, branch or center suffix, and the word for account. For example, "1201 - الصندوق -
    ''' فرع" becomes "الصندوق".
    ''' </summary>
    Private Shared Function SimplifyJournalAccountLabel(line As SilaJournalEntryLineDraft) As String
        If line Is Nothing Then Return ""
        Dim raw = CleanJournalNote(If(Not String.IsNullOrWhiteSpace(line.AccountName), line.AccountName, line.AccountText))
        raw = Regex.Replace(raw, "^\s*\d+\s*[-/\\]?\s*", " ")
        raw = Regex.Replace(raw, "\s*[-–]\s*(مالك|شركة|فرع|مركز).*$", " ", RegexOptions.IgnoreCase)
        raw = Regex.Replace(raw, "(حساب|الحساب)", " ", RegexOptions.IgnoreCase)
        Return NormalizeSpaces(raw)
    End Function

    ''' <summary>
    ''' Makes the debit name read as an expense. "مصروفات صيانة" becomes "مصروف صيانة", "كهرباء"
    ''' becomes "مصروف كهرباء", and an empty name becomes "مصروف".
    ''' </summary>
    Private Shared Function NormalizeExpenseSummaryName(value As String) As String
        Dim text = NormalizeSpaces(If(value, ""))
        If text = "" Then Return "مصروف"
        text = Regex.Replace(text, "^مصروفات\s+", "مصروف ", RegexOptions.IgnoreCase)
        If Not VelratoCanonicalTerms.NormalizeArabic(text).ToLowerInvariant().StartsWith("مصروف") Then text = "مصروف " & text
        Return NormalizeSpaces(text)
    End Function

    ''' <summary>
    ''' Only the terms are normalized here. Callers must pass a value that is already normalized and
    ''' lower-cased, or matches can be missed.
    ''' </summary>
    Private Shared Function ContainsAnyText(value As String, terms As IEnumerable(Of String)) As Boolean
        Dim normalizedValue = If(value, "")
        If terms Is Nothing Then Return False
        For Each term In terms
            If term IsNot Nothing AndAlso normalizedValue.Contains(VelratoCanonicalTerms.NormalizeArabic(term).ToLowerInvariant()) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Spaces are collapsed before the length is measured. A maxLength of zero or less returns the
    ''' whole collapsed text.
    ''' </summary>
    Private Shared Function TruncateJournalNote(value As String, maxLength As Integer) As String
        Dim text = NormalizeSpaces(If(value, ""))
        If maxLength <= 0 OrElse text.Length <= maxLength Then Return text
        Return text.Substring(0, maxLength).Trim()
    End Function

    Private Shared Function NormalizeSpaces(value As String) As String
        Return Regex.Replace((If(value, "")).Trim(), "\s+", " ").Trim()
    End Function

    ''' <summary>
    ''' AccountText is also replaced with the official name, so any later search or summary uses the
    ''' chart's wording rather than the user's.
    ''' </summary>
    Private Shared Sub ApplyAccount(line As SilaJournalEntryLineDraft, account As SilaJournalAccountInfo)
        If line Is Nothing OrElse account Is Nothing Then Return
        line.AccountId = account.TreeId
        line.AccountCode = account.TreeNum
        line.AccountName = account.TreeName
        line.AccountParentName = account.TreeParentName
        line.AccountText = account.TreeName
    End Sub

    ''' <summary>
    ''' Only the first match is compared. Because FindAccounts sorts by score, an exact name or code
    ''' match is ranked first when one exists.
    ''' </summary>
    Private Shared Function IsStrongSingleAccountMatch(term As String, matches As List(Of SilaJournalAccountInfo)) As Boolean
        If matches Is Nothing OrElse matches.Count = 0 Then Return False
        Dim normalizedTerm = VelratoCanonicalTerms.NormalizeArabic(If(term, "")).Trim()
        If normalizedTerm = "" Then Return False

        Dim normalizedName = VelratoCanonicalTerms.NormalizeArabic(matches(0).TreeName)
        Dim normalizedCode = VelratoCanonicalTerms.NormalizeArabic(matches(0).TreeNum)
        If normalizedName = normalizedTerm OrElse normalizedCode = normalizedTerm Then Return True

        Return False
    End Function

    ''' <summary>
    ''' Returns the first non-null line with no account, or -1 when every line has one or there are
    ''' no lines.
    ''' </summary>
    Private Shared Function FindFirstUnresolvedAccountLine(draft As SilaJournalEntryDraft) As Integer
        If draft Is Nothing OrElse draft.Lines Is Nothing Then Return -1
        For i = 0 To draft.Lines.Count - 1
            If draft.Lines(i) IsNot Nothing AndAlso draft.Lines(i).AccountId <= 0 Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Matches on both id and entity type, so the same id offered under two pickers is not
    ''' confused.
    ''' </summary>
    Private Shared Function FindOption(pending As SilaPendingPlanSession, entityType As String, entityId As Integer) As VelratoSuggestionOption
        If pending Is Nothing OrElse pending.Options Is Nothing Then Return Nothing
        For Each option_ In pending.Options
            If option_ IsNot Nothing AndAlso option_.EntityId = entityId AndAlso String.Equals(option_.EntityType, entityType, StringComparison.OrdinalIgnoreCase) Then
                Return option_
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' A user value that cannot be converted is saved as user 0, not raised as an error.
    ''' </summary>
    Private Shared Function SafeCurrentUserId() As Integer
        Try
            Return Convert.ToInt32(TelvaBexModule.User, CultureInfo.InvariantCulture)
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Guards every table name that is concatenated into SQL. Only letters, digits and underscores
    ''' pass; anything else throws.
    ''' </summary>
    Private Shared Function SafeSqlTableName(tableName As String) As String
        Dim clean = If(tableName, "").Trim()
        If Not Regex.IsMatch(clean, "^[A-Za-z0-9_]+$") Then Throw New Exception("اسم الجدول غير آمن.")
        Return clean
    End Function

    ''' <summary>
    ''' Also requires the TblQaid prefix, so a sheet pointing at any other table cannot be used as a
    ''' number table. An invalid name gives False instead of throwing.
    ''' </summary>
    Private Shared Function IsSafeJournalNoTable(tableName As String) As Boolean
        Try
            Return SafeSqlTableName(tableName).StartsWith("TblQaid", StringComparison.OrdinalIgnoreCase)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A missing column, a database null or a conversion error all give 0, so a schema without a
    ''' column still reads.
    ''' </summary>
    Private Shared Function SafeReaderInt(dr As SqlDataReader, columnName As String) As Integer
        Try
            Dim ordinal = dr.GetOrdinal(columnName)
            If dr.IsDBNull(ordinal) Then Return 0
            Return Convert.ToInt32(dr.GetValue(ordinal), CultureInfo.InvariantCulture)
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' A missing column, a database null or a conversion error give an empty string. Values are
    ''' trimmed.
    ''' </summary>
    Private Shared Function SafeReaderString(dr As SqlDataReader, columnName As String) As String
        Try
            Dim ordinal = dr.GetOrdinal(columnName)
            If dr.IsDBNull(ordinal) Then Return ""
            Return Convert.ToString(dr.GetValue(ordinal), CultureInfo.InvariantCulture).Trim()
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' A missing column or a null gives 0, and so does a value that cannot be converted.
    ''' </summary>
    Private Shared Function SafeRowInt(row As DataRow, columnName As String) As Integer
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then Return 0
        Try
            Return Convert.ToInt32(row(columnName), CultureInfo.InvariantCulture)
        Catch
            Return 0
        End Try
    End Function

    Private Shared Function SafeRowString(row As DataRow, columnName As String) As String
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then Return ""
        Return Convert.ToString(row(columnName), CultureInfo.InvariantCulture).Trim()
    End Function

    ''' <summary>
    ''' Parses trimmed text with the current culture's integer rules. Blank or non-numeric text
    ''' gives the fallback.
    ''' </summary>
    Private Shared Function SafeToInt(value As String, fallback As Integer) As Integer
        Dim parsed As Integer = 0
        If Integer.TryParse((If(value, "")).Trim(), parsed) Then Return parsed
        Return fallback
    End Function

    ''' <summary>
    ''' The whole message must be a cancel word after normalization; a sentence containing one does
    ''' not count.
    ''' </summary>
    Private Shared Function IsCancelText(text As String) As Boolean
        Dim t = VelratoCanonicalTerms.NormalizeArabic(If(text, "")).ToLowerInvariant().Trim()
        Return t = "الغاء" OrElse t = "إلغاء" OrElse t = "cancel"
    End Function


#Region "مسار بطاقة Web المباشرة"

    ''' <summary>
    ''' إنشاء قيد مالي مباشرة من سطور محددة الحسابات بدلاً من تحليل نص حر.
    ''' </summary>
    Public Shared Function StartStructuredDraft(chatId As Long, lines As IList(Of StructuredLine), note As String, logContext As SilaAiLogContext) As SilaProcessResult
        ' Permission is checked before the lines are examined. The first invalid line stops the
        ' whole request with its own message, so nothing is saved or stored for a partly valid
        ' card.
        If Not UserCanCreateJournal(logContext) Then
            Return SilaProcessResult.CreateFailure("لا تملك صلاحية إنشاء القيود المالية.", "")
        End If
        ' The two-line minimum counts list entries; null entries are then skipped.
        If lines Is Nothing OrElse lines.Count < 2 Then
            Return SilaProcessResult.CreateFailure("القيد يحتاج سطرين على الأقل: مدين ودائن.", "")
        End If

        Dim debitSum As Decimal = 0D
        Dim creditSum As Decimal = 0D
        Dim draft As New SilaJournalEntryDraft With {
            .ChatId = chatId,
            .Note = If(note, "").Trim(),
            .OriginalText = "قيد " & If(note, "").Trim()
        }
        draft.Lines = New List(Of SilaJournalEntryLineDraft)()

        ' Each side is trimmed and lower-cased before it is checked. Each account must be a
        ' visible leaf, and its official number, name and parent are copied onto the line so no
        ' search or picker step is needed.
        For Each sl In lines
            If sl Is Nothing Then Continue For
            Dim side = If(sl.Side, "").Trim().ToLowerInvariant()
            If side <> "debit" AndAlso side <> "credit" Then
                Return SilaProcessResult.CreateFailure("كل سطر قيد يكون مدينًا أو دائنًا.", "")
            End If
            If sl.Amount <= 0D Then Return SilaProcessResult.CreateFailure("مبلغ كل سطر يجب أن يكون أكبر من صفر.", "")

            Dim account = LoadAccountById(sl.AccountId, logContext)
            If account Is Nothing Then
                Return SilaProcessResult.CreateFailure("الحساب رقم " & sl.AccountId.ToString(CultureInfo.InvariantCulture) & " غير موجود أو غير متاح لك.", "")
            End If
            If Not account.IsLeaf Then
                Return SilaProcessResult.CreateFailure("«" & account.TreeName & "» حساب رئيسي؛ القيد يكون على حساب تحليلي تحته.", "")
            End If

            ' Amounts are rounded to three decimals before being summed. The balance test below
            ' compares the rounded totals exactly, so 100.0004 counts as 100.000.
            Dim amount = Math.Round(sl.Amount, 3)
            If side = "debit" Then debitSum += amount Else creditSum += amount
            draft.Lines.Add(New SilaJournalEntryLineDraft With {
                .Side = side,
                .AccountId = account.TreeId,
                .AccountCode = account.TreeNum,
                .AccountName = account.TreeName,
                .AccountParentName = account.TreeParentName,
                .AccountText = account.TreeName,
                .Amount = amount,
                .Note = If(String.IsNullOrWhiteSpace(sl.Note), draft.Note, sl.Note.Trim())
            })
        Next

        ' Unlike IsBalanced, no tolerance is allowed here. Totals are shown with thousands
        ' separators and up to three decimals.
        If debitSum <> creditSum Then
            Return SilaProcessResult.CreateFailure("القيد غير متوازن: المدين " & debitSum.ToString("#,##0.###", CultureInfo.InvariantCulture) & " والدائن " & creditSum.ToString("#,##0.###", CultureInfo.InvariantCulture) & ".", "")
        End If

        ' The note is regenerated from the resolved accounts, which also replaces each line's own
        ' note. ContinueDraft then still applies the sheet, validation and confirmation steps.
        NormalizeJournalDraftNote(draft, draft.OriginalText, logContext)
        Return ContinueDraft(chatId, draft, logContext)
    End Function

    ''' <summary>
    ''' يكتب قيدًا غير مرحّل من بطاقة Web داخل معاملة قائمة.
    ''' </summary>
    Friend Shared Function SaveWebJournal(c As SqlConnection, tx As SqlTransaction, draft As SilaJournalEntryDraft, userId As Integer) As SilaJournalEntrySaveResult
        ' Overload with no shift; a shift of 0 means no ShiftID is written.
        Return SaveWebJournal(c, tx, draft, userId, 0L)
    End Function

    ''' <summary>
    ''' يكتب قيدًا غير مرحّل من بطاقة Web داخل معاملة قائمة، مع رقم الوردية إن وُجد.
    ''' </summary>
    Friend Shared Function SaveWebJournal(c As SqlConnection, tx As SqlTransaction, draft As SilaJournalEntryDraft, userId As Integer, shift As Long) As SilaJournalEntrySaveResult
        ' Requires an open transaction that the caller owns, and commits nothing itself.
        ' VelratoStoreRepository.DemandWritable runs first. The sheet lock is taken as in
        ' SaveDraft and stays held until the caller commits or rolls back. The entry is always
        ' stored unposted.
        If c Is Nothing OrElse tx Is Nothing Then Throw New InvalidOperationException("WEB_TRANSACTION_REQUIRED")
        VelratoStoreRepository.DemandWritable(c, tx)

        Dim table = SafeSqlTableName(draft.SheetTblNoName)
        If Not IsSafeJournalNoTable(table) Then Throw New InvalidOperationException("WEB_NUMBER_TABLE_INVALID")
        Dim result As New SilaJournalEntrySaveResult With {.DocumentType = draft.SheetId, .Posted = False}
        Dim nowTime = DateTime.Now
        Dim cleanNote = CleanJournalNote(draft.Note)

        ' قفل على دفتر القيد داخل هذه المعاملة يمنع تزامن ترقيم معاملتين على الدفتر نفسه.
        Using q = New SqlCommand("DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@res,@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=20000; IF @r<0 THROW 51420,'WEB_DOCUMENT_NUMBER_BUSY',1;", c, tx)
            q.Parameters.AddWithValue("@res", "Velrato:WebDocNo:" & draft.SheetId.ToString(CultureInfo.InvariantCulture))
            q.ExecuteNonQuery()
        End Using

        result.QaidMalyID = CInt(InsertRow(c, tx, table, New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {{"SaveUser", userId}}, "QaidMalyID"))
        Dim documentNo = GetNextJournalDocumentNo(c, tx, draft.SheetId)
        If documentNo = "" Then documentNo = result.QaidMalyID.ToString(CultureInfo.InvariantCulture)
        result.DocumentNo = documentNo

        ' The draft's document date is used for both DocumentDate and QaidDate when present;
        ' otherwise today's server date is used.
        Dim documentDate = If(draft.DocumentDate.HasValue, draft.DocumentDate.Value.Date, nowTime.Date)
        Dim hdr As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"DocumentNo", documentNo}, {"DocumentType", draft.SheetId}, {"DocumentID", result.QaidMalyID},
            {"DocumentDate", documentDate}, {"QaidDate", documentDate}, {"QaidNote", cleanNote},
            {"SaveDate", nowTime.Date}, {"SaveTime", nowTime.ToString("HH:mm:ss", CultureInfo.InvariantCulture)},
            {"SaveUser", userId}, {"DocumentWait", 1}, {"Del", 0}, {"QaidDon", 0}, {"IsQaidLast", 0}
        }
        ' Shift and reminder fields are added only when they have values. InsertRow then drops any
        ' of them whose column is missing from TblQaidNo.
        If shift > 0 Then hdr("ShiftID") = shift
        If draft.ReminderDate.HasValue Then
            hdr("ReminderDate") = draft.ReminderDate.Value.Date
            hdr("ReminderNote") = If(draft.ReminderNote, "")
        End If
        If draft.ReminderTime.HasValue Then
            hdr("ReminderTime") = draft.ReminderTime.Value
        End If
        result.QaidID = CInt(InsertRow(c, tx, "TblQaidNo", hdr, "QaidID"))

        ' The header id and the number-table id from above tie every detail row to this entry.
        InsertWebJournalLines(c, tx, draft, result.QaidID, result.QaidMalyID, cleanNote)
        Return result
    End Function

    Friend Shared Function ReplaceWebJournal(c As SqlConnection, tx As SqlTransaction, qaidId As Integer, qaidMalyId As Integer, draft As SilaJournalEntryDraft, userId As Integer) As SilaJournalEntrySaveResult
        ' Rewrites an existing unposted entry in place. The header is read with UPDLOCK and
        ' HOLDLOCK and must match the sheet and document id, not be deleted, still be waiting and
        ' have QaidDon 0. Any other case throws WEB_DOCUMENT_CHANGED before anything is changed.
        ' The document number and ids are kept.
        If c Is Nothing OrElse tx Is Nothing Then Throw New InvalidOperationException("WEB_TRANSACTION_REQUIRED")
        VelratoStoreRepository.DemandWritable(c, tx)
        Dim dt = VelratoStoreRepository.Table(c, tx, "SELECT DocumentNo FROM dbo.TblQaidNo WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@q AND DocumentType=@s AND DocumentID=@d AND ISNULL(Del,0)=0 AND ISNULL(DocumentWait,0)=1 AND ISNULL(QaidDon,0)=0", New Object() {"@q", qaidId, "@s", draft.SheetId, "@d", qaidMalyId})
        If dt.Rows.Count <> 1 Then Throw New InvalidOperationException("WEB_DOCUMENT_CHANGED")
        Dim nowTime = DateTime.Now : Dim cleanNote = CleanJournalNote(draft.Note)
        VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblQaidNo SET QaidNote=@note,EditUser=@u,EditDate=@date,EditTime=@time WHERE QaidID=@q", New Object() {"@note", cleanNote, "@u", userId, "@date", nowTime.Date, "@time", nowTime.ToString("HH:mm:ss", CultureInfo.InvariantCulture), "@q", qaidId})
        ' DocumentDate changes only when the draft carries one; QaidDate follows it, as on a fresh save.
        If draft.DocumentDate.HasValue Then
            VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblQaidNo SET DocumentDate=@d,QaidDate=@d WHERE QaidID=@q", New Object() {"@d", draft.DocumentDate.Value.Date, "@q", qaidId})
        End If
        ' The reminder columns are updated only when TblQaidNo has them. LoadColumns throws if the
        ' table itself cannot be read.
        If LoadColumns(c, tx, "TblQaidNo").Contains("ReminderDate") Then
            ' Without a reminder date, both reminder columns are set to NULL, so an edit can
            ' remove a reminder.
            VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblQaidNo SET ReminderDate=@r,ReminderNote=@n WHERE QaidID=@q", New Object() {"@r", If(draft.ReminderDate.HasValue, CType(draft.ReminderDate.Value.Date, Object), DBNull.Value), "@n", If(Not draft.ReminderDate.HasValue, CType(DBNull.Value, Object), If(draft.ReminderNote, "")), "@q", qaidId})
        End If
        ' All detail rows are deleted and inserted again from the draft, so lines removed in the
        ' edit disappear.
        VelratoStoreRepository.Exec(c, tx, "DELETE FROM dbo.TblQaid WHERE QaidID=@q", New Object() {"@q", qaidId})
        InsertWebJournalLines(c, tx, draft, qaidId, qaidMalyId, cleanNote)
        Return New SilaJournalEntrySaveResult With {.DocumentType = draft.SheetId, .QaidMalyID = qaidMalyId, .QaidID = qaidId, .Posted = False, .DocumentNo = Convert.ToString(dt.Rows(0)("DocumentNo"), CultureInfo.InvariantCulture)}
    End Function

    ''' <summary>
    ''' A line's explicit LocalAmount wins after rounding. Otherwise the rounded amount is
    ''' multiplied by the line's own rate or the journal rate. For example, 10.0004 at rate 3.75
    ''' gives 10.000 × 3.75 = 37.500.
    ''' </summary>
    Friend Shared Function WebJournalLineLocal(line As SilaJournalEntryLineDraft, journalRate As Decimal) As Decimal
        If line.LocalAmount.HasValue Then Return Math.Round(line.LocalAmount.Value, 3)
        Return Math.Round(Math.Round(line.Amount, 3) * If(line.CurrencyRate.HasValue, line.CurrencyRate.Value, journalRate), 3)
    End Function

    ''' <summary>
    ''' Unlike the chat save loop, each line may carry its own currency id and rate and a work-order
    ''' movement type. Local amounts come from WebJournalLineLocal, and DocumentWait is always 1.
    ''' </summary>
    Private Shared Sub InsertWebJournalLines(c As SqlConnection, tx As SqlTransaction, draft As SilaJournalEntryDraft, qaidId As Integer, qaidMalyId As Integer, cleanNote As String)
        For Each line In draft.Lines
            Dim isDebit = String.Equals(line.Side, "debit", StringComparison.OrdinalIgnoreCase)
            Dim currma = If(isDebit, Math.Round(line.Amount, 3), 0D)
            Dim currda = If(isDebit, 0D, Math.Round(line.Amount, 3))
            Dim localAmount = WebJournalLineLocal(line, draft.CurrSarf)
            ' The rate written to CurrSarf is the one used for the local amount, unless
            ' LocalAmount was given explicitly.
            InsertRow(c, tx, "TblQaid", New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                {"QaidID", qaidId}, {"DocumentType", draft.SheetId}, {"DocumentID", qaidMalyId},
                {"TreeID", line.AccountId},
                {"TreeCostID", If(line.CostCenterId > 0, line.CostCenterId, draft.CostCenterId)},
                {"Currma", currma}, {"Currda", currda}, {"ma", If(isDebit, localAmount, 0D)}, {"da", If(isDebit, 0D, localAmount)},
                {"DocumentWait", 1}, {"Note", If(String.IsNullOrWhiteSpace(line.Note), cleanNote, CleanJournalNote(line.Note))},
                {"CurrID", If(line.CurrencyId, draft.CurrID)}, {"CurrSarf", If(line.CurrencyRate.HasValue, line.CurrencyRate.Value, draft.CurrSarf)},
                {"Del", 0}, {"GarmetraAmalID", 0}, {"GarmetraAmalHarakaType", If(line.WorkOrderMovementType, 0)}
            }, "")
        Next
    End Sub

    ''' <summary>
    ''' سطر قيد مباشر من الـ Web:
    ''' <c>AccountId</c> هو TreeID الفعلي للحساب.
    ''' </summary>
    Public NotInheritable Class StructuredLine
        ''' <summary>
        ''' Must be "debit" or "credit"; case and surrounding spaces are ignored, and any other
        ''' value fails the whole card.
        ''' </summary>
        Public Property Side As String = ""
        ''' <summary>
        ''' Must name a leaf account visible to the current user; otherwise StartStructuredDraft
        ''' fails with this id in its message.
        ''' </summary>
        Public Property AccountId As Integer
        ''' <summary>
        ''' Must be greater than zero. It is rounded to three decimals before the balance check.
        ''' </summary>
        Public Property Amount As Decimal
        ''' <summary>
        ''' A blank note falls back to the card's note.
        ''' </summary>
        Public Property Note As String = ""
    End Class
#End Region

End Class
