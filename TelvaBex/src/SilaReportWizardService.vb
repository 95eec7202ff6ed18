' Drives the report wizard in chat. A typed message either answers the step a wizard session waits
' on or starts a new wizard when it names a report category, while button presses come back
' through ProcessWizardCallback. The steps run option, then period by button or typed text, then
' the filter slots one by one, then confirm and run. After each step SaveDraft writes the draft as
' JSON into the pending session, and its LastPromptType tells TryProcessMessage which typed answer
' is expected next. Each screen first tries its TryBuildPatched builder and falls back to the
' keyboard built here. BuildDraftToQueryPlan turns a finished draft into a SilaQueryPlan.
Imports Telegram.Bot.Types.ReplyMarkups

Partial Public NotInheritable Class SilaReportWizardService

    ''' <summary>
    ''' PendingType marks a pending session as a wizard session, and CallbackAction is the first
    ''' field of every wizard button's data.
    ''' </summary>
    Private Const PendingType As String = "report_wizard"
    Private Const CallbackAction As String = "rw"

#Region "Public Entry"

    ''' <summary>
    ''' Private constructor; the class is used only through its Shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function IsReportWizardPendingType(pendingEntityType As String) As Boolean
        Return String.Equals((If(pendingEntityType, "")).Trim(), PendingType, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Shared Function IsGeneralReportCategoryRequest(text As String) As Boolean
        ' An empty category result means the text names no report category.
        Return DetectGeneralReportCategoryPatched(SilaResultFormatter.NormalizeIncomingText(text, Nothing)) <> ""
    End Function

    ''' <summary>
    ''' Returns True when result holds a reply, and False to leave the message to other handlers,
    ''' which happens for empty text or text that names no category.
    ''' </summary>
    Public Shared Function TryProcessMessage(chatId As Long, userText As String, logContext As SilaAiLogContext, ByRef result As SilaProcessResult) As Boolean
        result = Nothing

        Dim u As String = SilaResultFormatter.NormalizeIncomingText(userText, logContext).Trim()
        If u = "" Then Return False

        Dim pending As SilaPendingPlanSession = Nothing
        Dim lastPromptType As String = ""

        ' Only the chat's latest pending plan is considered, and only when it is a wizard session.
        If SilaAiSessionStore.TryGetLatestPendingPlanByChat(chatId, pending, lastPromptType) AndAlso pending IsNot Nothing AndAlso IsReportWizardPendingType(pending.PendingEntityType) Then

            ' Checked before the typed-answer branches, so a slash command, a write request or
            ' another recognised report gets a cancel-current-wizard prompt instead of being read
            ' as a period or filter value.
            If LooksLikeNewExplicitNonWizardRequest(u) Then
                result = BuildCancelCurrentWizardPrompt(pending, logContext)
                Return True
            End If

            Dim draft As SilaReportWizardDraft = LoadDraft(pending)

            ' Typed answers are taken only in these two prompt types. In any other step, or when
            ' the draft fails to load, the text falls through to category detection and may open a
            ' second wizard.
            If draft IsNot Nothing AndAlso String.Equals(pending.LastPromptType, "report_wizard_period_manual", StringComparison.OrdinalIgnoreCase) Then
                result = ApplyManualPeriodAndContinue(pending, draft, u, logContext)
                Return True
            End If

            If draft IsNot Nothing AndAlso String.Equals(pending.LastPromptType, "report_wizard_slot_manual", StringComparison.OrdinalIgnoreCase) Then
                result = ApplyManualSlotAndContinue(pending, draft, u, logContext)
                Return True
            End If

        End If

        ' The newer detector is tried first, and DetectGeneralReportCategory is used only when it
        ' finds nothing.
        Dim categoryKey As String = DetectGeneralReportCategoryPatched(u)
        If categoryKey = "" Then
            categoryKey = DetectGeneralReportCategory(u)
        End If
        If categoryKey = "" Then Return False

        Dim draftNew As New SilaReportWizardDraft()
        draftNew.CategoryKey = categoryKey
        draftNew.Stage = "option"
        draftNew.OriginalText = u

        ' The session is saved before its buttons are built, so a tap on any of them finds it. The
        ' signature is "report_wizard:" plus the category key.
        Dim sessionNew As SilaPendingPlanSession = CreateSession(chatId, draftNew, "report_wizard_option", "report_wizard:" & categoryKey)
        SilaAiSessionStore.SavePendingPlan(sessionNew)
        result = BuildOptionSelectionResult(sessionNew, draftNew, logContext)
        Return True
    End Function

    Public Shared Function ProcessWizardCallback(chatId As Long, callbackData As String, logContext As SilaAiLogContext) As SilaProcessResult
        ' The data must split into exactly four parts; for example, "rw|a1b2c3d4e5f6|o|smove"
        ' gives action "o" and value "smove". A '|' inside the id or value would add parts and be
        ' rejected.
        Dim parts As String() = (If(callbackData, "")).Split("|"c)
        If parts.Length <> 4 OrElse Not String.Equals(parts(0), CallbackAction, StringComparison.OrdinalIgnoreCase) Then
            Return SilaProcessResult.CreateFailure("تعذر قراءة التقرير المطلوب.", "")
        End If

        Dim sessionId As String = parts(1).Trim()
        Dim actionKey As String = parts(2).Trim().ToLowerInvariant()
        ' Key and value are lowercased here, so every handler compares with lowercase literals.
        Dim actionValue As String = parts(3).Trim().ToLowerInvariant()

        Dim pending As SilaPendingPlanSession = Nothing
        Dim lastPromptType As String = ""
        ' Lookup is by session id and chat, so a button from a removed session or from another
        ' chat fails here.
        If Not SilaAiSessionStore.TryGetPendingPlan(sessionId, chatId, pending, lastPromptType) OrElse pending Is Nothing Then
            Return SilaProcessResult.CreateFailure("انتهت هذه الخطوة وأصبحت قديمة. اكتب التقرير مرة أخرى.", "")
        End If

        ' The session exists but belongs to another flow.
        If Not IsReportWizardPendingType(pending.PendingEntityType) Then
            Return SilaProcessResult.CreateFailure("تعذر تنفيذ هذا الزر لأنه تابع لطلب سابق.", "")
        End If

        Dim draft As SilaReportWizardDraft = LoadDraft(pending)
        ' Unreadable JSON makes LoadDraft return Nothing. The session is then removed, so further
        ' taps on its buttons report a stale step.
        If draft Is Nothing Then
            SilaAiSessionStore.RemovePendingPlan(sessionId)
            Return SilaProcessResult.CreateFailure("تعذر استكمال هذا التقرير. اكتب التقرير مرة أخرى.", "")
        End If

        Select Case actionKey
            Case "o"
                Return ApplyOptionSelection(pending, draft, actionValue, logContext)

            Case "p"
                Return ApplyPeriodSelection(pending, draft, actionValue, logContext)

            Case "f"
                Return ApplyFilterSelection(pending, draft, actionValue, logContext)

            Case "run"
                Return ExecuteWizard(pending, draft, logContext)

            Case "x"
                ' Cancel deletes the session and returns a success that carries only the message.
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                Return SilaProcessResult.CreateSuccess("تم إيقاف هذا التقرير.", "", 0, "", "", "", "", "application/pdf")

            Case Else
                Return SilaProcessResult.CreateFailure("هذا الزر لم يعد صالحًا.", "")
        End Select
    End Function

    ''' <summary>
    ''' Needs a chosen OptionKey that FindOption still finds in the draft's category; otherwise the
    ''' result is Nothing.
    ''' </summary>
    Public Shared Function BuildDraftToQueryPlan(draft As SilaReportWizardDraft, Optional logContext As SilaAiLogContext = Nothing) As SilaQueryPlan
        If draft Is Nothing OrElse String.IsNullOrWhiteSpace(draft.OptionKey) Then Return Nothing

        Dim option1 As SilaReportWizardOption = FindOption(draft.CategoryKey, draft.OptionKey)
        If option1 Is Nothing Then Return Nothing

        Dim plan As New SilaQueryPlan()
        plan.UserText = BuildSyntheticUserText(draft, option1)
        plan.IntentType = "query"
        plan.Domain = option1.Domain
        plan.Action = option1.Action
        plan.Measure = option1.Measure
        plan.QueryShape = option1.QueryShape
        plan.DetailLevel = option1.DetailLevel
        plan.RequiresSingleEntity = option1.RequiresSingleEntity
        plan.OutputPreference = "pdf"
        plan.Confidence = 0.98D

        ' In VB a Nothing string equals "", so a Nothing GroupBy is skipped too.
        If option1.GroupBy <> "" Then
            plan.GroupBy.Add(option1.GroupBy)
        End If

        ' With no draft range the plan keeps its own default range.
        If draft.DateRange IsNot Nothing Then
            plan.DateRange = draft.DateRange
        End If

        ' Sales rep, shipping and work order go into plan.Filters, while account, item, store and
        ' cost center go into plan.Entities below.
        For Each filter As VelratoPlanFilter In BuildOptionFilters(option1, draft)
            plan.Filters.Add(filter)
        Next

        ' A positive ValueId gives a resolved entity with id, name and text. Otherwise only the
        ' typed text is set and Resolved stays as it was. A skipped or missing slot leaves the
        ' entity untouched.
        Dim accountSlot As SilaReportWizardSlot = GetSlot(draft, "account")
        If accountSlot IsNot Nothing AndAlso Not accountSlot.Skipped Then
            If accountSlot.ValueId.HasValue AndAlso accountSlot.ValueId.Value > 0 Then
                plan.Entities.Account.Id = accountSlot.ValueId.Value
                plan.Entities.Account.Name = accountSlot.ValueText
                plan.Entities.Account.Text = accountSlot.ValueText
                plan.Entities.Account.Resolved = True
            ElseIf GetSlotValue(draft, "account") <> "" Then
                plan.Entities.Account.Text = GetSlotValue(draft, "account")
            End If
        End If

        ' The same rules as the account block, for the item.
        Dim itemSlot As SilaReportWizardSlot = GetSlot(draft, "item")
        If itemSlot IsNot Nothing AndAlso Not itemSlot.Skipped Then
            If itemSlot.ValueId.HasValue AndAlso itemSlot.ValueId.Value > 0 Then
                plan.Entities.Item.Id = itemSlot.ValueId.Value
                plan.Entities.Item.Name = itemSlot.ValueText
                plan.Entities.Item.Text = itemSlot.ValueText
                plan.Entities.Item.Resolved = True
            ElseIf GetSlotValue(draft, "item") <> "" Then
                plan.Entities.Item.Text = GetSlotValue(draft, "item")
            End If
        End If

        ' The same rules, for the store.
        Dim storeSlot As SilaReportWizardSlot = GetSlot(draft, "store")
        If storeSlot IsNot Nothing AndAlso Not storeSlot.Skipped Then
            If storeSlot.ValueId.HasValue AndAlso storeSlot.ValueId.Value > 0 Then
                plan.Entities.Store.Id = storeSlot.ValueId.Value
                plan.Entities.Store.Name = storeSlot.ValueText
                plan.Entities.Store.Text = storeSlot.ValueText
                plan.Entities.Store.Resolved = True
            ElseIf GetSlotValue(draft, "store") <> "" Then
                plan.Entities.Store.Text = GetSlotValue(draft, "store")
            End If
        End If

        ' The same rules, for the cost center.
        Dim costCenterSlot As SilaReportWizardSlot = GetSlot(draft, "cost_center")
        If costCenterSlot IsNot Nothing AndAlso Not costCenterSlot.Skipped Then
            If costCenterSlot.ValueId.HasValue AndAlso costCenterSlot.ValueId.Value > 0 Then
                plan.Entities.CostCenter.Id = costCenterSlot.ValueId.Value
                plan.Entities.CostCenter.Name = costCenterSlot.ValueText
                plan.Entities.CostCenter.Text = costCenterSlot.ValueText
                plan.Entities.CostCenter.Resolved = True
            ElseIf GetSlotValue(draft, "cost_center") <> "" Then
                plan.Entities.CostCenter.Text = GetSlotValue(draft, "cost_center")
            End If
        End If

        Return plan
    End Function

#End Region

#Region "Option / Period"

    Private Shared Function BuildOptionSelectionResult(session As SilaPendingPlanSession, draft As SilaReportWizardDraft, logContext As SilaAiLogContext) As SilaProcessResult
        Dim patchedResult As SilaProcessResult = TryBuildPatchedOptionSelectionResult(session, draft, logContext)
        If patchedResult IsNot Nothing Then Return patchedResult

        Dim options As List(Of SilaReportWizardOption) = GetOptions(draft.CategoryKey)
        If options Is Nothing OrElse options.Count = 0 Then
            Return SilaProcessResult.CreateFailure("لا يوجد تقارير متاحة في هذا القسم حاليًا.", "")
        End If

        ' One option per row, and the callback value is the OptionKey. ProcessWizardCallback
        ' lowercases it on return, and FindOption compares without case, so mixed-case keys still
        ' match.
        Dim rows As New List(Of InlineKeyboardButton())()
        For Each item In options
            rows.Add(New InlineKeyboardButton() {
                VelratoTelegramInlinePicker.BuildCallbackButton(GetWizardOptionDisplayLabel(item.OptionKey, item.Label), BuildCallback(session.SessionId, "o", item.OptionKey), logContext)
            })
        Next

        rows.Add(New InlineKeyboardButton() {
            VelratoTelegramInlinePicker.BuildCallbackButton("✖️ إلغاء", BuildCallback(session.SessionId, "x", "0"), logContext)
        })

        Return SilaProcessResult.CreateNeedUserPick(BuildCleanOptionPrompt(draft.CategoryKey), New InlineKeyboardMarkup(rows), session)
    End Function

    Private Shared Function ApplyOptionSelection(pending As SilaPendingPlanSession, draft As SilaReportWizardDraft, optionKey As String, logContext As SilaAiLogContext) As SilaProcessResult
        Dim option1 As SilaReportWizardOption = FindOption(draft.CategoryKey, optionKey)
        If option1 Is Nothing Then
            Return SilaProcessResult.CreateFailure("التقرير المختار غير صالح.", "")
        End If

        ' Choosing "imove" keeps the same session but moves the draft to the movement-type
        ' category, clears any chosen option and slots, and shows the new list. The wizard then
        ' waits at the option step again.
        If String.Equals(draft.CategoryKey, "invoice_reports", StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(optionKey, "imove", StringComparison.OrdinalIgnoreCase) Then
            draft.CategoryKey = "invoice_movement_types"
            draft.Stage = "option"
            draft.OptionKey = ""
            draft.OptionLabel = ""
            draft.Slots = New List(Of SilaReportWizardSlot)()
            SaveDraft(pending, draft, "report_wizard_option")
            Return BuildOptionSelectionResult(pending, draft, logContext)
        End If

        ' The key is stored from the option, not from the lowercased callback value, so it keeps
        ' the option's own casing.
        draft.OptionKey = option1.OptionKey
        draft.OptionLabel = GetWizardOptionDisplayLabel(option1.OptionKey, option1.Label)
        draft.Stage = "period"
        ' OptionKey is set first, because the slot builders check draft.OptionKey, for example for
        ' the shipping slot.
        draft.Slots = BuildSlotsForOption(option1, draft, logContext)
        draft.PendingSlotIndex = 0

        SaveDraft(pending, draft, "report_wizard_period")
        Return BuildPeriodSelectionResult(pending, draft, logContext)
    End Function

    ''' <summary>
    ''' The fallback keyboard sends the same period keys as the patched one.
    ''' </summary>
    Private Shared Function BuildPeriodSelectionResult(pending As SilaPendingPlanSession, draft As SilaReportWizardDraft, logContext As SilaAiLogContext) As SilaProcessResult
        Dim patchedResult As SilaProcessResult = TryBuildPatchedPeriodSelectionResult(pending, draft, logContext)
        If patchedResult IsNot Nothing Then Return patchedResult

        Dim rows As New List(Of InlineKeyboardButton())()
        rows.Add(New InlineKeyboardButton() {
            VelratoTelegramInlinePicker.BuildCallbackButton("📅 اليوم", BuildCallback(pending.SessionId, "p", "today"), logContext),
            VelratoTelegramInlinePicker.BuildCallbackButton("أمس", BuildCallback(pending.SessionId, "p", "yesterday"), logContext)
        })
        rows.Add(New InlineKeyboardButton() {
            VelratoTelegramInlinePicker.BuildCallbackButton("هذا الأسبوع", BuildCallback(pending.SessionId, "p", "thisweek"), logContext),
            VelratoTelegramInlinePicker.BuildCallbackButton("هذا الشهر", BuildCallback(pending.SessionId, "p", "thismonth"), logContext)
        })
        rows.Add(New InlineKeyboardButton() {
            VelratoTelegramInlinePicker.BuildCallbackButton("⬅️ الشهر الماضي", BuildCallback(pending.SessionId, "p", "lastmonth"), logContext),
            VelratoTelegramInlinePicker.BuildCallbackButton("📚 هذه السنة", BuildCallback(pending.SessionId, "p", "thisyear"), logContext)
        })
        rows.Add(New InlineKeyboardButton() {
            VelratoTelegramInlinePicker.BuildCallbackButton("♾️ كل الفترات", BuildCallback(pending.SessionId, "p", "all"), logContext),
            VelratoTelegramInlinePicker.BuildCallbackButton("✏️ مدة يدوية", BuildCallback(pending.SessionId, "p", "manual"), logContext)
        })
        rows.Add(New InlineKeyboardButton() {
            VelratoTelegramInlinePicker.BuildCallbackButton("✖️ إلغاء", BuildCallback(pending.SessionId, "x", "0"), logContext)
        })

        Return SilaProcessResult.CreateNeedUserPick("🗓️ اختر الفترة:" & Environment.NewLine & "💁 التقرير المختار:" & " " & draft.OptionLabel, New InlineKeyboardMarkup(rows), pending)
    End Function

    Private Shared Function ApplyPeriodSelection(pending As SilaPendingPlanSession, draft As SilaReportWizardDraft, periodKey As String, logContext As SilaAiLogContext) As SilaProcessResult
        ' "manual" shows no keyboard. The saved prompt type report_wizard_period_manual makes
        ' TryProcessMessage send the next typed message to ApplyManualPeriodAndContinue.
        If periodKey = "manual" Then
            draft.Stage = "period_manual"
            SaveDraft(pending, draft, "report_wizard_period_manual")
            Return SilaProcessResult.CreateNeedUserPick("🗓️ اكتب مدة التقرير يدويًا." & Environment.NewLine & "مثال: من 1 إلى 30 شهر 04" & Environment.NewLine & "أو شهر """, Nothing, pending)
        End If

        ' Every other key is stored as-is, and BuildDateRangeFromPeriodKey turns it into the
        ' range.
        draft.PeriodKey = periodKey
        draft.DateRange = BuildDateRangeFromPeriodKey(periodKey)
        draft.Stage = "filters"

        SaveDraft(pending, draft, "report_wizard_filter")
        Return AskNextFilterOrConfirm(pending, draft, logContext)
    End Function

    Private Shared Function ApplyManualPeriodAndContinue(pending As SilaPendingPlanSession, draft As SilaReportWizardDraft, periodText As String, logContext As SilaAiLogContext) As SilaProcessResult
        ' The resolver gets an empty base range. Nothing or Kind "none" means the text was not
        ' understood.
        Dim resolved As VelratoPlanDateRange = SilaDateRangeResolver.Resolve(periodText, New VelratoPlanDateRange(), logContext)
        If resolved Is Nothing OrElse String.Equals(If(resolved.Kind, ""), "none", StringComparison.OrdinalIgnoreCase) Then
            ' The prompt type stays report_wizard_period_manual, so the user's next message is
            ' tried as a period again.
            SaveDraft(pending, draft, "report_wizard_period_manual")
            Return SilaProcessResult.CreateNeedUserPick("⚠️ لم أستطع فهم الفترة المدخلة." & " " & "شهر """ & " " & "أو" & " " & "اكتب مدة واضحة مثل: من 1 إلى 30 شهر 04" & ".", Nothing, pending)
        End If

        draft.PeriodKey = "manual"
        draft.DateRange = resolved
        draft.Stage = "filters"

        SaveDraft(pending, draft, "report_wizard_filter")
        Return AskNextFilterOrConfirm(pending, draft, logContext)
    End Function

#End Region

#Region "Filters"

    Private Shared Function AskNextFilterOrConfirm(pending As SilaPendingPlanSession, draft As SilaReportWizardDraft, logContext As SilaAiLogContext) As SilaProcessResult
        ' Once all slots are completed, or there are none, the wizard moves to confirmation
        ' instead of asking.
        Dim nextSlot As SilaReportWizardSlot = GetNextPendingSlot(draft)
        If nextSlot Is Nothing Then
            draft.Stage = "confirm"
            SaveDraft(pending, draft, "report_wizard_confirm")
            Return BuildConfirmationResult(pending, draft, logContext)
        End If

        draft.Stage = "filter"
        SaveDraft(pending, draft, "report_wizard_filter")

        ' The patched prompt is used whenever the draft and slot exist, so the keyboard below is
        ' only a fallback.
        Dim patchedResult As SilaProcessResult = TryBuildPatchedFilterPromptResult(pending, draft, nextSlot, logContext)
        If patchedResult IsNot Nothing Then Return patchedResult

        Dim rows As New List(Of InlineKeyboardButton())()
        rows.Add(New InlineKeyboardButton() {
            VelratoTelegramInlinePicker.BuildCallbackButton("✏️ كتابة يدوي", BuildCallback(pending.SessionId, "f", "manual"), logContext)
        })

        ' Only optional slots get skip and all; a required slot can be answered only by typing.
        If Not nextSlot.Required Then
            rows.Add(New InlineKeyboardButton() {
                VelratoTelegramInlinePicker.BuildCallbackButton("➡️ تخطي", BuildCallback(pending.SessionId, "f", "skip"), logContext),
                VelratoTelegramInlinePicker.BuildCallbackButton("الكل", BuildCallback(pending.SessionId, "f", "all"), logContext)
            })
        End If

        rows.Add(New InlineKeyboardButton() {
            VelratoTelegramInlinePicker.BuildCallbackButton("✖️ إلغاء", BuildCallback(pending.SessionId, "x", "0"), logContext)
        })

        Return SilaProcessResult.CreateNeedUserPick(nextSlot.PromptText, New InlineKeyboardMarkup(rows), pending)
    End Function

    Private Shared Function ApplyFilterSelection(pending As SilaPendingPlanSession, draft As SilaReportWizardDraft, valueKey As String, logContext As SilaAiLogContext) As SilaProcessResult
        ' The slot is taken from the draft, not from the button. An older filter button therefore
        ' acts on whichever slot is pending now.
        Dim slot As SilaReportWizardSlot = GetNextPendingSlot(draft)
        If slot Is Nothing Then
            Return BuildConfirmationResult(pending, draft, logContext)
        End If

        ' Typed entry: no keyboard, and the next message goes to ApplyManualSlotAndContinue
        ' through the saved prompt type.
        If valueKey = "manual" Then
            SaveDraft(pending, draft, "report_wizard_slot_manual")
            Return SilaProcessResult.CreateNeedUserPick(slot.ManualPromptText, Nothing, pending)
        End If

        ' Every value other than "manual" reaches this point, and each marks the current slot
        ' completed and skipped with no value.
        slot.Completed = True
        slot.Skipped = True
        slot.ValueText = ""
        slot.ValueId = Nothing

        ' On an optional slot, skip or all stops asking and runs the report at once. Any other
        ' case saves the draft and moves to the next slot.
        If Not slot.Required Then
            If String.Equals(valueKey, "skip", StringComparison.OrdinalIgnoreCase) OrElse _
               String.Equals(valueKey, "all", StringComparison.OrdinalIgnoreCase) Then
                Return SkipRemainingFiltersAndExecute(pending, draft, slot.SlotKey, logContext)
            End If
        End If

        SaveDraft(pending, draft, "report_wizard_filter")
        Return AskNextFilterOrConfirm(pending, draft, logContext)
    End Function

    Private Shared Function ApplyManualSlotAndContinue(pending As SilaPendingPlanSession, draft As SilaReportWizardDraft, valueText As String, logContext As SilaAiLogContext) As SilaProcessResult
        Dim slot As SilaReportWizardSlot = GetNextPendingSlot(draft)
        If slot Is Nothing Then
            Return BuildConfirmationResult(pending, draft, logContext)
        End If

        ' Normalised text that comes out empty re-asks the same slot and keeps the manual prompt
        ' type.
        Dim normalizedValue As String = SilaResultFormatter.NormalizeIncomingText(valueText, logContext).Trim()
        If normalizedValue = "" Then
            SaveDraft(pending, draft, "report_wizard_slot_manual")
            Return SilaProcessResult.CreateNeedUserPick(slot.ManualPromptText, Nothing, pending)
        End If

        ' Skip and all words count only on optional slots; on a required slot the same word is
        ' kept as a typed value.
        If Not slot.Required AndAlso IsSkipText(normalizedValue) Then
            slot.Skipped = True
            slot.ValueText = ""
            slot.ValueId = Nothing
        ElseIf Not slot.Required AndAlso IsAllText(normalizedValue) Then
            slot.Skipped = True
            slot.ValueText = ""
            slot.ValueId = Nothing
        Else
            slot.Skipped = False
            slot.ValueText = normalizedValue
            ' A positive id from the resolver replaces the typed text with the entity's display
            ' text. Without one, the typed text stays and BuildDraftToQueryPlan passes it on
            ' unresolved.
            slot.ValueId = ResolveSlotValueId(slot.SlotKey, normalizedValue, logContext)
            If slot.ValueId.HasValue AndAlso slot.ValueId.Value > 0 Then
                slot.ValueText = ResolveSlotDisplayText(slot.SlotKey, slot.ValueId.Value, normalizedValue, logContext)
            End If
        End If

        slot.Completed = True
        ' The words are checked again after Completed is set, so typing skip or all on an optional
        ' slot ends filtering and runs the report, like the buttons do.
        If Not slot.Required AndAlso (IsSkipText(normalizedValue) OrElse IsAllText(normalizedValue)) Then
            Return SkipRemainingFiltersAndExecute(pending, draft, slot.SlotKey, logContext)
        End If

        SaveDraft(pending, draft, "report_wizard_filter")
        Return AskNextFilterOrConfirm(pending, draft, logContext)
    End Function

    ''' <summary>
    ''' Remaining optional slots are settled first, and the draft is saved with prompt type
    ''' report_wizard_execute before ExecuteWizard runs.
    ''' </summary>
    Private Shared Function SkipRemainingFiltersAndExecute(pending As SilaPendingPlanSession, draft As SilaReportWizardDraft, triggerSlotKey As String, logContext As SilaAiLogContext) As SilaProcessResult
        SkipRemainingOptionalSlots(draft)
        SaveDraft(pending, draft, "report_wizard_execute")
        Return ExecuteWizard(pending, draft, logContext)
    End Function

    ''' <summary>
    ''' Returns a database id for the typed text, or Nothing for empty text, an unknown slot key or
    ''' no match.
    ''' </summary>
    Private Shared Function ResolveSlotValueId(slotKey As String, rawValue As String, logContext As SilaAiLogContext) As Integer?
        Dim value As String = If(rawValue, "").Trim()
        If value = "" Then Return Nothing

        Dim key As String = If(slotKey, "").Trim().ToLowerInvariant()
        Dim resolution As SilaEntityResolutionResult = Nothing

        Select Case key
            Case "account"
                resolution = SilaTreeResolver.Resolve(New VelratoEntityRef("account") With {.Text = value}, "account", logContext)

            Case "store"
                resolution = SilaStoreResolver.Resolve(New VelratoEntityRef("store") With {.Text = value}, logContext)

            Case "item"
                resolution = SilaItemResolver.Resolve(New VelratoEntityRef("item") With {.Text = value}, logContext)

            Case "cost_center"
                resolution = VelratoCostCenterResolver.Resolve(New VelratoEntityRef("cost_center") With {.Text = value}, logContext)

            ' The sales rep is looked up in the account tree with type "account". Its id is what
            ' BuildOptionFilters sends as mandob_id.
            Case "mandob"
                resolution = SilaTreeResolver.Resolve(New VelratoEntityRef("account") With {.Text = value}, "account", logContext)

            ' A work order must be typed as a positive whole number. Any other text gives Nothing,
            ' so no work-order filter is added, because BuildOptionFilters needs a positive
            ' ValueId.
            Case "work_order"
                Dim workOrderId As Integer = 0
                If Integer.TryParse(value, workOrderId) AndAlso workOrderId > 0 Then
                    Return workOrderId
                End If
                Return Nothing
        End Select

        ' Only the resolved entity's id is used. Suggestions alone give Nothing, and callers treat
        ' only ids above zero as found.
        If resolution IsNot Nothing AndAlso resolution.ResolvedEntity IsNot Nothing AndAlso resolution.ResolvedEntity.Id.HasValue Then
            Return resolution.ResolvedEntity.Id.Value
        End If

        Return Nothing
    End Function

#End Region

End Class
