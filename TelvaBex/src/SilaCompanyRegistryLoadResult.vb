''' <summary>
''' Carries a company registry load outcome: success flag, companies table, failure kind, Arabic
''' user message, technical diagnostic and exception.
''' </summary>
Public NotInheritable Class SilaCompanyRegistryLoadResult
    Public Property IsSuccess As Boolean
    Public Property Companies As DataTable
    Public Property FailureKind As SilaCompanyRegistryLoadFailureKind
    Public Property ArabicMessage As String
    Public Property TechnicalDiagnostic As String
    Public Property Failure As Exception
End Class
