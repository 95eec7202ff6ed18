' Defines the error and result types that describe WhatsApp operations to callers. The provider
' exception carries a diagnostic code, a user-facing Arabic message, an optional HTTP status, an
' optional retry delay and a detail string. The seat-refused exception turns an
' InvalidOperationException whose message starts with "WA_RESOURCE_" into a typed exception, after
' IsResourceRefusal has matched it.
Imports System.Collections.Concurrent
Imports System.Net
Imports System.Net.Http
Imports Newtonsoft.Json.Linq

''' <summary>
''' A null code or message falls back to a default, so DiagnosticCode, UserMessageArabic and Message
''' are never null. Message reads "code: message".
''' </summary>
Public NotInheritable Class VelratoWhatsAppProviderException
    Inherits Exception

    ''' <summary>
    ''' Both constructors apply the same fallback text, so a changed default must be changed in
    ''' both; a null detail becomes empty, while status and retry delay stay Nothing when unknown.
    ''' </summary>
    Public Sub New(diagnosticCode As String, userMessageArabic As String, httpStatusCode As Integer?, retryAfter As TimeSpan?, diagnosticDetail As String)
        MyBase.New(If(diagnosticCode, "WA_PROVIDER_ERROR") & ": " & If(userMessageArabic, "تعذر تنفيذ عملية واتساب."))
        Me.DiagnosticCode = If(diagnosticCode, "WA_PROVIDER_ERROR")
        Me.UserMessageArabic = If(userMessageArabic, "تعذر تنفيذ عملية واتساب.")
        Me.HttpStatusCode = httpStatusCode
        Me.RetryAfter = retryAfter
        Me.DiagnosticDetail = If(diagnosticDetail, String.Empty)
    End Sub

    ''' <summary>
    ''' Same fallbacks as above, with the underlying failure kept as InnerException.
    ''' </summary>
    Public Sub New(diagnosticCode As String, userMessageArabic As String, httpStatusCode As Integer?, retryAfter As TimeSpan?, diagnosticDetail As String, innerException As Exception)
        MyBase.New(If(diagnosticCode, "WA_PROVIDER_ERROR") & ": " & If(userMessageArabic, "تعذر تنفيذ عملية واتساب."), innerException)
        Me.DiagnosticCode = If(diagnosticCode, "WA_PROVIDER_ERROR")
        Me.UserMessageArabic = If(userMessageArabic, "تعذر تنفيذ عملية واتساب.")
        Me.HttpStatusCode = httpStatusCode
        Me.RetryAfter = retryAfter
        Me.DiagnosticDetail = If(diagnosticDetail, String.Empty)
    End Sub

    Public ReadOnly Property DiagnosticCode As String
    Public ReadOnly Property UserMessageArabic As String
    Public ReadOnly Property HttpStatusCode As Integer?
    Public ReadOnly Property RetryAfter As TimeSpan?
    Public ReadOnly Property DiagnosticDetail As String
End Class

''' <summary>
''' Plain holder with no defaults, so its string properties stay Nothing until a caller sets them.
''' </summary>
Public NotInheritable Class VelratoWhatsAppPendingDeletionResult
    Public Property Completed As Boolean
    Public Property CanUnlinkLocally As Boolean
    Public Property DiagnosticCode As String
    Public Property UserMessageArabic As String
End Class

Public NotInheritable Class VelratoWhatsAppSeatRefusedException
    Inherits InvalidOperationException

    ''' <summary>
    ''' The message is always the fixed "WA_RESOURCE_SEAT_REQUIRED" whatever the denial code, and a
    ''' null code becomes empty.
    ''' </summary>
    Public Sub New(denialCode As String)
        MyBase.New("WA_RESOURCE_SEAT_REQUIRED")
        Me.DenialCode = If(denialCode, String.Empty)
    End Sub

    Public Sub New(denialCode As String, innerException As Exception)
        MyBase.New("WA_RESOURCE_SEAT_REQUIRED", innerException)
        Me.DenialCode = If(denialCode, String.Empty)
    End Sub

    Public ReadOnly Property DenialCode As String

    Friend Shared Function IsResourceRefusal(exception As Exception) As Boolean
        ' A refusal is recognized only by the "WA_RESOURCE_" message prefix. This also matches
        ' VelratoWhatsAppSeatRefusedException itself, whose message is
        ' "WA_RESOURCE_SEAT_REQUIRED".
        Return TypeOf exception Is InvalidOperationException AndAlso (If(exception.Message, String.Empty)).StartsWith("WA_RESOURCE_", StringComparison.Ordinal)
    End Function

    Friend Shared Function Wrap(refusal As InvalidOperationException) As VelratoWhatsAppSeatRefusedException
        ' DenialCode is "IDENTITY" only for a "WA_RESOURCE_IDENTITY" message, and empty for every
        ' other refusal.
        Dim code = If((If(refusal.Message, String.Empty)).StartsWith("WA_RESOURCE_IDENTITY", StringComparison.Ordinal), "IDENTITY", String.Empty)
        ' For example, "WA_RESOURCE_IDENTITY_MISSING" gives DenialCode "IDENTITY" and
        ' "WA_RESOURCE_QUOTA" gives empty, while the original refusal survives as InnerException.
        Return New VelratoWhatsAppSeatRefusedException(code, refusal)
    End Function
End Class
