' Manages WhatsApp session records in two places: a local store owned by each instance, and the
' remote service reached through the injected client. The local methods check their input and then
' hand off to the store, so the store only receives sessions with a positive id, an API key and a
' phone number. The remote restart call checks the id and posts through the client. It then reads
' the body and turns any non-success status into an exception that carries the status code and
' body. Private helpers build request dictionaries, pick fallback text and produce those
' exceptions.
Imports System.Net.Http
Imports SessionStorage

Partial Public Class MVWhatsAppSessions
    Private Const GET_SESSION_ENDPOINT As String = "/session/"
    Private Const GET_SESSIONS_ENDPOINT As String = "/sessions"
    Private Const WHATSAPP_CONVERT_ADMIN_SESSIONS As String = "/sessions/"
    Private Const STATUS_ACTIVE As String = "ACTIVE"

    ''' <summary>
    ''' Every remote call needs this client; the constructor rejects Nothing, so later methods use
    ''' it without null checks.
    ''' </summary>
    Private ReadOnly _wasenderClient As MVWasenderClient
    ''' <summary>
    ''' Created with the instance rather than passed in, so each MVWhatsAppSessions object owns its
    ''' own store.
    ''' </summary>
    Private ReadOnly _sessionStore As New SessionStore()

    Friend Sub New(ByVal wasenderClient As MVWasenderClient)
        If wasenderClient Is Nothing Then Throw New ArgumentNullException("wasenderClient")
        _wasenderClient = wasenderClient
    End Sub

#Region "Local Session Management"
    ''' <summary>
    ''' Gets the list of local sessions. 
    ''' The current session is the first item in the list.
    ''' </summary>
    Public Function GetLocalSessions() As List(Of MVWhatsAppSession)
        Return _sessionStore.GetAll()
    End Function

    ''' <summary>
    ''' Gets the current local session.
    ''' </summary>
    ''' <returns>The current local session. If none are 
    ''' available, Nothing is returned. </returns>
    Public Function GetLocalSession() As MVWhatsAppSession
        Return _sessionStore.LoadFirst()
    End Function
    ''' <summary>
    ''' Removes one stored session by id; an id of zero or below throws ArgumentException before the
    ''' store is touched.
    ''' </summary>
    Public Sub RemoveLocalSession(ByVal sessionId As Integer)
        ValidateSessionId(sessionId)
        _sessionStore.Delete(sessionId)
    End Sub

    ''' <summary>
    ''' Removes the current session from the local session store.
    ''' </summary>
    Public Sub RemoveLocalSession()
        _sessionStore.DeleteCurrent()
    End Sub

    Public Sub SaveLocalSession(ByVal session As MVWhatsAppSession)
        ' The checks run in order, so a null session fails before its fields are read, and the
        ' first rule that fails decides the exception message.
        If session Is Nothing Then Throw New ArgumentNullException(NameOf(session))
        If session.Id <= 0 Then Throw New ArgumentException("Session ID must be greater than zero.", NameOf(session))
        If String.IsNullOrWhiteSpace(session.ApiKey) Then Throw New ArgumentException("Session API key is required.", NameOf(session))
        If String.IsNullOrWhiteSpace(session.PhoneNumber) Then Throw New ArgumentException("Session phone number is required.", NameOf(session))

        _sessionStore.Save(session)
    End Sub

#End Region

#Region "Remote Session Management"
    Public Async Function RestartAsync(ByVal sessionId As Integer) As Task
        ValidateSessionId(sessionId)
        Try
            Dim response As HttpResponseMessage = Await _wasenderClient.PostStringAsync("" & sessionId.ToString() & "", "")
            ' The body is read before the status is checked, so its text is available to
            ' CreateApiException when the request fails.
            Dim content As String = Await response.Content.ReadAsStringAsync()
            If Not response.IsSuccessStatusCode Then Throw CreateApiException("", response, content)
        Catch ex As MVWhatsAppException
            ' Exceptions already of this type, including the one built from a failed status, pass
            ' through unchanged; anything else, such as a network error, is wrapped with the
            ' original as its inner exception.
            Throw
        Catch ex As Exception
            Throw New MVWhatsAppException("", ex)
        End Try
    End Function

#End Region

#Region "Request Helpers"
    ''' <summary>
    ''' Converts the session options into a dictionary of parameters.
    ''' </summary>
    Private Function BuildOptionsPayload(ByVal options As MVWhatsAppSessionOptions) _
        As Dictionary(Of String, Object)
        ' Only options that are set go into the dictionary: blank strings and unset nullables are
        ' left out, so an options object with nothing set gives an empty dictionary. Options must
        ' not be Nothing, because its properties are read without a check.
        Dim r As New Dictionary(Of String, Object)

        If Not String.IsNullOrWhiteSpace(options.Name) Then r("name") = options.Name
        If Not String.IsNullOrWhiteSpace(options.PhoneNumber) Then _
            r("phone_number") = options.PhoneNumber

        If options.AccountProtection.HasValue Then _
            r("account_protection") = options.AccountProtection.Value
        If options.LogMessages.HasValue Then _
            r("log_messages") = options.LogMessages.Value
        If Not String.IsNullOrWhiteSpace(options.WebhookUrl) Then _
            r("webhook_url") = options.WebhookUrl
        If options.WebhookEnabled.HasValue Then _
            r("webhook_enabled") = options.WebhookEnabled.Value
        ' WebhookEvents is added whenever it is not Nothing, even if it is empty; the string
        ' options, by contrast, are also dropped when they are whitespace.
        If options.WebhookEvents IsNot Nothing Then _
            r("webhook_events") = options.WebhookEvents
        If options.ReadIncomingMessages.HasValue Then _
            r("read_incoming_messages") = options.ReadIncomingMessages.Value
        If options.AutoRejectCalls.HasValue Then _
            r("auto_reject_calls") = options.AutoRejectCalls.Value
        If options.IgnoreGroups.HasValue Then _
            r("ignore_groups") = options.IgnoreGroups.Value
        If options.IgnoreChannels.HasValue Then _
            r("ignore_channels") = options.IgnoreChannels.Value
        If options.IgnoreBroadcasts.HasValue Then _
            r("ignore_broadcasts") = options.IgnoreBroadcasts.Value
        If Not String.IsNullOrWhiteSpace(options.ProxyUrl) Then _
            r("proxy_url") = options.ProxyUrl
        If options.AlwaysOnline.HasValue Then _
            r("always_online") = options.AlwaysOnline.Value

        Return r
    End Function

    ''' <summary>
    ''' Gets the QR code from the response. If the QR code is not present,
    ''' the code value is returned.
    ''' </summary>
    Private Function NormalizeQrCode(ByVal qr As String, ByVal code As String) _
        As String

        ' For example, qr = " " with code = "ABC" returns "ABC", while any non-blank qr is
        ' returned unchanged.
        If String.IsNullOrWhiteSpace(qr) Then Return code
        Return qr
    End Function

    ''' <summary>
    ''' Builds an exception for a failed API request.
    ''' </summary>
    Private Function CreateApiException(ByVal message As String,
                                   ByVal response As HttpResponseMessage, ByVal body As String) _
        As MVWhatsAppException
        ' The status is written as its number: message "Failed." with a 404 and body "{}" gives
        ' "Failed. The HTTP status was 404. {}".
        Return New MVWhatsAppException(message & " The HTTP status was " &
                                    CInt(response.StatusCode).ToString() & ". " & body)
    End Function

    ''' <summary>
    ''' The server's message, or the fallback when it is blank.
    ''' </summary>
    Private Function GetMessageOrDefault(ByVal message As String, ByVal fallback As String) As String
        ' A string of only whitespace counts as blank, so "  " returns the fallback.
        If String.IsNullOrWhiteSpace(message) Then Return fallback
        Return message
    End Function

    Private Sub ValidateSessionId(ByVal sessionId As Integer)
        ' Shared by removal and restart, so both reject ids below 1 with the same message that
        ' SaveLocalSession uses.
        If sessionId <= 0 Then Throw New ArgumentException("Session ID must be greater than zero.", NameOf(sessionId))
    End Sub

#End Region
End Class
