' Two plain records carry message and connection status strings, while the transport class adapts
' a WhatsApp provider to the account transport interface by handing each call to the provider it
' holds. Phone lookup works only when that provider also implements the phone verification
' interface.
Imports System.Threading

Friend NotInheritable Class SilaMicroVisionMessageRecord
    Public Property MessageId As String
    Public Property Jid As String
    Public Property Status As String
End Class

Friend NotInheritable Class SilaMicroVisionConnectionRecord
    Public Property Status As String
    Public Property QrPayload As String
End Class

Friend NotInheritable Class SilaMicroVisionAccountTransport
    Implements ISilaMicroVisionAccountTransport

    ''' <summary>
    ''' Set once in the constructor and never Nothing after it, so the methods use it without
    ''' checking.
    ''' </summary>
    Private ReadOnly _provider As ISilaWhatsAppProvider

    Friend Sub New(provider As ISilaWhatsAppProvider)
        If provider Is Nothing Then
            Throw New ArgumentNullException(NameOf(provider))
        End If
        _provider = provider
    End Sub

    Public Function UploadMediaAsync(sessionApiKey As String, request As SilaWhatsAppMediaUploadRequest, cancellationToken As CancellationToken) As Task(Of SilaWhatsAppMediaUploadResult) Implements ISilaMicroVisionAccountTransport.UploadMediaAsync
        Return _provider.UploadMediaAsync(sessionApiKey, request, cancellationToken)
    End Function

    Public Function IsOnWhatsAppAsync(sessionApiKey As String, recipientE164 As String, cancellationToken As CancellationToken) As Task(Of SilaWhatsAppPhoneVerificationResult) Implements ISilaMicroVisionAccountTransport.IsOnWhatsAppAsync
        ' TryCast yields Nothing instead of throwing when the provider lacks the verification
        ' interface.
        Dim verificationProvider As ISilaWhatsAppPhoneVerificationProvider = TryCast(_provider, ISilaWhatsAppPhoneVerificationProvider)
        If verificationProvider Is Nothing Then
            ' This method is not Async, so the exception comes from the call itself and is not
            ' carried in a returned task.
            Throw New InvalidOperationException("WA_PHONE_VERIFICATION_UNAVAILABLE")
        End If

        Return verificationProvider.IsOnWhatsAppAsync(sessionApiKey, recipientE164, cancellationToken)
    End Function

    ''' <summary>
    ''' Unlike the other calls, this takes a session id, not a session API key.
    ''' </summary>
    Public Function DeleteSessionAsync(sessionId As String, cancellationToken As CancellationToken) As Task Implements ISilaMicroVisionAccountTransport.DeleteSessionAsync
        Return _provider.DeleteSessionAsync(sessionId, cancellationToken)
    End Function
End Class
