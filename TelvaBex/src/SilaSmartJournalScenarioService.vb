' Turns chat requests to write off customer debts into draft compound journal entries, and handles
' the account-choice steps that such a request can trigger. TryBuildProposal screens the text,
' then BuildBadDebtWriteOffProposal collects accounts either by a balance threshold or by names.
' Each account is resolved through ledger SQL lookups and scored, and the resulting debit line and
' per-customer credit lines become a draft. When a name matches several accounts, the draft
' settings are saved as a pending session with an inline keyboard. ProcessCallback (button tap) or
' TryResumePendingText (typed name) later reads that session back and finishes the draft through
' VelratoJournalEntryService.StartAdvisorDraft.
Option Strict On
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json

Friend NotInheritable Class SilaSmartJournalScenarioService
    ''' <summary>
    ''' Threshold mode asks SQL for one row more than this cap, so getting 26 rows shows the cap was
    ''' exceeded without counting every matching account.
    ''' </summary>
    Private Const MaxAutoWriteOffAccounts As Integer = 25
    ''' <summary>
    ''' Serves as the entity type on options and on the pending session; TryResumePendingText uses
    ''' it to recognise sessions owned by this class.
    ''' </summary>
    Private Const PendingBadDebtAccount As String = "smart_journal_bad_debt_account"
    ''' <summary>
    ''' First segment of callback data; it must match the literal "smjbd" prefix that
    ''' BuildBadDebtAccountPicker writes into buttons.
    ''' </summary>
    Private Const CallbackBadDebt As String = "smjbd"
    ''' <summary>
    ''' Builds "L1 &gt; L2 &gt; ... &gt; Name" from the five view levels, skipping empty or null
    ''' levels because NULLIF turns them to NULL and ISNULL drops the separator. With only levels 1
    ''' and 2 set, the result is "L1 &gt; L2 &gt; Name". The trailing comma means another column
    ''' must always follow it in the SELECT list.
    ''' </summary>
    Private Shared ReadOnly HierarchyPathSelectSql As String = "       ISNULL(NULLIF(v.TreeName_1,N'') + N' > ', N'') + ISNULL(NULLIF(v.TreeName_2,N'') + N' > ', N'') + ISNULL(NULLIF(v.TreeName_3,N'') + N' > ', N'') + ISNULL(NULLIF(v.TreeName_4,N'') + N' > ', N'') + ISNULL(NULLIF(v.TreeName_5,N'') + N' > ', N'') + ISNULL(t.TreeName,N'') AS HierarchyPath,"

    ''' <summary>
    ''' Private constructor: every member is Shared, so the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Matches only the prefix segment, trimmed and case-insensitive; the full callback payload
    ''' still has to be split by ProcessCallback.
    ''' </summary>
    Public Shared Function IsCallbackAction(actionName As String) As Boolean
        Return String.Equals((If(actionName, "")).Trim(), CallbackBadDebt, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Handles a tap on a picker button whose data looks like
    ''' "smjbd|&lt;session&gt;|acct|&lt;treeId&gt;" or "smjbd|&lt;session&gt;|cancel|0". The chosen
    ''' account is re-validated against the saved options and its live balance before the session is
    ''' consumed.
    ''' </summary>
    Public Shared Function ProcessCallback(chatId As Long, callbackData As String, logContext As SilaAiLogContext) As SilaProcessResult
        Dim parts = If(callbackData, "").Split("|"c)
        ' Exactly four pipe-separated parts are required; a session id or name containing "|"
        ' would also fail here.
        If parts.Length <> 4 Then Return SilaProcessResult.CreateFailure("بيانات اختيار مساعد القيود غير صالحة.", "")

        Dim sessionId = (parts(1) & "").Trim()
        Dim stepName = (parts(2) & "").Trim().ToLowerInvariant()
        Dim entityId As Integer = 0
        ' A failed parse leaves entityId at 0, which the acct branch below rejects; cancel ignores
        ' it.
        Integer.TryParse((parts(3) & "").Trim(), NumberStyles.Any, CultureInfo.InvariantCulture, entityId)

        Dim pending As SilaPendingPlanSession = Nothing
        Dim errorText As String = ""
        If Not SilaAiSessionStore.TryGetPendingPlan(sessionId, chatId, pending, errorText) OrElse pending Is Nothing Then
            Return SilaProcessResult.CreateFailure("انتهت جلسة مساعد القيود. أرسل الطلب مرة أخرى.", "")
        End If

        ' Cancel is checked before the draft is deserialized, so a corrupt session can still be
        ' cancelled.
        If String.Equals(stepName, "cancel", StringComparison.OrdinalIgnoreCase) Then
            SilaAiSessionStore.RemovePendingPlan(sessionId)
            Return SilaProcessResult.CreateSuccess("تم إلغاء مسودة مساعد القيود.", "", 0, "", "", "", "", "application/pdf")
        End If

        If Not String.Equals(stepName, "acct", StringComparison.OrdinalIgnoreCase) OrElse entityId <= 0 Then
            Return SilaProcessResult.CreateFailure("اختيار الحساب غير صالح.", "")
        End If

        Dim draft = DeserializeBadDebtDraft(pending.PendingPlanJson)
        If draft Is Nothing Then
            SilaAiSessionStore.RemovePendingPlan(sessionId)
            Return SilaProcessResult.CreateFailure("تعذر استرجاع جلسة مساعد القيود.", "")
        End If

        ' Returns an account only if the tapped id was among the options saved with the session,
        ' so forged ids for other accounts are refused.
        Dim picked = FindPendingOptionCandidate(pending, entityId, logContext)
        If picked Is Nothing OrElse picked.TreeId <= 0 Then Return SilaProcessResult.CreateFailure("تعذر قراءة الحساب المختار.", "")
        ' Rereads the balance because the one shown on the button may be stale; a balance of 0.001
        ' or less is refused.
        picked.Balance = LoadAccountBalance(picked.TreeId, logContext)
        ' The session is left in place on this failure, so the user can still tap another option.
        If picked.Balance <= 0.001D Then Return SilaProcessResult.CreateFailure("الحساب المختار لا يوجد عليه رصيد مدين قابل للإعدام.", "")

        ' The session is removed only after validation passes, just before the draft is built from
        ' this single account.
        SilaAiSessionStore.RemovePendingPlan(sessionId)
        Dim proposal = BuildResolvedBadDebtProposal(chatId, If(draft.OriginalText, ""), New List(Of SilaSmartJournalAccountCandidate) From {picked}, draft.UseAllowance, New List(Of String)(), logContext)
        Return VelratoJournalEntryService.StartAdvisorDraft(chatId, proposal.Draft, proposal.AdviceText, proposal.AdviceOnly, logContext)
    End Function

    ''' <summary>
    ''' Returns True when the chat's latest pending session belongs to this scenario, treating the
    ''' typed text as a new account-name search. It returns False otherwise so other handlers can
    ''' take the message.
    ''' </summary>
    Public Shared Function TryResumePendingText(chatId As Long, userText As String, logContext As SilaAiLogContext, ByRef result As SilaProcessResult) As Boolean
        result = Nothing
        Dim pending As SilaPendingPlanSession = Nothing
        Dim errorText As String = ""
        ' Only the most recent pending plan for the chat is checked; an older bad-debt session
        ' behind another flow's session is not resumed.
        If Not SilaAiSessionStore.TryGetLatestPendingPlanByChat(chatId, pending, errorText) OrElse pending Is Nothing Then
            Return False
        End If

        If Not String.Equals(If(pending.PendingEntityType, ""), PendingBadDebtAccount, StringComparison.OrdinalIgnoreCase) Then
            Return False
        End If

        Dim text = NormalizeSpaces(userText)
        If text = "" Then
            result = SilaProcessResult.CreateFailure("اكتب اسم الحساب المطلوب اختياره.", "")
            Return True
        End If

        Dim draft = DeserializeBadDebtDraft(pending.PendingPlanJson)
        If draft Is Nothing Then
            SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
            result = SilaProcessResult.CreateFailure("تعذر استرجاع جلسة مساعد القيود.", "")
            Return True
        End If

        ' The original request text is kept for the draft, but the new text is the name searched.
        ' PromptBadDebtAccountChoice may save a fresh session with a new picker.
        result = PromptBadDebtAccountChoice(chatId, If(draft.OriginalText, text), draft.UseAllowance, text, logContext)
        ' The old session is dropped on success or when a new picker replaced it; on a failure the
        ' old session stays so the user can retry.
        If result IsNot Nothing AndAlso (result.Succeeded OrElse result.NeedsUserPick) Then SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
        Return True
    End Function

    ''' <summary>
    ''' Returns True whenever the text is a write-off intent, even if only advice is produced, so
    ''' the caller stops routing. Report-like wording is excluded first, so "كشف" or "تقرير"
    ''' requests never reach this scenario.
    ''' </summary>
    Public Shared Function TryBuildProposal(chatId As Long, originalText As String, normalizedText As String, logContext As SilaAiLogContext, ByRef proposal As VelratoAccountingAdvisorProposal) As Boolean
        proposal = Nothing
        Dim text = If(normalizedText, "")
        If text = "" Then Return False
        If IsReportLikeRequest(text) Then Return False

        If IsBadDebtWriteOffIntent(text) Then
            ' Write-off wording alone gives only advice showing safe phrasing; an explicit posting
            ' word is required before any draft is built.
            If Not HasSafePostingIntent(text) Then
                proposal = AdviceOnly(chatId, originalText, "لإنشاء قيد إعدام دين اكتب الطلب بصيغة آمنة مثل: قيد إعدام دين محمد، أو: أعدم دين محمد اثبت ذلك.")
                Return True
            End If
            SilaAiRuntimeLogger.WriteRuntimeEvent("SMART_JOURNAL_INTENT_SELECTED", "تم توجيه الطلب إلى مساعد القيود الذكي.", New Dictionary(Of String, Object) From {
                {"scenario", "bad_debt_write_off"},
                {"chat_id", chatId},
                {"user_text", originalText}
            })
            proposal = BuildBadDebtWriteOffProposal(chatId, originalText, text, logContext)
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Chooses between threshold mode and named-accounts mode. An allowance keyword anywhere in the
    ''' text switches the debit side to the allowance account instead of the expense account.
    ''' </summary>
    Private Shared Function BuildBadDebtWriteOffProposal(chatId As Long, originalText As String, normalizedText As String, logContext As SilaAiLogContext) As VelratoAccountingAdvisorProposal
        Dim threshold As Decimal = 0D
        Dim hasThreshold = TryExtractThreshold(normalizedText, threshold)
        Dim useAllowance = ContainsAny(normalizedText, New String() {"مخصص", "مشكوك", "تحصيلها"})

        Dim candidates As New List(Of SilaSmartJournalAccountCandidate)()
        Dim unresolved As New List(Of String)()

        If hasThreshold Then
            ' Threshold mode skips name matching entirely; candidates already come with balances
            ' from the grouped SQL.
            candidates = LoadDebtorsByThreshold(threshold, MaxAutoWriteOffAccounts + 1, logContext)
            SilaAiRuntimeLogger.WriteRuntimeEvent("BAD_DEBT_WRITE_OFF_CANDIDATES_LOADED", "تم تحميل حسابات العملاء المطابقة لشرط الرصيد.", New Dictionary(Of String, Object) From {
                {"chat_id", chatId},
                {"threshold", threshold},
                {"candidate_count", candidates.Count}
            })
            ' With MaxAutoWriteOffAccounts = 25, receiving 26 rows means too many accounts match,
            ' so only advice to narrow the condition is returned.
            If candidates.Count > MaxAutoWriteOffAccounts Then
                Return AdviceOnly(chatId, originalText, "وجدت حسابات كثيرة مطابقة للشرط. ضيق الشرط أكثر، مثل: أعدم الديون الأقل من 2 د.ل، أو اذكر أسماء العملاء المطلوبين.")
            End If
        Else
            ' Names are extracted from the original text, not the normalized one, because
            ' ExtractBadDebtAccountNames does its own normalization.
            Dim requestedNames = ExtractBadDebtAccountNames(originalText)
            If requestedNames.Count = 0 Then
                Return AdviceOnly(chatId, originalText, "فهمت أنك تريد إعدام دين، لكن أحتاج اسم العميل أو شرط الرصيد." & vbCrLf &
                                                  "مثال: أعدم دين الحارث" & vbCrLf &
                                                  "أو: أعدم الديون التي رصيدها أقل من 5 د.ل")
            End If

            For Each requestedName In requestedNames
                ' Names with no matching account are collected in unresolved and reported in the
                ' advice rather than stopping the request.
                Dim matches = FindCustomerAccounts(requestedName, logContext)
                If matches.Count = 0 Then
                    unresolved.Add(requestedName)
                    Continue For
                End If

                Dim bestMatch = matches(0)
                ' An ambiguous name aborts the whole request and returns a picker for that name;
                ' names later in the list are not processed in this pass.
                If matches.Count > 1 AndAlso Not IsStrongSingleMatch(requestedName, matches) Then
                    Return BuildAccountChoiceProposal(chatId, originalText, useAllowance, requestedName, matches, logContext)
                End If

                ' Even a strong single match must have a positive balance above 0.001 to be
                ' included; otherwise it is noted as having no debit balance.
                bestMatch.Balance = LoadAccountBalance(bestMatch.TreeId, logContext)
                If bestMatch.Balance > 0.001D Then
                    candidates.Add(bestMatch)
                Else
                    unresolved.Add(requestedName & " (لا يوجد رصيد مدين قابل للإعدام)")
                End If
            Next
            SilaAiRuntimeLogger.WriteRuntimeEvent("BAD_DEBT_WRITE_OFF_CANDIDATES_LOADED", "تم تحميل حسابات العملاء المطلوبة لإعدام الدين.", New Dictionary(Of String, Object) From {
                {"chat_id", chatId},
                {"requested_count", requestedNames.Count},
                {"candidate_count", candidates.Count},
                {"unresolved_count", unresolved.Count}
            })
        End If

        ' Reached when the threshold found nothing or every named account was unresolved or had a
        ' zero balance; the unresolved list is appended to the message.
        If candidates.Count = 0 Then
            Dim message = "لم أجد ديونًا مدينة واضحة يمكن إعدامها لهذا الطلب."
            If unresolved.Count > 0 Then message &= vbCrLf & "الحسابات غير المكتملة: " & String.Join("، ", unresolved.ToArray())
            Return AdviceOnly(chatId, originalText, message)
        End If

        Return BuildResolvedBadDebtProposal(chatId, originalText, candidates, useAllowance, unresolved, logContext)
    End Function

    ''' <summary>
    ''' Builds one debit line for the total and one credit line per candidate. Because both sides
    ''' round each balance to 3 decimals, the entry balances: balances 3.500 and 1.250 give a 4.750
    ''' debit and two credits.
    ''' </summary>
    Private Shared Function BuildResolvedBadDebtProposal(chatId As Long, originalText As String, candidates As List(Of SilaSmartJournalAccountCandidate), useAllowance As Boolean, unresolved As List(Of String), logContext As SilaAiLogContext) As VelratoAccountingAdvisorProposal
        Dim draft As New SilaJournalEntryDraft() With {
            .ChatId = chatId,
            .OriginalText = originalText,
            .Note = "إعدام ديون عملاء"
        }

        Dim totalAmount As Decimal = 0D
        For Each candidate In candidates
            totalAmount += Decimal.Round(candidate.Balance, 3)
        Next
        totalAmount = Decimal.Round(totalAmount, 3)

        Dim debitAccountText = If(useAllowance, "مخصص ديون مشكوك في تحصيلها", "مصروف ديون معدومة")
        Dim groupHint = If(useAllowance, "مخصصات", "مصروفات")
        Dim debitLine = CreateLine("debit", debitAccountText, totalAmount, "إعدام ديون عملاء", groupHint)
        ' The allowance method searches only the allowance name, while the direct method also
        ' tries shorter expense names. Group terms are passed so FindAccounts first restricts to
        ' matching groups, then retries without that restriction.
        Dim preferred = FindPreferredAccount(If(useAllowance, New String() {debitAccountText}, New String() {debitAccountText, "ديون معدومة", "مصروف ديون"}), New String() {groupHint, "مصروف", "مصروفات"}, logContext)
        ' When no account scores at least 70, the debit line keeps only its text.
        ' PreferCreateAccount is set for the direct expense method only, so a missing allowance
        ' account is not marked for creation.
        If preferred IsNot Nothing AndAlso preferred.TreeId > 0 Then
            ApplyAccount(debitLine, preferred)
        Else
            debitLine.PreferCreateAccount = Not useAllowance
        End If
        draft.Lines.Add(debitLine)

        For Each candidate In candidates
            ' Each credit line is bound to the candidate's TreeId through ApplyAccount, so the
            ' posting targets the exact resolved account, not a text lookup.
            Dim creditLine = CreateLine("credit", candidate.TreeName, candidate.Balance, "إعدام دين " & candidate.TreeName, "عملاء")
            ApplyAccount(creditLine, candidate)
            draft.Lines.Add(creditLine)
        Next

        Dim advice As New StringBuilder()
        advice.AppendLine("اقتراح محاسبي:")
        advice.AppendLine(If(useAllowance, "سيتم استخدام طريقة المخصص: مدين مخصص الديون المشكوك في تحصيلها، ودائن حسابات العملاء.", "سيتم استخدام الطريقة المباشرة: مدين مصروف ديون معدومة، ودائن حسابات العملاء."))
        advice.AppendLine("عدد الحسابات: " & candidates.Count.ToString(CultureInfo.InvariantCulture))
        advice.AppendLine("إجمالي الدين المقترح إعدامه: " & FormatMoney(totalAmount))
        If unresolved.Count > 0 Then advice.AppendLine("ملاحظات: لم أدرج بعض الأسماء لأنها غير واضحة أو بلا رصيد مدين: " & String.Join("، ", unresolved.ToArray()))
        SilaAiRuntimeLogger.WriteRuntimeEvent("COMPOUND_JOURNAL_DRAFT_BUILT", "تم بناء مسودة قيد مركب.", New Dictionary(Of String, Object) From {
            {"chat_id", chatId},
            {"scenario", "bad_debt_write_off"},
            {"line_count", draft.Lines.Count},
            {"total", totalAmount}
        })

        ' AdviceOnly is False here, which lets StartAdvisorDraft treat the draft as postable.
        Return New VelratoAccountingAdvisorProposal() With {
            .TemplateKey = "bad_debt_write_off",
            .TemplateTitle = "قيد إعدام ديون",
            .AdviceText = advice.ToString().Trim(),
            .AdviceOnly = False,
            .Draft = draft
        }
    End Function

    ''' <summary>
    ''' Used when a requested name matches several accounts with no clear winner. Balances are
    ''' loaded first so the buttons can show them, and accounts with zero balance still appear as
    ''' options.
    ''' </summary>
    Private Shared Function BuildAccountChoiceProposal(chatId As Long, originalText As String, useAllowance As Boolean, requestedName As String, matches As List(Of SilaSmartJournalAccountCandidate), logContext As SilaAiLogContext) As VelratoAccountingAdvisorProposal
        For Each candidate In matches
            If candidate IsNot Nothing Then candidate.Balance = LoadAccountBalance(candidate.TreeId, logContext)
        Next

        Dim options = BuildBadDebtAccountOptions(matches)
        If options.Count = 0 Then Return AdviceOnly(chatId, originalText, "لم أجد حسابات مناسبة للاسم: " & requestedName)

        ' Only the original text and method flag are persisted; the chosen account is supplied
        ' later by the callback or typed text.
        Dim draft As New SilaSmartJournalBadDebtDraft() With {
            .OriginalText = originalText,
            .UseAllowance = useAllowance,
            .CreatedAt = DateTime.Now
        }
        Dim pending = SaveBadDebtSession(chatId, originalText, draft, options)
        Dim markup = BuildBadDebtAccountPicker(pending.SessionId, options, logContext)
        Dim text = "وجدت أكثر من حساب مشابه لـ «" & requestedName & "»." & vbCrLf & "اختر الحساب الذي تريد إعدام رصيده:"
        ' AdviceOnly is True and DirectResult carries the picker, so the caller returns the
        ' keyboard instead of starting a draft.
        Return New VelratoAccountingAdvisorProposal() With {
            .TemplateKey = "bad_debt_account_choice",
            .TemplateTitle = "اختيار حساب لإعدام الدين",
            .AdviceText = text,
            .AdviceOnly = True,
            .Draft = New SilaJournalEntryDraft() With {
                .ChatId = chatId,
                .OriginalText = originalText,
                .Note = originalText
            },
            .DirectResult = SilaProcessResult.CreateNeedUserPick(text, markup, pending)
        }
    End Function

    ''' <summary>
    ''' Shared by the typed-text resume path. If exactly one matching account has a balance above
    ''' 0.001, the draft starts at once; otherwise the user gets a picker over all matches (up to
    ''' eight).
    ''' </summary>
    Private Shared Function PromptBadDebtAccountChoice(chatId As Long, originalText As String, useAllowance As Boolean, requestedName As String, logContext As SilaAiLogContext) As SilaProcessResult
        Dim matches = FindCustomerAccounts(requestedName, logContext)
        If matches.Count = 0 Then Return SilaProcessResult.CreateFailure("لم أجد حسابات مناسبة للاسم: " & requestedName, "")

        For Each candidate In matches
            If candidate IsNot Nothing Then candidate.Balance = LoadAccountBalance(candidate.TreeId, logContext)
        Next

        Dim balancedCandidates = matches.FindAll(Function(item) item IsNot Nothing AndAlso item.Balance > 0.001D)
        If balancedCandidates.Count = 1 Then
            Dim proposal = BuildResolvedBadDebtProposal(chatId, originalText, balancedCandidates, useAllowance, New List(Of String)(), logContext)
            Return VelratoJournalEntryService.StartAdvisorDraft(chatId, proposal.Draft, proposal.AdviceText, proposal.AdviceOnly, logContext)
        End If

        Dim options = BuildBadDebtAccountOptions(matches)
        If options.Count = 0 Then Return SilaProcessResult.CreateFailure("لم أجد حسابات عليها رصيد مدين قابل للإعدام لهذا الاسم.", "")
        Dim draft As New SilaSmartJournalBadDebtDraft() With {
            .OriginalText = originalText,
            .UseAllowance = useAllowance,
            .CreatedAt = DateTime.Now
        }
        Dim pending = SaveBadDebtSession(chatId, originalText, draft, options)
        Dim markup = BuildBadDebtAccountPicker(pending.SessionId, options, logContext)
        Return SilaProcessResult.CreateNeedUserPick("اختر الحساب الذي تريد إعدام رصيده:", markup, pending)
    End Function

    ''' <summary>
    ''' Turns candidates into at most eight picker options, skipping null or non-positive ids. The
    ''' secondary label is "&lt;TreeNum&gt; | &lt;balance&gt;", or just the balance when TreeNum is
    ''' empty, and HierarchyPath goes into Payload.
    ''' </summary>
    Private Shared Function BuildBadDebtAccountOptions(matches As IEnumerable(Of SilaSmartJournalAccountCandidate)) As List(Of VelratoSuggestionOption)
        Dim options As New List(Of VelratoSuggestionOption)()
        If matches Is Nothing Then Return options

        For Each candidate In matches
            If candidate Is Nothing OrElse candidate.TreeId <= 0 Then Continue For
            Dim balanceText = "الرصيد: " & FormatMoney(candidate.Balance)
            Dim label = (candidate.TreeNum & "").Trim()
            If label <> "" Then label &= " | "
            label &= balanceText
            options.Add(New VelratoSuggestionOption() With {
                .EntityType = PendingBadDebtAccount,
                .EntityId = candidate.TreeId,
                .Label = candidate.TreeName,
                .SecondaryLabel = label,
                .Score = candidate.Score,
                .Payload = candidate.HierarchyPath,
                .MatchMode = "smart_bad_debt"
            })
        Next
        ' Keeps the first eight in input order, which for FindAccounts results is descending
        ' score.
        If options.Count > 8 Then options.RemoveRange(8, options.Count - 8)
        Return options
    End Function

    ''' <summary>
    ''' Builds one button per option plus a final cancel row. The callback data follows the
    ''' "prefix|session|step|id" shape that ProcessCallback splits into exactly four parts.
    ''' </summary>
    Private Shared Function BuildBadDebtAccountPicker(sessionId As String, options As IEnumerable(Of VelratoSuggestionOption), logContext As SilaAiLogContext) As Telegram.Bot.Types.ReplyMarkups.InlineKeyboardMarkup
        Dim rows As New List(Of Telegram.Bot.Types.ReplyMarkups.InlineKeyboardButton())()
        If options IsNot Nothing Then
            For Each optionItem In options
                If optionItem Is Nothing OrElse optionItem.EntityId <= 0 Then Continue For
                Dim text = (optionItem.Label & "").Trim()
                Dim secondary = (optionItem.SecondaryLabel & "").Trim()
                If secondary <> "" Then text &= " - " & secondary
                ' Button captions are cut to 55 characters after joining name and secondary label,
                ' so long names may lose the balance text.
                If text.Length > 55 Then text = text.Substring(0, 55).Trim()
                rows.Add(New Telegram.Bot.Types.ReplyMarkups.InlineKeyboardButton() {VelratoTelegramInlinePicker.BuildCallbackButton(text, "smjbd|" & sessionId & "|acct|" & optionItem.EntityId.ToString(CultureInfo.InvariantCulture), logContext)})
            Next
        End If
        rows.Add(New Telegram.Bot.Types.ReplyMarkups.InlineKeyboardButton() {VelratoTelegramInlinePicker.BuildCallbackButton("إلغاء", "smjbd|" & sessionId & "|cancel|0", logContext)})
        Return New Telegram.Bot.Types.ReplyMarkups.InlineKeyboardMarkup(rows)
    End Function

    Private Shared Function SaveBadDebtSession(chatId As Long, originalText As String, draft As SilaSmartJournalBadDebtDraft, options As List(Of VelratoSuggestionOption)) As SilaPendingPlanSession
        ' Twelve hex characters from a GUID keep the callback data short: "smjbd|" + 12 + "|acct|"
        ' + up to 10 digits is at most 34 characters.
        Dim sessionId = Guid.NewGuid().ToString("N").Substring(0, 12)
        ' The session expires fifteen minutes after creation. The saved Options list is what
        ' FindPendingOptionCandidate later checks tapped ids against.
        Dim pending As New SilaPendingPlanSession() With {
            .SessionId = sessionId,
            .ChatId = chatId,
            .UserText = If(originalText, ""),
            .OriginalUserText = If(originalText, ""),
            .RouteType = "smart_journal",
            .ExpectedEntityType = PendingBadDebtAccount,
            .LastPromptType = PendingBadDebtAccount,
            .PendingEntityType = PendingBadDebtAccount,
            .PendingPlanJson = JsonConvert.SerializeObject(draft),
            .CreatedAt = DateTime.Now,
            .ExpiresAt = DateTime.Now.AddMinutes(15),
            .Options = If(options, New List(Of VelratoSuggestionOption)())
        }
        SilaAiSessionStore.SavePendingPlan(pending)
        Return pending
    End Function

    ''' <summary>
    ''' Returns Nothing for empty or malformed JSON instead of throwing; callers then drop the
    ''' session and report that it could not be restored.
    ''' </summary>
    Private Shared Function DeserializeBadDebtDraft(json As String) As SilaSmartJournalBadDebtDraft
        Try
            If String.IsNullOrWhiteSpace(json) Then Return Nothing
            Return JsonConvert.DeserializeObject(Of SilaSmartJournalBadDebtDraft)(json)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checks only that the id was offered; the account row itself is reloaded from the database so
    ''' it reflects current names and visibility.
    ''' </summary>
    Private Shared Function FindPendingOptionCandidate(pending As SilaPendingPlanSession, entityId As Integer, logContext As SilaAiLogContext) As SilaSmartJournalAccountCandidate
        If pending IsNot Nothing AndAlso pending.Options IsNot Nothing Then
            For Each optionItem In pending.Options
                If optionItem IsNot Nothing AndAlso optionItem.EntityId = entityId Then Return LoadCandidateById(entityId, logContext)
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Loads one account with the same soft-delete and visibility filters as the searches. Balance
    ''' is selected as a zero placeholder, so callers must call LoadAccountBalance afterwards.
    ''' </summary>
    Private Shared Function LoadCandidateById(treeId As Integer, logContext As SilaAiLogContext) As SilaSmartJournalAccountCandidate
        If treeId <= 0 Then Return Nothing
        Dim activeTree = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "t", "Del")
        Dim treeScope = SilaPermissionService.BuildCurrentTreeVisibilityCondition("t", logContext)
        Dim sql As New StringBuilder()
        sql.AppendLine("SELECT TOP 1 t.TreeID, t.TreeNum, t.TreeName,")
        ' Parent name is TreeName_5 only for level 5 or deeper; otherwise it is the deepest
        ' non-empty level from 4 down to 1, or an empty string.
        sql.AppendLine("       COALESCE(CASE WHEN t.TreeLevel>=5 THEN NULLIF(v.TreeName_5,N'') END, NULLIF(v.TreeName_4,N''), NULLIF(v.TreeName_3,N''), NULLIF(v.TreeName_2,N''), NULLIF(v.TreeName_1,N''), N'') AS ParentName,")
        sql.AppendLine(HierarchyPathSelectSql)
        sql.AppendLine("       CAST(0 AS decimal(18,3)) AS Balance")
        sql.AppendLine("FROM TblTree t WITH (NOLOCK)")
        sql.AppendLine("LEFT JOIN ViewTree v WITH (NOLOCK) ON v.TreeID=t.TreeID")
        sql.AppendLine("WHERE " & activeTree & " AND t.TreeID=@tree_id")
        If treeScope <> "" Then sql.AppendLine("  AND " & treeScope)
        Dim parameters As New List(Of SqlParameter) From {
            New SqlParameter("@tree_id", SqlDbType.Int) With {.Value = treeId}
        }
        Dim table = SilaSqlExecutor.ExecuteLookup(sql.ToString(), parameters, logContext)
        If table Is Nothing OrElse table.Rows.Count = 0 Then Return Nothing
        Return ReadCandidate(table.Rows(0))
    End Function

    ''' <summary>
    ''' Needs a write-off word plus either a debt word or an action word, so a plain write-off word
    ''' with no debt or action context is not treated as this intent.
    ''' </summary>
    Private Shared Function IsBadDebtWriteOffIntent(text As String) As Boolean
        Dim value = If(text, "")
        Dim writeOff = ContainsAny(value, New String() {"اعدم", "إعدام", "اعدام", "شطب", "اشطب", "الغاء دين", "إلغاء دين"})
        Dim debtTopic = ContainsAny(value, New String() {"دين", "ديون", "ديّن", "مديونية", "مديونيات", "ذمم", "رصيدها"})
        Dim actionIntent = ContainsAny(value, New String() {"اثبت", "ثبت", "سجل", "قيد", "انشي", "انشئ", "أنشئ", "اعمل"})
        Return writeOff AndAlso (debtTopic OrElse actionIntent)
    End Function

    ''' <summary>
    ''' Any text containing the entry word or its plural counts as posting intent, as does any of
    ''' the record verbs; ContainsAny is an ordinal substring test.
    ''' </summary>
    Private Shared Function HasSafePostingIntent(text As String) As Boolean
        Dim value = If(text, "")
        If value.Contains("قيد") OrElse value.Contains("قيود") Then Return True
        Return ContainsAny(value, New String() {"اثبت", "إثبت", "ثبت", "سجل", "سجلها", "سجل العملية", "سجل العمليه"})
    End Function

    Private Shared Function IsReportLikeRequest(text As String) As Boolean
        Return ContainsAny(If(text, ""), New String() {"تقرير", "كشف", "حركة", "ميزان", "فاتورة", "فواتير", "ايصال", "إيصال", "اطبع", "طباعة", "مذكرة مطابقة", "قارن"})
    End Function

    ''' <summary>
    ''' Accepts "&lt;less-than word&gt; من &lt;number&gt;" first, then "رصيدها &lt;less-than
    ''' word&gt; &lt;number&gt;" without "من". Arabic-Indic digits are converted first and a comma
    ''' is read as a decimal point, so "أقل من ٢,٥" yields 2.5. Zero or unparsable values return
    ''' False.
    ''' </summary>
    Private Shared Function TryExtractThreshold(text As String, ByRef threshold As Decimal) As Boolean
        threshold = 0D
        Dim normalized = NormalizeDigits(If(text, ""))
        Dim m = Regex.Match(normalized, "(?:اقل|أقل|دون|تحت)\s+من\s+(\d+(?:[,.]\d+)?)", RegexOptions.IgnoreCase)
        If Not m.Success Then m = Regex.Match(normalized, "رصيدها\s*(?:اقل|أقل|دون|تحت)\s*(\d+(?:[,.]\d+)?)", RegexOptions.IgnoreCase)
        If Not m.Success Then Return False
        Return Decimal.TryParse(m.Groups(1).Value.Replace(",", "."), NumberStyles.Any, CultureInfo.InvariantCulture, threshold) AndAlso threshold > 0D
    End Function

    ''' <summary>
    ''' Strips digits, punctuation and a fixed list of command, debt and currency words, then splits
    ''' the remainder into names. "اعدم دين محمد و علي" becomes ["محمد", "علي"]. Parts shorter than
    ''' two characters and repeats are dropped.
    ''' </summary>
    Private Shared Function ExtractBadDebtAccountNames(text As String) As List(Of String)
        Dim cleaned = VelratoCanonicalTerms.NormalizeArabic(If(text, ""))
        cleaned = NormalizeDigits(cleaned)
        cleaned = Regex.Replace(cleaned, "\d+(?:[,.]\d+)?", " ")
        cleaned = Regex.Replace(cleaned, "[\.\،\,\:\؛\(\)\[\]""']", " ")
        Dim removeWords As String() = {"اعدمنا", "اعدم", "إعدام", "اعدام", "اشطب", "شطب", "قيمة", "قيمه", "دين", "ديون", "ديّن", "الديون", "مديونية", "ذمم", "الحساب", "حساب", "اثبت", "إثبت", "ثبت", "سجل", "سجلها", "ذلك", "هذا", "هدا", "انشي", "انشئ", "أنشئ", "اعمل", "سوي", "قيد", "مالي", "د ل", "دينار", "ليبي"}
        For Each word In removeWords
            ' Each word is removed only as a whole word bounded by spaces or the string ends, so
            ' names that merely contain a listed word keep it.
            cleaned = Regex.Replace(cleaned, "(^|\s)" & Regex.Escape(word) & "(\s|$)", " ", RegexOptions.IgnoreCase)
        Next
        cleaned = NormalizeSpaces(cleaned)
        Dim result As New List(Of String)()
        ' Splits on "و" only when surrounded by spaces, so names that contain that letter are not
        ' cut; slash, backslash and hyphen also separate names.
        For Each part In Regex.Split(cleaned, "\s+و\s+|/|\\|-")
            Dim name = NormalizeSpaces(part)
            If name.Length >= 2 AndAlso Not result.Contains(name) Then result.Add(name)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Returns leaf accounts under the fixed customer-group name whose balance (sum of ma minus da
    ''' over rows not marked DocumentWait or Del) is above 0.001 and below the threshold. Results
    ''' are ordered by largest balance first and limited to takeCount rows.
    ''' </summary>
    Private Shared Function LoadDebtorsByThreshold(threshold As Decimal, takeCount As Integer, logContext As SilaAiLogContext) As List(Of SilaSmartJournalAccountCandidate)
        Dim results As New List(Of SilaSmartJournalAccountCandidate)()
        Dim activeTree = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "t", "Del")
        Dim activeChild = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "child", "Del")
        ' An account counts as a leaf only if it has no non-deleted child; when the child
        ' predicate is the literal "1 = 1", nothing extra is appended.
        Dim leafPredicate = "child.TreeParentID=t.TreeID"
        If activeChild <> "1 = 1" Then leafPredicate &= " AND " & activeChild
        Dim treeScope = SilaPermissionService.BuildCurrentTreeVisibilityCondition("t", logContext)
        Dim sql As New StringBuilder()
        sql.AppendLine("SELECT TOP " & Math.Max(1, takeCount).ToString(CultureInfo.InvariantCulture) & " t.TreeID, t.TreeNum, t.TreeName,")
        sql.AppendLine("       COALESCE(CASE WHEN t.TreeLevel>=5 THEN NULLIF(v.TreeName_5,N'') END, NULLIF(v.TreeName_4,N''), NULLIF(v.TreeName_3,N''), NULLIF(v.TreeName_2,N''), NULLIF(v.TreeName_1,N''), N'') AS ParentName,")
        sql.AppendLine(HierarchyPathSelectSql)
        sql.AppendLine("       CAST(ISNULL(SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)),0) AS decimal(18,3)) AS Balance")
        sql.AppendLine("FROM TblTree t WITH (NOLOCK)")
        sql.AppendLine("LEFT JOIN ViewTree v WITH (NOLOCK) ON v.TreeID=t.TreeID")
        ' The filters sit in the join condition, not in WHERE, so accounts with no qualifying rows
        ' still appear with a zero sum and are then dropped by HAVING.
        sql.AppendLine("LEFT JOIN TblQaid q WITH (NOLOCK) ON q.TreeID=t.TreeID AND ISNULL(q.DocumentWait,0)<>1 AND ISNULL(q.Del,0)<>1")
        sql.AppendLine("WHERE " & activeTree)
        sql.AppendLine("  AND NOT EXISTS (SELECT 1 FROM TblTree child WITH (NOLOCK) WHERE " & leafPredicate & ")")
        If treeScope <> "" Then sql.AppendLine("  AND " & treeScope)
        sql.AppendLine("  AND (ISNULL(v.TreeName_1,N'') LIKE N'%مدينون النشاط%' OR ISNULL(v.TreeName_2,N'') LIKE N'%مدينون النشاط%' OR ISNULL(v.TreeName_3,N'') LIKE N'%مدينون النشاط%' OR ISNULL(v.TreeName_4,N'') LIKE N'%مدينون النشاط%' OR ISNULL(v.TreeName_5,N'') LIKE N'%مدينون النشاط%')")
        sql.AppendLine("GROUP BY t.TreeID, t.TreeNum, t.TreeName, v.TreeName_1, v.TreeName_2, v.TreeName_3, v.TreeName_4, v.TreeName_5")
        sql.AppendLine("HAVING CAST(ISNULL(SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)),0) AS decimal(18,3)) > 0.001")
        ' The threshold is exclusive: with a threshold of 5, an account at exactly 5.000 is not
        ' included.
        sql.AppendLine("   AND CAST(ISNULL(SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)),0) AS decimal(18,3)) < @threshold")
        sql.AppendLine("ORDER BY Balance DESC, t.TreeNum, t.TreeName")
        Dim parameters As New List(Of SqlParameter) From {
            New SqlParameter("@threshold", SqlDbType.Decimal) With {.Precision = CByte(18), .Scale = CByte(3), .Value = threshold}
        }
        ' A failed query is logged and yields an empty list, which the caller reports as finding
        ' no debts.
        Try
            Dim table = SilaSqlExecutor.ExecuteLookup(sql.ToString(), parameters, logContext)
            For Each row As DataRow In table.Rows
                Dim candidate = ReadCandidate(row)
                If candidate.TreeId > 0 AndAlso candidate.Balance > 0D Then results.Add(candidate)
            Next
        Catch ex As Exception
            SilaAiRuntimeLogger.WriteRuntimeEvent("BAD_DEBT_WRITE_OFF_CANDIDATES_FAILED", ex.Message, New Dictionary(Of String, Object) From {{"threshold", threshold}})
        End Try
        Return results
    End Function

    ''' <summary>
    ''' Customer searches always require the hierarchy path to contain the fixed customer-group
    ''' name.
    ''' </summary>
    Private Shared Function FindCustomerAccounts(term As String, logContext As SilaAiLogContext) As List(Of SilaSmartJournalAccountCandidate)
        Return FindAccounts(term, New String() {"مدينون النشاط"}, True, logContext)
    End Function

    ''' <summary>
    ''' Picks the highest-scoring top result across all terms, trying each term within the group
    ''' path first and then without it. A best score under 70 returns Nothing so the draft falls
    ''' back to account text.
    ''' </summary>
    Private Shared Function FindPreferredAccount(terms As IEnumerable(Of String), groupTerms As IEnumerable(Of String), logContext As SilaAiLogContext) As SilaSmartJournalAccountCandidate
        Dim bestCandidate As SilaSmartJournalAccountCandidate = Nothing
        For Each term In terms
            Dim found = FindAccounts(term, groupTerms, True, logContext)
            If found.Count = 0 Then found = FindAccounts(term, groupTerms, False, logContext)
            If found.Count = 0 Then Continue For
            If bestCandidate Is Nothing OrElse found(0).Score > bestCandidate.Score Then bestCandidate = found(0)
        Next
        If bestCandidate IsNot Nothing AndAlso bestCandidate.Score >= 70D Then Return bestCandidate
        Return Nothing
    End Function

    ''' <summary>
    ''' Fetches up to 80 leaf accounts whose name, number or any hierarchy level contains the term,
    ''' optionally restricted to the group terms. It then re-ranks them in memory with ScoreAccount
    ''' and returns the best ten.
    ''' </summary>
    Private Shared Function FindAccounts(term As String, groupTerms As IEnumerable(Of String), requireGroupPath As Boolean, logContext As SilaAiLogContext) As List(Of SilaSmartJournalAccountCandidate)
        Dim value = NormalizeSpaces(term)
        Dim groups = CleanTerms(groupTerms)
        Dim results As New List(Of SilaSmartJournalAccountCandidate)()
        If value = "" Then Return results

        Dim activeTree = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "t", "Del")
        Dim activeChild = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "child", "Del")
        Dim leafPredicate = "child.TreeParentID=t.TreeID"
        If activeChild <> "1 = 1" Then leafPredicate &= " AND " & activeChild
        Dim treeScope = SilaPermissionService.BuildCurrentTreeVisibilityCondition("t", logContext)

        Dim sql As New StringBuilder()
        sql.AppendLine("SELECT TOP 80 t.TreeID, t.TreeNum, t.TreeName,")
        sql.AppendLine("       COALESCE(CASE WHEN t.TreeLevel>=5 THEN NULLIF(v.TreeName_5,N'') END, NULLIF(v.TreeName_4,N''), NULLIF(v.TreeName_3,N''), NULLIF(v.TreeName_2,N''), NULLIF(v.TreeName_1,N''), N'') AS ParentName,")
        sql.AppendLine(HierarchyPathSelectSql)
        sql.AppendLine("       CAST(0 AS decimal(18,3)) AS Balance")
        sql.AppendLine("FROM TblTree t WITH (NOLOCK)")
        sql.AppendLine("LEFT JOIN ViewTree v WITH (NOLOCK) ON v.TreeID=t.TreeID")
        sql.AppendLine("WHERE " & activeTree)
        sql.AppendLine("  AND NOT EXISTS (SELECT 1 FROM TblTree child WITH (NOLOCK) WHERE " & leafPredicate & ")")
        If treeScope <> "" Then sql.AppendLine("  AND " & treeScope)
        sql.AppendLine("  AND (t.TreeName LIKE @contains OR t.TreeNum LIKE @contains OR ISNULL(v.TreeName_1,N'') LIKE @contains OR ISNULL(v.TreeName_2,N'') LIKE @contains OR ISNULL(v.TreeName_3,N'') LIKE @contains OR ISNULL(v.TreeName_4,N'') LIKE @contains OR ISNULL(v.TreeName_5,N'') LIKE @contains)")
        ' The @g parameters are added below whether or not this predicate is used; only this line
        ' decides whether groups filter the rows.
        If requireGroupPath AndAlso groups.Count > 0 Then sql.AppendLine("  AND (" & BuildGroupPathPredicate(groups) & ")")
        ' The SQL order only affects which 80 rows are fetched; the final order comes from the
        ' score sort below.
        sql.AppendLine("ORDER BY CASE WHEN t.TreeName=@term OR t.TreeNum=@term THEN 0 WHEN t.TreeName LIKE @prefix THEN 1 ELSE 2 END, t.TreeNum, t.TreeName")

        Dim parameters As New List(Of SqlParameter) From {
            New SqlParameter("@term", SqlDbType.NVarChar, 250) With {.Value = value},
            New SqlParameter("@prefix", SqlDbType.NVarChar, 250) With {.Value = value & "%"},
            New SqlParameter("@contains", SqlDbType.NVarChar, 250) With {.Value = "%" & value & "%"}
        }
        For index = 0 To groups.Count - 1
            parameters.Add(New SqlParameter("@g" & index.ToString(CultureInfo.InvariantCulture), SqlDbType.NVarChar, 120) With {.Value = "%" & groups(index) & "%"})
        Next

        Try
            Dim table = SilaSqlExecutor.ExecuteLookup(sql.ToString(), parameters, logContext)
            For Each row As DataRow In table.Rows
                Dim candidate = ReadCandidate(row)
                candidate.Score = ScoreAccount(candidate, value, groups)
                If candidate.TreeId > 0 Then results.Add(candidate)
            Next
        Catch ex As Exception
            SilaAiRuntimeLogger.WriteRuntimeEvent("SMART_JOURNAL_ACCOUNT_LOOKUP_FAILED", ex.Message, New Dictionary(Of String, Object) From {{"term", value}})
        End Try

        ' Sorts by descending score, breaking ties by case-insensitive name, so
        ' IsStrongSingleMatch can compare positions 0 and 1.
        results.Sort(Function(a, b)
                         Dim scoreCompare = b.Score.CompareTo(a.Score)
                         If scoreCompare <> 0 Then Return scoreCompare
                         Return String.Compare(a.TreeName, b.TreeName, StringComparison.OrdinalIgnoreCase)
                     End Function)
        If results.Count > 10 Then results.RemoveRange(10, results.Count - 10)
        Return results
    End Function

    ''' <summary>
    ''' Returns the live balance as the sum of ma minus da over rows not marked DocumentWait or Del,
    ''' rounded to 3 decimals. A non-positive id or a query failure returns 0, which callers treat
    ''' as nothing to write off.
    ''' </summary>
    Private Shared Function LoadAccountBalance(treeId As Integer, logContext As SilaAiLogContext) As Decimal
        If treeId <= 0 Then Return 0D
        Dim sql = "SELECT CAST(ISNULL(SUM(ISNULL(ma,0)-ISNULL(da,0)),0) AS decimal(18,3)) AS Balance FROM TblQaid WITH (NOLOCK) WHERE TreeID=@tree_id AND ISNULL(DocumentWait,0)<>1 AND ISNULL(Del,0)<>1"
        Dim params As New List(Of SqlParameter) From {New SqlParameter("@tree_id", SqlDbType.Int) With {.Value = treeId}}
        Try
            Dim table = SilaSqlExecutor.ExecuteLookup(sql, params, logContext)
            If table.Rows.Count = 0 Then Return 0D
            Return Decimal.Round(SafeRowDecimal(table.Rows(0), "Balance"), 3)
        Catch ex As Exception
            SilaAiRuntimeLogger.WriteRuntimeEvent("SMART_JOURNAL_BALANCE_LOOKUP_FAILED", ex.Message, New Dictionary(Of String, Object) From {{"tree_id", treeId}})
        End Try
        Return 0D
    End Function

    Private Shared Function BuildGroupPathPredicate(groupTerms As List(Of String)) As String
        Dim parts As New List(Of String)()
        For index = 0 To groupTerms.Count - 1
            Dim p = "@g" & index.ToString(CultureInfo.InvariantCulture)
            parts.Add("(ISNULL(v.TreeName_1,N'') LIKE " & p & " OR ISNULL(v.TreeName_2,N'') LIKE " & p & " OR ISNULL(v.TreeName_3,N'') LIKE " & p & " OR ISNULL(v.TreeName_4,N'') LIKE " & p & " OR ISNULL(v.TreeName_5,N'') LIKE " & p & ")")
        Next
        Return String.Join(" OR ", parts.ToArray())
    End Function

    ''' <summary>
    ''' Name matching gives the base score: exact name or number 120, name prefix 100, substring 82,
    ''' or similarity times 90 when higher. Each group term found in the path adds 18 and customer
    ''' words add 8, while supplier words subtract 20 unless the term mentions expense or debt. An
    ''' exact customer match under the customer group reaches 120 + 18 + 8 = 146.
    ''' </summary>
    Private Shared Function ScoreAccount(candidate As SilaSmartJournalAccountCandidate, term As String, groupTerms As List(Of String)) As Decimal
        Dim score As Decimal = 0D
        Dim name = NormalizeForMatch(candidate.TreeName)
        Dim num = NormalizeForMatch(candidate.TreeNum)
        Dim query = NormalizeForMatch(term)
        If name = query OrElse num = query Then score = 120D
        If name.StartsWith(query) Then score = Math.Max(score, 100D)
        If name.Contains(query) Then score = Math.Max(score, 82D)
        score = Math.Max(score, VelratoCanonicalTerms.SimilarityScore(query, name) * 90D)
        Dim path = NormalizeForMatch(candidate.HierarchyPath)
        For Each groupTerm In groupTerms
            If path.Contains(NormalizeForMatch(groupTerm)) Then
                score += 18D
            End If
        Next
        If ContainsAny(path, New String() {"عملاء", "مدينون", "زبائن"}) Then score += 8D
        If ContainsAny(path, New String() {"موردين", "دائنون"}) AndAlso Not ContainsAny(NormalizeForMatch(term), New String() {"مصروف", "ديون"}) Then score -= 20D
        Return score
    End Function

    ''' <summary>
    ''' A single match always wins. Otherwise the top wins if it scores at least 105 and leads by 20
    ''' (146 against 100 passes), or if its name equals the query and it leads by at least 10.
    ''' </summary>
    Private Shared Function IsStrongSingleMatch(term As String, matches As List(Of SilaSmartJournalAccountCandidate)) As Boolean
        If matches Is Nothing OrElse matches.Count = 0 Then Return False
        If matches.Count = 1 Then Return True
        Dim top = matches(0)
        Dim second = matches(1)
        If top.Score >= 105D AndAlso (top.Score - second.Score) >= 20D Then Return True
        Dim name = NormalizeForMatch(top.TreeName)
        Dim query = NormalizeForMatch(term)
        Return name = query AndAlso (top.Score - second.Score) >= 10D
    End Function

    ''' <summary>
    ''' Negative amounts become 0 and values are rounded to 3 decimals, matching how the debit total
    ''' is summed.
    ''' </summary>
    Private Shared Function CreateLine(side As String, accountText As String, amount As Decimal, note As String, groupHint As String) As SilaJournalEntryLineDraft
        Return New SilaJournalEntryLineDraft() With {
            .Side = side,
            .AccountText = NormalizeSpaces(accountText),
            .AccountGroupHint = NormalizeSpaces(groupHint),
            .Amount = Decimal.Round(Math.Max(amount, 0D), 3),
            .Note = NormalizeSpaces(note)
        }
    End Function

    ''' <summary>
    ''' Overwrites AccountText with the real account name, so the line no longer carries the
    ''' searched wording.
    ''' </summary>
    Private Shared Sub ApplyAccount(line As SilaJournalEntryLineDraft, account As SilaSmartJournalAccountCandidate)
        If line Is Nothing OrElse account Is Nothing Then Exit Sub
        line.AccountId = account.TreeId
        line.AccountCode = account.TreeNum
        line.AccountName = account.TreeName
        line.AccountParentName = account.ParentName
        line.AccountText = account.TreeName
    End Sub

    ''' <summary>
    ''' Builds a non-postable proposal whose draft holds only the chat, text and note; multi-line
    ''' messages have their line breaks collapsed by NormalizeSpaces.
    ''' </summary>
    Private Shared Function AdviceOnly(chatId As Long, originalText As String, message As String) As VelratoAccountingAdvisorProposal
        Return New VelratoAccountingAdvisorProposal() With {
            .TemplateKey = "smart_journal_advice",
            .TemplateTitle = "مساعد القيود الذكي",
            .AdviceText = NormalizeSpaces(message),
            .AdviceOnly = True,
            .Draft = New SilaJournalEntryDraft() With {.ChatId = chatId, .OriginalText = originalText, .Note = NormalizeSpaces(originalText)}
        }
    End Function

    ''' <summary>
    ''' Missing columns or DBNull become empty or zero, so a row without TreeID yields TreeId 0,
    ''' which callers filter out.
    ''' </summary>
    Private Shared Function ReadCandidate(row As DataRow) As SilaSmartJournalAccountCandidate
        Return New SilaSmartJournalAccountCandidate() With {
            .TreeId = SafeRowInt(row, "TreeID"),
            .TreeNum = SafeRowString(row, "TreeNum"),
            .TreeName = SafeRowString(row, "TreeName"),
            .ParentName = SafeRowString(row, "ParentName"),
            .HierarchyPath = SafeRowString(row, "HierarchyPath"),
            .Balance = SafeRowDecimal(row, "Balance")
        }
    End Function

    ''' <summary>
    ''' Trims and collapses spaces, drops empty terms and keeps the first occurrence of exact
    ''' duplicates.
    ''' </summary>
    Private Shared Function CleanTerms(values As IEnumerable(Of String)) As List(Of String)
        Dim results As New List(Of String)()
        If values Is Nothing Then Return results
        For Each item In values
            Dim value = NormalizeSpaces(item)
            If value <> "" AndAlso Not results.Contains(value) Then results.Add(value)
        Next
        Return results
    End Function

    ''' <summary>
    ''' Uses ordinal, case-sensitive substring tests, so matching relies on callers having
    ''' normalized the text beforehand.
    ''' </summary>
    Private Shared Function ContainsAny(text As String, values As IEnumerable(Of String)) As Boolean
        Dim value = If(text, "")
        If values Is Nothing Then Return False
        For Each item In values
            If item IsNot Nothing AndAlso value.Contains(item) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Replaces each Arabic-Indic digit with the ASCII digit equal to its position in the string,
    ''' so the character order must stay zero through nine.
    ''' </summary>
    Private Shared Function NormalizeDigits(text As String) As String
        Dim value = If(text, "")
        Dim arabicDigits = "٠١٢٣٤٥٦٧٨٩".ToCharArray()
        For index = 0 To arabicDigits.Length - 1
            value = value.Replace(arabicDigits(index), CChar(index.ToString(CultureInfo.InvariantCulture)))
        Next
        Return value
    End Function

    ''' <summary>
    ''' Returns "" for null or whitespace, otherwise trims and collapses any whitespace run
    ''' (including newlines) to one space.
    ''' </summary>
    Private Shared Function NormalizeSpaces(text As String) As String
        If String.IsNullOrWhiteSpace(text) Then Return ""
        Return Regex.Replace(text.Trim(), "\s+", " ")
    End Function

    ''' <summary>
    ''' Folds alef variants to bare alef, taa marbuta to haa and alef maqsura to yaa, then turns
    ''' every non-letter, non-digit run into a space. This lets spelling variants compare equal in
    ''' ScoreAccount.
    ''' </summary>
    Private Shared Function NormalizeForMatch(text As String) As String
        Dim value = VelratoCanonicalTerms.NormalizeArabic(If(text, "")).ToLowerInvariant()
        value = value.Replace("أ", "ا").Replace("إ", "ا").Replace("آ", "ا").Replace("ة", "ه").Replace("ى", "ي")
        value = Regex.Replace(value, "[^\p{L}\p{Nd}]+", " ")
        Return NormalizeSpaces(value)
    End Function

    ''' <summary>
    ''' Uses the current culture, so group and decimal separators in advice and button labels depend
    ''' on the server settings.
    ''' </summary>
    Private Shared Function FormatMoney(value As Decimal) As String
        Return Decimal.Round(value, 3).ToString("N3", System.Globalization.CultureInfo.CurrentCulture)
    End Function

    Private Shared Function SafeRowString(row As DataRow, columnName As String) As String
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then Return ""
        Return Convert.ToString(row(columnName), System.Globalization.CultureInfo.CurrentCulture).Trim()
    End Function

    ''' <summary>
    ''' Parse failures silently return 0 instead of throwing.
    ''' </summary>
    Private Shared Function SafeRowInt(row As DataRow, columnName As String) As Integer
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then Return 0
        Dim value As Integer = 0
        Integer.TryParse(Convert.ToString(row(columnName), CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, value)
        Return value
    End Function

    ''' <summary>
    ''' Reads via invariant-culture text so SQL decimals parse the same under any server culture;
    ''' failures yield 0.
    ''' </summary>
    Private Shared Function SafeRowDecimal(row As DataRow, columnName As String) As Decimal
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then Return 0D
        Dim value As Decimal = 0D
        Decimal.TryParse(Convert.ToString(row(columnName), CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, value)
        Return value
    End Function
End Class
