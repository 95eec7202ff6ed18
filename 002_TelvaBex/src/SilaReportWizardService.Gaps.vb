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
End Class
