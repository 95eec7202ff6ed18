' Supplies the built-in WhatsApp partner token and account scope, and reports whether the token is
' usable. A blank token, or one equal to the not-configured marker, counts as unavailable. That
' state maps to the diagnostic code WA_ACCOUNT_CREDENTIAL_UNAVAILABLE, which UserMessageArabic
' turns into a user-facing text. The token source exposes the token and scope through the account
' interfaces and throws when the token is unavailable.
Imports System

Friend NotInheritable Class VelratoWhatsAppPartnerCredentialStatus
    Private ReadOnly _isConfigured As Boolean
    Private ReadOnly _diagnosticCode As String

    Friend Sub New(ByVal isConfigured As Boolean, ByVal diagnosticCode As String)
        _isConfigured = isConfigured
        ' Null becomes empty, so DiagnosticCode never returns Nothing.
        _diagnosticCode = If(diagnosticCode, String.Empty)
    End Sub

    Friend ReadOnly Property IsConfigured As Boolean
        Get
            Return _isConfigured
        End Get
    End Property

    Friend ReadOnly Property DiagnosticCode As String
        Get
            Return _diagnosticCode
        End Get
    End Property
End Class

Friend NotInheritable Class VelratoWhatsAppPartnerCredential
    ''' <summary>
    ''' Marker meaning no token is configured; it is matched ordinally after trimming.
    ''' </summary>
    Private Const DevelopmentPlaceholder As String = "VELRATO_WASENDER_PARTNER_PAT_NOT_CONFIGURED"
    Private Const PartnerAccountScopeId As String = "velrato-wasender-central-account-v1"
    Private Shared ReadOnly PartnerApiToken As String = "VELRATO_WASENDER_PARTNER_PAT_NOT_CONFIGURED"

    Private Sub New()
    End Sub

    Friend Shared Function Read() As String
        Return PartnerApiToken
    End Function

    Friend Shared Function ReadAccountScope() As String
        Return PartnerAccountScopeId
    End Function

    Friend Shared Function IsUnavailable(ByVal value As String) As Boolean
        Return String.IsNullOrWhiteSpace(value) OrElse
               String.Equals(value.Trim(), DevelopmentPlaceholder, StringComparison.Ordinal)
    End Function

    Friend Shared Function ReadStatus() As VelratoWhatsAppPartnerCredentialStatus
        Return StatusFromValue(PartnerApiToken)
    End Function

    ''' <summary>
    ''' Takes the token through a delegate; a null delegate throws, and the delegate's result goes
    ''' through the same availability check.
    ''' </summary>
    Friend Shared Function ReadStatus(ByVal tokenAccessor As Func(Of String)) As VelratoWhatsAppPartnerCredentialStatus
        If tokenAccessor Is Nothing Then Throw New ArgumentNullException(NameOf(tokenAccessor))
        Return StatusFromValue(tokenAccessor.Invoke())
    End Function

    Friend Shared Function StatusFromValue(ByVal value As String) As VelratoWhatsAppPartnerCredentialStatus
        If IsUnavailable(value) Then
            Return New VelratoWhatsAppPartnerCredentialStatus(False, "WA_ACCOUNT_CREDENTIAL_UNAVAILABLE")
        End If

        Return New VelratoWhatsAppPartnerCredentialStatus(True, String.Empty)
    End Function

    ''' <summary>
    ''' Only the unavailable code gets its specific message; any other code, including empty, gets
    ''' the generic failure text.
    ''' </summary>
    Friend Shared Function UserMessageArabic(ByVal diagnosticCode As String) As String
        If String.Equals(diagnosticCode, "WA_ACCOUNT_CREDENTIAL_UNAVAILABLE", StringComparison.Ordinal) Then
            Return "توكن شركة alronor لخدمة واتساب ليس داخل بناء البرنامج؛ واتساب يعمل عبر خدمة alronor، وعنوانها غير مضبوط على هذا الجهاز. تواصل مع alronor."
        End If
        Return "تعذر تنفيذ عملية واتساب. راجع رمز التشخيص."
    End Function
End Class

Friend NotInheritable Class VelratoWhatsAppBuiltInAccountTokenSource
    Implements ISilaWhatsAppAccountTokenSource
    Implements ISilaWhatsAppAccountScopeSource

    Private ReadOnly _tokenAccessor As Func(Of String)

    ''' <summary>
    ''' Defaults to the built-in token; the other constructor accepts any accessor.
    ''' </summary>
    Public Sub New()
        Me.New(AddressOf VelratoWhatsAppPartnerCredential.Read)
    End Sub

    Friend Sub New(ByVal tokenAccessor As Func(Of String))
        If tokenAccessor Is Nothing Then Throw New ArgumentNullException(NameOf(tokenAccessor))
        _tokenAccessor = tokenAccessor
    End Sub

    ''' <summary>
    ''' The accessor is invoked on every call, so the token is read fresh each time. An unavailable
    ''' token throws InvalidOperationException with the diagnostic code as its message; otherwise
    ''' the token is returned trimmed.
    ''' </summary>
    Public Function GetAccountToken() As String Implements ISilaWhatsAppAccountTokenSource.GetAccountToken
        Dim token As String = _tokenAccessor.Invoke()
        If VelratoWhatsAppPartnerCredential.IsUnavailable(token) Then
            Throw New InvalidOperationException("WA_ACCOUNT_CREDENTIAL_UNAVAILABLE")
        End If

        Return token.Trim()
    End Function

    ''' <summary>
    ''' The scope is the fixed constant, whichever token accessor was supplied.
    ''' </summary>
    Public Function GetAccountScope() As String Implements ISilaWhatsAppAccountScopeSource.GetAccountScope
        Return VelratoWhatsAppPartnerCredential.ReadAccountScope()
    End Function
End Class
