Partial Public NotInheritable Class SilaReportWizardService
    ' The button data ProcessWizardCallback reads back: action|session|key|value.
    Private Shared Function BuildCallback(sessionId As String, actionKey As String, actionValue As String) As String
        Return CallbackAction & "|" & sessionId & "|" & actionKey & "|" & actionValue
    End Function

    ' The draft travels in the pending session as JSON; the prompt type tells the next message
    ' which step it answers.
    Private Shared Function CreateSession(chatId As Long, draft As SilaReportWizardDraft, promptType As String, signature As String) As SilaPendingPlanSession
        Return New SilaPendingPlanSession() With {
            .SessionId = Guid.NewGuid().ToString("N").Substring(0, 12),
            .ChatId = chatId,
            .UserText = If(draft.OriginalText, ""),
            .OriginalUserText = If(draft.OriginalText, ""),
            .RouteType = VelratoRouteRegistry.ReportWizard,
            .ExpectedEntityType = PendingType,
            .LastPromptType = promptType,
            .SemanticSignature = signature,
            .PendingPlanJson = Newtonsoft.Json.JsonConvert.SerializeObject(draft),
            .PendingEntityType = PendingType}
    End Function

    Private Shared Sub SaveDraft(pending As SilaPendingPlanSession, draft As SilaReportWizardDraft, promptType As String)
        pending.PendingPlanJson = Newtonsoft.Json.JsonConvert.SerializeObject(draft)
        pending.LastPromptType = promptType
        SilaAiSessionStore.SavePendingPlan(pending)
    End Sub

    Private Shared Function LoadDraft(pending As SilaPendingPlanSession) As SilaReportWizardDraft
        If pending Is Nothing OrElse String.IsNullOrWhiteSpace(pending.PendingPlanJson) Then Return Nothing
        Try
            Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of SilaReportWizardDraft)(pending.PendingPlanJson)
        Catch
            Return Nothing
        End Try
    End Function

    Private Shared Function FindOption(categoryKey As String, optionKey As String) As SilaReportWizardOption
        Dim options = GetOptions(categoryKey)
        If options Is Nothing Then Return Nothing
        Return options.FirstOrDefault(Function(item) String.Equals(item.OptionKey, If(optionKey, "").Trim(), StringComparison.OrdinalIgnoreCase))
    End Function

    Private Shared Function GetSlot(draft As SilaReportWizardDraft, slotKey As String) As SilaReportWizardSlot
        If draft Is Nothing OrElse draft.Slots Is Nothing Then Return Nothing
        Return draft.Slots.FirstOrDefault(Function(item) String.Equals(item.SlotKey, slotKey, StringComparison.OrdinalIgnoreCase))
    End Function

    ' A skipped slot gives no value.
    Private Shared Function GetSlotValue(draft As SilaReportWizardDraft, slotKey As String) As String
        Dim slot = GetSlot(draft, slotKey)
        If slot Is Nothing OrElse slot.Skipped Then Return ""
        Return If(slot.ValueText, "").Trim()
    End Function

    ' The first slot not answered yet; its index is kept in the draft.
    Private Shared Function GetNextPendingSlot(draft As SilaReportWizardDraft) As SilaReportWizardSlot
        If draft Is Nothing OrElse draft.Slots Is Nothing Then Return Nothing
        Dim index = draft.Slots.FindIndex(Function(item) Not item.Completed)
        If index < 0 Then Return Nothing
        draft.PendingSlotIndex = index
        Return draft.Slots(index)
    End Function

    ' Invoice reports on the sales side, where a shipping company is recorded on the invoice.
    Private Shared ReadOnly ShippingOptionKeys As String() = {"imsales", "imsalesreturn", "imtempsales", "smove", "stotal", "sprofit", "sbycust", "sbyitem"}

    ' The optional filters that the plan's entities do not carry: sales rep, shipping company and
    ' work order, each only when its slot was answered and not skipped.
    Private Shared Function BuildOptionFilters(option1 As SilaReportWizardOption, draft As SilaReportWizardDraft) As List(Of VelratoPlanFilter)
        Dim filters As New List(Of VelratoPlanFilter)()
        If option1 Is Nothing OrElse draft Is Nothing Then Return filters
        Dim mandob = GetSlot(draft, "mandob")
        If mandob IsNot Nothing AndAlso Not mandob.Skipped Then
            If mandob.ValueId.HasValue AndAlso mandob.ValueId.Value > 0 Then
                filters.Add(New VelratoPlanFilter() With {.Field = "mandob_id", .Operator = "=", .Value = mandob.ValueId.Value.ToString(Globalization.CultureInfo.InvariantCulture)})
            ElseIf GetSlotValue(draft, "mandob") <> "" Then
                filters.Add(New VelratoPlanFilter() With {.Field = "mandob_name", .Operator = "=", .Value = GetSlotValue(draft, "mandob")})
            End If
        End If
        If GetSlotValue(draft, "shipping") <> "" Then
            filters.Add(New VelratoPlanFilter() With {.Field = "shipping_company_name", .Operator = "=", .Value = GetSlotValue(draft, "shipping")})
        End If
        Dim workOrder = GetSlot(draft, "work_order")
        If workOrder IsNot Nothing AndAlso Not workOrder.Skipped AndAlso workOrder.ValueId.HasValue AndAlso workOrder.ValueId.Value > 0 Then
            filters.Add(New VelratoPlanFilter() With {.Field = "work_order_id", .Operator = "=", .Value = workOrder.ValueId.Value.ToString(Globalization.CultureInfo.InvariantCulture)})
        End If
        Return filters
    End Function

    ' The shipping slot is asked only for sales-side invoice reports.
    Private Shared Function ShouldAskInvoiceMovementShippingSlot(draft As SilaReportWizardDraft) As Boolean
        Return draft IsNot Nothing AndAlso ShippingOptionKeys.Contains(If(draft.OptionKey, "").Trim(), StringComparer.OrdinalIgnoreCase)
    End Function

    ' A work order is asked only where the work-orders module is available.
    Private Shared Function ShouldAskInvoiceMovementWorkOrderSlot(draft As SilaReportWizardDraft) As Boolean
        Return draft IsNot Nothing AndAlso VelratoModuleAccessService.ScopeAvailable("WorkOrders")
    End Function

    Private Shared Function ShouldAskReceiptMovementWorkOrderSlot(draft As SilaReportWizardDraft) As Boolean
        Return draft IsNot Nothing AndAlso VelratoModuleAccessService.ScopeAvailable("WorkOrders")
    End Function

    ' A request to create, change or remove data rather than to read a report.
    Private Shared Function LooksLikeWriteRequest(normalized As String) As Boolean
        ' Whole imperative words only, so report words such as "معدل" or "سجل الحركات" do not count.
        Return Text.RegularExpressions.Regex.IsMatch(If(normalized, ""), "(^|\s)(اضف|أضف|احذف|عدل|انشئ|أنشئ|رحل|ثبت|اعتمد|اعمل فاتورة|اصدر فاتورة|أصدر فاتورة)(\s|$)")
    End Function

    ' While a wizard waits for an answer: a message that is a new request of its own (a command,
    ' a write request, or another report the program recognises) and not an answer to the step.
    Private Shared Function LooksLikeNewExplicitNonWizardRequest(text As String) As Boolean
        Dim value As String = If(text, "").Trim()
        If value = "" Then Return False
        If value.StartsWith("/", StringComparison.Ordinal) Then Return True
        Dim normalized As String = SilaIntentFrameService.NormalizeIntentText(value)
        Return LooksLikeWriteRequest(normalized) OrElse
               SilaTrialBalanceReportService.LooksLikeTrialBalanceRequest(value) OrElse
               SilaFinalReportService.LooksLikeFinalReportRequest(value) OrElse
               SilaAccountingInsightService.LooksLikeAccountingInsightRequest(value)
    End Function
End Class
