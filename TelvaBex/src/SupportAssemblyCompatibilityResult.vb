''' <summary>
''' Holds the outcome of a compatibility check as a pass flag, a message and a diagnostic code; null
''' texts are stored as empty strings, so neither text property is ever Nothing.
''' </summary>
Public NotInheritable Class SupportAssemblyCompatibilityResult

    Public Sub New(isCompatible As Boolean, message As String, diagnosticCode As String)
        Me.IsCompatible = isCompatible
        Me.Message = If(message, String.Empty)
        Me.DiagnosticCode = If(diagnosticCode, String.Empty)
    End Sub

    Public ReadOnly Property IsCompatible As Boolean
    Public ReadOnly Property Message As String
    Public ReadOnly Property DiagnosticCode As String

End Class
