' Account-level transport: uploads media and checks a recipient's number using a session API key,
' and deletes a session by id; each call is cancellable.
Imports System.Threading

Friend Interface ISilaMicroVisionAccountTransport
    Function UploadMediaAsync(ByVal sessionApiKey As String, ByVal request As SilaWhatsAppMediaUploadRequest, ByVal cancellationToken As CancellationToken) As Task(Of SilaWhatsAppMediaUploadResult)
    Function IsOnWhatsAppAsync(ByVal sessionApiKey As String, ByVal recipientE164 As String, ByVal cancellationToken As CancellationToken) As Task(Of SilaWhatsAppPhoneVerificationResult)
    ''' <summary>
    ''' Takes sessionId as a String, unlike the Integer session ids of ISilaCalbeRoGateway.
    ''' </summary>
    Function DeleteSessionAsync(ByVal sessionId As String, ByVal cancellationToken As CancellationToken) As Task
End Interface
