''' <summary>
''' Holds a readiness outcome and an exception for a not-ready one, whose message is the outcome's
''' UserMessage after SanitizeFailure has processed that outcome.
''' </summary>
Public NotInheritable Class MedicalSchemaReadinessResult
    Public Property IsReady As Boolean
    Public Property UserMessage As String = ""
    Public Property TechnicalDetails As String = ""
End Class
Public NotInheritable Class MedicalSchemaNotReadyException : Inherits InvalidOperationException
    Public ReadOnly Property Result As MedicalSchemaReadinessResult
    Public Sub New(result As MedicalSchemaReadinessResult)
        Me.New(MedicalSchemaReadinessService.SanitizeFailure(result), True)
    End Sub
    ''' <summary>
    ''' The Boolean parameter only separates this overload from the public constructor that calls
    ''' it.
    ''' </summary>
    Private Sub New(result As MedicalSchemaReadinessResult, sanitized As Boolean)
        MyBase.New(result.UserMessage)
        _Result = result
    End Sub
End Class
