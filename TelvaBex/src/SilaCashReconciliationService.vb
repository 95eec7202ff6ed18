' Runs a chat-driven cash box reconciliation from one message through to a journal draft.
' TryProcessMessage, TryContinuePendingDraft, ProcessCashCallback and ProcessDraftPick are the
' entry points, and each one ends in ContinueDraft. ContinueDraft resolves each counted cash box
' to a leaf account, loads its book balance and computes the difference. It then resolves or
' creates the shortage/surplus account and builds a balanced two-line-per-difference entry.
' Between steps the whole draft is serialized to JSON by SaveDraftSession under one session id. A
' stage constant records which question is outstanding, so a later free-text reply, picker choice
' or button press resumes the same draft.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Telegram.Bot.Types.ReplyMarkups

''' <summary>
''' Static service that drives the cash box reconciliation chat flow. It parses counted balances,
''' resolves each cash account and the shortage/surplus account, and hands a balanced entry to
''' VelratoJournalEntryService. State between messages lives only in the serialized draft saved through
''' SilaAiSessionStore.
''' </summary>
Public NotInheritable Class SilaCashReconciliationService
    ''' <summary>
    ''' Stage markers stored as the session's PendingEntityType and used as the picker entity type
    ''' and the third callback segment; IsCashReconciliationPendingType recognises exactly these
    ''' four, case-insensitively after trimming.
    ''' </summary>
    Private Const PendingCashAccount As String = "cash_recon_cash_account"
    Private Const PendingAdjustmentAccount As String = "cash_recon_adjustment_account"
    Private Const PendingParentAccount As String = "cash_recon_parent_account"
    Private Const PendingAccountCreateConfirm As String = "cash_recon_account_create_confirm"

    ''' <summary>
    ''' All members are Shared, so instantiation is blocked.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns True whenever this flow has produced a reply in result, and False so the caller can
    ''' route the message elsewhere. A pending draft is checked before any keyword test, so a bare
    ''' reply such as a corrected cash box name is consumed even though it has no reconciliation
    ''' keywords.
    ''' </summary>
    Public Shared Function TryProcessMessage(chatId As Long,
                                             userText As String,
                                             logContext As SilaAiLogContext,
                                             ByRef result As SilaProcessResult) As Boolean
        result = Nothing

        ' Null or whitespace-only input is never handled here.
        Dim text = If(userText, "").Trim()
        If text = "" Then Return False

        Dim pendingResult As SilaProcessResult = Nothing
        If TryContinuePendingDraft(chatId, text, logContext, pendingResult) Then
            result = pendingResult
            Return True
        End If

        ' Keyword tests run on Arabic-normalized, invariant-lowercased text so spelling variants
        ' and Latin case do not matter.
        Dim normalized = VelratoCanonicalTerms.NormalizeArabic(text).ToLowerInvariant()
        If Not LooksLikeCashReconciliation(normalized) Then Return False
        ' Text that mentions cash boxes and balances but lacks an explicit entry/adjustment word
        ' gets a clarifying question; returning True keeps other handlers from also answering it.
        If Not HasExplicitCashReconciliationIntent(normalized) Then
            result = SilaProcessResult.CreateSuccess("هل تريد إنشاء قيد تسوية لعجز/فائض الخزينة؟" & vbCrLf &
                                                     "اكتب مثلاً: أنشئ قيد تسوية عجز وفائض الخزائن.", "", 0, "", "", "", "", "application/pdf")
            Return True
        End If

        ' Permission is checked only after intent is clear, so unrelated messages never produce a
        ' permission refusal.
        If Not CanUseJournal(logContext) Then
            result = SilaProcessResult.CreateFailure("لا تملك صلاحية إنشاء القيود المالية.", "")
            Return True
        End If

        Dim draft = BuildDraft(chatId, text, logContext)
        ' No lines means neither parse pattern found a name/amount pair, so the user is shown the
        ' expected sentence format instead of starting an empty draft.
        If draft.Lines.Count = 0 Then
            result = SilaProcessResult.CreateSuccess("اكتب كل خزينة مع الرصيد الفعلي، مثل:" & vbCrLf &
                                                     "الخزينة الرئيسية رصيدها 1000 وخزينة المبيعات رصيدها 500", "", 0, "", "", "", "", "application/pdf")
            Return True
        End If

        result = ContinueDraft(chatId, draft, logContext)
        Return True
    End Function

    ''' <summary>
    ''' Handles the inline buttons built in ShowAccountCreateConfirmation, whose data is
    ''' action|sessionId|stage|0. Anything without exactly four segments is rejected; only the
    ''' action and session id are read here.
    ''' </summary>
    Public Shared Function ProcessCashCallback(chatId As Long,
                                               callbackData As String,
                                               logContext As SilaAiLogContext) As SilaProcessResult
        Dim parts = If(callbackData, "").Split("|"c)
        If parts.Length <> 4 Then Return SilaProcessResult.CreateFailure("بيانات تسوية الخزينة غير صالحة.", "")

        Dim action = If(parts(0), "").Trim().ToLowerInvariant()
        Dim sessionId = If(parts(1), "").Trim()
        Dim pending As SilaPendingPlanSession = Nothing
        Dim errorMessage As String = ""
        ' The lookup is keyed by both session id and chat id, so an expired session or one from
        ' another chat ends in the same "session ended" failure.
        If Not SilaAiSessionStore.TryGetPendingPlan(sessionId, chatId, pending, errorMessage) OrElse pending Is Nothing Then
            Return SilaProcessResult.CreateFailure("انتهت جلسة تسوية الخزينة. أرسل الطلب مرة أخرى.", "")
        End If

        Dim draft = DeserializeDraft(pending.PendingPlanJson)
        ' A draft that no longer deserializes is removed so the broken session cannot be resumed
        ' again.
        If draft Is Nothing Then
            SilaAiSessionStore.RemovePendingPlan(sessionId)
            Return SilaProcessResult.CreateFailure("تعذر استرجاع مسودة تسوية الخزينة.", "")
        End If

        If action = "cash_cancel" Then
            SilaAiSessionStore.RemovePendingPlan(sessionId)
            Return SilaProcessResult.CreateSuccess("تم إلغاء مسودة تسوية الخزينة.", "", 0, "", "", "", "", "application/pdf")
        End If

        ' Re-saves the same draft at the parent-picking stage with a fresh list of suggested
        ' parents, so the following pick arrives in ProcessDraftPick as PendingParentAccount.
        If action = "cash_choose_parent" Then
            Dim parentOptions = BuildParentOptions(SilaAccountEntryService.FindSuggestedParents(logContext))
            Dim parentSession = SaveDraftSession(chatId, draft, PendingParentAccount, parentOptions)
            Dim parentPicker = VelratoTelegramInlinePicker.BuildPicker(parentSession.SessionId, PendingParentAccount, parentOptions, logContext)
            Return SilaProcessResult.CreateNeedUserPick("اختر الحساب الأب لإنشاء حساب عجز وفائض الخزينة:", parentPicker, parentSession)
        End If

        If action = "cash_create_account" Then
            ' Only a session still at the confirmation stage may create the account; a button
            ' pressed after the session moved to another stage is refused.
            If Not String.Equals(pending.PendingEntityType, PendingAccountCreateConfirm, StringComparison.OrdinalIgnoreCase) Then
                Return SilaProcessResult.CreateFailure("لم تصل مسودة إنشاء الحساب إلى مرحلة التأكيد.", "")
            End If

            ' No chosen parent yet, so the user is sent back to the parent picker instead of
            ' creating an orphan account.
            If draft.AccountCreateParentId <= 0 Then
                Return ShowParentSelection(chatId, draft, logContext)
            End If

            Try
                ' Creates the adjustment account with the fixed name under the chosen parent, with
                ' both IsMa and IsDa set.
                Dim createdAccount = SilaAccountEntryService.SaveAccount(New SilaAccountCreateDraft() With {
                    .ChatId = chatId,
                    .AccountName = "عجز وفائض الخزينة",
                    .ParentTreeId = draft.AccountCreateParentId,
                    .IsMa = True,
                    .IsDa = True
                }, logContext)
                ' Filling AdjustmentAccountId makes ContinueDraft skip the adjustment lookup and
                ' go straight to building the entry.
                draft.AdjustmentAccountId = createdAccount.TreeId
                draft.AdjustmentAccountCode = createdAccount.TreeNum
                draft.AdjustmentAccountName = createdAccount.TreeName
                draft.AdjustmentAccountParentName = createdAccount.ParentTreeName
                Return ContinueDraft(chatId, draft, logContext)
            Catch ex As Exception
                ' On failure the draft is saved again at the confirmation stage, so the same
                ' buttons stay valid for a retry; the exception message is appended to the reply.
                SaveDraftSession(chatId, draft, PendingAccountCreateConfirm, Nothing)
                Return SilaProcessResult.CreateFailure("تعذر إنشاء حساب عجز وفائض الخزينة. " & ex.Message, "")
            End Try
        End If

        Return SilaProcessResult.CreateFailure("بيانات تسوية الخزينة غير صالحة.", "")
    End Function

    ''' <summary>
    ''' Applies a picker choice to the draft and resumes ContinueDraft, except for a parent choice,
    ''' which goes to the creation confirmation. Picked accounts are re-read by id and must still be
    ''' leaves.
    ''' </summary>
    Public Shared Function ProcessDraftPick(chatId As Long,
                                            pending As SilaPendingPlanSession,
                                            entityType As String,
                                            entityId As Integer,
                                            logContext As SilaAiLogContext) As SilaProcessResult
        If pending Is Nothing Then Return SilaProcessResult.CreateFailure("انتهت جلسة الاختيار.", "")
        Dim draft = DeserializeDraft(pending.PendingPlanJson)
        If draft Is Nothing Then
            SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
            Return SilaProcessResult.CreateFailure("تعذر استرجاع مسودة تسوية الخزينة.", "")
        End If

        Select Case If(entityType, "").Trim().ToLowerInvariant()
            Case PendingCashAccount
                Dim selectedOption = FindOption(pending, entityType, entityId)
                ' The option's Payload holds the draft line index written by
                ' BuildCashAccountOptions. When no matching option is found in the session, the
                ' draft's PendingLineIndex is used instead.
                Dim targetLineIndex = If(selectedOption Is Nothing, draft.PendingLineIndex, SafeToInt(selectedOption.Payload, draft.PendingLineIndex))
                ' Guards against a stale option whose line index no longer exists in the
                ' deserialized draft.
                If targetLineIndex < 0 OrElse draft.Lines Is Nothing OrElse targetLineIndex >= draft.Lines.Count Then
                    Return SilaProcessResult.CreateFailure("تعذر تطبيق الخزينة المختارة على مسودة التسوية.", "")
                End If

                ' The account is reloaded from the tree rather than taken from the option label. A
                ' leaf is an account with no non-deleted children, and only such accounts can take
                ' entries.
                Dim account = LoadAccountById(entityId, logContext)
                If account Is Nothing OrElse Not account.IsLeaf Then
                    Return SilaProcessResult.CreateFailure("يجب اختيار حساب خزينة تحليلي.", "")
                End If

                ApplyCashAccount(draft.Lines(targetLineIndex), account)
                ' Clears the marker so ContinueDraft moves on to the next unresolved line.
                draft.PendingLineIndex = -1

            Case PendingAdjustmentAccount
                Dim account = LoadAccountById(entityId, logContext)
                If account Is Nothing OrElse Not account.IsLeaf Then
                    Return SilaProcessResult.CreateFailure("يجب اختيار حساب تحليلي لعجز وفائض الخزينة.", "")
                End If
                ApplyAdjustmentAccount(draft, account)

            Case PendingParentAccount
                Dim parent = SilaAccountEntryService.LoadParent(entityId, logContext)
                If parent Is Nothing Then Return SilaProcessResult.CreateFailure("الحساب الأب المختار غير متاح.", "")
                draft.AccountCreateParentId = parent.TreeId
                draft.AccountCreateParentName = BuildParentDisplay(parent)
                ' A parent choice returns the confirmation directly, because the account must not
                ' be created until the user presses the confirm button.
                Return ShowAccountCreateConfirmation(chatId, draft, logContext)
        End Select

        ' Entity types not matched above fall through and simply re-run ContinueDraft on the
        ' unchanged draft.
        Return ContinueDraft(chatId, draft, logContext)
    End Function

    Public Shared Function IsCashReconciliationPendingType(entityType As String) As Boolean
        Select Case If(entityType, "").Trim().ToLowerInvariant()
            Case PendingCashAccount, PendingAdjustmentAccount, PendingParentAccount, PendingAccountCreateConfirm
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Treats free text as the answer to the chat's most recent pending question, but only when
    ''' that question belongs to this flow. The first branch replaces a line's cash box text, the
    ''' second tries the typed adjustment account, and the third handles cancel words; everything
    ''' then resumes ContinueDraft.
    ''' </summary>
    Private Shared Function TryContinuePendingDraft(chatId As Long,
                                                    userText As String,
                                                    logContext As SilaAiLogContext,
                                                    ByRef result As SilaProcessResult) As Boolean
        result = Nothing
        Dim pending As SilaPendingPlanSession = Nothing
        Dim errorMessage As String = ""
        If Not SilaAiSessionStore.TryGetLatestPendingPlanByChat(chatId, pending, errorMessage) OrElse pending Is Nothing Then Return False
        If Not IsCashReconciliationPendingType(pending.PendingEntityType) Then Return False

        Dim draft = DeserializeDraft(pending.PendingPlanJson)
        If draft Is Nothing Then Return False

        Select Case If(pending.PendingEntityType, "").Trim().ToLowerInvariant()
            Case PendingCashAccount
                ' Only PendingLineIndex says which line the typed name belongs to; an out-of-range
                ' index leaves every line untouched.
                Dim targetLineIndex = draft.PendingLineIndex
                If targetLineIndex >= 0 AndAlso draft.Lines IsNot Nothing AndAlso targetLineIndex < draft.Lines.Count Then
                    draft.Lines(targetLineIndex).CashAccountText = CleanAccountText(userText)
                    ' Clearing the resolved id and BookBalanceLoaded forces ContinueDraft to
                    ' search again for the new text and to reload the balance and difference for
                    ' the new account.
                    draft.Lines(targetLineIndex).CashAccountId = 0
                    draft.Lines(targetLineIndex).CashAccountCode = ""
                    draft.Lines(targetLineIndex).CashAccountName = ""
                    draft.Lines(targetLineIndex).CashAccountParentName = ""
                    draft.Lines(targetLineIndex).BookBalanceLoaded = False
                End If
            Case PendingAdjustmentAccount
                ' The typed text is compared to the candidate list by normalized name or code.
                ' When nothing matches, the id stays 0 and ContinueDraft runs the adjustment
                ' lookup again.
                draft.AdjustmentAccountId = 0
                draft.AdjustmentAccountName = CleanAccountText(userText)
                Dim typedAdjustment = FindAdjustmentAccounts(logContext).Find(Function(a) SameText(a.TreeName, draft.AdjustmentAccountName) OrElse SameText(a.TreeNum, draft.AdjustmentAccountName))
                If typedAdjustment IsNot Nothing Then ApplyAdjustmentAccount(draft, typedAdjustment)
            Case PendingAccountCreateConfirm
                ' Any message containing a cancel word ends the draft; other text at this stage
                ' falls through to ContinueDraft, which repeats the account-creation step.
                If IsCancelText(userText) Then
                    SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
                    result = SilaProcessResult.CreateSuccess("تم إلغاء مسودة تسوية الخزينة.", "", 0, "", "", "", "", "application/pdf")
                    Return True
                End If
        End Select

        ' Once a reconciliation draft exists the message is always consumed, even if nothing in
        ' the draft changed.
        result = ContinueDraft(chatId, draft, logContext)
        Return True
    End Function

    ''' <summary>
    ''' Forward-only resolver that is safe to call repeatedly: resolved lines are skipped because
    ''' their id is set and their balance flag is true. It stops at the first line needing a choice,
    ''' returns early when nothing differs, then resolves the adjustment account, and finally hands
    ''' the built entry to the journal service.
    ''' </summary>
    Private Shared Function ContinueDraft(chatId As Long,
                                          draft As SilaCashReconciliationDraft,
                                          logContext As SilaAiLogContext) As SilaProcessResult
        If draft Is Nothing Then Return SilaProcessResult.CreateFailure("مسودة تسوية الخزينة غير صالحة.", "")
        If draft.ChatId = 0 Then draft.ChatId = chatId

        ' Lines are walked in order, so the user is asked about the first unresolved cash box
        ' before any later one.
        For lineIndex = 0 To draft.Lines.Count - 1
            Dim line = draft.Lines(lineIndex)
            If line Is Nothing Then Continue For

            If line.CashAccountId <= 0 Then
                Dim cashAccounts = FindCashAccounts(line.CashAccountText, logContext)
                ' Auto-selects when there is one candidate, or several whose top-scored entry
                ' exactly equals the typed name or code after normalization. For example, a typed
                ' name equal to the first row's name is taken without asking, even if 19 other
                ' rows matched.
                If cashAccounts.Count = 1 OrElse (cashAccounts.Count > 1 AndAlso IsStrongSingleAccountMatch(line.CashAccountText, cashAccounts)) Then
                    ApplyCashAccount(line, cashAccounts(0))
                Else
                    Dim cashOptions = BuildCashAccountOptions(cashAccounts, lineIndex, logContext)
                    ' Set before saving so the serialized draft records which line the upcoming
                    ' pick or typed reply applies to.
                    draft.PendingLineIndex = lineIndex
                    Dim cashSession = SaveDraftSession(chatId, draft, PendingCashAccount, cashOptions)
                    ' The session is still saved at the cash account stage with no options, so the
                    ' user's next free-text reply is taken as a corrected name by
                    ' TryContinuePendingDraft.
                    If cashOptions.Count = 0 Then
                        Return SilaProcessResult.CreateSuccess("لم أجد خزينة تحليلية مطابقة لـ «" & line.CashAccountText & "». اكتب اسم الخزينة الصحيح.", "", 0, "", "", "", "", "application/pdf")
                    End If
                    Dim cashPicker = VelratoTelegramInlinePicker.BuildPicker(cashSession.SessionId, PendingCashAccount, cashOptions, logContext)
                    Return SilaProcessResult.CreateNeedUserPick("اختر الخزينة:", cashPicker, cashSession)
                End If
            End If

            If Not line.BookBalanceLoaded Then
                line.BookBalance = LoadBookBalance(line.CashAccountId, logContext)
                line.BookBalanceLoaded = True
                ' Difference is counted minus book, rounded to three places: counted 1000 against
                ' book 1200.5 gives -200.500, a shortage; counted 500 against book 450 gives
                ' +50.000, a surplus; equal values give zero with the no-difference label.
                line.Difference = Decimal.Round(line.ActualBalance - line.BookBalance, 3)
                If line.Difference < 0 Then
                    line.DifferenceType = "عجز"
                ElseIf line.Difference > 0 Then
                    line.DifferenceType = "فائض"
                Else
                    line.DifferenceType = "بدون فرق"
                End If
            End If
        Next

        Dim anyDifference = False
        For Each line In draft.Lines
            ' Differences of 0.001 or less count as zero here and in both journal builders, so all
            ' three agree on which lines are posted.
            If line IsNot Nothing AndAlso Math.Abs(line.Difference) > 0.001D Then
                anyDifference = True
                Exit For
            End If
        Next

        If Not anyDifference Then
            ' Nothing will be posted, so any saved session is dropped; a draft never saved has an
            ' empty SessionId and there is nothing to remove.
            If If(draft.SessionId, "") <> "" Then SilaAiSessionStore.RemovePendingPlan(draft.SessionId)
            Return SilaProcessResult.CreateSuccess(BuildComparisonMessage(draft) & vbCrLf & vbCrLf & "لا يوجد فرق يحتاج تسوية.", "", 0, "", "", "", "", "application/pdf")
        End If

        If draft.AdjustmentAccountId <= 0 Then
            Dim adjustmentAccounts = FindAdjustmentAccounts(logContext)
            ' One candidate, or a first candidate with the fixed name, is used directly; several
            ' are offered in a picker; none leads to creating the account.
            If adjustmentAccounts.Count = 1 OrElse (adjustmentAccounts.Count > 1 AndAlso IsStrongAdjustmentAccountMatch(adjustmentAccounts)) Then
                ApplyAdjustmentAccount(draft, adjustmentAccounts(0))
            ElseIf adjustmentAccounts.Count > 1 Then
                Dim adjustmentOptions = BuildAdjustmentOptions(adjustmentAccounts, logContext)
                Dim adjustmentSession = SaveDraftSession(chatId, draft, PendingAdjustmentAccount, adjustmentOptions)
                Dim adjustmentPicker = VelratoTelegramInlinePicker.BuildPicker(adjustmentSession.SessionId, PendingAdjustmentAccount, adjustmentOptions, logContext)
                Return SilaProcessResult.CreateNeedUserPick("اختر حساب عجز وفائض الخزينة:", adjustmentPicker, adjustmentSession)
            Else
                Return PrepareAdjustmentAccountCreation(chatId, draft, logContext)
            End If
        End If

        ' Every line is resolved and the adjustment account is known, so the balanced entry and
        ' its text preview go to VelratoJournalEntryService, which owns the rest of the posting
        ' flow.
        Dim journalDraft = BuildJournalDraftFromReconciliation(chatId, draft)
        Return VelratoJournalEntryService.StartAdvisorDraft(chatId, journalDraft, BuildComparisonAndJournalMessage(draft), False, logContext)
    End Function

    Private Shared Function BuildDraft(chatId As Long,
                                       text As String,
                                       logContext As SilaAiLogContext) As SilaCashReconciliationDraft
        ' OriginalText is kept so both the session record and the journal draft carry the user's
        ' wording.
        Dim draft As New SilaCashReconciliationDraft() With {
            .ChatId = chatId,
            .OriginalText = text
        }
        For Each line In ParsePhysicalBalances(text, logContext)
            draft.Lines.Add(line)
        Next
        Return draft
    End Function

    ''' <summary>
    ''' Tries two regex patterns in order and uses the second only if the first found nothing. The
    ''' first reads a name starting with the cash box word, lazily up to a balance word, then the
    ''' amount. The second reads a count or balance word, then the name, then the amount. For
    ''' "الخزينة الرئيسية رصيدها 1000 وخزينة المبيعات رصيدها 500", the first pattern yields two
    ''' lines, 1000 and 500.
    ''' </summary>
    Private Shared Function ParsePhysicalBalances(text As String,
                                                  logContext As SilaAiLogContext) As List(Of SilaCashReconciliationLineDraft)
        Dim result As New List(Of SilaCashReconciliationLineDraft)()
        ' Eastern digits become ASCII so amounts parse under the invariant culture, and CRLF
        ' breaks become spaces so one pattern can read across a multi-line message.
        Dim source = NormalizeDigits(If(text, "")).Replace(vbCrLf, " ")
        Dim warehouseWord = "(?:خزينة|خزينه)"
        Dim balanceWord = "(?:رصيدها|رصيد|فعليا|فعلياً|فعليه|جردها|جرد)"

        Dim patterns() As String = {
            "(?<name>(?:ال)?" & warehouseWord & "\s+.+?)\s+" & balanceWord & "\s*(?<amount>\d+(?:[,.]\d+)?)",
            "(?:جرد|رصيد)\s+(?<name>(?:ال)?" & warehouseWord & "\s+.+?)\s+(?<amount>\d+(?:[,.]\d+)?)"
        }

        For Each pattern In patterns
            For Each regexMatch As Match In Regex.Matches(source, pattern, RegexOptions.IgnoreCase)
                Dim name = CleanAccountText(regexMatch.Groups("name").Value)
                Dim amount = ParseAmountToken(regexMatch.Groups("amount").Value)
                ' Names that clean down to nothing are dropped.
                If name = "" OrElse amount < 0 Then Continue For
                ' A cash box named twice keeps only its first amount; names are compared after
                ' Arabic normalization, ignoring case.
                If result.Exists(Function(x) SameText(x.CashAccountText, name)) Then Continue For
                result.Add(New SilaCashReconciliationLineDraft() With {
                    .CashAccountText = name,
                    .ActualBalance = Decimal.Round(amount, 3)
                })
            Next
            If result.Count > 0 Then Exit For
        Next

        Return result
    End Function

    ''' <summary>
    ''' Searches the account tree for leaf cash accounts matching a typed name, returning at most 20
    ''' rows ordered best first. A row must contain the term in its name, code or any path level,
    ''' and must look like a cash box by its own name or by a path level. The score is 100 for an
    ''' exact name or code, 85 for a prefix, 70 for a contains match and 30 otherwise. A cash-box
    ''' name or cash-in-boxes parent adds 30, so an exact cash box scores 130.
    ''' </summary>
    Private Shared Function FindCashAccounts(term As String,
                                             logContext As SilaAiLogContext) As List(Of SilaJournalAccountInfo)
        Dim items As New List(Of SilaJournalAccountInfo)()
        Dim clean = CleanAccountText(term)
        ' A term that cleans to empty returns no candidates, which ContinueDraft turns into the
        ' "not found, type the name" prompt.
        If clean = "" Then Return items

        Dim childDeletedPredicate = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "child", "Del")
        Dim leafPredicate = "child.TreeParentID=t.TreeID"
        ' The soft-delete helper returns the literal "1 = 1" when it adds no real condition; only
        ' a real condition is added to the leaf test, so deleted children do not make a parent
        ' count as non-leaf.
        If childDeletedPredicate <> "1 = 1" Then leafPredicate &= " AND " & childDeletedPredicate
        ' A non-empty visibility condition limits results to tree nodes the current user may see.
        Dim visibilityCondition = SilaPermissionService.BuildCurrentTreeVisibilityCondition("t", logContext)

        Dim sql = "SELECT TOP 20 t.TreeID, t.TreeNum, t.TreeName," & vbCrLf &
                  "       COALESCE(NULLIF(v.TreeName_3,N''), NULLIF(v.TreeName_2,N''), NULLIF(v.TreeName_1,N''), N'') AS TreeParentName," & vbCrLf &
                  "       CASE WHEN EXISTS (SELECT 1 FROM TblTree child WITH (NOLOCK) WHERE " & leafPredicate & ") THEN 0 ELSE 1 END AS IsLeaf," & vbCrLf &
                  "       CASE" & vbCrLf &
                  "         WHEN t.TreeName=@term OR t.TreeNum=@term THEN 100" & vbCrLf &
                  "         WHEN t.TreeName LIKE @prefix THEN 85" & vbCrLf &
                  "         WHEN t.TreeName LIKE @contains THEN 70" & vbCrLf &
                  "         ELSE 30" & vbCrLf &
                  "       END +" & vbCrLf &
                  "       CASE WHEN ISNULL(v.TreeName_3,N'') LIKE N'%النقدية بالخزائن%' OR ISNULL(v.TreeName_2,N'') LIKE N'%النقدية بالخزائن%' OR t.TreeName LIKE N'%خزينة%' THEN 30 ELSE 0 END AS MatchScore" & vbCrLf &
                  "FROM TblTree t WITH (NOLOCK)" & vbCrLf &
                  "LEFT JOIN ViewTree v WITH (NOLOCK) ON v.TreeID=t.TreeID" & vbCrLf &
                  "WHERE " & SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "t", "Del") & vbCrLf &
                  "  AND (t.TreeName LIKE @contains OR t.TreeNum LIKE @contains OR ISNULL(v.TreeName_1,N'') LIKE @contains OR ISNULL(v.TreeName_2,N'') LIKE @contains OR ISNULL(v.TreeName_3,N'') LIKE @contains)" & vbCrLf &
                  "  AND (" & vbLf &
                  "      t.TreeName LIKE N'%خزينة%'" & vbLf &
                  "      OR ISNULL(v.TreeName_1,N'') LIKE N'%النقدية بالخزائن%'" & vbLf &
                  "      OR ISNULL(v.TreeName_2,N'') LIKE N'%النقدية بالخزائن%'" & vbLf &
                  "      OR ISNULL(v.TreeName_3,N'') LIKE N'%النقدية بالخزائن%'" & vbLf &
                  "  )"

        If visibilityCondition <> "" Then
            sql &= vbCrLf & "  AND " & visibilityCondition
        End If

        sql &= vbCrLf & "ORDER BY MatchScore DESC, t.TreeNum, t.TreeName"

        ' The typed term reaches SQL only through NVarChar(250) parameters, in exact, prefix and
        ' contains forms.
        Dim table = SilaSqlExecutor.ExecuteLookup(sql,
                                                  New SqlParameter() {
                                                      New SqlParameter("@term", SqlDbType.NVarChar, 250) With {.Value = clean},
                                                      New SqlParameter("@prefix", SqlDbType.NVarChar, 250) With {.Value = clean & "%"},
                                                      New SqlParameter("@contains", SqlDbType.NVarChar, 250) With {.Value = "%" & clean & "%"}
                                                  },
                                                  logContext)

        For Each row As DataRow In table.Rows
            Dim account = ToJournalAccount(row)
            ' Non-leaf rows are dropped after TOP 20, so fewer than 20 accounts can come back even
            ' when more leaves exist.
            If account Is Nothing OrElse account.TreeId <= 0 OrElse Not account.IsLeaf Then Continue For
            items.Add(account)
        Next
        Return items
    End Function

    ''' <summary>
    ''' Looks up leaf accounts whose names look like a cash shortage/surplus or cash difference
    ''' account, with no user input. The exact fixed name scores 120, shortage-surplus-cash-box
    ''' names 105, cash-difference names 90, fund-difference names 85, shortage-or-surplus-cash-box
    ''' names 80, and anything else 20. The first item is therefore the closest name, ties broken by
    ''' code and then name.
    ''' </summary>
    Private Shared Function FindAdjustmentAccounts(logContext As SilaAiLogContext) As List(Of SilaJournalAccountInfo)
        Dim items As New List(Of SilaJournalAccountInfo)()
        Dim childDeletedPredicate = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "child", "Del")
        Dim leafPredicate = "child.TreeParentID=t.TreeID"
        If childDeletedPredicate <> "1 = 1" Then leafPredicate &= " AND " & childDeletedPredicate
        Dim visibilityCondition = SilaPermissionService.BuildCurrentTreeVisibilityCondition("t", logContext)

        Dim sql = "SELECT TOP 20 t.TreeID, t.TreeNum, t.TreeName," & vbCrLf &
                  "       COALESCE(NULLIF(v.TreeName_3,N''), NULLIF(v.TreeName_2,N''), NULLIF(v.TreeName_1,N''), N'') AS TreeParentName," & vbCrLf &
                  "       CASE WHEN EXISTS (SELECT 1 FROM TblTree child WITH (NOLOCK) WHERE " & leafPredicate & ") THEN 0 ELSE 1 END AS IsLeaf," & vbCrLf &
                  "       CASE" & vbCrLf &
                  "         WHEN t.TreeName=N'عجز وفائض الخزينة' THEN 120" & vbCrLf &
                  "         WHEN t.TreeName LIKE N'%عجز%فائض%خزينة%' THEN 105" & vbCrLf &
                  "         WHEN t.TreeName LIKE N'%فروقات%نقدية%' THEN 90" & vbCrLf &
                  "         WHEN t.TreeName LIKE N'%فروقات%صندوق%' THEN 85" & vbCrLf &
                  "         WHEN t.TreeName LIKE N'%عجز%خزينة%' OR t.TreeName LIKE N'%فائض%خزينة%' THEN 80" & vbCrLf &
                  "         ELSE 20" & vbCrLf &
                  "       END AS MatchScore" & vbCrLf &
                  "FROM TblTree t WITH (NOLOCK)" & vbCrLf &
                  "LEFT JOIN ViewTree v WITH (NOLOCK) ON v.TreeID=t.TreeID" & vbCrLf &
                  "WHERE " & SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "t", "Del") & vbCrLf &
                  "  AND (" & vbCrLf &
                  "      t.TreeName LIKE N'%عجز%فائض%خزينة%' OR" & vbCrLf &
                  "      t.TreeName LIKE N'%عجز%خزينة%' OR" & vbCrLf &
                  "      t.TreeName LIKE N'%فائض%خزينة%' OR" & vbCrLf &
                  "      t.TreeName LIKE N'%فروقات%نقدية%' OR" & vbCrLf &
                  "      t.TreeName LIKE N'%فروقات%الصندوق%' OR" & vbCrLf &
                  "      t.TreeName LIKE N'%فروقات%صندوق%'" & vbCrLf &
                  "  )"

        If visibilityCondition <> "" Then
            sql &= vbCrLf & "  AND " & visibilityCondition
        End If

        sql &= vbCrLf & "ORDER BY MatchScore DESC, t.TreeNum, t.TreeName"

        Dim table = SilaSqlExecutor.ExecuteLookup(sql, Nothing, logContext)
        For Each row As DataRow In table.Rows
            Dim account = ToJournalAccount(row)
            If account Is Nothing OrElse account.TreeId <= 0 OrElse Not account.IsLeaf Then Continue For
            items.Add(account)
        Next
        Return items
    End Function

    ''' <summary>
    ''' Reloads one account by id with the same parent-name and leaf columns as the searches; a
    ''' non-positive id or no row returns Nothing.
    ''' </summary>
    Private Shared Function LoadAccountById(treeId As Integer,
                                            logContext As SilaAiLogContext) As SilaJournalAccountInfo
        If treeId <= 0 Then Return Nothing

        Dim childDeletedPredicate = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "child", "Del")
        Dim leafPredicate = "child.TreeParentID=t.TreeID"
        If childDeletedPredicate <> "1 = 1" Then leafPredicate &= " AND " & childDeletedPredicate

        Dim sql = "SELECT TOP 1 t.TreeID, t.TreeNum, t.TreeName," & vbCrLf &
                  "       COALESCE(NULLIF(v.TreeName_3,N''), NULLIF(v.TreeName_2,N''), NULLIF(v.TreeName_1,N''), N'') AS TreeParentName," & vbCrLf &
                  "       CASE WHEN EXISTS (SELECT 1 FROM TblTree child WITH (NOLOCK) WHERE " & leafPredicate & ") THEN 0 ELSE 1 END AS IsLeaf" & vbCrLf &
                  "FROM TblTree t WITH (NOLOCK)" & vbCrLf &
                  "LEFT JOIN ViewTree v WITH (NOLOCK) ON v.TreeID=t.TreeID" & vbCrLf &
                  "WHERE " & SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "t", "Del") & vbCrLf &
                  "  AND t.TreeID=@tree_id"

        Dim table = SilaSqlExecutor.ExecuteLookup(sql, New SqlParameter() {New SqlParameter("@tree_id", SqlDbType.Int) With {.Value = treeId}}, logContext)
        If table.Rows.Count = 0 Then Return Nothing
        Return ToJournalAccount(table.Rows(0))
    End Function

    ''' <summary>
    ''' Book balance is SUM(ma-da) over the account's TblQaid rows. Rows with QaidID 0, DocumentWait
    ''' 1 or Del 1 are left out, and an account with no rows gets 0.
    ''' </summary>
    Private Shared Function LoadBookBalance(treeId As Integer,
                                            logContext As SilaAiLogContext) As Decimal
        Dim table = SilaSqlExecutor.ExecuteLookup("SELECT ISNULL(SUM(ma-da),0) AS TreeMelsavel" & vbCrLf &
                                                  "FROM TblQaid WITH (NOLOCK)" & vbCrLf &
                                                  "WHERE QaidID<>0" & vbCrLf &
                                                  "  AND TreeID=@tree_id" & vbCrLf &
                                                  "  AND ISNULL(DocumentWait,0)<>1" & vbCrLf &
                                                  "  AND ISNULL(Del,0)<>1",
                                                  New SqlParameter() {New SqlParameter("@tree_id", SqlDbType.Int) With {.Value = treeId}},
                                                  logContext)

        Dim balance As Decimal = 0D
        If table.Rows.Count > 0 Then
            ' The value goes through an invariant string and TryParse, so an unparsable value
            ' leaves the balance at 0.
            Decimal.TryParse(Convert.ToString(table.Rows(0)("TreeMelsavel"), CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, balance)
        End If
        Return Decimal.Round(balance, 3)
    End Function

    ''' <summary>
    ''' Used when no adjustment account exists. Without create permission or with no suggested
    ''' parent, the flow stops with an explanation. A single parent goes straight to the
    ''' confirmation; several are offered in a picker.
    ''' </summary>
    Private Shared Function PrepareAdjustmentAccountCreation(chatId As Long,
                                                             draft As SilaCashReconciliationDraft,
                                                             logContext As SilaAiLogContext) As SilaProcessResult
        If Not SilaAccountEntryService.CanCreateAccounts(logContext) Then
            Return SilaProcessResult.CreateFailure("لم أجد حساب عجز وفائض الخزينة، ولا تملك صلاحية إنشاء حساب جديد في دليل الحسابات.", "")
        End If

        Dim parents = SilaAccountEntryService.FindSuggestedParents(logContext)
        If parents.Count = 0 Then
            Return SilaProcessResult.CreateFailure("لم أجد حساب عجز وفائض الخزينة، ولم أجد حساباً أباً مناسباً لإنشائه. أنشئ الحساب من دليل الحسابات ثم أعد الطلب.", "")
        End If

        If parents.Count = 1 Then
            draft.AccountCreateParentId = parents(0).TreeId
            draft.AccountCreateParentName = BuildParentDisplay(parents(0))
            Return ShowAccountCreateConfirmation(chatId, draft, logContext)
        End If

        Dim parentOptions = BuildParentOptions(parents)
        Dim parentSession = SaveDraftSession(chatId, draft, PendingParentAccount, parentOptions)
        Dim parentPicker = VelratoTelegramInlinePicker.BuildPicker(parentSession.SessionId, PendingParentAccount, parentOptions, logContext)
        Return SilaProcessResult.CreateNeedUserPick("اختر الحساب الأب لإنشاء حساب عجز وفائض الخزينة:", parentPicker, parentSession)
    End Function

    ''' <summary>
    ''' Re-shows the parent picker when a confirmation arrives with no parent chosen.
    ''' </summary>
    Private Shared Function ShowParentSelection(chatId As Long,
                                                draft As SilaCashReconciliationDraft,
                                                logContext As SilaAiLogContext) As SilaProcessResult
        Dim parentOptions = BuildParentOptions(SilaAccountEntryService.FindSuggestedParents(logContext))
        Dim parentSession = SaveDraftSession(chatId, draft, PendingParentAccount, parentOptions)
        Dim parentPicker = VelratoTelegramInlinePicker.BuildPicker(parentSession.SessionId, PendingParentAccount, parentOptions, logContext)
        Return SilaProcessResult.CreateNeedUserPick("اختر الحساب الأب لإنشاء حساب عجز وفائض الخزينة:", parentPicker, parentSession)
    End Function

    ''' <summary>
    ''' The session is saved before the buttons are built because its id is embedded in each
    ''' button's callback data. The data uses the action|sessionId|stage|0 shape that
    ''' ProcessCashCallback requires.
    ''' </summary>
    Private Shared Function ShowAccountCreateConfirmation(chatId As Long,
                                                          draft As SilaCashReconciliationDraft,
                                                          logContext As SilaAiLogContext) As SilaProcessResult
        Dim session = SaveDraftSession(chatId, draft, PendingAccountCreateConfirm, Nothing)
        Dim buttonsList As New List(Of InlineKeyboardButton())
        buttonsList.Add(New InlineKeyboardButton() {
            VelratoTelegramInlinePicker.BuildCallbackButton("تأكيد إنشاء الحساب",
                                                         "cash_create_account|" & session.SessionId & "|" & PendingAccountCreateConfirm & "|0",
                                                         logContext)
        })
        buttonsList.Add(New InlineKeyboardButton() {
            VelratoTelegramInlinePicker.BuildCallbackButton("اختيار حساب أب آخر",
                                                         "cash_choose_parent|" & session.SessionId & "|" & PendingAccountCreateConfirm & "|0",
                                                         logContext)
        })
        buttonsList.Add(New InlineKeyboardButton() {
            VelratoTelegramInlinePicker.BuildCallbackButton("إلغاء",
                                                         "cash_cancel|" & session.SessionId & "|" & PendingAccountCreateConfirm & "|0",
                                                         logContext)
        })
        Dim buttons = buttonsList
        ' Each button sits in its own row because every array added to the list becomes one
        ' keyboard row.
        Dim markup As InlineKeyboardMarkup = New InlineKeyboardMarkup(buttons)

        Dim sb As New StringBuilder()
        sb.AppendLine("سيتم إنشاء حساب جديد في دليل الحسابات:")
        sb.AppendLine()
        sb.AppendLine("الاسم:")
        sb.AppendLine("عجز وفائض الخزينة")
        sb.AppendLine()
        sb.AppendLine("الحساب الأب:")
        sb.AppendLine(If(draft.AccountCreateParentName, ""))
        sb.AppendLine()
        sb.AppendLine("النوع: حساب تحليلي")
        sb.AppendLine("الطبيعة: مدين ودائن حسب منطق SILA الافتراضي عند عدم تحديد الطبيعة")
        sb.AppendLine()
        sb.AppendLine("هل تريد إنشاء الحساب واستخدامه في قيد التسوية؟")

        Return SilaProcessResult.CreateNeedUserPick(sb.ToString().Trim(), markup, session)
    End Function

    ''' <summary>
    ''' Emits two lines for each cash box whose difference is over 0.001. A shortage debits the
    ''' adjustment account and credits the cash box; a surplus debits the cash box and credits the
    ''' adjustment account. For -200.5 this gives adjustment debit 200.500 and cash box credit
    ''' 200.500, so the entry balances by construction.
    ''' </summary>
    Private Shared Function BuildJournalDraftFromReconciliation(chatId As Long,
                                                                draft As SilaCashReconciliationDraft) As SilaJournalEntryDraft
        Dim journal As New SilaJournalEntryDraft() With {
            .ChatId = chatId,
            .OriginalText = draft.OriginalText,
            .Note = "قيد تسوية عجز وفائض الخزائن"
        }

        For Each line In draft.Lines
            If line Is Nothing Then Continue For
            If Math.Abs(line.Difference) <= 0.001D Then Continue For
            Dim amount = Decimal.Round(Math.Abs(line.Difference), 3)
            If line.Difference < 0 Then
                journal.Lines.Add(BuildJournalLine("debit", draft.AdjustmentAccountId, draft.AdjustmentAccountCode, draft.AdjustmentAccountName, draft.AdjustmentAccountParentName, amount, journal.Note))
                journal.Lines.Add(BuildJournalLine("credit", line.CashAccountId, line.CashAccountCode, line.CashAccountName, line.CashAccountParentName, amount, journal.Note))
            Else
                journal.Lines.Add(BuildJournalLine("debit", line.CashAccountId, line.CashAccountCode, line.CashAccountName, line.CashAccountParentName, amount, journal.Note))
                journal.Lines.Add(BuildJournalLine("credit", draft.AdjustmentAccountId, draft.AdjustmentAccountCode, draft.AdjustmentAccountName, draft.AdjustmentAccountParentName, amount, journal.Note))
            End If
        Next

        Return journal
    End Function

    ''' <summary>
    ''' AccountText carries the resolved name, so the journal service gets readable text alongside
    ''' the id.
    ''' </summary>
    Private Shared Function BuildJournalLine(side As String,
                                             accountId As Integer,
                                             accountCode As String,
                                             accountName As String,
                                             parentName As String,
                                             amount As Decimal,
                                             note As String) As SilaJournalEntryLineDraft
        Return New SilaJournalEntryLineDraft() With {
            .Side = side,
            .AccountId = accountId,
            .AccountCode = accountCode,
            .AccountName = accountName,
            .AccountParentName = parentName,
            .AccountText = accountName,
            .Amount = amount,
            .Note = note
        }
    End Function

    Private Shared Function BuildComparisonAndJournalMessage(draft As SilaCashReconciliationDraft) As String
        Return BuildComparisonMessage(draft) & vbCrLf & vbCrLf & BuildJournalPreview(draft)
    End Function

    ''' <summary>
    ''' Entries are numbered by their position in Lines. The difference is printed without its sign,
    ''' and the shortage/surplus label carries the direction.
    ''' </summary>
    Private Shared Function BuildComparisonMessage(draft As SilaCashReconciliationDraft) As String
        Dim sb As New StringBuilder()
        sb.AppendLine("وجدت فروقات خزائن:")
        sb.AppendLine()
        For i = 0 To draft.Lines.Count - 1
            Dim line = draft.Lines(i)
            If line Is Nothing Then Continue For
            sb.AppendLine((i + 1).ToString(CultureInfo.InvariantCulture) & ". " & BuildAccountDisplay(line.CashAccountParentName, line.CashAccountCode, line.CashAccountName))
            sb.AppendLine("الرصيد الدفتري: " & line.BookBalance.ToString("0.000", CultureInfo.InvariantCulture))
            sb.AppendLine("الرصيد الفعلي: " & line.ActualBalance.ToString("0.000", CultureInfo.InvariantCulture))
            sb.AppendLine("الفرق: " & Math.Abs(line.Difference).ToString("0.000", CultureInfo.InvariantCulture))
            sb.AppendLine("النوع: " & line.DifferenceType)
            sb.AppendLine()
        Next
        Return sb.ToString().Trim()
    End Function

    ''' <summary>
    ''' Mirrors BuildJournalDraftFromReconciliation line for line, with the same skip threshold and
    ''' debit/credit choice, so the preview matches what is built. Both totals add the same amounts
    ''' and are always equal.
    ''' </summary>
    Private Shared Function BuildJournalPreview(draft As SilaCashReconciliationDraft) As String
        Dim sb As New StringBuilder()
        Dim totalDebit As Decimal = 0D
        Dim totalCredit As Decimal = 0D
        sb.AppendLine("القيد المقترح:")
        For Each line In draft.Lines
            If line Is Nothing Then Continue For
            If Math.Abs(line.Difference) <= 0.001D Then Continue For
            Dim amount = Math.Abs(line.Difference)
            Dim amountText = amount.ToString("0.000", CultureInfo.InvariantCulture)
            Dim adjustmentText = BuildAccountDisplay(draft.AdjustmentAccountParentName, draft.AdjustmentAccountCode, draft.AdjustmentAccountName)
            Dim cashText = BuildAccountDisplay(line.CashAccountParentName, line.CashAccountCode, line.CashAccountName)
            If line.Difference < 0 Then
                sb.AppendLine("مدين: " & adjustmentText & " " & amountText)
                sb.AppendLine("دائن: " & cashText & " " & amountText)
            Else
                sb.AppendLine("مدين: " & cashText & " " & amountText)
                sb.AppendLine("دائن: " & adjustmentText & " " & amountText)
            End If
            totalDebit += amount
            totalCredit += amount
        Next
        sb.AppendLine()
        sb.AppendLine("الإجمالي:")
        sb.AppendLine("مدين: " & totalDebit.ToString("0.000", CultureInfo.InvariantCulture))
        sb.AppendLine("دائن: " & totalCredit.ToString("0.000", CultureInfo.InvariantCulture))
        Return sb.ToString().Trim()
    End Function

    ''' <summary>
    ''' Each option's Payload is the draft line index as an invariant string, which ProcessDraftPick
    ''' reads back to know which cash box the choice belongs to.
    ''' </summary>
    Private Shared Function BuildCashAccountOptions(accounts As List(Of SilaJournalAccountInfo),
                                                    lineIndex As Integer,
                                                    logContext As SilaAiLogContext) As List(Of VelratoSuggestionOption)
        Dim options As New List(Of VelratoSuggestionOption)()
        For Each account In If(accounts, New List(Of SilaJournalAccountInfo)())
            Dim label = BuildAccountDisplay(account.TreeParentName, account.TreeNum, account.TreeName)
            options.Add(New VelratoSuggestionOption() With {
                .EntityType = PendingCashAccount,
                .EntityId = account.TreeId,
                .Label = label,
                .Payload = lineIndex.ToString(CultureInfo.InvariantCulture),
                .MatchMode = "cash_account"
            })
        Next
        Return options
    End Function

    Private Shared Function BuildAdjustmentOptions(accounts As List(Of SilaJournalAccountInfo),
                                                   logContext As SilaAiLogContext) As List(Of VelratoSuggestionOption)
        Dim options As New List(Of VelratoSuggestionOption)()
        For Each account In If(accounts, New List(Of SilaJournalAccountInfo)())
            options.Add(New VelratoSuggestionOption() With {
                .EntityType = PendingAdjustmentAccount,
                .EntityId = account.TreeId,
                .Label = BuildAccountDisplay(account.TreeParentName, account.TreeNum, account.TreeName),
                .MatchMode = "adjustment_account"
            })
        Next
        Return options
    End Function

    Private Shared Function BuildParentOptions(parents As List(Of SilaAccountParentInfo)) As List(Of VelratoSuggestionOption)
        Dim options As New List(Of VelratoSuggestionOption)()
        For Each parent In If(parents, New List(Of SilaAccountParentInfo)())
            options.Add(New VelratoSuggestionOption() With {
                .EntityType = PendingParentAccount,
                .EntityId = parent.TreeId,
                .Label = BuildParentDisplay(parent),
                .MatchMode = "account_parent"
            })
        Next
        Return options
    End Function

    Private Shared Function BuildParentDisplay(parent As SilaAccountParentInfo) As String
        If parent Is Nothing Then Return ""
        Return BuildAccountDisplay(parent.ParentName, parent.TreeNum, parent.TreeName)
    End Function

    ''' <summary>
    ''' Display text examples: parent P, code 101 and name N give "P - 101 N"; no parent gives "101
    ''' - N"; only a name gives "N"; only a code gives "101".
    ''' </summary>
    Private Shared Function BuildAccountDisplay(parentName As String,
                                                accountCode As String,
                                                accountName As String) As String
        Dim text = ((If(accountCode, "")).Trim() & " " & (If(accountName, "")).Trim()).Trim()
        Dim firstPart = (If(parentName, "")).Trim()
        If firstPart <> "" AndAlso text <> "" Then Return firstPart & " - " & text
        If (If(accountCode, "")).Trim() <> "" AndAlso (If(accountName, "")).Trim() <> "" Then Return (If(accountCode, "")).Trim() & " - " & (If(accountName, "")).Trim()
        Return If(text <> "", text, (If(accountName, "")).Trim())
    End Function

    ''' <summary>
    ''' The 12-character id is created once and stored on the draft before serializing, so the JSON
    ''' carries it and every later stage saves under the same id. Each save gives the session
    ''' another 15 minutes from local time.
    ''' </summary>
    Private Shared Function SaveDraftSession(chatId As Long,
                                             draft As SilaCashReconciliationDraft,
                                             pendingEntityType As String,
                                             options As List(Of VelratoSuggestionOption)) As SilaPendingPlanSession
        If draft.SessionId = "" Then draft.SessionId = Guid.NewGuid().ToString("N").Substring(0, 12)
        Dim session As New SilaPendingPlanSession() With {
            .SessionId = draft.SessionId,
            .ChatId = chatId,
            .UserText = draft.OriginalText,
            .PendingPlanJson = JsonConvert.SerializeObject(draft),
            .PendingEntityType = pendingEntityType,
            .CreatedAt = DateTime.Now,
            .ExpiresAt = DateTime.Now.AddMinutes(15)
        }
        ' A null options list is stored as an empty one.
        session.Options = If(options, New List(Of VelratoSuggestionOption)())
        SilaAiSessionStore.SavePendingPlan(session)
        Return session
    End Function

    ''' <summary>
    ''' Malformed JSON yields Nothing, which every caller treats as a lost draft.
    ''' </summary>
    Private Shared Function DeserializeDraft(json As String) As SilaCashReconciliationDraft
        Try
            Return JsonConvert.DeserializeObject(Of SilaCashReconciliationDraft)(If(json, ""))
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies the resolved account onto the line and replaces the typed text with the account name;
    ''' the balance flag is left as it is.
    ''' </summary>
    Private Shared Sub ApplyCashAccount(line As SilaCashReconciliationLineDraft,
                                        account As SilaJournalAccountInfo)
        If line Is Nothing OrElse account Is Nothing Then Return
        line.CashAccountId = account.TreeId
        line.CashAccountCode = account.TreeNum
        line.CashAccountName = account.TreeName
        line.CashAccountParentName = account.TreeParentName
        line.CashAccountText = account.TreeName
    End Sub

    Private Shared Sub ApplyAdjustmentAccount(draft As SilaCashReconciliationDraft,
                                              account As SilaJournalAccountInfo)
        If draft Is Nothing OrElse account Is Nothing Then Return
        draft.AdjustmentAccountId = account.TreeId
        draft.AdjustmentAccountCode = account.TreeNum
        draft.AdjustmentAccountName = account.TreeName
        draft.AdjustmentAccountParentName = account.TreeParentName
    End Sub

    ''' <summary>
    ''' Missing or null columns become 0 or an empty string, so a row without TreeID fails the
    ''' TreeId &lt;= 0 check in the searches.
    ''' </summary>
    Private Shared Function ToJournalAccount(row As DataRow) As SilaJournalAccountInfo
        Return New SilaJournalAccountInfo() With {
            .TreeId = SafeRowInt(row, "TreeID"),
            .TreeNum = SafeRowString(row, "TreeNum"),
            .TreeName = SafeRowString(row, "TreeName"),
            .TreeParentName = SafeRowString(row, "TreeParentName"),
            .IsLeaf = SafeRowInt(row, "IsLeaf") <> 0
        }
    End Function

    ''' <summary>
    ''' Only the first, highest-scored candidate is compared, by exact equality after Arabic
    ''' normalization of its name or its code.
    ''' </summary>
    Private Shared Function IsStrongSingleAccountMatch(term As String,
                                                       matches As List(Of SilaJournalAccountInfo)) As Boolean
        If matches Is Nothing OrElse matches.Count = 0 Then Return False
        Dim normalizedTerm = VelratoCanonicalTerms.NormalizeArabic(If(term, "")).Trim()
        If normalizedTerm = "" Then Return False
        Dim candidateName = VelratoCanonicalTerms.NormalizeArabic(matches(0).TreeName)
        Dim candidateCode = VelratoCanonicalTerms.NormalizeArabic(matches(0).TreeNum)
        Return candidateName = normalizedTerm OrElse candidateCode = normalizedTerm
    End Function

    ''' <summary>
    ''' True when the top candidate has the fixed account name after normalization, or when there is
    ''' only one candidate.
    ''' </summary>
    Private Shared Function IsStrongAdjustmentAccountMatch(matches As List(Of SilaJournalAccountInfo)) As Boolean
        If matches Is Nothing OrElse matches.Count = 0 Then Return False
        Return VelratoCanonicalTerms.NormalizeArabic(matches(0).TreeName) = VelratoCanonicalTerms.NormalizeArabic("عجز وفائض الخزينة") OrElse matches.Count = 1
    End Function

    ''' <summary>
    ''' Needs both a cash box word and a balance, count or shortage/surplus word; "جرد الخزينة 500"
    ''' passes.
    ''' </summary>
    Private Shared Function LooksLikeCashReconciliation(normalizedText As String) As Boolean
        Dim text = If(normalizedText, "")
        Return ContainsAnyLiteral(text, {"خزينة", "خزينه", "الخزائن", "الخزاين", "الصندوق", "صندوق"}) AndAlso
               ContainsAnyLiteral(text, {"رصيد", "جرد", "فعلي", "فعليا", "عجز", "فائض", "فايض", "تسوية", "تسويه", "فروقات"})
    End Function

    ''' <summary>
    ''' Needs both an entry or adjustment word and a cash box or shortage/surplus word. "جرد الخزينة
    ''' 500" fails, so it gets the clarifying question rather than a draft.
    ''' </summary>
    Private Shared Function HasExplicitCashReconciliationIntent(normalizedText As String) As Boolean
        Dim text = If(normalizedText, "")
        Return ContainsAnyLiteral(text, {"قيد", "قيود", "تسوية", "تسويه", "سوي", "سوّي"}) AndAlso
               ContainsAnyLiteral(text, {"خزينة", "خزينه", "الخزائن", "الخزاين", "عجز", "فائض", "فايض"})
    End Function

    ''' <summary>
    ''' Plain substring tests, case-sensitive, skipping null or empty keywords; the first hit
    ''' returns True.
    ''' </summary>
    Private Shared Function ContainsAnyLiteral(text As String, values As IEnumerable(Of String)) As Boolean
        Dim source = If(text, "")
        For Each value In If(values, Array.Empty(Of String)())
            If value IsNot Nothing AndAlso value <> "" AndAlso source.Contains(value) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Requires a current authenticated session holding the BarQaidMaly permission.
    ''' </summary>
    Private Shared Function CanUseJournal(logContext As SilaAiLogContext) As Boolean
        Dim session As SilaTelegramAuthSession = Nothing
        If Not SilaPermissionService.TryGetCurrentSession(session, logContext) Then Return False
        Return SilaPermissionService.HasPermission(session, "BarQaidMaly")
    End Function

    ''' <summary>
    ''' Removes account and balance words wherever they appear, even inside longer words, then
    ''' leading "و" or commas, then extra spaces. "وخزينة المبيعات" becomes "خزينة المبيعات".
    ''' </summary>
    Private Shared Function CleanAccountText(text As String) As String
        Dim value = NormalizeDigits(If(text, "")).Trim()
        value = Regex.Replace(value, "(حساب|الحساب|رصيدها|رصيد|فعليا|فعلياً|جردها|جرد)", " ", RegexOptions.IgnoreCase)
        value = Regex.Replace(value, "^(و|،|,)+", " ", RegexOptions.IgnoreCase)
        value = Regex.Replace(value, "\s+", " ").Trim()
        Return value
    End Function

    ''' <summary>
    ''' Maps Arabic-Indic and Extended Arabic-Indic digits by position to ASCII, so "١٢٥" becomes
    ''' "125".
    ''' </summary>
    Private Shared Function NormalizeDigits(value As String) As String
        Dim result = If(value, "")
        Dim arabicDigits = "٠١٢٣٤٥٦٧٨٩"
        Dim persianDigits = "۰۱۲۳۴۵۶۷۸۹"
        For i = 0 To 9
            result = result.Replace(arabicDigits(i), ChrW(AscW("0"c) + i))
            result = result.Replace(persianDigits(i), ChrW(AscW("0"c) + i))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Commas are removed before parsing, so "1,250" reads as 1250; text that still fails to parse
    ''' gives 0.
    ''' </summary>
    Private Shared Function ParseAmountToken(token As String) As Decimal
        Dim amountText = NormalizeDigits(If(token, "")).Replace(",", "").Trim()
        Dim amount As Decimal = 0D
        Decimal.TryParse(amountText, NumberStyles.Any, CultureInfo.InvariantCulture, amount)
        Return amount
    End Function

    ''' <summary>
    ''' Null-tolerant comparison after Arabic normalization and trimming, ignoring case.
    ''' </summary>
    Private Shared Function SameText(first As String, second As String) As Boolean
        Return String.Equals(VelratoCanonicalTerms.NormalizeArabic(If(first, "")).Trim(),
                             VelratoCanonicalTerms.NormalizeArabic(If(second, "")).Trim(),
                             StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Substring check, so any message containing a cancel word cancels the draft.
    ''' </summary>
    Private Shared Function IsCancelText(value As String) As Boolean
        Dim text = VelratoCanonicalTerms.NormalizeArabic(If(value, "")).ToLowerInvariant()
        Return text.Contains("الغاء") OrElse text.Contains("إلغاء") OrElse text.Contains("cancel")
    End Function

    ''' <summary>
    ''' Finds the saved option whose id and entity type (case-insensitive) match the pick; returns
    ''' Nothing if the session holds no options.
    ''' </summary>
    Private Shared Function FindOption(pending As SilaPendingPlanSession,
                                       entityType As String,
                                       entityId As Integer) As VelratoSuggestionOption
        If pending Is Nothing OrElse pending.Options Is Nothing Then Return Nothing
        For Each [option] In pending.Options
            If [option] Is Nothing Then Continue For
            If [option].EntityId = entityId AndAlso String.Equals([option].EntityType, entityType, StringComparison.OrdinalIgnoreCase) Then Return [option]
        Next
        Return Nothing
    End Function

    Private Shared Function SafeToInt(value As String, defaultValue As Integer) As Integer
        Dim result = defaultValue
        Integer.TryParse(If(value, ""), NumberStyles.Any, CultureInfo.InvariantCulture, result)
        Return result
    End Function

    ''' <summary>
    ''' Returns an empty string for a null row, missing column, DBNull or any conversion error, and
    ''' trims the value otherwise.
    ''' </summary>
    Private Shared Function SafeRowString(row As DataRow,
                                          columnName As String) As String
        Try
            If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row(columnName) Is DBNull.Value Then Return ""
            Return Convert.ToString(row(columnName), CultureInfo.InvariantCulture).Trim()
        Catch
            Return ""
        End Try
    End Function

    Private Shared Function SafeRowInt(row As DataRow,
                                       columnName As String) As Integer
        Dim result = 0
        Integer.TryParse(SafeRowString(row, columnName), NumberStyles.Any, CultureInfo.InvariantCulture, result)
        Return result
    End Function
End Class
