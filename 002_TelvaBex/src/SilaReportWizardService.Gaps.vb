Partial Public NotInheritable Class SilaReportWizardService
    ' The button data ProcessWizardCallback reads back: action|session|key|value.
    Private Shared Function BuildCallback(sessionId As String, actionKey As String, actionValue As String) As String
        Return CallbackAction & "|" & sessionId & "|" & actionKey & "|" & actionValue
    End Function
End Class
