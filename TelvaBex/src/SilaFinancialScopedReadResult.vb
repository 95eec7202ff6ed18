''' <summary>
''' Carries the outcome of a scoped financial read: a state, a reason code, a message, the label of
''' the branch scope used, and the statement package. Every value is fixed at construction, and only
''' code inside the assembly can create one. Callers read State first to learn whether Package holds
''' data.
''' </summary>
Public NotInheritable Class SilaFinancialScopedReadResult
    Private ReadOnly _state As SilaFinancialReadState
    Private ReadOnly _reasonCode As String
    Private ReadOnly _message As String
    Private ReadOnly _scopeLabel As String
    Private ReadOnly _package As SilaFinancialStatementPackageResult

    Friend Sub New(ByVal stateValue As SilaFinancialReadState, ByVal reasonCodeValue As String, ByVal messageValue As String, ByVal scopeLabelValue As String, ByVal packageValue As SilaFinancialStatementPackageResult)
        _state = stateValue
        ' Reason code, message and scope label turn Nothing into "", so callers can compare or
        ' display them without null checks.
        _reasonCode = If(reasonCodeValue, "")
        _message = If(messageValue, "")
        _scopeLabel = If(scopeLabelValue, "")
        ' The package is kept only for Complete and dropped for any other state, even if one was
        ' passed. Package is Nothing unless the read succeeded.
        _package = If(stateValue = SilaFinancialReadState.Complete, packageValue, Nothing)
    End Sub

    Public ReadOnly Property State As SilaFinancialReadState
        Get
            Return _state
        End Get
    End Property

    Public ReadOnly Property ReasonCode As String
        Get
            Return _reasonCode
        End Get
    End Property

    Public ReadOnly Property Message As String
        Get
            Return _message
        End Get
    End Property

    Public ReadOnly Property ScopeLabel As String
        Get
            Return _scopeLabel
        End Get
    End Property

    Public ReadOnly Property Package As SilaFinancialStatementPackageResult
        Get
            Return _package
        End Get
    End Property
End Class
