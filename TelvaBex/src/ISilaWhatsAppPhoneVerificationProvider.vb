' Checks a recipient's E.164 number with a session API key, returning a
' SilaWhatsAppPhoneVerificationResult task; cancellable.
Imports System.Threading

Public Interface ISilaWhatsAppPhoneVerificationProvider
    Function IsOnWhatsAppAsync(ByVal sessionApiKey As String, ByVal recipientE164 As String, ByVal cancellationToken As CancellationToken) As Task(Of SilaWhatsAppPhoneVerificationResult)
End Interface
