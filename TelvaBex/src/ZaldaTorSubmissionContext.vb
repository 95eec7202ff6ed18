''' <summary>
''' Carries the workflow, optional transport, resolved company key and name, and diagnostic text to
''' callers.
''' </summary>
Friend NotInheritable Class ZaldaTorSubmissionContext
    Public Property Workflow As ZaldaTorSubmissionWorkflow
    Public Property Transport As ZaldaTorSqlTransport
    Public Property CompanyKey As String
    Public Property CompanyName As String
    Public Property Diagnostic As String
End Class
