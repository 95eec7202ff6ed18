''' <summary>
''' Carries a failed support submission for display, along with its kind and flags for retrying and
''' falling back. ToDisplayText joins the non-blank message, action and diagnostic code, each
''' trimmed and the code behind a fixed Arabic label, one per line, and returns an empty string when
''' all three are blank.
''' </summary>
Public NotInheritable Class SupportSubmissionFailure
    Public Property Kind As SupportSubmissionFailureKind
    Public Property Message As String
    Public Property Action As String
    Public Property DiagnosticCode As String
    Public Property CanRetry As Boolean
    Public Property AllowRustDeskFallback As Boolean

    Public Function ToDisplayText() As String
        Dim lines As New List(Of String)()
        If Not String.IsNullOrWhiteSpace(Message) Then
            lines.Add(Message.Trim())
        End If
        If Not String.IsNullOrWhiteSpace(Action) Then
            lines.Add(Action.Trim())
        End If
        If Not String.IsNullOrWhiteSpace(DiagnosticCode) Then
            lines.Add("رمز التشخيص: " & DiagnosticCode.Trim())
        End If
        Return String.Join(Environment.NewLine, lines)
    End Function
End Class
