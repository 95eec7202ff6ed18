' Builds the chat screens of the report wizard, which are the period picker, the filter prompt and
' the final confirmation. It also keeps the table of filter slots that each report key gets, the
' preferred report order in each category and the short text for a date range. Each screen builder
' returns Nothing when its inputs are missing, so callers such as BuildPeriodSelectionResult fall
' back to their own keyboards. Otherwise it returns a need-user-pick result that carries the same
' pending session. Every button encodes its choice with BuildCallback as rw|session|action|value,
' which ProcessWizardCallback splits and routes: "p" to the period step, "f" to the filter step,
' "run" to execution and "x" to cancel.
Option Strict Off
Option Explicit On

Partial Public NotInheritable Class SilaReportWizardService
    ''' <summary>
    ''' بناء نتيجة اختيار الفترة المصلحة مع فصل الأسماء العربية عن المفاتيح التقنية المستخدمة في callback_data.
    ''' </summary>
    Private Shared Function TryBuildPatchedPeriodSelectionResult(ByVal pending As SilaPendingPlanSession, ByVal draft As SilaReportWizardDraft, ByVal logContext As SilaAiLogContext) As SilaProcessResult
        ' A Nothing result makes BuildPeriodSelectionResult build its own keyboard instead.
        ' pending.SessionId is needed for every button, because ProcessWizardCallback finds the
        ' session by it.
        If pending Is Nothing OrElse draft Is Nothing Then Return Nothing

        ' استخدام الأسماء العربية للفترات كنصوص عرض فقط، مع تمرير مفاتيح إنجليزية داخل callback_data.
        Dim periodRows As New List(Of Telegram.Bot.Types.ReplyMarkups.InlineKeyboardButton())()
        ' These keys reach ApplyPeriodSelection unchanged, because ProcessWizardCallback
        ' lowercases the value before dispatch. That step compares the value with "manual"
        ' directly and passes every other key to BuildDateRangeFromPeriodKey.
        periodRows.Add(New Telegram.Bot.Types.ReplyMarkups.InlineKeyboardButton() {
            VelratoTelegramInlinePicker.BuildCallbackButton(U("يومي"), BuildCallback(pending.SessionId, "p", "today"), logContext),
            VelratoTelegramInlinePicker.BuildCallbackButton(U("امس"), BuildCallback(pending.SessionId, "p", "yesterday"), logContext)})
        periodRows.Add(New Telegram.Bot.Types.ReplyMarkups.InlineKeyboardButton() {
            VelratoTelegramInlinePicker.BuildCallbackButton(U("هذا الاسبوع"), BuildCallback(pending.SessionId, "p", "thisweek"), logContext),
            VelratoTelegramInlinePicker.BuildCallbackButton(U("هذا الشهر"), BuildCallback(pending.SessionId, "p", "thismonth"), logContext)})
        periodRows.Add(New Telegram.Bot.Types.ReplyMarkups.InlineKeyboardButton() {
            VelratoTelegramInlinePicker.BuildCallbackButton(U("الشهر الماضي"), BuildCallback(pending.SessionId, "p", "lastmonth"), logContext),
            VelratoTelegramInlinePicker.BuildCallbackButton(U("هذه السنة"), BuildCallback(pending.SessionId, "p", "thisyear"), logContext)})
        periodRows.Add(New Telegram.Bot.Types.ReplyMarkups.InlineKeyboardButton() {
            VelratoTelegramInlinePicker.BuildCallbackButton(U("الكل"), BuildCallback(pending.SessionId, "p", "all"), logContext),
            VelratoTelegramInlinePicker.BuildCallbackButton(U("مخصص"), BuildCallback(pending.SessionId, "p", "manual"), logContext)})
        ' For "x" the value is never read; ProcessWizardCallback removes the pending plan and
        ' reports the wizard stopped.
        periodRows.Add(New Telegram.Bot.Types.ReplyMarkups.InlineKeyboardButton() {
            VelratoTelegramInlinePicker.BuildCallbackButton(U("إلغاء"), BuildCallback(pending.SessionId, "x", "0"), logContext)})

        Dim periodMarkup As New Telegram.Bot.Types.ReplyMarkups.InlineKeyboardMarkup(periodRows)
        ' The message has two lines, the prompt and draft.OptionLabel, which ApplyOptionSelection
        ' set from GetWizardOptionDisplayLabel.
        Return SilaProcessResult.CreateNeedUserPick(
            U("اختر الفترة الزمنية") & Environment.NewLine &
            U("التقرير:") & " " & draft.OptionLabel,
            periodMarkup, pending)
    End Function

    ''' <summary>
    ''' بناء رسالة الحقول مع تقليل الأزرار التي تكرر الأسماء العربية في callback_data.
    ''' </summary>
    Private Shared Function TryBuildPatchedFilterPromptResult(ByVal pending As SilaPendingPlanSession, ByVal draft As SilaReportWizardDraft, ByVal slot As SilaReportWizardSlot, ByVal logContext As SilaAiLogContext) As SilaProcessResult
        ' slot is the first uncompleted slot, found by GetNextPendingSlot in
        ' AskNextFilterOrConfirm.
        If pending Is Nothing OrElse draft Is Nothing OrElse slot Is Nothing Then Return Nothing

        Dim promptRows As New List(Of Telegram.Bot.Types.ReplyMarkups.InlineKeyboardButton())()
        ' The "manual" button makes ApplyFilterSelection save the prompt type
        ' report_wizard_slot_manual, so the user's next typed message goes to
        ' ApplyManualSlotAndContinue.
        promptRows.Add(New Telegram.Bot.Types.ReplyMarkups.InlineKeyboardButton() {
            VelratoTelegramInlinePicker.BuildCallbackButton(U("فلاتر أخرى"), BuildCallback(pending.SessionId, "f", "manual"), logContext)})
        ' Optional slots only: in ApplyFilterSelection both "all" and "skip" mark the slot skipped
        ' and call SkipRemainingFiltersAndExecute, so one tap ends filtering and runs the report.
        ' A required slot offers only typed entry and cancel.
        If Not slot.Required Then
            promptRows.Add(New Telegram.Bot.Types.ReplyMarkups.InlineKeyboardButton() {
                VelratoTelegramInlinePicker.BuildCallbackButton(U("الكل"), BuildCallback(pending.SessionId, "f", "all"), logContext),
                VelratoTelegramInlinePicker.BuildCallbackButton(U("تخطي"), BuildCallback(pending.SessionId, "f", "skip"), logContext)})
        End If
        promptRows.Add(New Telegram.Bot.Types.ReplyMarkups.InlineKeyboardButton() {
            VelratoTelegramInlinePicker.BuildCallbackButton(U("إلغاء"), BuildCallback(pending.SessionId, "x", "0"), logContext)})

        ' The hint is chosen by slot.Required alone and goes under the slot's own prompt text.
        Dim hintText As String = If(slot.Required, U("الحقل مطلوب لهذا التقرير"), U("يمكنك اختيار كل القيم أو تخطي هذا الحقل"))
        Return SilaProcessResult.CreateNeedUserPick(
            slot.PromptText & Environment.NewLine & hintText,
            New Telegram.Bot.Types.ReplyMarkups.InlineKeyboardMarkup(promptRows), pending)
    End Function

    ''' <summary>
    ''' بناء شاشة التأكيد النهائي مع إزالة الرموز والنجوم من العرض المختصر.
    ''' </summary>
    Private Shared Function TryBuildPatchedConfirmationResult(ByVal pending As SilaPendingPlanSession, ByVal draft As SilaReportWizardDraft, ByVal logContext As SilaAiLogContext) As SilaProcessResult
        ' A Nothing result lets BuildConfirmationResult use its own screen.
        If pending Is Nothing OrElse draft Is Nothing Then Return Nothing

        Dim confirmRows As New List(Of Telegram.Bot.Types.ReplyMarkups.InlineKeyboardButton())()
        ' "run" makes ProcessWizardCallback call ExecuteWizard with the draft as it was last
        ' saved.
        confirmRows.Add(New Telegram.Bot.Types.ReplyMarkups.InlineKeyboardButton() {
            VelratoTelegramInlinePicker.BuildCallbackButton(U("تشغيل التقرير"), BuildCallback(pending.SessionId, "run", "0"), logContext)})
        ' The change-period button sends p|manual, which opens typed period entry rather than the
        ' period keyboard. Since every slot is already completed here, AskNextFilterOrConfirm
        ' finds no pending slot after the new range and returns straight to this screen.
        confirmRows.Add(New Telegram.Bot.Types.ReplyMarkups.InlineKeyboardButton() {
            VelratoTelegramInlinePicker.BuildCallbackButton(U("تغيير الفترة"), BuildCallback(pending.SessionId, "p", "manual"), logContext),
            VelratoTelegramInlinePicker.BuildCallbackButton(U("إلغاء"), BuildCallback(pending.SessionId, "x", "0"), logContext)})

        ' BuildCleanSlotSummary returns "" or lines that end in a newline, so the closing question
        ' always starts on its own line.
        Dim summary As String = U("جاهز لتشغيل التقرير") & Environment.NewLine &
            U("التقرير:") & " " & draft.OptionLabel & Environment.NewLine &
            U("الفترة:") & " " & BuildCleanDateRangeDescription(draft.DateRange, draft.PeriodKey) & Environment.NewLine &
            BuildCleanSlotSummary(draft) &
            U("تأكيد التشغيل؟")

        Return SilaProcessResult.CreateNeedUserPick(summary,
            New Telegram.Bot.Types.ReplyMarkups.InlineKeyboardMarkup(confirmRows), pending)
    End Function

    ''' <summary>
    ''' بناء الحقول المعتمدة لكل تقرير.
    ''' </summary>
    Private Shared Function BuildCleanSlotsForOption(ByVal optionItem As SilaReportWizardOption, ByVal draft As SilaReportWizardDraft, ByVal logContext As SilaAiLogContext) As List(Of SilaReportWizardSlot)
        ' Keys not listed below also give Nothing (see the end), not an empty list.
        If optionItem Is Nothing Then Return Nothing
        Dim result As New List(Of SilaReportWizardSlot)()
        ' Appending "" turns a Nothing key into "" before Trim, and lowercasing lets a key such as
        ' "IMSales" match "imsales".
        Dim key As String = (optionItem.OptionKey & "").Trim().ToLowerInvariant()

        ' The order of the Add calls is the order of the questions, since GetNextPendingSlot
        ' always picks the first uncompleted slot.
        Select Case key
            ' فلاتر اختيارية عامة لتقارير الفواتير والمبيعات والمشتريات
            Case "imsales", "impurchases", "imsalesreturn", "impurchasereturn",
                 "imtempsales", "imtemppurchases", "imopening", "imtransfer",
                 "immanufacturing", "immaterialissue", "immaterialreceipt",
                 "imsupplyorder", "impurchaseorder",
                 "smove", "pmove", "stotal", "ptotal", "sprofit", "iprofit",
                 "sbycust", "sbyitem"
                ' All four general invoice filters are optional (the last argument is False), so
                ' each prompt offers all and skip.
                result.Add(CreateSlot("account", U("الفواتير تقريبا للحساب"), U("تحديد حساب محدد"), False))
                result.Add(CreateSlot("store", U("الفواتير تقريبا للمخزن**"), U("لـ*تحديد مخزن محدد"), False))
                result.Add(CreateSlot("cost_center", U("الفواتير تقريبا لمركز التكلفة"), U("لـ*تحديد مركز تكلفة محدد"), False))
                result.Add(CreateSlot("mandob", U("الفواتير تقريبا للمندوب *"), U("لـ*تحديد مندوب محدد"), False))
                ' ShouldAskInvoiceMovementShippingSlot reads draft.OptionKey, so the chosen key
                ' must already be on the draft. For example, imsales gets a shipping slot and
                ' impurchases does not.
                If ShouldAskInvoiceMovementShippingSlot(draft) Then
                    result.Add(CreateSlot("shipping", U("الفواتير تقريبا للشاحن*"), U("تحديد شاحن معين"), False))
                End If
                ' The work-order slot depends only on whether the WorkOrders scope is available,
                ' not on which report was chosen.
                If ShouldAskInvoiceMovementWorkOrderSlot(draft) Then
                    result.Add(CreateSlot("work_order", U("الفواتير تقريبا لأمر شغل**"), U("تحديد أمر شغل محدد"), False))
                End If
                Return result

            Case "invmove", "invmovegrp"
                result.Add(CreateSlot("store", U("نقل الاصناف للمخزن"), U("لـ*تحديد مخزن محدد"), False))
                result.Add(CreateSlot("item", U("نقل الاصناف الصنف"), U("لـتحديد صنف محدد"), False))
                result.Add(CreateSlot("account", U("نقل الاصناف الحساب"), U("لـ*تحديد حساب محدد"), False))
                result.Add(CreateSlot("cost_center", U("نقل المخزون لمركز التكلفة"), U("لـ*تحديد مركز تكلفة محدد"), False))
                result.Add(CreateSlot("mandob", U("نقل المخزون للمندوب *"), U("لـ*تحديد مندوب محدد"), False))
                Return result

            ' The item is required and asked first, so the first prompt shows no all or skip
            ' buttons.
            Case "itemmove"
                result.Add(CreateSlot("item", U("صنف نقل المخزن لـ*"), U("اختر الصنف المطلوب"), True))
                result.Add(CreateSlot("store", U("نقل المخزن للمخزن**"), U("لـ*تحديد مخزن محدد"), False))
                result.Add(CreateSlot("cost_center", U("نقل الاصناف لمركز التكلفة"), U("لـ*تحديد مركز تكلفة محدد"), False))
                Return result

            Case "itemdetail", "itembal"
                result.Add(CreateSlot("item", U("صنف نقل المخزن لـ*"), U("اختر الصنف المطلوب"), True))
                Return result

            ' Account-based reports need an account (True), and the cost center stays optional.
            Case "accstmt", "accstmtitems", "inactive", "accinsight", "accbal"
                result.Add(CreateSlot("account", U("شجرة الحسابات"), U("اختر الحساب المطلوب"), True))
                result.Add(CreateSlot("cost_center", U("مركز التكلفة"), U("اختر مركز تكلفة"), False))
                Return result

            ' In receipt reports the account is optional, and the work-order slot uses the same
            ' module check as the invoice reports.
            Case "rmove", "rqabd", "rpay"
                result.Add(CreateSlot("account", U("شجرة الحسابات"), U("اختر الحساب المطلوب"), False))
                result.Add(CreateSlot("cost_center", U("مركز التكلفة"), U("اختر مركز تكلفة"), False))
                If ShouldAskReceiptMovementWorkOrderSlot(draft) Then
                    result.Add(CreateSlot("work_order", U("امر شغل"), U("تحديد أمر شغل محدد**"), False))
                End If
                Return result

            Case "jmove", "jmovegrp"
                result.Add(CreateSlot("account", U("شجرة الحسابات"), U("اختر الحساب المطلوب"), False))
                result.Add(CreateSlot("cost_center", U("مركز التكلفة"), U("اختر مركز تكلفة"), False))
                Return result

            ' Trial balance and final reports ask only for an optional cost center.
            Case "trial", "final"
                result.Add(CreateSlot("cost_center", U("مركز التكلفة"), U("اختر مركز تكلفة"), False))
                Return result

        End Select

        ' Reached for any report key not listed, such as "invvalue" or "smost". If this Nothing
        ' ends up in draft.Slots, GetNextPendingSlot returns Nothing and the wizard goes straight
        ' to confirmation.
        Return Nothing
    End Function

    ''' <summary>
    ''' ترتيب التقارير المعتمد داخل كل تصنيف.
    ''' </summary>
    Private Shared Function GetPreferredWizardOptionKeys(ByVal categoryKey As String) As List(Of String)
        ' The key is normalised the same way as in BuildCleanSlotsForOption, and list order is
        ' display order. Some keys appear in more than one category, for example "srecon" and
        ' "trial".
        Select Case (categoryKey & "").Trim().ToLowerInvariant()
            ' "imove" here is not a report but an entry to a sub-menu: ApplyOptionSelection
            ' switches the draft to invoice_movement_types and shows that list.
            Case "invoice_reports" : Return New List(Of String)() From {"imove", "iprofit", "iwait", "idel", "srecon"}
            Case "invoice_movement_types" : Return New List(Of String)() From {"imsales", "impurchases", "imsalesreturn", "impurchasereturn", "imtempsales", "imtemppurchases", "imopening", "imtransfer", "immanufacturing", "immaterialissue", "immaterialreceipt", "imsupplyorder", "impurchaseorder"}
            Case "sales_reports" : Return New List(Of String)() From {"smove", "stotal", "sprofit", "sbycust", "sbyitem", "smost", "sleast", "unsold", "srecon"}
            Case "purchases_reports" : Return New List(Of String)() From {"pmove", "ptotal", "impurchases", "impurchasereturn", "iwait"}
            Case "inventory_reports" : Return New List(Of String)() From {"invmove", "invmovegrp", "invvalue", "invbal", "itemmove", "negstock", "stagnant", "itemsoldleast", "invaccrecon"}
            Case "item_reports" : Return New List(Of String)() From {"itemlist", "itemdetail", "itemmove", "itembal", "itemsoldmost", "itemsoldleast", "unsold"}
            Case "receipt_reports" : Return New List(Of String)() From {"rmove", "rqabd", "rpay"}
            Case "journal_reports" : Return New List(Of String)() From {"jmove", "jmovegrp", "trial"}
            Case "account_reports" : Return New List(Of String)() From {"accstmt", "accstmtitems", "inactive", "accinsight", "accbal", "trial"}
            Case "final_reports" : Return New List(Of String)() From {"final"}
            ' An unknown or empty category gives Nothing.
            Case Else : Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' سؤال بسيط وواضح عند اختيار تصنيف التقارير من القائمة الرئيسية.
    ''' </summary>
    Private Shared Function BuildCleanOptionPrompt(ByVal categoryKey As String) As String
        ' The section name comes from GetCategoryDisplayName with the raw category key.
        Return U("اختر التقرير") & Environment.NewLine & U("القسم:") & " " & GetCategoryDisplayName(categoryKey)
    End Function

    ''' <summary>
    ''' وصف الفترة بصيغة "من إلى" مختصرة.
    ''' </summary>
    Private Shared Function BuildCleanDateRangeDescription(ByVal range As VelratoPlanDateRange, ByVal periodKey As String) As String
        ' Without a start date the text is a fixed generic phrase, so a missing or empty range
        ' never shows as an empty "from" value.
        If range Is Nothing OrElse String.IsNullOrWhiteSpace(range.From) Then
            Return U("الفترة المحددة")
        End If

        ' A missing end date shows the range as a single day: From = A with an empty To gives "A
        ' إلى A".
        Dim toDate As String = If(String.IsNullOrWhiteSpace(range.To), range.From, range.To)
        Return range.From & " " & U("إلى") & " " & toDate
    End Function

End Class
