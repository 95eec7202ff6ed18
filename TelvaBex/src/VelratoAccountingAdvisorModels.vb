''' <summary>
''' Plain data carriers with no behaviour of their own. Every String property starts as an empty
''' string rather than Nothing, so callers can concatenate or compare the properties without null
''' checks.
''' </summary>
Friend Class VelratoAdvisorAccountCandidate
    Public Property TreeId As Integer
    Public Property TreeNum As String = ""
    Public Property TreeName As String = ""
    Public Property TreeName3 As String = ""
    Public Property Score As Decimal
End Class

Friend Class VelratoPayrollEmployeeAccount
    Public Property TreeId As Integer
    Public Property TreeNum As String = ""
    Public Property TreeName As String = ""
    Public Property ParentName As String = ""
    Public Property Salary As Decimal
End Class

Friend Class VelratoAccountingAdvisorProposal
    Public Property TemplateKey As String = ""
    Public Property TemplateTitle As String = ""
    Public Property AdviceText As String = ""
    Public Property AdviceOnly As Boolean
    ''' <summary>
    ''' Each proposal gets its own fresh draft object. DirectResult stays Nothing until something
    ''' assigns it.
    ''' </summary>
    Public Property Draft As New SilaJournalEntryDraft()
    Public Property DirectResult As SilaProcessResult = Nothing
End Class

Friend Class VelratoAiJournalLineProposal
    Public Property Side As String = ""
    Public Property AccountText As String = ""
    Public Property AccountGroupHint As String = ""
    Public Property Amount As Decimal
    Public Property Note As String = ""
End Class
