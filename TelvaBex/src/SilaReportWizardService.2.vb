' Final stage of the report wizard: turns a completed draft into readable slot names, a
' confirmation prompt and then an executed report. Confirmation prefers a patched result and
' otherwise offers run, manual-edit and cancel buttons, each tied to the pending session id.
' Execution consumes the pending session first, then tries a dedicated service chosen by option
' key. If no dedicated service handles it, it builds a query plan from the draft, normalizes it,
' enriches it, authorizes it and runs it through the orchestrator. Category detection normalizes
' incoming text and hands it to the patched detector.
Option Strict On
Option Explicit On

Partial Public NotInheritable Class SilaReportWizardService

#Region "Wizard execution"

    ''' <summary>
    ''' Looks up a name for a slot value using the resolver that matches the trimmed, lowercased
    ''' slot key; "account" and "mandob" share the account tree lookup. Unknown keys, missing
    ''' entities and blank names fall back to fallbackText, and Nothing becomes an empty string.
    ''' Example: slotKey " Store " with valueId 7 becomes "store" and returns that store's name if
    ''' it has one.
    ''' </summary>
    Private Shared Function ResolveSlotDisplayText(slotKey As String, valueId As Integer, fallbackText As String, logContext As SilaAiLogContext) As String
        ' A non-positive id means nothing was picked, so no resolver is called.
        If valueId <= 0 Then
            Return If(fallbackText, "")
        End If

        Select Case If(slotKey, "").Trim().ToLowerInvariant()
            Case "account", "mandob"
                Dim refAccount As VelratoEntityRef = SilaTreeResolver.LookupById(valueId, "account", logContext)
                If refAccount IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(refAccount.Name) Then Return refAccount.Name
            Case "store"
                Dim refStore As VelratoEntityRef = SilaStoreResolver.LookupById(valueId, logContext)
                If refStore IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(refStore.Name) Then Return refStore.Name
            Case "item"
                Dim refItem As VelratoEntityRef = SilaItemResolver.LookupById(valueId)
                If refItem IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(refItem.Name) Then Return refItem.Name
            Case "cost_center"
                Dim refCostCenter As VelratoEntityRef = VelratoCostCenterResolver.LookupById(valueId, logContext)
                If refCostCenter IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(refCostCenter.Name) Then Return refCostCenter.Name
        End Select

        Return If(fallbackText, "")
    End Function

    ''' <summary>
    ''' Completes every optional slot that is still open, marks it skipped and clears its text, and
    ''' returns how many it changed. Required slots stay open so the wizard can still ask for them.
    ''' A null draft or slot list gives 0. Example: required-open, optional-open and optional-done
    ''' slots change only the second one and return 1.
    ''' </summary>
    Private Shared Function SkipRemainingOptionalSlots(draft As SilaReportWizardDraft) As Integer
        If draft Is Nothing OrElse draft.Slots Is Nothing Then Return 0

        Dim skippedCount As Integer = 0
        For Each slot In draft.Slots
            If slot Is Nothing Then Continue For
            If slot.Completed Then Continue For
            If slot.Required Then Continue For

            slot.Completed = True
            slot.Skipped = True
            slot.ValueText = ""
            skippedCount += 1
        Next

        Return skippedCount
    End Function


    ''' <summary>
    ''' The patched confirmation wins whenever it returns a result. Otherwise there are two rows:
    ''' run on its own, then manual edit beside cancel. Callbacks carry the session id with actions
    ''' "run", "p"/"manual" and "x". The text combines the option label, the period description and
    ''' the slot summary.
    ''' </summary>
    Private Shared Function BuildConfirmationResult(pending As SilaPendingPlanSession, draft As SilaReportWizardDraft, logContext As SilaAiLogContext) As SilaProcessResult
        Dim patchedConfirmation As SilaProcessResult = TryBuildPatchedConfirmationResult(pending, draft, logContext)
        If patchedConfirmation IsNot Nothing Then Return patchedConfirmation

        Dim confirmButtons As New List(Of Telegram.Bot.Types.ReplyMarkups.InlineKeyboardButton())
        confirmButtons.Add(New Telegram.Bot.Types.ReplyMarkups.InlineKeyboardButton() {VelratoTelegramInlinePicker.BuildCallbackButton(U("✅ تنفيذ التقرير"), BuildCallback(pending.SessionId, "run", "0"), logContext)})
        confirmButtons.Add(New Telegram.Bot.Types.ReplyMarkups.InlineKeyboardButton() {VelratoTelegramInlinePicker.BuildCallbackButton(U("✍️ تعديل الصيغة يدويًا"), BuildCallback(pending.SessionId, "p", "manual"), logContext), VelratoTelegramInlinePicker.BuildCallbackButton(U("❌ إلغاء"), BuildCallback(pending.SessionId, "x", "0"), logContext)})

        Return SilaProcessResult.CreateNeedUserPick(
            U("✅ تم تجهيز البلاغ") & Environment.NewLine &
            U("الفئة: ") & " " & draft.OptionLabel & Environment.NewLine &
            U("الفترة: ") & " " & BuildCleanDateRangeDescription(draft.DateRange, draft.PeriodKey) & Environment.NewLine &
            BuildCleanSlotSummary(draft) & U("هل نفّذ البلاغ الآن؟"),
            New Telegram.Bot.Types.ReplyMarkups.InlineKeyboardMarkup(confirmButtons),
            pending)
    End Function

    ''' <summary>
    ''' The session is consumed before anything runs, so a repeated run tap after consumption gets
    ''' the expiry failure. A zero-row result keeps everything except its message, which is replaced
    ''' by the draft-specific no-data text.
    ''' </summary>
    Private Shared Function ExecuteWizard(pending As SilaPendingPlanSession, draft As SilaReportWizardDraft, logContext As SilaAiLogContext) As SilaProcessResult
        Dim removedPending As SilaPendingPlanSession = Nothing
        Dim removeReason As String = ""
        ' Fails when the store does not release the session for this session id and chat.
        If Not SilaAiSessionStore.TryConsumePendingPlan(pending.SessionId, pending.ChatId, removedPending, removeReason) Then
            Return SilaProcessResult.CreateFailure(U("❌ انتهت صلاحية التقرير المعلق."), "")
        End If

        Dim specializedResult As SilaProcessResult = TryExecuteSpecializedService(pending.ChatId, draft, logContext)
        If specializedResult IsNot Nothing Then
            Return specializedResult
        End If

        Dim plan As SilaQueryPlan = BuildDraftToQueryPlan(draft, logContext)
        If plan Is Nothing Then
            Return SilaProcessResult.CreateFailure(U("❌ تعذر تحويل بيانات المعالج إلى تنفيذ."), "")
        End If

        ' Normalization runs before enrichment, and the enriched plan is the one authorized and
        ' executed.
        plan = SilaQueryPlanNormalizer.Normalize(plan, logContext)
        plan = SilaBusinessRuleEnricher.Enrich(plan, logContext)

        Dim deniedMessage As String = ""
        If Not SilaPermissionService.AuthorizePlan(pending.ChatId, plan, logContext, deniedMessage) Then
            ' Shows the permission service's own denial text when it gives one, and a generic
            ' denial otherwise.
            Return SilaProcessResult.CreateFailure(If(String.IsNullOrWhiteSpace(deniedMessage), U("❌ لا تملك صلاحية تنفيذ هذا التقرير."), deniedMessage), "")
        End If

        Dim result As SilaProcessResult = SilaAiOrchestrator.ExecutePlan(pending.ChatId, plan, logContext)
        If result IsNot Nothing AndAlso result.RowsCount = 0 Then
            result.MessageText = BuildNoDataMessage(draft)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Rebuilds a user-style message from the draft so a dedicated service can parse it as if it
    ''' had been typed. Only five option keys are routed, and they are matched case-sensitively. It
    ''' returns Nothing when the key is not routed or the service declines, and ExecuteWizard then
    ''' falls through to the plan path.
    ''' </summary>
    Private Shared Function TryExecuteSpecializedService(chatId As Long, draft As SilaReportWizardDraft, logContext As SilaAiLogContext) As SilaProcessResult
        Dim option1 As SilaReportWizardOption = FindOption(draft.CategoryKey, draft.OptionKey)
        Dim syntheticText As String = BuildSyntheticUserText(draft, option1)
        Dim result As SilaProcessResult = Nothing

        Select Case draft.OptionKey
            Case "trial"
                If SilaTrialBalanceReportService.TryProcessMessage(chatId, syntheticText, logContext, result) Then Return result
            Case "final"
                If SilaFinalReportService.TryProcessMessage(chatId, syntheticText, logContext, result) Then Return result
            Case "srecon", "invaccrecon"
                If SilaSalesReconciliationAnalyzer.TryProcessMessage(chatId, syntheticText, logContext, result) Then Return result
            Case "accinsight"
                If SilaAccountingInsightService.TryProcessMessage(chatId, syntheticText, logContext, result) Then Return result
        End Select

        Return Nothing
    End Function

#End Region

#Region "Detection"

    ''' <summary>
    ''' Normalizes once here; the patched detector normalizes again before matching.
    ''' </summary>
    Private Shared Function DetectGeneralReportCategory(text As String) As String
        Return DetectGeneralReportCategoryPatched(TelvaBex.SilaResultFormatter.NormalizeIncomingText(text, Nothing))
    End Function

#End Region


End Class
