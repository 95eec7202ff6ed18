' Asynchronous gateway over sessions identified by an Integer id: create, list, connect, fetch QR
' code and status, verify, update, restart, disconnect, read user info and paged logs, read or
' regenerate the session API key, and send text or media by URL to an E.164 recipient.
' AccountScope reports the scope string the gateway works under. Every call takes a cancellation
' token and returns a Task.
Imports System.Threading

Friend Interface ISilaCalbeRoGateway
    ''' <summary>
    ''' Read-only: the interface offers no way to change the scope it reports.
    ''' </summary>
    ReadOnly Property AccountScope As String
    ''' <summary>
    ''' Creation takes a Velrato request type while UpdateSessionAsync takes a Sila one; both hand
    ''' back a SilaMicroVisionSessionRecord.
    ''' </summary>
    Function CreateSessionAsync(ByVal request As VelratoWhatsAppSessionCreateRequest, ByVal cancellationToken As CancellationToken) As Task(Of SilaMicroVisionSessionRecord)
    Function ListSessionsAsync(ByVal cancellationToken As CancellationToken) As Task(Of IList(Of SilaMicroVisionSessionRecord))
    Function ConnectSessionAsync(ByVal sessionId As Integer, ByVal cancellationToken As CancellationToken) As Task(Of SilaMicroVisionConnectionRecord)
    Function GetQrCodeAsync(ByVal sessionId As Integer, ByVal cancellationToken As CancellationToken) As Task(Of String)
    Function GetStatusAsync(ByVal sessionId As Integer, ByVal cancellationToken As CancellationToken) As Task(Of String)
    ''' <summary>
    ''' A bare Task carries no value, so a failed verification can only surface as a faulted or
    ''' cancelled task; the same holds for restart and API key regeneration.
    ''' </summary>
    Function VerifyConnectedSessionAsync(ByVal sessionId As Integer, ByVal cancellationToken As CancellationToken) As Task
    ''' <summary>
    ''' Inverse of GetSessionApiKeyAsync: turns a session API key back into its Integer id.
    ''' </summary>
    Function ResolveSessionIdAsync(ByVal sessionApiKey As String, ByVal cancellationToken As CancellationToken) As Task(Of Integer)
    Function GetSessionApiKeyAsync(ByVal sessionId As Integer, ByVal cancellationToken As CancellationToken) As Task(Of String)
    ''' <summary>
    ''' Unlike the other lifecycle calls, disconnect yields a String.
    ''' </summary>
    Function DisconnectSessionAsync(ByVal sessionId As Integer, ByVal cancellationToken As CancellationToken) As Task(Of String)
    Function UpdateSessionAsync(ByVal sessionId As Integer, ByVal request As SilaWhatsAppSessionUpdateRequest, ByVal cancellationToken As CancellationToken) As Task(Of SilaMicroVisionSessionRecord)
    Function RestartSessionAsync(ByVal sessionId As Integer, ByVal cancellationToken As CancellationToken) As Task
    Function GetUserInfoAsync(ByVal sessionId As Integer, ByVal cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSessionUserInfo)
    Function GetSessionLogsAsync(ByVal sessionId As Integer, ByVal page As Integer, ByVal perPage As Integer, ByVal cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSessionLogPage)
    Function RegenerateApiKeyAsync(ByVal sessionId As Integer, ByVal cancellationToken As CancellationToken) As Task
    ''' <summary>
    ''' recipientE164 holds a number in E.164 form: a plus sign, country code and subscriber digits.
    ''' </summary>
    Function SendTextAsync(ByVal sessionId As Integer, ByVal recipientE164 As String, ByVal text As String, ByVal cancellationToken As CancellationToken) As Task(Of SilaMicroVisionMessageRecord)
    ''' <summary>
    ''' Media calls pass a URL rather than bytes; image, document and video add caption text,
    ''' document also a file name, while audio and sticker take neither.
    ''' </summary>
    Function SendImageUrlAsync(ByVal sessionId As Integer, ByVal recipientE164 As String, ByVal url As String, ByVal text As String, ByVal cancellationToken As CancellationToken) As Task(Of SilaMicroVisionMessageRecord)
    Function SendDocumentUrlAsync(ByVal sessionId As Integer, ByVal recipientE164 As String, ByVal url As String, ByVal text As String, ByVal fileName As String, ByVal cancellationToken As CancellationToken) As Task(Of SilaMicroVisionMessageRecord)
    Function SendVideoUrlAsync(ByVal sessionId As Integer, ByVal recipientE164 As String, ByVal url As String, ByVal text As String, ByVal cancellationToken As CancellationToken) As Task(Of SilaMicroVisionMessageRecord)
    Function SendAudioUrlAsync(ByVal sessionId As Integer, ByVal recipientE164 As String, ByVal url As String, ByVal cancellationToken As CancellationToken) As Task(Of SilaMicroVisionMessageRecord)
    Function SendStickerUrlAsync(ByVal sessionId As Integer, ByVal recipientE164 As String, ByVal url As String, ByVal cancellationToken As CancellationToken) As Task(Of SilaMicroVisionMessageRecord)
End Interface
