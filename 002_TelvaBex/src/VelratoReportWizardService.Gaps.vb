Partial Public NotInheritable Class SilaReportWizardService

    ''' <summary>The text the user gave for a slot of the draft; empty when the slot is missing or skipped.</summary>
    Private Shared Function GetSlotValue(draft As SilaReportWizardDraft, slotKey As String) As String
        If draft Is Nothing OrElse draft.Slots Is Nothing Then Return ""
        Dim slot = draft.Slots.FirstOrDefault(Function(s) s IsNot Nothing AndAlso String.Equals(s.SlotKey, slotKey, StringComparison.OrdinalIgnoreCase))
        If slot Is Nothing OrElse slot.Skipped Then Return ""
        Return If(slot.ValueText, "").Trim()
    End Function
End Class
