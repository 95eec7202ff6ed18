' Wraps the Wasender HTTP API. Every request goes through SendJsonAsync or SendAsync, which
' resolve a relative path against the base URI and attach the given key as a Bearer token. Sends,
' uploads, number checks, status and user info authenticate with the caller's session API key.
' Session create, connect, list, update, restart, log, key and delete calls use the account token,
' fetched fresh for each call. Responses pass through shared JSON helpers that throw
' InvalidOperationException or JsonException on any shape mismatch, and each public method turns
' those into its own result or exception. Error text is redacted by SafeDetail before it is kept.
Imports System.Globalization
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' Wasender adapter for the provider interfaces. Sends, uploads, status, user info and number
''' checks use a per-session API key, and session administration uses the account token. Sends and
''' uploads report provider and transport failures as results; the other operations throw
''' VelratoWhatsAppProviderException.
''' </summary>
Public NotInheritable Class SilaWasenderWhatsAppProvider
    Implements ISilaWhatsAppProvider
    Implements ISilaWhatsAppExtendedMediaProvider
    Implements ISilaWhatsAppPhoneVerificationProvider
    Implements ISilaWhatsAppSessionAdministrationProvider
    Implements ISilaWhatsAppRemoteSessionDiscoveryProvider

#Region "Constants"
    ''' <summary>
    ''' Cap on SafeDetail output, applied after all redaction so that patterns match against the
    ''' full text; a 600-character scrubbed body is cut to its first 512 characters.
    ''' </summary>
    Private Const MaximumDiagnosticDetailLength As Integer = 512
#End Region

#Region "Class variables"
    ''' <summary>
    ''' Injected and kept for the life of the instance; the class does not dispose it, but each
    ''' request message and response is disposed per call.
    ''' </summary>
    Private ReadOnly _httpClient As HttpClient
    ''' <summary>
    ''' Read on every account-token operation through GetAccountToken, so each call uses whatever
    ''' token the source returns at that moment.
    ''' </summary>
    Private ReadOnly _accountTokenSource As ISilaWhatsAppAccountTokenSource
    ''' <summary>
    ''' Stored with exactly one trailing slash so relative paths such as "api/status" are appended
    ''' to the base path instead of replacing its last segment.
    ''' </summary>
    Private ReadOnly _baseUri As Uri
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Validates dependencies and fixes the endpoint. When no base URI is given, the public
    ''' Wasender host is used; any other base must be absolute HTTPS.
    ''' </summary>
    Public Sub New(httpClient As HttpClient,
                   accountTokenSource As ISilaWhatsAppAccountTokenSource,
                   Optional baseUri As Uri = Nothing)
        If httpClient Is Nothing Then Throw New ArgumentNullException(NameOf(httpClient))
        If accountTokenSource Is Nothing Then Throw New ArgumentNullException(NameOf(accountTokenSource))
        If baseUri Is Nothing Then baseUri = New Uri("https://www.wasenderapi.com/", UriKind.Absolute)
        ' IsAbsoluteUri is tested first because reading Scheme on a relative Uri throws; the
        ' OrElse short-circuit keeps relative input on the ArgumentException path.
        If Not baseUri.IsAbsoluteUri OrElse Not String.Equals(baseUri.Scheme, Uri.UriSchemeHttps, StringComparison.OrdinalIgnoreCase) Then
            Throw New ArgumentException("Wasender endpoint must use HTTPS.", NameOf(baseUri))
        End If
        _httpClient = httpClient
        _accountTokenSource = accountTokenSource
        ' Trims all trailing slashes and adds one back: a base ending in "/v1" or "/v1///" becomes
        ' "/v1/", so New Uri(_baseUri, "api/status") yields "/v1/api/status" rather than dropping
        ' "v1".
        _baseUri = New Uri(baseUri.AbsoluteUri.TrimEnd("/"c) & "/", UriKind.Absolute)
    End Sub
#End Region

#Region "Interface Implementations method"
    ''' <summary>
    ''' Passes no media kind, which makes SendAsyncCore always include a "text" field, even an empty
    ''' one.
    ''' </summary>
    Public Function SendTextAsync(sessionApiKey As String, request As SilaWhatsAppSendRequest, cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSendResult) Implements ISilaWhatsAppProvider.SendTextAsync
        Return SendAsyncCore(sessionApiKey, request, Nothing, cancellationToken)
    End Function

    ''' <summary>
    ''' The kind literal chooses the URL field in SendAsyncCore by ordinal comparison, so it must
    ''' match the strings tested there exactly, including case.
    ''' </summary>
    Public Function SendImageAsync(sessionApiKey As String, request As SilaWhatsAppSendRequest, cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSendResult) Implements ISilaWhatsAppProvider.SendImageAsync
        Return SendAsyncCore(sessionApiKey, request, "image", cancellationToken)
    End Function

    Public Function SendDocumentAsync(sessionApiKey As String, request As SilaWhatsAppSendRequest, cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSendResult) Implements ISilaWhatsAppProvider.SendDocumentAsync
        Return SendAsyncCore(sessionApiKey, request, "document", cancellationToken)
    End Function

    Public Function SendVideoAsync(sessionApiKey As String, request As SilaWhatsAppSendRequest, cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSendResult) Implements ISilaWhatsAppExtendedMediaProvider.SendVideoAsync
        Return SendAsyncCore(sessionApiKey, request, "video", cancellationToken)
    End Function

    Public Function SendAudioAsync(sessionApiKey As String, request As SilaWhatsAppSendRequest, cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSendResult) Implements ISilaWhatsAppExtendedMediaProvider.SendAudioAsync
        Return SendAsyncCore(sessionApiKey, request, "audio", cancellationToken)
    End Function

    Public Function SendStickerAsync(sessionApiKey As String, request As SilaWhatsAppSendRequest, cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSendResult) Implements ISilaWhatsAppExtendedMediaProvider.SendStickerAsync
        Return SendAsyncCore(sessionApiKey, request, "sticker", cancellationToken)
    End Function

    ''' <summary>
    ''' Maps a non-2xx send response to a result instead of throwing. 401 becomes a rejected
    ''' credential, 429 a rate limit with RetryAfter, and any 5xx an unknown outcome. Every other
    ''' status, 408 included, becomes a validation failure.
    ''' </summary>
    Private Function ToSendFailure(response As HttpResponseMessage,
                                   body As String,
                                   sessionKey As String) As SilaWhatsAppSendResult
        Dim result As New SilaWhatsAppSendResult With {.Failed = True}
        If response.StatusCode = HttpStatusCode.Unauthorized Then
            result.DiagnosticCode = "WA_CREDENTIAL_REJECTED"
            result.UserMessageArabic = "بيانات اعتماد واتساب غير مقبولة."
        ElseIf response.StatusCode = CType(429, HttpStatusCode) Then
            ' RetryAfter comes from the Retry-After header first and the body's retry_after field
            ' second; it stays Nothing when neither yields a value.
            result.DiagnosticCode = "WA_RATE_LIMITED"
            result.UserMessageArabic = "تم تجاوز حد الإرسال المؤقت لواتساب."
            result.RetryAfter = GetRetryAfter(response, body)
        ElseIf CInt(response.StatusCode) >= 500 Then
            ' A server error does not prove the message was not delivered, so this returns an
            ' unknown, non-retryable outcome rather than a plain failure with Failed set.
            Return UnknownSendOutcome("WA_PROVIDER_TRANSIENT", "خدمة واتساب غير متاحة مؤقتًا.", body, sessionKey)
        Else
            result.DiagnosticCode = "WA_SEND_VALIDATION_FAILED"
            result.UserMessageArabic = "تعذر إرسال رسالة واتساب بسبب بيانات غير صالحة."
        End If
        ' The detail repeats the code, so no provider response text is copied into the send
        ' result.
        result.DiagnosticDetail = result.DiagnosticCode
        Return result
    End Function

    ''' <summary>
    ''' Same status mapping as ToSendFailure, except that a 5xx here is an ordinary failure with the
    ''' transient code rather than an unknown outcome.
    ''' </summary>
    Private Function ToUploadFailure(response As HttpResponseMessage,
                                     body As String,
                                     sessionKey As String) As SilaWhatsAppMediaUploadResult
        Dim result As New SilaWhatsAppMediaUploadResult With {.Success = False}
        If response.StatusCode = HttpStatusCode.Unauthorized Then
            result.DiagnosticCode = "WA_CREDENTIAL_REJECTED"
            result.UserMessageArabic = "بيانات اعتماد واتساب غير مقبولة."
        ElseIf response.StatusCode = CType(429, HttpStatusCode) Then
            result.DiagnosticCode = "WA_RATE_LIMITED"
            result.UserMessageArabic = "تم تجاوز حد الرفع المؤقت لواتساب."
            result.RetryAfter = GetRetryAfter(response, body)
        ElseIf CInt(response.StatusCode) >= 500 Then
            ' Upload failures report 5xx as transient but leave RetryAfter unset; only the 429
            ' branch reads a delay.
            result.DiagnosticCode = "WA_PROVIDER_TRANSIENT"
            result.UserMessageArabic = "خدمة واتساب غير متاحة مؤقتًا."
        Else
            result.DiagnosticCode = "WA_UPLOAD_VALIDATION_FAILED"
            result.UserMessageArabic = "تعذر رفع المرفق بسبب بيانات غير صالحة."
        End If
        result.DiagnosticDetail = result.DiagnosticCode
        Return result
    End Function

    ''' <summary>
    ''' Builds the result for sends whose delivery cannot be confirmed. UnknownOutcome is set and
    ''' Retryable is False, and Failed keeps its default. The detail holds only the code. Any msgId,
    ''' jid or status that was read is passed through so the caller can still match it to a provider
    ''' message.
    ''' </summary>
    Private Shared Function UnknownSendOutcome(code As String,
                                               userMessage As String,
                                               detail As String,
                                               sessionKey As String,
                                               Optional providerMessageId As String = Nothing,
                                               Optional providerJid As String = Nothing,
                                               Optional providerStatus As String = Nothing) As SilaWhatsAppSendResult
        Return New SilaWhatsAppSendResult With {
            .UnknownOutcome = True,
            .Retryable = False,
            .DiagnosticCode = code,
            .UserMessageArabic = userMessage,
            .DiagnosticDetail = code,
            .ProviderMessageId = providerMessageId,
            .ProviderJid = providerJid,
            .ProviderStatus = providerStatus
        }
    End Function

    ''' <summary>
    ''' Every account-token operation calls this before entering its try block. A blank token
    ''' therefore surfaces as the credential-unavailable exception with an empty detail, before any
    ''' HTTP request is made.
    ''' </summary>
    Private Function GetAccountToken() As String
        Dim value = _accountTokenSource.GetAccountToken()
        If String.IsNullOrWhiteSpace(value) Then
            Throw New VelratoWhatsAppProviderException("WA_CREDENTIAL_UNAVAILABLE", "بيانات اعتماد حساب واتساب غير متاحة.", Nothing, Nothing, String.Empty)
        End If
        ' The token is trimmed because it goes straight into the Authorization header value.
        Return value.Trim()
    End Function

    ''' <summary>
    ''' Session-key counterpart of GetAccountToken: a blank key throws the credential-unavailable
    ''' exception and a valid key comes back trimmed. Sends and uploads call it outside their try
    ''' blocks, so this exception is thrown rather than reported as a result.
    ''' </summary>
    Private Shared Function RequireSessionKey(value As String) As String
        If String.IsNullOrWhiteSpace(value) Then
            Throw New VelratoWhatsAppProviderException("WA_CREDENTIAL_UNAVAILABLE", "بيانات اعتماد جلسة واتساب غير متاحة.", Nothing, Nothing, String.Empty)
        End If
        Return value.Trim()
    End Function

    Private Shared Function SessionPath(sessionId As String) As String
        If String.IsNullOrWhiteSpace(sessionId) Then Throw New ArgumentException("Session id is required.", NameOf(sessionId))
        ' Escaping keeps the id in one path segment: an id of "a/b" becomes "a%2Fb". Callers
        ' invoke this inside their try blocks, so a blank id reaches them as a
        ' VelratoWhatsAppProviderException with WA_SESSION_TRANSPORT, not as ArgumentException.
        Return "api/whatsapp-sessions/" & Uri.EscapeDataString(sessionId.Trim())
    End Function

    ''' <summary>
    ''' Builds a partial-update body: a property that is Nothing is left out, so the provider keeps
    ''' its current value. Webhook changes and blank strings are rejected before anything is added.
    ''' An empty result makes UpdateSessionAsync throw.
    ''' </summary>
    Private Shared Function CreateSessionUpdatePayload(request As SilaWhatsAppSessionUpdateRequest) As JObject
        Dim payload As New JObject()
        ' Runs before the blank-string checks, so a request that sets both webhook fields and an
        ' empty name fails with the webhook message.
        RejectWebhookUpdate(request)
        RejectBlankOptional(request.Name, NameOf(request.Name))
        RejectBlankOptional(request.PhoneNumber, NameOf(request.PhoneNumber))
        RejectBlankOptional(request.ProxyUrl, NameOf(request.ProxyUrl))
        If Not String.IsNullOrWhiteSpace(request.Name) Then payload.Add("name", request.Name.Trim())
        ' The phone number is normalised through VelratoWhatsAppE164 before it is sent; any
        ' exception that method throws escapes to the caller as it is.
        If Not String.IsNullOrWhiteSpace(request.PhoneNumber) Then payload.Add("phone_number", VelratoWhatsAppE164.Normalize(request.PhoneNumber))
        If request.AccountProtection.HasValue Then payload.Add("account_protection", request.AccountProtection.Value)
        If request.LogMessages.HasValue Then payload.Add("log_messages", request.LogMessages.Value)
        If request.ReadIncomingMessages.HasValue Then payload.Add("read_incoming_messages", request.ReadIncomingMessages.Value)
        If request.AutoRejectCalls.HasValue Then payload.Add("auto_reject_calls", request.AutoRejectCalls.Value)
        If request.IgnoreGroups.HasValue Then payload.Add("ignore_groups", request.IgnoreGroups.Value)
        If request.IgnoreChannels.HasValue Then payload.Add("ignore_channels", request.IgnoreChannels.Value)
        If request.IgnoreBroadcasts.HasValue Then payload.Add("ignore_broadcasts", request.IgnoreBroadcasts.Value)
        ' The proxy value sent is the trimmed original returned by ValidateProxyUrl, with user
        ' info and port kept, not the lower-cased host it checks.
        If Not String.IsNullOrWhiteSpace(request.ProxyUrl) Then payload.Add("proxy_url", ValidateProxyUrl(request.ProxyUrl))
        If request.AlwaysOnline.HasValue Then payload.Add("always_online", request.AlwaysOnline.Value)
        Return payload
    End Function

    ''' <summary>
    ''' Any webhook property that is set makes the request fail, including WebhookEnabled = False or
    ''' an empty WebhookUrl, because only Nothing counts as unset.
    ''' </summary>
    Private Shared Sub RejectWebhookUpdate(request As SilaWhatsAppSessionUpdateRequest)
        If request.WebhookUrl IsNot Nothing OrElse request.WebhookEnabled.HasValue OrElse request.WebhookEvents IsNot Nothing Then
            Throw New ArgumentException("Webhook updates are disabled in this phase.", NameOf(request))
        End If
    End Sub

    Private Shared Sub RejectBlankOptional(value As String, propertyName As String)
        ' Nothing means "leave unchanged", but "" or "  " would be skipped silently by the
        ' IsNullOrWhiteSpace checks in the payload builder, so such values are rejected instead of
        ' being treated as a clear.
        If value IsNot Nothing AndAlso String.IsNullOrWhiteSpace(value) Then
            Throw New ArgumentException(propertyName & " cannot be cleared with an empty value.", "request")
        End If
    End Sub

    Private Shared Function ValidateProxyUrl(value As String) As String
        Dim reservedSuffixes As String() = {".local", ".localhost", ".internal", ".lan", ".home", ".corp", ".test", ".invalid", ".example", ".onion", ".arpa"}
        Dim normalized = value.Trim()
        Dim proxyUri As Uri = Nothing
        ' A relative or malformed value fails here before Scheme or IdnHost are read.
        If Not Uri.TryCreate(normalized, UriKind.Absolute, proxyUri) Then Throw New ArgumentException("Proxy URL is invalid.", "request")
        Dim scheme = proxyUri.Scheme.ToLowerInvariant()
        If scheme <> Uri.UriSchemeHttp AndAlso scheme <> Uri.UriSchemeHttps AndAlso scheme <> "socks5" Then
            Throw New ArgumentException("Proxy URL scheme is not allowed.", "request")
        End If
        ' Query strings and fragments are refused outright, so only scheme, user info, host, port
        ' and path can reach the provider.
        If Not String.IsNullOrEmpty(proxyUri.Query) OrElse Not String.IsNullOrEmpty(proxyUri.Fragment) Then Throw New ArgumentException("Proxy URL query and fragment are not allowed.", "request")

        Dim host As String
        Try
            ' IdnHost gives the ASCII form of an internationalised host, which the later label
            ' regex can check. A trailing root dot is dropped so "proxy.host.net." is judged like
            ' "proxy.host.net".
            host = proxyUri.IdnHost.TrimEnd("."c).ToLowerInvariant()
        Catch ex As UriFormatException
            Throw New ArgumentException("Proxy URL host is invalid.", "request")
        End Try

        Dim address As IPAddress = Nothing
        ' An IP literal is refused before the dot test, since a dotted IPv4 address would
        ' otherwise pass it.
        If IPAddress.TryParse(host, address) Then Throw New ArgumentException("Proxy URL IP literals are not allowed.", "request")
        ' IndexOf returns -1 when there is no dot and 0 for a leading dot; both are refused.
        If host.IndexOf("."c) <= 0 Then Throw New ArgumentException("Proxy URL host must be a multi-label FQDN.", "request")
        ' Suffix matching is on the whole lower-cased host: "proxy.corp" is refused, while
        ' "corporate.net" passes because it does not end in ".corp".
        For Each suffix In reservedSuffixes
            If host.EndsWith(suffix, StringComparison.OrdinalIgnoreCase) Then Throw New ArgumentException("Proxy URL host is reserved.", "request")
        Next
        ' Each label must be 1 to 63 characters of a-z, 0-9 or hyphen, with no hyphen at either
        ' end. An empty label from "a..b" fails the length test.
        For Each label In host.Split("."c)
            If label.Length = 0 OrElse label.Length > 63 OrElse label.StartsWith("-", StringComparison.Ordinal) OrElse label.EndsWith("-", StringComparison.Ordinal) _
               OrElse Not Regex.IsMatch(label, "^[a-z0-9-]+$", RegexOptions.CultureInvariant) Then
                Throw New ArgumentException("Proxy URL host is invalid.", "request")
            End If
        Next
        Return normalized
    End Function

    Private Shared Function ProxyUserInfo(value As String) As String
        If String.IsNullOrWhiteSpace(value) Then Return Nothing
        Dim proxyUri As Uri = Nothing
        If Not Uri.TryCreate(value.Trim(), UriKind.Absolute, proxyUri) Then Return Nothing
        Return If(String.IsNullOrWhiteSpace(proxyUri.UserInfo), Nothing, proxyUri.UserInfo)
    End Function

    ''' <summary>
    ''' Used for update responses, where includeApiKey is False, so a missing api_key does not fail
    ''' the update. Status goes through NormalizeStatus. The phone number is returned as the
    ''' provider sent it.
    ''' </summary>
    Private Shared Function ToSessionDetails(data As JObject, Optional includeApiKey As Boolean = True) As VelratoWhatsAppSessionDetails
        Return New VelratoWhatsAppSessionDetails With {
            .SessionId = GetRequiredIdentifier(data, "id"),
            .Status = NormalizeStatus(GetRequiredString(data, "status")),
            .PhoneNumber = GetRequiredString(data, "phone_number"),
            .ApiKey = If(includeApiKey, GetRequiredString(data, "api_key"), Nothing)
        }
    End Function

    ''' <summary>
    ''' Strict page parser. A missing data array, a non-object entry, or a field of the wrong type
    ''' or range throws InvalidOperationException. GetSessionLogsAsync maps that to
    ''' WA_SESSION_RESPONSE_INVALID, so one bad entry fails the whole page.
    ''' </summary>
    Private Shared Function ParseSessionLogPage(data As JObject) As SilaWhatsAppSessionLogPage
        Dim items = TryCast(data("data"), JArray)
        If items Is Nothing Then Throw New InvalidOperationException("Wasender response session log data is missing.")
        Dim entries As New List(Of SilaWhatsAppSessionLogEntry)()
        For Each token As JToken In items
            Dim item = TryCast(token, JObject)
            If item Is Nothing Then Throw New InvalidOperationException("Wasender response session log entry is invalid.")
            Dim occurredValue = item("occurred_at")
            If occurredValue Is Nothing Then Throw New InvalidOperationException("Wasender response session log occurred_at is missing.")
            Dim occurredAt As DateTimeOffset
            ' Json.NET may already have turned an ISO date string into a Date token while parsing,
            ' so both token types must be handled.
            If occurredValue.Type = JTokenType.Date Then
                ' The DateTimeOffset takes its offset from the DateTime's Kind: a Utc value gets
                ' offset zero, and a Local or Unspecified value gets the machine's local offset.
                occurredAt = New DateTimeOffset(occurredValue.Value(Of DateTime)())
            ElseIf occurredValue.Type = JTokenType.String Then
                ' Parsed with the invariant culture; a string without an offset is read as local
                ' time.
                If Not DateTimeOffset.TryParse(occurredValue.ToString(), CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, occurredAt) Then
                    Throw New InvalidOperationException("Wasender response session log occurred_at is invalid.")
                End If
            Else
                Throw New InvalidOperationException("Wasender response session log occurred_at has an invalid type.")
            End If
            entries.Add(New SilaWhatsAppSessionLogEntry() With {
                .Id = GetRequiredInt64(item, "id"),
                .WhatsAppSessionId = GetRequiredInt64(item, "whatsapp_session_id"),
                .EventType = GetRequiredString(item, "event_type"),
                .Status = GetRequiredString(item, "status"),
                .OccurredAt = occurredAt
            })
        Next
        Return New SilaWhatsAppSessionLogPage() With {
            .CurrentPage = GetRequiredInteger(data, "current_page"),
            .LastPage = GetRequiredInteger(data, "last_page"),
            .PerPage = GetRequiredInteger(data, "per_page"),
            .Total = GetRequiredInteger(data, "total"),
            .Items = entries
        }
    End Function

    ''' <summary>
    ''' Unlike most session reads, listing requires "success": true. Each entry's name is trimmed
    ''' and its phone normalised. A malformed entry fails the whole list instead of being skipped.
    ''' </summary>
    Private Shared Function ParseRemoteSessionSummaries(body As String) As IList(Of VelratoWhatsAppRemoteSessionSummary)
        Dim data = RequireSuccessfulRoot(body)
        Dim items = TryCast(data("data"), JArray)
        If items Is Nothing Then Throw New InvalidOperationException("Wasender response data is missing or invalid.")

        Dim summaries As New List(Of VelratoWhatsAppRemoteSessionSummary)()
        For Each item As JToken In items
            Dim sessionItem = TryCast(item, JObject)
            If sessionItem Is Nothing Then Throw New InvalidOperationException("Wasender response session entry is invalid.")
            summaries.Add(New VelratoWhatsAppRemoteSessionSummary() With {
                .SessionId = GetRequiredIdentifier(sessionItem, "id"),
                .Name = GetRequiredString(sessionItem, "name").Trim(),
                .PhoneNumber = VelratoWhatsAppE164.Normalize(GetRequiredString(sessionItem, "phone_number")),
                .Status = NormalizeStatus(GetRequiredString(sessionItem, "status"))
            })
        Next
        Return summaries
    End Function

    ''' <summary>
    ''' A blank body throws InvalidOperationException. Invalid JSON, or a root that is not an object
    ''' (such as an array), makes JObject.Parse throw a JsonException. SessionFailureCode maps both
    ''' to WA_SESSION_RESPONSE_INVALID.
    ''' </summary>
    Private Shared Function ParseObject(body As String) As JObject
        If String.IsNullOrWhiteSpace(body) Then Throw New InvalidOperationException("Wasender response is empty.")
        Return JObject.Parse(body)
    End Function

    ''' <summary>
    ''' Lenient success check: a body without "success" passes, but one that has it must hold the
    ''' boolean true. {"success":"true"} is rejected because the value is a string.
    ''' </summary>
    Private Shared Function ParseRootWithSuccessfulFlagIfPresent(body As String) As JObject
        Dim root = ParseObject(body)
        Dim successToken = root("success")
        If successToken IsNot Nothing Then
            If successToken.Type <> JTokenType.Boolean OrElse Not successToken.Value(Of Boolean)() Then Throw New InvalidOperationException("Wasender response success is invalid.")
        End If
        Return root
    End Function

    Private Shared Function ReadResponseBodyAsync(response As HttpResponseMessage) As Task(Of String)
        ' A response without content yields an empty string; parsing it later fails with "response
        ' is empty" instead of a null reference.
        If response Is Nothing OrElse response.Content Is Nothing Then Return Task.FromResult(String.Empty)
        Return response.Content.ReadAsStringAsync()
    End Function

    ''' <summary>
    ''' Lenient data reader, used by create, connect, disconnect and QR reads and by sends, where
    ''' the provider may omit the success flag.
    ''' </summary>
    Private Shared Function GetDataObject(body As String) As JObject
        Return GetDataObject(ParseRootWithSuccessfulFlagIfPresent(body))
    End Function

    ''' <summary>
    ''' Strict data reader for operations that require "success": true to be present.
    ''' </summary>
    Private Shared Function GetDataObjectRequiringSuccess(body As String) As JObject
        Return GetDataObject(RequireSuccessfulRoot(body))
    End Function

    ''' <summary>
    ''' A missing success flag throws, as does a non-boolean or false one.
    ''' </summary>
    Private Shared Function RequireSuccessfulRoot(body As String) As JObject
        Dim root = ParseObject(body)
        Dim successToken = root("success")
        If successToken Is Nothing OrElse successToken.Type <> JTokenType.Boolean OrElse Not successToken.Value(Of Boolean)() Then Throw New InvalidOperationException("Wasender response success is missing or invalid.")
        Return root
    End Function

    ''' <summary>
    ''' "data" must be a JSON object; null, an array or a missing key all throw.
    ''' </summary>
    Private Shared Function GetDataObject(root As JObject) As JObject
        Dim data = TryCast(root("data"), JObject)
        If data Is Nothing Then Throw New InvalidOperationException("Wasender response data is missing.")
        Return data
    End Function

    ''' <summary>
    ''' An absent or JSON-null key yields Nothing. Any other non-string token throws instead of
    ''' being converted, so "status": 1 fails rather than becoming "1".
    ''' </summary>
    Private Shared Function GetString(value As JObject, key As String) As String
        Dim token = value(key)
        If token Is Nothing OrElse token.Type = JTokenType.Null Then Return Nothing
        If token.Type <> JTokenType.String Then Throw New InvalidOperationException("Wasender response " & key & " has an invalid type.")
        Return token.ToString()
    End Function

    ''' <summary>
    ''' Only a real JSON boolean is accepted; "true" as a string or 1 as a number throws.
    ''' </summary>
    Private Shared Function GetRequiredBoolean(value As JObject, key As String) As Boolean
        Dim token = value(key)
        If token Is Nothing OrElse token.Type <> JTokenType.Boolean Then Throw New InvalidOperationException("Wasender response " & key & " is missing or invalid.")
        Return token.Value(Of Boolean)()
    End Function

    ''' <summary>
    ''' Only integer tokens are accepted, so 3.0 or "3" throws.
    ''' </summary>
    Private Shared Function GetRequiredInt64(value As JObject, key As String) As Long
        Dim token = value(key)
        If token Is Nothing OrElse token.Type <> JTokenType.Integer Then Throw New InvalidOperationException("Wasender response " & key & " is missing or invalid.")
        Return token.Value(Of Long)()
    End Function

    Private Shared Function GetRequiredInteger(value As JObject, key As String) As Integer
        Dim number = GetRequiredInt64(value, key)
        ' Narrows to Integer after the Long read: a page count of 3000000000 is above
        ' Integer.MaxValue and throws "out of range".
        If number < Integer.MinValue OrElse number > Integer.MaxValue Then Throw New InvalidOperationException("Wasender response " & key & " is out of range.")
        Return CInt(number)
    End Function

    ''' <summary>
    ''' Message ids may arrive as strings or integers and are returned in text form; a blank string
    ''' id throws.
    ''' </summary>
    Private Shared Function GetRequiredMessageId(value As JObject, key As String) As String
        Dim token = value(key)
        If token Is Nothing OrElse (token.Type <> JTokenType.String AndAlso token.Type <> JTokenType.Integer) OrElse String.IsNullOrWhiteSpace(token.ToString()) Then
            Throw New InvalidOperationException("Wasender response " & key & " is missing or invalid.")
        End If
        Return token.ToString()
    End Function

    Private Shared Function GetRequiredString(value As JObject, key As String) As String
        Dim result = GetString(value, key)
        ' Whitespace-only values count as missing. The returned string is not trimmed.
        If String.IsNullOrWhiteSpace(result) Then Throw New InvalidOperationException("Wasender response " & key & " is missing.")
        Return result
    End Function

    ''' <summary>
    ''' Ids may be numbers or strings. An integer 42 becomes "42" through an invariant conversion,
    ''' and a string id is returned unchanged.
    ''' </summary>
    Private Shared Function GetRequiredIdentifier(value As JObject, key As String) As String
        Dim token = value(key)
        If token Is Nothing OrElse (token.Type <> JTokenType.String AndAlso token.Type <> JTokenType.Integer) OrElse String.IsNullOrWhiteSpace(token.ToString()) Then
            Throw New InvalidOperationException("Wasender response " & key & " is missing or invalid.")
        End If
        If token.Type = JTokenType.Integer Then Return Convert.ToString(token.Value(Of Long)(), CultureInfo.InvariantCulture)
        Return token.ToString()
    End Function

    Private Shared Sub EnsureNonSendSuccess(response As HttpResponseMessage, body As String, ParamArray secrets() As String)
        ' The first secret is used as the credential, and every non-blank secret is redacted from
        ' the detail. Statuses without a specific mapping, such as 400, 404 or 409, keep
        ' WA_SESSION_REQUEST_FAILED.
        If Not response.IsSuccessStatusCode Then Throw ToProviderException(response, body, If(secrets.Length = 0, Nothing, secrets(0)), "WA_SESSION_REQUEST_FAILED", secrets)
    End Sub

    ''' <summary>
    ''' Builds the exception for session operations. With a response, the code, user message, HTTP
    ''' status and retry delay come from the status. Without one (the catch-block case), body holds
    ''' the exception message and the fallback code decides the user message. The detail is the
    ''' redacted body, or the code when redaction leaves nothing.
    ''' </summary>
    Private Shared Function ToProviderException(response As HttpResponseMessage,
                                                body As String,
                                                credential As String,
                                                fallbackCode As String,
                                                ParamArray additionalSecrets() As String) As VelratoWhatsAppProviderException
        Dim code = fallbackCode
        Dim message = "تعذر تنفيذ عملية واتساب."
        Dim status As Integer? = Nothing
        Dim retryAfter As TimeSpan? = Nothing
        ' Called from catch blocks with response Nothing, so status stays Nothing and only the
        ' fallback branches below apply.
        If response IsNot Nothing Then
            status = CInt(response.StatusCode)
            If response.StatusCode = HttpStatusCode.Unauthorized Then
                code = "WA_CREDENTIAL_REJECTED"
                message = "بيانات اعتماد واتساب غير مقبولة."
            ElseIf response.StatusCode = CType(429, HttpStatusCode) Then
                code = "WA_RATE_LIMITED"
                message = "تم تجاوز الحد المؤقت لخدمة واتساب."
                retryAfter = GetRetryAfter(response, body)
            ElseIf response.StatusCode = HttpStatusCode.RequestTimeout OrElse CInt(response.StatusCode) >= 500 Then
                code = "WA_PROVIDER_TRANSIENT"
                message = "خدمة واتساب غير متاحة مؤقتًا."
            Else
                ' For other 4xx statuses the user message is picked from fixed texts by keywords
                ' in the provider's error, never by copying that error.
                ApplySafeSessionValidationMessage(body, message)
            End If
        ElseIf String.Equals(fallbackCode, "WA_SESSION_TRANSPORT", StringComparison.Ordinal) Then
            ' Any other fallback code, such as WA_SESSION_REQUEST_FAILED, keeps the generic
            ' message set above.
            message = "تعذر الاتصال بخدمة واتساب."
        ElseIf String.Equals(fallbackCode, "WA_SESSION_RESPONSE_INVALID", StringComparison.Ordinal) Then
            message = "تعذر التحقق من استجابة جلسة واتساب."
        End If
        Dim detailSecrets As New List(Of String)()
        If Not String.IsNullOrWhiteSpace(credential) Then detailSecrets.Add(credential)
        If additionalSecrets IsNot Nothing Then
            For Each secret In additionalSecrets
                If Not String.IsNullOrWhiteSpace(secret) Then detailSecrets.Add(secret)
            Next
        End If
        ' Every collected non-blank secret is passed, so a token echoed in an error body or
        ' exception message is replaced before it is stored.
        Dim detail = SafeDetail(body, detailSecrets.ToArray())
        If String.IsNullOrWhiteSpace(detail) Then detail = code
        Return New VelratoWhatsAppProviderException(code, message, status, retryAfter, detail)
    End Function

    ''' <summary>
    ''' Picks one of five fixed messages by testing keyword patterns in order: session limit,
    ''' duplicate phone or session, subscription conflict, missing or invalid field, then a generic
    ''' fallback. Order matters, because text that mentions both "limit ... sessions" and "already"
    ''' gets the limit message.
    ''' </summary>
    Private Shared Sub ApplySafeSessionValidationMessage(body As String, ByRef userMessageArabic As String)
        ' Works on a keyword summary of the body rather than the raw body, so secret values and
        ' undocumented field names never reach the patterns.
        Dim failureText = ExtractProviderCategoryText(body)
        ' Each pair allows at most 80 characters between keywords, and "." stops at line breaks.
        ' "Maximum number of sessions reached" matches; "limit" and "session" 200 characters apart
        ' do not.
        If Regex.IsMatch(failureText, "\b(maximum|max|limit|quota)\b.{0,80}\b(session|sessions)\b|\b(session|sessions)\b.{0,80}\b(maximum|max|limit|quota)\b", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant) Then
            userMessageArabic = "بلغ حساب واتساب الحد المسموح لعدد الجلسات في الاشتراك النشط."
        ElseIf Regex.IsMatch(failureText, "\b(phone_number|phone|session)\b.{0,80}\b(already|duplicate|taken|exists)\b|\b(already|duplicate)\b.{0,80}\b(phone_number|phone|session)\b", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant) Then
            ' For {"errors":{"phone_number":["has already been taken"]}}, the summary is
            ' "phone_number has already been taken". "already" follows "phone_number" within 80
            ' characters, so the duplicate message is chosen.
            userMessageArabic = "يوجد بالفعل جلسة واتساب مرتبطة بهذا الرقم."
        ElseIf Regex.IsMatch(failureText, "\bactive\s+subscription\b|\bsubscription\b.{0,80}\b(active|conflict)\b", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant) Then
            ' Reached only when neither of the earlier patterns matched.
            userMessageArabic = "تعذر تنفيذ العملية لوجود اشتراك واتساب نشط يتعارض معها."
        ElseIf Regex.IsMatch(failureText, "\b(name|phone_number|session|status|api_key|linkmethod)\b.{0,80}\b(required|missing|invalid|format)\b|\b(required|missing|invalid)\b.{0,80}\b(name|phone_number|session|status|api_key|linkmethod)\b", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant) Then
            ' "\bphone\b" does not match inside "phone_number", since the underscore is a word
            ' character; that is why phone_number is listed as its own alternative.
            userMessageArabic = "تعذر تنفيذ طلب واتساب لأن أحد الحقول المطلوبة مفقود أو غير صالح."
        Else
            ' A 404 body such as {"message":"Session not found"} has none of the keywords and
            ' lands here.
            userMessageArabic = "تعذر تنفيذ طلب واتساب بسبب بيانات غير صالحة."
        End If
    End Sub

    ''' <summary>
    ''' Collects text only from the top-level message, error and errors properties. A blank body,
    ''' invalid JSON or a non-object root gives an empty string, which leads to the generic message.
    ''' </summary>
    Private Shared Function ExtractProviderCategoryText(body As String) As String
        If String.IsNullOrWhiteSpace(body) Then Return String.Empty
        Try
            Dim root = JObject.Parse(body)
            Dim parts As New List(Of String)()
            ' Other top-level properties, such as data or echoed request fields, are not read.
            For Each propertyName In {"message", "error", "errors"}
                Dim value = root(propertyName)
                If value IsNot Nothing Then CollectProviderCategoryStrings(value, parts)
            Next
            Dim category = String.Join(" ", parts)
            ' Caps the combined text at 2048 characters so the regexes run on bounded input.
            If category.Length > 2048 Then category = category.Substring(0, 2048)
            Return category
        Catch ex As JsonException
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Walks strings, arrays and objects depth-first. Numbers and booleans are ignored. Descent
    ''' stops once 32 parts are collected, and each string is cut to 256 characters.
    ''' </summary>
    Private Shared Sub CollectProviderCategoryStrings(token As JToken, parts As IList(Of String))
        If token Is Nothing OrElse parts.Count >= 32 Then Return
        If token.Type = JTokenType.String Then
            Dim value = token.ToString()
            If value.Length > 256 Then value = value.Substring(0, 256)
            parts.Add(value)
        ElseIf token.Type = JTokenType.Array Then
            For Each child As JToken In DirectCast(token, JArray)
                CollectProviderCategoryStrings(child, parts)
            Next
        ElseIf token.Type = JTokenType.Object Then
            For Each child In DirectCast(token, JObject).Properties()
                ' Only documented session field names are added as text, so "phone_number" can
                ' match a pattern while arbitrary keys cannot.
                If IsDocumentedSessionFieldName(child.Name) Then parts.Add(child.Name.ToLowerInvariant())
                ' A value under a secret-shaped name is skipped: "api_key" adds its name but its
                ' value is never read.
                If Not IsSecretPropertyName(child.Name) Then CollectProviderCategoryStrings(child.Value, parts)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Comparison is trimmed and case-insensitive, so "linkMethod" matches "linkmethod".
    ''' </summary>
    Private Shared Function IsDocumentedSessionFieldName(name As String) As Boolean
        Select Case (If(name, String.Empty)).Trim().ToLowerInvariant()
            Case "name", "phone_number", "session", "status", "api_key", "linkmethod"
                Return True
            Case Else
                Return False
        End Select
    End Function

    Private Shared Function SessionFailureCode(ex As Exception) As String
        ' A JSON or shape error means a response arrived but could not be trusted. Anything else,
        ' such as HttpRequestException, a timeout not requested by the caller, or the
        ' ArgumentException from SessionPath, is reported as transport.
        If TypeOf ex Is JsonException OrElse TypeOf ex Is InvalidOperationException Then Return "WA_SESSION_RESPONSE_INVALID"
        Return "WA_SESSION_TRANSPORT"
    End Function

    ''' <summary>
    ''' Fixed invalid-response result; the detail holds only the code.
    ''' </summary>
    Private Shared Function UploadInvalidResponse(detail As String, sessionKey As String) As SilaWhatsAppMediaUploadResult
        Return New SilaWhatsAppMediaUploadResult With {
            .Success = False,
            .DiagnosticCode = "WA_UPLOAD_RESPONSE_INVALID",
            .UserMessageArabic = "تعذر التحقق من استجابة رفع مرفق واتساب.",
            .DiagnosticDetail = "WA_UPLOAD_RESPONSE_INVALID"
        }
    End Function

    ''' <summary>
    ''' Tries three sources in order: the header's delta, the header's date turned into a delay and
    ''' clamped at zero, then a non-negative integer retry_after in the JSON body. If none yields a
    ''' value, the result is Nothing.
    ''' </summary>
    Private Shared Function GetRetryAfter(response As HttpResponseMessage, body As String) As TimeSpan?
        If response.Headers.RetryAfter IsNot Nothing AndAlso response.Headers.RetryAfter.Delta.HasValue Then Return response.Headers.RetryAfter.Delta.Value
        If response.Headers.RetryAfter IsNot Nothing AndAlso response.Headers.RetryAfter.Date.HasValue Then
            Dim delay = response.Headers.RetryAfter.Date.Value.Subtract(DateTimeOffset.UtcNow)
            ' A Retry-After date that is already past gives zero rather than a negative delay.
            Return If(delay < TimeSpan.Zero, TimeSpan.Zero, delay)
        End If
        Try
            ' Reading the body: ToString lets both 30 and "30" parse to 30 seconds, while "30s" or
            ' -5 is ignored.
            Dim value = ParseObject(body)("retry_after")
            Dim seconds As Integer
            ' An empty body, invalid JSON or a non-object root throws inside ParseObject; the
            ' filtered catch turns that into "no delay".
            If value IsNot Nothing AndAlso Integer.TryParse(value.ToString(), seconds) AndAlso seconds >= 0 Then Return TimeSpan.FromSeconds(seconds)
        Catch ex As Exception When TypeOf ex Is JsonException OrElse TypeOf ex Is InvalidOperationException
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Redacts in a fixed order before truncating: exact known secrets, Bearer tokens,
    ''' secret-shaped JSON properties or name=value pairs, then user info in URLs. Truncation comes
    ''' last so that no pattern misses a secret cut in half.
    ''' </summary>
    Private Shared Function SafeDetail(value As String, ParamArray secrets() As String) As String
        Dim result = If(value, String.Empty)
        For Each secret In secrets
            ' Exact replacement comes first so a known token is hidden even where it appears
            ' without a recognisable label.
            If Not String.IsNullOrWhiteSpace(secret) Then result = result.Replace(secret, "[REDACTED]")
        Next
        ' "Bearer abc123," becomes "Bearer [REDACTED],"; the token ends at whitespace, a quote, a
        ' comma or a semicolon.
        result = Regex.Replace(result, "(?i)(bearer\s+)[^\s"",;]+", "$1[REDACTED]")
        ' When the text is valid JSON it is re-serialised in compact form, so the detail may
        ' differ in whitespace from the original body.
        result = RedactSecretShapedJson(result)
        result = Regex.Replace(result, "(?i)(https?|socks5)(://)[^/@\s]+@", "$1$2[REDACTED]@")
        If result.Length > MaximumDiagnosticDetailLength Then Return result.Substring(0, MaximumDiagnosticDetailLength)
        Return result
    End Function

    ''' <summary>
    ''' Tries a structural walk first and falls back to text patterns when the value is not JSON, as
    ''' with an exception message like "Connection refused".
    ''' </summary>
    Private Shared Function RedactSecretShapedJson(value As String) As String
        Try
            ' JToken.Parse also accepts bare scalars, so a plain number parses and is returned in
            ' serialised form.
            Dim token = JToken.Parse(value)
            RedactSecretProperties(token)
            Return token.ToString(Formatting.None)
        Catch ex As JsonException
            Return RedactSecretAssignments(value)
        End Try
    End Function

    ''' <summary>
    ''' Replaces the whole value of any secret-named property, even when it is an object or array,
    ''' and recurses into the rest. String values also get the assignment patterns, so a message
    ''' such as "api_key=abc" inside a JSON string is still hidden.
    ''' </summary>
    Private Shared Sub RedactSecretProperties(token As JToken)
        If token Is Nothing Then Return
        If token.Type = JTokenType.Object Then
            For Each propertyValue In DirectCast(token, JObject).Properties()
                If IsSecretPropertyName(propertyValue.Name) Then
                    propertyValue.Value = New JValue("[REDACTED]")
                Else
                    RedactSecretProperties(propertyValue.Value)
                End If
            Next
        ElseIf token.Type = JTokenType.Array Then
            For Each item In DirectCast(token, JArray)
                RedactSecretProperties(item)
            Next
        ElseIf token.Type = JTokenType.String Then
            ' Only string leaves are rewritten; numbers and booleans under non-secret names are
            ' kept.
            DirectCast(token, JValue).Value = RedactSecretAssignments(token.Value(Of String)())
        End If
    End Sub

    ''' <summary>
    ''' Two regex passes. The first handles quoted pairs such as "token":"abc" in text that failed
    ''' to parse as JSON. The second handles bare forms such as token=abc or password: 'x y'. Only
    ''' names accepted by IsSecretPropertyName are changed.
    ''' </summary>
    Private Shared Function RedactSecretAssignments(value As String) As String
        ' Group 1 ends at the opening quote of the value and the value stops before the closing
        ' quote, so "api_key":"abc" becomes "api_key":"[REDACTED]" with its quotes kept.
        Const quotedValuePattern As String = "(""(?<name>[^""]+)""\s*:\s*"")(?<value>(?:\\.|[^""])*)"
        ' An unquoted value runs until ;, comma, &, | or a line break: "token=abc123; user=bob"
        ' becomes "token=[REDACTED]; user=bob".
        Const bareValuePattern As String = "(?<prefix>(?<name>[A-Za-z][A-Za-z0-9_-]*)\s*[:=]\s*)(?<value>""(?:\\.|[^""])*""|'(?:\\.|[^'])*'|[^;,&|\r\n]*)"
        ' After the first pass a redacted quoted pair has a quote between the name and the colon,
        ' so the bare pattern no longer matches it.
        Dim result = Regex.Replace(If(value, String.Empty), quotedValuePattern, AddressOf RedactSecretPropertyMatch)
        Return Regex.Replace(result, bareValuePattern, AddressOf RedactSecretAssignmentMatch)
    End Function

    Private Shared Function RedactSecretPropertyMatch(match As Match) As String
        If Not IsSecretPropertyName(match.Groups("name").Value) Then Return match.Value
        ' Group 1 is the unnamed prefix group, which .NET numbers before named groups; the closing
        ' quote stays outside the match and is kept.
        Return match.Groups(1).Value & "[REDACTED]"
    End Function

    Private Shared Function RedactSecretAssignmentMatch(match As Match) As String
        If Not IsSecretPropertyName(match.Groups("name").Value) Then Return match.Value
        Dim replacement = match.Groups("value").Value
        ' A value wrapped in matching quotes keeps them: password='x y' becomes
        ' password='[REDACTED]'.
        If replacement.Length >= 2 AndAlso ((replacement(0) = """"c AndAlso replacement(replacement.Length - 1) = """"c) OrElse (replacement(0) = "'"c AndAlso replacement(replacement.Length - 1) = "'"c)) Then
            Return match.Groups("prefix").Value & replacement.Substring(0, 1) & "[REDACTED]" & replacement.Substring(replacement.Length - 1, 1)
        End If
        Return match.Groups("prefix").Value & "[REDACTED]"
    End Function

    ''' <summary>
    ''' Decides whether a property or assignment name names a secret. Blank names are not secrets.
    ''' </summary>
    Private Shared Function IsSecretPropertyName(name As String) As Boolean
        If String.IsNullOrWhiteSpace(name) Then Return False
        ' Splits camelCase and separators into segments: "apiKey" becomes "api_Key", giving "api"
        ' and "Key", and "Key" matches.
        Dim segments = Regex.Split(Regex.Replace(name.Trim(), "([a-z0-9])([A-Z])", "$1_$2"), "[^A-Za-z0-9]+")
        For Each segment In segments
            Select Case segment.ToLowerInvariant()
                Case "token", "secret", "password", "key", "authorization", "credential", "credentials", "passwd", "passphrase"
                    Return True
            End Select
        Next
        ' Catches all-lowercase compounds with no separator. "apikey" and "clientsecret" match.
        ' "keyboard" does not, since it must end in a secret word, and "monkey" does not, since
        ' "mon" is not an allowed prefix.
        Return Regex.IsMatch(Regex.Replace(name, "[^A-Za-z0-9]", String.Empty).ToLowerInvariant(), "^(?:(?:access|refresh|client|session|api|proxy|private|public|auth|bearer|oauth|webhook|encryption|signing))?(?:token|secret|password|key|authorization|credential|credentials|passwd|passphrase)$", RegexOptions.CultureInvariant)
    End Function

    ''' <summary>
    ''' Shared so other code can map provider status text to the enum. Unrecognised or empty input
    ''' becomes Unknown rather than throwing.
    ''' </summary>
    Public Shared Function NormalizeStatus(value As String) As SilaWhatsAppSessionStatus
        ' "Need-Scan " becomes "need_scan" and maps to NeedScan.
        Dim status = (If(value, String.Empty)).Trim().ToLowerInvariant().Replace("-", "_")
        Select Case status
            Case "connecting" : Return SilaWhatsAppSessionStatus.Connecting
            Case "connected" : Return SilaWhatsAppSessionStatus.Connected
            Case "disconnected" : Return SilaWhatsAppSessionStatus.Disconnected
            Case "need_scan" : Return SilaWhatsAppSessionStatus.NeedScan
            Case "need_passkey" : Return SilaWhatsAppSessionStatus.NeedPasskey
            Case "logged_out" : Return SilaWhatsAppSessionStatus.LoggedOut
            Case "expired" : Return SilaWhatsAppSessionStatus.Expired
            Case Else : Return SilaWhatsAppSessionStatus.Unknown
        End Select
    End Function

    ''' <summary>
    ''' Disconnects using the account token and an empty JSON body. It returns the status from
    ''' "data", reading the success flag leniently.
    ''' </summary>
    Public Async Function DisconnectSessionAsync(sessionId As String, cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSessionStatusResult) Implements ISilaWhatsAppProvider.DisconnectSessionAsync
        ' Fetched before the try, so an unavailable token is not wrapped again. As this is an
        ' Async function, that exception still surfaces only when the task is awaited.
        Dim accountToken = GetAccountToken()
        Try
            Using response = Await SendJsonAsync(HttpMethod.Post, SessionPath(sessionId) & "/disconnect", New JObject(), accountToken, cancellationToken).ConfigureAwait(False)
                Dim body = Await ReadResponseBodyAsync(response).ConfigureAwait(False)
                EnsureNonSendSuccess(response, body, accountToken)
                Return New SilaWhatsAppSessionStatusResult With {.Status = NormalizeStatus(GetRequiredString(GetDataObject(body), "status"))}
            End Using
        Catch ex As VelratoWhatsAppProviderException
            ' Exceptions already built by EnsureNonSendSuccess pass through unchanged.
            Throw
        Catch ex As OperationCanceledException When cancellationToken.IsCancellationRequested
            ' Rethrown only when the caller's token fired. An HttpClient timeout also raises
            ' OperationCanceledException, falls through to the next catch and becomes
            ' WA_SESSION_TRANSPORT.
            Throw
        Catch ex As Exception
            ' The exception message is passed as the body so SafeDetail scrubs the account token
            ' from it before it becomes the detail.
            Throw ToProviderException(Nothing, ex.Message, accountToken, SessionFailureCode(ex))
        End Try
    End Function

    ''' <summary>
    ''' Deletes a session with the account token; the body is read only so that error details can be
    ''' built.
    ''' </summary>
    Public Async Function DeleteSessionAsync(sessionId As String, cancellationToken As CancellationToken) As Task Implements ISilaWhatsAppProvider.DeleteSessionAsync
        Dim accountToken = GetAccountToken()
        Try
            Using response = Await SendAsync(HttpMethod.Delete, SessionPath(sessionId), Nothing, accountToken, cancellationToken).ConfigureAwait(False)
                Dim body = Await ReadResponseBodyAsync(response).ConfigureAwait(False)
                ' Any 2xx, even one with an empty body, counts as a successful delete.
                EnsureNonSendSuccess(response, body, accountToken)
            End Using
        Catch ex As VelratoWhatsAppProviderException
            Throw
        Catch ex As OperationCanceledException When cancellationToken.IsCancellationRequested
            Throw
        Catch ex As Exception
            Throw ToProviderException(Nothing, ex.Message, accountToken, SessionFailureCode(ex))
        End Try
    End Function

    ''' <summary>
    ''' Uploads raw bytes, not multipart form data, with the request's MIME type as Content-Type.
    ''' Argument and session-key checks run before the try and throw. Everything after them returns
    ''' a result, except cancellation the caller requested.
    ''' </summary>
    Public Async Function UploadMediaAsync(sessionApiKey As String, request As SilaWhatsAppMediaUploadRequest, cancellationToken As CancellationToken) As Task(Of SilaWhatsAppMediaUploadResult) Implements ISilaWhatsAppProvider.UploadMediaAsync
        ' Null content and zero-length content are both rejected.
        If request Is Nothing OrElse request.Content Is Nothing OrElse request.Content.Length = 0 Then Throw New ArgumentException("Media content is required.", NameOf(request))
        If String.IsNullOrWhiteSpace(request.MimeType) Then Throw New ArgumentException("Media MIME type is required.", NameOf(request))

        Dim key = RequireSessionKey(sessionApiKey)
        Try
            Using content As New ByteArrayContent(request.Content)
                ' A MIME string the header constructor rejects throws inside the try and is
                ' reported by the outer catch as WA_UPLOAD_TRANSPORT.
                content.Headers.ContentType = New MediaTypeHeaderValue(request.MimeType.Trim())
                Using response = Await SendAsync(HttpMethod.Post, "api/upload", content, key, cancellationToken).ConfigureAwait(False)
                    Dim body = Await ReadResponseBodyAsync(response).ConfigureAwait(False)
                    ' Non-2xx statuses become failure results through ToUploadFailure instead of
                    ' exceptions.
                    If Not response.IsSuccessStatusCode Then Return ToUploadFailure(response, body, key)
                    Try
                        ' publicUrl is read from the root object, not from "data".
                        Dim root = ParseRootWithSuccessfulFlagIfPresent(body)
                        Dim publicUrl = GetString(root, "publicUrl")
                        Dim uploadUrl As Uri = Nothing
                        ' Stricter than the helper: "success" must be present. The helper has
                        ' already ensured that a present flag is the boolean true, so Value(Of
                        ' Boolean) cannot fail here. A missing, relative or http-scheme publicUrl
                        ' also makes the response invalid.
                        If root("success") Is Nothing OrElse Not root("success").Value(Of Boolean)() OrElse String.IsNullOrWhiteSpace(publicUrl) OrElse Not Uri.TryCreate(publicUrl, UriKind.Absolute, uploadUrl) OrElse Not String.Equals(uploadUrl.Scheme, Uri.UriSchemeHttps, StringComparison.OrdinalIgnoreCase) Then
                            Return UploadInvalidResponse(body, key)
                        End If
                        Return New SilaWhatsAppMediaUploadResult With {.Success = True, .PublicUrl = publicUrl}
                    Catch ex As JsonException
                        ' Parse and shape errors in a 2xx body become a response-invalid result
                        ' rather than a transport failure.
                        Return UploadInvalidResponse(ex.Message, key)
                    Catch ex As InvalidOperationException
                        Return UploadInvalidResponse(ex.Message, key)
                    End Try
                End Using
            End Using
        Catch ex As OperationCanceledException When cancellationToken.IsCancellationRequested
            ' Only cancellation the caller requested escapes; a timeout is reported as a transport
            ' failure by the next catch.
            Throw
        Catch ex As Exception
            ' Covers network errors, timeouts and header errors. The detail repeats the code, so
            ' the exception text is not kept.
            Return New SilaWhatsAppMediaUploadResult With {.Success = False, .DiagnosticCode = "WA_UPLOAD_TRANSPORT", .UserMessageArabic = "تعذر رفع المرفق إلى واتساب.", .DiagnosticDetail = "WA_UPLOAD_TRANSPORT"}
        End Try
    End Function

    ''' <summary>
    ''' Asks the provider whether a number is registered, using the session key. The response must
    ''' have "success": true and a boolean "exists" under "data".
    ''' </summary>
    Public Async Function IsOnWhatsAppAsync(sessionApiKey As String, recipientE164 As String, cancellationToken As CancellationToken) As Task(Of SilaWhatsAppPhoneVerificationResult) Implements ISilaWhatsAppPhoneVerificationProvider.IsOnWhatsAppAsync
        Dim key = RequireSessionKey(sessionApiKey)
        Dim recipient = VelratoWhatsAppE164.Normalize(recipientE164)
        Try
            ' The normalised number is escaped into the path, so a leading "+" is sent as "%2B".
            Using response = Await SendAsync(HttpMethod.Get, "api/on-whatsapp/" & Uri.EscapeDataString(recipient), Nothing, key, cancellationToken).ConfigureAwait(False)
                Dim body = Await ReadResponseBodyAsync(response).ConfigureAwait(False)
                EnsureNonSendSuccess(response, body, key)
                Return New SilaWhatsAppPhoneVerificationResult With {.Exists = GetRequiredBoolean(GetDataObjectRequiringSuccess(body), "exists")}
            End Using
        Catch ex As VelratoWhatsAppProviderException
            Throw
        Catch ex As OperationCanceledException When cancellationToken.IsCancellationRequested
            Throw
        Catch ex As Exception
            Throw ToProviderException(Nothing, ex.Message, key, SessionFailureCode(ex))
        End Try
    End Function

    ''' <summary>
    ''' Builds and checks the payload before fetching the account token, so an invalid request fails
    ''' with ArgumentException without consulting the token source. The returned details leave out
    ''' the API key.
    ''' </summary>
    Public Async Function UpdateSessionAsync(sessionId As String, request As SilaWhatsAppSessionUpdateRequest, cancellationToken As CancellationToken) As Task(Of VelratoWhatsAppSessionDetails) Implements ISilaWhatsAppSessionAdministrationProvider.UpdateSessionAsync
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
        Dim payload = CreateSessionUpdatePayload(request)
        ' HasValues is False when every field was Nothing, which would otherwise send an empty
        ' PUT.
        If Not payload.HasValues Then Throw New ArgumentException("At least one session update field is required.", NameOf(request))
        Dim accountToken = GetAccountToken()
        Try
            Using response = Await SendJsonAsync(HttpMethod.Put, SessionPath(sessionId), payload, accountToken, cancellationToken).ConfigureAwait(False)
                Dim body = Await ReadResponseBodyAsync(response).ConfigureAwait(False)
                ' The full proxy URL and its user info are added as secrets so an error body that
                ' echoes them is redacted.
                EnsureNonSendSuccess(response, body, accountToken, request.ProxyUrl, ProxyUserInfo(request.ProxyUrl))
                Return ToSessionDetails(GetDataObjectRequiringSuccess(body), includeApiKey:=False)
            End Using
        Catch ex As VelratoWhatsAppProviderException
            Throw
        Catch ex As OperationCanceledException When cancellationToken.IsCancellationRequested
            Throw
        Catch ex As Exception
            ' Passes the same proxy secrets so a parse or transport message containing them is
            ' also scrubbed.
            Throw ToProviderException(Nothing, ex.Message, accountToken, SessionFailureCode(ex), request.ProxyUrl, ProxyUserInfo(request.ProxyUrl))
        End Try
    End Function

    ''' <summary>
    ''' Restarts a session. The body must hold "success": true even after a 2xx, and nothing else is
    ''' read from it.
    ''' </summary>
    Public Async Function RestartSessionAsync(sessionId As String, cancellationToken As CancellationToken) As Task Implements ISilaWhatsAppSessionAdministrationProvider.RestartSessionAsync
        Dim accountToken = GetAccountToken()
        Try
            Using response = Await SendAsync(HttpMethod.Post, SessionPath(sessionId) & "/restart", Nothing, accountToken, cancellationToken).ConfigureAwait(False)
                Dim body = Await ReadResponseBodyAsync(response).ConfigureAwait(False)
                EnsureNonSendSuccess(response, body, accountToken)
                RequireSuccessfulRoot(body)
            End Using
        Catch ex As VelratoWhatsAppProviderException
            Throw
        Catch ex As OperationCanceledException When cancellationToken.IsCancellationRequested
            Throw
        Catch ex As Exception
            Throw ToProviderException(Nothing, ex.Message, accountToken, SessionFailureCode(ex))
        End Try
    End Function

    ''' <summary>
    ''' Reads the account behind a session key. id is required, while a null or missing name or lid
    ''' becomes an empty string.
    ''' </summary>
    Public Async Function GetSessionUserInfoAsync(sessionApiKey As String, cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSessionUserInfo) Implements ISilaWhatsAppSessionAdministrationProvider.GetSessionUserInfoAsync
        Dim key = RequireSessionKey(sessionApiKey)
        Try
            Using response = Await SendAsync(HttpMethod.Get, "api/user", Nothing, key, cancellationToken).ConfigureAwait(False)
                Dim body = Await ReadResponseBodyAsync(response).ConfigureAwait(False)
                EnsureNonSendSuccess(response, body, key)
                Dim data = GetDataObjectRequiringSuccess(body)
                Return New SilaWhatsAppSessionUserInfo With {
                    .Id = GetRequiredString(data, "id"),
                    .Name = If(GetString(data, "name"), String.Empty),
                    .Lid = If(GetString(data, "lid"), String.Empty)
                }
            End Using
        Catch ex As VelratoWhatsAppProviderException
            Throw
        Catch ex As OperationCanceledException When cancellationToken.IsCancellationRequested
            Throw
        Catch ex As Exception
            Throw ToProviderException(Nothing, ex.Message, key, SessionFailureCode(ex))
        End Try
    End Function

    ''' <summary>
    ''' Fetches one page of session logs. Page must be at least 1 and perPage between 1 and 100;
    ''' both are checked before the token is fetched.
    ''' </summary>
    Public Async Function GetSessionLogsAsync(sessionId As String,
                                              page As Integer,
                                              perPage As Integer,
                                              cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSessionLogPage) Implements ISilaWhatsAppSessionAdministrationProvider.GetSessionLogsAsync
        If page < 1 Then Throw New ArgumentException("Page must be at least one.", NameOf(page))
        If perPage < 1 OrElse perPage > 100 Then Throw New ArgumentException("Per-page must be between one and one hundred.", NameOf(perPage))
        Dim accountToken = GetAccountToken()
        Try
            ' Page 2 with 50 per page gives ".../session-logs?page=2&per_page=50"; invariant
            ' formatting keeps the digits ASCII on every culture.
            Dim relativePath = SessionPath(sessionId) & "/session-logs?page=" & page.ToString(CultureInfo.InvariantCulture) & "&per_page=" & perPage.ToString(CultureInfo.InvariantCulture)
            Using response = Await SendAsync(HttpMethod.Get, relativePath, Nothing, accountToken, cancellationToken).ConfigureAwait(False)
                Dim body = Await ReadResponseBodyAsync(response).ConfigureAwait(False)
                EnsureNonSendSuccess(response, body, accountToken)
                Return ParseSessionLogPage(GetDataObjectRequiringSuccess(body))
            End Using
        Catch ex As VelratoWhatsAppProviderException
            Throw
        Catch ex As OperationCanceledException When cancellationToken.IsCancellationRequested
            Throw
        Catch ex As Exception
            Throw ToProviderException(Nothing, ex.Message, accountToken, SessionFailureCode(ex))
        End Try
    End Function

    ''' <summary>
    ''' Requests a new session key with the account token; "api_key" is read at the root of a body
    ''' that must hold "success": true.
    ''' </summary>
    Public Async Function RegenerateSessionApiKeyAsync(sessionId As String, cancellationToken As CancellationToken) As Task(Of String) Implements ISilaWhatsAppSessionAdministrationProvider.RegenerateSessionApiKeyAsync
        Dim accountToken = GetAccountToken()
        Try
            Using response = Await SendAsync(HttpMethod.Post, SessionPath(sessionId) & "/regenerate-key", Nothing, accountToken, cancellationToken).ConfigureAwait(False)
                Dim body = Await ReadResponseBodyAsync(response).ConfigureAwait(False)
                EnsureNonSendSuccess(response, body, accountToken)
                ' The key is returned untrimmed, as the provider sent it.
                Return GetRequiredString(RequireSuccessfulRoot(body), "api_key")
            End Using
        Catch ex As VelratoWhatsAppProviderException
            Throw
        Catch ex As OperationCanceledException When cancellationToken.IsCancellationRequested
            Throw
        Catch ex As Exception
            Throw ToProviderException(Nothing, ex.Message, accountToken, SessionFailureCode(ex))
        End Try
    End Function

    ''' <summary>
    ''' Shared send path. It validates the request, builds the body for the media kind, posts it
    ''' with the session key, and turns every outcome into a result. The only exceptions are
    ''' argument errors, a missing key, and cancellation before dispatch. Only an "in_progress"
    ''' status counts as accepted.
    ''' </summary>
    Private Async Function SendAsyncCore(sessionApiKey As String,
                                         request As SilaWhatsAppSendRequest,
                                         mediaKind As String,
                                         cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSendResult)
        ' The argument and key checks run before the try, so they surface as exceptions when the
        ' task is awaited rather than as results.
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
        Dim key = RequireSessionKey(sessionApiKey)
        Dim payload = New JObject() From {{"to", VelratoWhatsAppE164.Normalize(request.Recipient)}}
        ' A text send always carries "text", using "" when Text is Nothing. A media send includes
        ' it only when it is non-blank, so an image with Text "hi" sends "text":"hi" next to
        ' imageUrl.
        If String.IsNullOrWhiteSpace(mediaKind) OrElse Not String.IsNullOrWhiteSpace(request.Text) Then payload.Add("text", If(request.Text, String.Empty))

        ' Kinds are compared ordinally and case-sensitively against the literals passed by the
        ' public send methods.
        If String.Equals(mediaKind, "image", StringComparison.Ordinal) Then
            If String.IsNullOrWhiteSpace(request.AttachmentUrl) Then Throw New ArgumentException("Image URL is required.", NameOf(request))
            payload.Add("imageUrl", request.AttachmentUrl.Trim())
        ElseIf String.Equals(mediaKind, "document", StringComparison.Ordinal) Then
            If String.IsNullOrWhiteSpace(request.AttachmentUrl) OrElse String.IsNullOrWhiteSpace(request.AttachmentFileName) Then Throw New ArgumentException("Document URL and file name are required.", NameOf(request))
            payload.Add("documentUrl", request.AttachmentUrl.Trim())
            payload.Add("fileName", request.AttachmentFileName.Trim())
        ElseIf String.Equals(mediaKind, "video", StringComparison.Ordinal) OrElse String.Equals(mediaKind, "audio", StringComparison.Ordinal) OrElse String.Equals(mediaKind, "sticker", StringComparison.Ordinal) Then
            If String.IsNullOrWhiteSpace(request.AttachmentUrl) Then Throw New ArgumentException("Media URL is required.", NameOf(request))
            ' Builds the field name from the kind: "video" gives "videoUrl", "audio" gives
            ' "audioUrl" and "sticker" gives "stickerUrl".
            payload.Add(mediaKind & "Url", request.AttachmentUrl.Trim())
        End If

        ' Checked before the flag exists, so cancellation at this point always propagates as an
        ' exception.
        cancellationToken.ThrowIfCancellationRequested()
        ' Set by SendAsync immediately before HttpClient.SendAsync. It separates cancellation
        ' before anything was sent, which is rethrown, from cancellation after the request may
        ' have left, which gives an unknown outcome.
        Dim dispatchStarted = False
        Try
            Using response = Await SendJsonAsync(HttpMethod.Post, "api/send-message", payload, key, cancellationToken, Sub() dispatchStarted = True).ConfigureAwait(False)
                Dim body = Await ReadResponseBodyAsync(response).ConfigureAwait(False)
                ' Non-2xx statuses become failures or unknown outcomes through ToSendFailure.
                If Not response.IsSuccessStatusCode Then Return ToSendFailure(response, body, key)
                ' Lenient read: the success flag may be absent, but "data" must be an object.
                Dim dataObject = GetDataObject(ParseRootWithSuccessfulFlagIfPresent(body))
                Dim providerStatus = GetString(dataObject, "status")
                ' Without a status the send cannot be confirmed; whatever msgId and jid are
                ' present go into the result.
                If String.IsNullOrWhiteSpace(providerStatus) Then Return UnknownSendOutcome("WA_SEND_RESPONSE_UNKNOWN", "تعذر التحقق من استجابة إرسال واتساب.", body, key, GetString(dataObject, "msgId"), GetString(dataObject, "jid"), providerStatus)
                ' Matched case-insensitively. An accepted send must carry a msgId and a jid; if
                ' either is missing, an InvalidOperationException ends in the
                ' WA_SEND_RESPONSE_UNKNOWN catch below.
                If String.Equals(providerStatus, "in_progress", StringComparison.OrdinalIgnoreCase) Then
                    Dim messageId = GetRequiredMessageId(dataObject, "msgId")
                    Dim jid = GetRequiredString(dataObject, "jid")
                    Return New SilaWhatsAppSendResult With {
                        .ProviderMessageId = messageId,
                        .ProviderJid = jid,
                        .ProviderStatus = providerStatus,
                        .Accepted = True
                    }
                End If
                ' Any other status, for example "queued", is returned as an unknown acceptance
                ' with the provider's values attached.
                Return UnknownSendOutcome("WA_SEND_ACCEPTANCE_UNKNOWN", "لم تؤكد خدمة واتساب قبول الرسالة.", body, key, GetString(dataObject, "msgId"), GetString(dataObject, "jid"), providerStatus)
            End Using
        Catch ex As OperationCanceledException
            ' A timeout, where the token did not fire, or a cancellation after dispatch, may hide
            ' a delivered message, so both become unknown outcomes.
            If Not dispatchStarted AndAlso cancellationToken.IsCancellationRequested Then Throw
            ' The exception message is passed as detail, but UnknownSendOutcome stores only the
            ' code.
            Return UnknownSendOutcome("WA_SEND_OUTCOME_UNKNOWN", "انتهت مهلة إرسال رسالة واتساب؛ لا يمكن تأكيد النتيجة.", ex.Message, key)
        Catch ex As HttpRequestException
            ' A network failure can occur after the request body was sent, so it is not reported
            ' as a definite failure.
            Return UnknownSendOutcome("WA_SEND_OUTCOME_UNKNOWN", "تعذر تأكيد نتيجة إرسال رسالة واتساب.", ex.Message, key)
        Catch ex As JsonException
            ' A 2xx with a body that cannot be parsed means the send may have gone through, so it
            ' is unknown, not failed.
            Return UnknownSendOutcome("WA_SEND_RESPONSE_UNKNOWN", "تعذر التحقق من استجابة إرسال واتساب.", ex.Message, key)
        Catch ex As InvalidOperationException
            Return UnknownSendOutcome("WA_SEND_RESPONSE_UNKNOWN", "تعذر التحقق من استجابة إرسال واتساب.", ex.Message, key)
        End Try
    End Function
#End Region

#Region "Methods for SendAsync code"

    ''' <summary>
    ''' Serialises the payload as compact UTF-8 JSON and forwards it with the optional pre-dispatch
    ''' callback.
    ''' </summary>
    Private Async Function SendJsonAsync(method As HttpMethod,
                                         relativePath As String,
                                         payload As JObject,
                                         bearerToken As String,
                                         cancellationToken As CancellationToken,
                                         Optional beforeDispatch As Action = Nothing) As Task(Of HttpResponseMessage)
        ' The content is disposed when the awaited send returns; the response has been fully read
        ' into memory by then.
        Using content As New StringContent(payload.ToString(Formatting.None), Encoding.UTF8, "application/json")
            Return Await SendAsync(method, relativePath, content, bearerToken, cancellationToken, beforeDispatch).ConfigureAwait(False)
        End Using
    End Function

    ''' <summary>
    ''' Common transport: it checks cancellation, builds the absolute URI, sets the Bearer and
    ''' Accept headers and sends. The response is returned undisposed, and each caller's Using block
    ''' owns it.
    ''' </summary>
    Private Async Function SendAsync(method As HttpMethod,
                                    relativePath As String,
                                    content As HttpContent,
                                    bearerToken As String,
                                    cancellationToken As CancellationToken,
                                    Optional beforeDispatch As Action = Nothing) As Task(Of HttpResponseMessage)
        cancellationToken.ThrowIfCancellationRequested()

        ' New Uri(_baseUri, relativePath) keeps any query string in the relative path, as the
        ' session-log call depends on.
        Using request As New HttpRequestMessage(method, New Uri(_baseUri, relativePath))

            ' The Bearer value is either the account token or a session key, chosen by the caller.
            request.Headers.Authorization = New AuthenticationHeaderValue("Bearer", bearerToken)
            request.Headers.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            request.Content = content
            ' Runs after the request is fully built and just before the network call, so a flag
            ' set here means dispatch was attempted.
            If beforeDispatch IsNot Nothing Then beforeDispatch()
            ' ResponseContentRead buffers the whole body before this returns, so callers can still
            ' read it after the request message is disposed.
            Return Await _httpClient.SendAsync(request, HttpCompletionOption.ResponseContentRead, cancellationToken).ConfigureAwait(False)
        End Using
    End Function

#End Region

#Region "Methods for Session Operation"

    ''' <summary>
    ''' Creates a session with the trimmed name, the normalised phone number and account_protection
    ''' fixed to true. The response must include id, status, phone number and the new session's
    ''' api_key.
    ''' </summary>
    Public Async Function CreateSessionAsync(request As VelratoWhatsAppSessionCreateRequest, cancellationToken As CancellationToken) As Task(Of VelratoWhatsAppSessionDetails) Implements ISilaWhatsAppProvider.CreateSessionAsync
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
        ' Only the name is checked here; the phone number is validated by the E164 normaliser.
        If String.IsNullOrWhiteSpace(request.Name) Then Throw New ArgumentException("Session name is required.", NameOf(request))

        Dim payload = New JObject() From {
            {"name", request.Name.Trim()},
            {"phone_number", VelratoWhatsAppE164.Normalize(request.PhoneNumber)},
            {"account_protection", True}
        }
        ' Fetched after the payload is built, so a bad name or phone fails without consulting the
        ' token source.
        Dim accountToken = GetAccountToken()
        Try
            Using response = Await SendJsonAsync(HttpMethod.Post, "api/whatsapp-sessions", payload, accountToken, cancellationToken).ConfigureAwait(False)
                Dim body = Await ReadResponseBodyAsync(response).ConfigureAwait(False)
                EnsureNonSendSuccess(response, body, accountToken)
                ' Lenient read: the success flag may be absent, but "data" must be an object.
                Dim data = GetDataObject(body)
                Return New VelratoWhatsAppSessionDetails() With {
                    .SessionId = GetRequiredIdentifier(data, "id"),
                    .Status = NormalizeStatus(GetRequiredString(data, "status")),
                    .PhoneNumber = GetRequiredString(data, "phone_number"),
                    .ApiKey = GetRequiredString(data, "api_key")
                }
            End Using
        Catch ex As VelratoWhatsAppProviderException
            Throw
        Catch ex As OperationCanceledException When cancellationToken.IsCancellationRequested
            Throw
        Catch ex As Exception
            Throw ToProviderException(Nothing, ex.Message, accountToken, SessionFailureCode(ex))
        End Try
    End Function

    ''' <summary>
    ''' Lists every session on the account. A 2xx with a malformed list is reported as
    ''' WA_SESSION_RESPONSE_INVALID.
    ''' </summary>
    Public Async Function ListRemoteSessionsAsync(cancellationToken As CancellationToken) As Task(Of IList(Of VelratoWhatsAppRemoteSessionSummary)) Implements ISilaWhatsAppRemoteSessionDiscoveryProvider.ListRemoteSessionsAsync
        Dim accountToken = GetAccountToken()
        Try
            Using response = Await SendAsync(HttpMethod.Get, "api/whatsapp-sessions", Nothing, accountToken, cancellationToken).ConfigureAwait(False)
                Dim body = Await ReadResponseBodyAsync(response).ConfigureAwait(False)
                EnsureNonSendSuccess(response, body, accountToken)
                Return ParseRemoteSessionSummaries(body)
            End Using
        Catch ex As VelratoWhatsAppProviderException
            Throw
        Catch ex As OperationCanceledException When cancellationToken.IsCancellationRequested
            Throw
        Catch ex As Exception
            Throw ToProviderException(Nothing, ex.Message, accountToken, SessionFailureCode(ex))
        End Try
    End Function

    ''' <summary>
    ''' Starts linking by QR ("linkMethod": "qr") and returns only the resulting status; the QR
    ''' payload is fetched separately through GetQrCodeAsync.
    ''' </summary>
    Public Async Function ConnectSessionAsync(sessionId As String, cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSessionConnectResult) Implements ISilaWhatsAppProvider.ConnectSessionAsync
        Dim accountToken = GetAccountToken()
        Try
            Using response = Await SendJsonAsync(HttpMethod.Post, SessionPath(sessionId) & "/connect", New JObject() From {{"linkMethod", "qr"}}, accountToken, cancellationToken).ConfigureAwait(False)
                Dim body = Await ReadResponseBodyAsync(response).ConfigureAwait(False)
                EnsureNonSendSuccess(response, body, accountToken)
                Return New SilaWhatsAppSessionConnectResult With {.Status = NormalizeStatus(GetRequiredString(GetDataObject(body), "status"))}
            End Using
        Catch ex As VelratoWhatsAppProviderException
            Throw
        Catch ex As OperationCanceledException When cancellationToken.IsCancellationRequested
            Throw
        Catch ex As Exception
            Throw ToProviderException(Nothing, ex.Message, accountToken, SessionFailureCode(ex))
        End Try
    End Function

    ''' <summary>
    ''' Returns the provider's "qrCode" string from "data" unchanged; a missing or blank value
    ''' becomes WA_SESSION_RESPONSE_INVALID.
    ''' </summary>
    Public Async Function GetQrCodeAsync(sessionId As String, cancellationToken As CancellationToken) As Task(Of SilaWhatsAppQrCodeResult) Implements ISilaWhatsAppProvider.GetQrCodeAsync
        Dim accountToken = GetAccountToken()
        Try
            Using response = Await SendAsync(HttpMethod.Get, SessionPath(sessionId) & "/qrcode", Nothing, accountToken, cancellationToken).ConfigureAwait(False)
                Dim body = Await ReadResponseBodyAsync(response).ConfigureAwait(False)
                EnsureNonSendSuccess(response, body, accountToken)
                Return New SilaWhatsAppQrCodeResult With {.QrPayload = GetRequiredString(GetDataObject(body), "qrCode")}
            End Using
        Catch ex As VelratoWhatsAppProviderException
            Throw
        Catch ex As OperationCanceledException When cancellationToken.IsCancellationRequested
            Throw
        Catch ex As Exception
            Throw ToProviderException(Nothing, ex.Message, accountToken, SessionFailureCode(ex))
        End Try
    End Function

    ''' <summary>
    ''' Reads session status with the session key. Unlike other reads, "status" is taken from the
    ''' root object and the success flag is not checked.
    ''' </summary>
    Public Async Function GetSessionStatusAsync(sessionApiKey As String, cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSessionStatusResult) Implements ISilaWhatsAppProvider.GetSessionStatusAsync
        Dim key = RequireSessionKey(sessionApiKey)
        Try
            Using response = Await SendAsync(HttpMethod.Get, "api/status", Nothing, key, cancellationToken).ConfigureAwait(False)
                Dim body = Await ReadResponseBodyAsync(response).ConfigureAwait(False)
                EnsureNonSendSuccess(response, body, key)
                Return New SilaWhatsAppSessionStatusResult With {.Status = NormalizeStatus(GetRequiredString(ParseObject(body), "status"))}
            End Using
        Catch ex As VelratoWhatsAppProviderException
            Throw
        Catch ex As OperationCanceledException When cancellationToken.IsCancellationRequested
            Throw
        Catch ex As Exception
            Throw ToProviderException(Nothing, ex.Message, key, SessionFailureCode(ex))
        End Try
    End Function

#End Region

End Class
