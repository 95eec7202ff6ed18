' Handles WhatsApp session administration by sending JSON requests through the broker transport,
' while every messaging call goes through _direct using a per-session key.
' TryCreateRoutingCredential turns a numeric session id into a key. It checks a ten-minute
' in-memory memo first, then any active cooldown, and only then asks the broker's resolve route.
' When a messaging call is rejected, WithSessionKeyAsync maps the key back to its session through
' _sessionByKey, fetches a new key once, and retries. Broker failures are recorded as per-session
' cooldowns, loaded lazily from the optional store and saved back to it. All memo, reverse-map and
' cooldown state is guarded by the single _sync lock.
Imports System.Globalization
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Newtonsoft.Json.Linq

Partial Friend NotInheritable Class VelratoCloudBrokerWhatsAppProvider
    Implements ISilaWhatsAppProvider
    Implements ISilaWhatsAppExtendedMediaProvider
    Implements ISilaWhatsAppPhoneVerificationProvider
    Implements ISilaWhatsAppSessionAdministrationProvider
    Implements ISilaWhatsAppRoutingCredentialProvider
    Implements ISilaWhatsAppSessionAdoptionProvider
    Implements ISilaWhatsAppCloudBrokerProvider
    Implements ISilaWhatsAppSessionCredentialObserver

    ''' <summary>
    ''' Prefixed to every relative route in CallAsync, so "sessions/42/connect" is sent as
    ''' "v1/whatsapp/broker/sessions/42/connect".
    ''' </summary>
    Friend Const RoutePrefix As String = "v1/whatsapp/broker/"
    ''' <summary>
    ''' Size cap for the key-to-session reverse map; NoteSession clears the whole map once it holds
    ''' this many entries.
    ''' </summary>
    Private Const MaximumRememberedKeys As Integer = 512
    ''' <summary>
    ''' May be Nothing. In that case AdministrationAvailable is false and every broker call fails
    ''' with WA_BROKER_NOT_AVAILABLE.
    ''' </summary>
    Private ReadOnly _transport As ISilaCloudBrokerTransport
    ''' <summary>
    ''' Performs all messaging and status calls using a session key supplied by the caller or
    ''' refreshed here; this class never sends them through the broker.
    ''' </summary>
    Private ReadOnly _direct As SilaWasenderWhatsAppProvider
    ''' <summary>
    ''' Maps a session id string to the device's phone number for the resolve route; its result is
    ''' normalized by SafePhone.
    ''' </summary>
    Private ReadOnly _phoneLookup As Func(Of String, String)
    ''' <summary>
    ''' Time source for memo expiry and cooldown deadlines, compared against UTC values; it is
    ''' injectable so expiry can be driven deterministically.
    ''' </summary>
    Private ReadOnly _clock As Func(Of DateTime)
    'THIS LINE WAS MODIFIED FOR THE WHATSAPP LINKING OPTIMISATION PATCH: block a known refusing session before network call, and keep refusal/connect backoff memory.
    Private ReadOnly _cooldownStore As ISilaCloudBrokerCooldownStore
    'THIS LINE WAS MODIFIED FOR THE WHATSAPP LINKING RESTRUCTURE PATCH: durable routing-credential sink.
    Private ReadOnly _credentialSink As ISilaWhatsAppSessionCredentialSink
    ''' <summary>
    ''' One lock guards _keys, _sessionByKey and the lazily loaded _cooldowns, so memo, reverse-map
    ''' and cooldown updates never interleave.
    ''' </summary>
    Private ReadOnly _sync As New Object()
    ''' <summary>
    ''' Session id to memoized key with its expiry. An entry is removed lazily on read once expired,
    ''' and eagerly by Forget or before a refresh.
    ''' </summary>
    Private ReadOnly _keys As New Dictionary(Of String, KeyMemo)(StringComparer.Ordinal)
    ''' <summary>
    ''' Reverse map from key to session id, which lets a rejected key be traced back to the session
    ''' whose key must be refreshed.
    ''' </summary>
    Private ReadOnly _sessionByKey As New Dictionary(Of String, String)(StringComparer.Ordinal)
    'THIS LINE WAS MODIFIED FOR THE WHATSAPP LINKING OPTIMISATION PATCH: loaded lazily from the durable store after every restart.
    Private _cooldowns As Dictionary(Of String, SilaCloudBrokerCooldown)
    ''' <summary>
    ''' How long a key obtained from the broker is handed out again without another network call.
    ''' </summary>
    Private Shared ReadOnly KeyMemoLifetime As TimeSpan = TimeSpan.FromMinutes(10)
    'THIS LINE WAS MODIFIED FOR THE WHATSAPP LINKING OPTIMISATION PATCH: a refusal stays on cooldown 30 minutes; transient errors grow 1→2→5→10 minutes.
    Private Shared ReadOnly RefusalCooldown As TimeSpan = TimeSpan.FromMinutes(30)
    ''' <summary>
    ''' Indexed by consecutive transient attempt count minus one and capped at the last entry, so
    ''' the fifth and later attempts all get the final step.
    ''' </summary>
    Private Shared ReadOnly TransientSteps() As TimeSpan = {TimeSpan.FromMinutes(1), TimeSpan.FromMinutes(2), TimeSpan.FromMinutes(5), TimeSpan.FromMinutes(10)}

    ''' <summary>
    ''' Only httpClient is mandatory. The transport, phone lookup, store and sink may each be
    ''' Nothing, and each code path degrades by checking them individually.
    ''' </summary>
    Friend Sub New(transport As ISilaCloudBrokerTransport,
                   httpClient As HttpClient,
                   phoneLookup As Func(Of String, String),
                   Optional sessionBaseUri As Uri = Nothing,
                   Optional clock As Func(Of DateTime) = Nothing,
                   Optional cooldownStore As ISilaCloudBrokerCooldownStore = Nothing,
                   Optional credentialSink As ISilaWhatsAppSessionCredentialSink = Nothing)
        If httpClient Is Nothing Then
            Throw New ArgumentNullException(NameOf(httpClient))
        End If
        ' Defaults to UTC wall time so cooldown deadlines persisted by the store stay comparable
        ' across restarts.
        If clock Is Nothing Then clock = Function() DateTime.UtcNow
        _transport = transport
        ' The direct provider gets a token source with no account token, so it authenticates only
        ' with the session key each call passes in.
        _direct = New SilaWasenderWhatsAppProvider(httpClient, New SilaWhatsAppNoAccountTokenSource(), sessionBaseUri)
        _phoneLookup = phoneLookup
        _clock = clock
        _cooldownStore = cooldownStore
        _credentialSink = credentialSink
    End Sub

    ''' <summary>
    ''' Reports only whether a transport was supplied; it does not probe the broker.
    ''' </summary>
    Public ReadOnly Property AdministrationAvailable As Boolean Implements ISilaWhatsAppCloudBrokerProvider.AdministrationAvailable
        Get
            Return _transport IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns a key for a numeric session id, or Nothing when the id is not a positive integer.
    ''' Order matters: a fresh memo wins without network or cooldown checks, and an active cooldown
    ''' is thrown before any transport or phone work. Failures from the broker are healed and
    ''' recorded so repeated calls are paused rather than retried immediately.
    ''' </summary>
    Public Function TryCreateRoutingCredential(sessionId As String) As String Implements ISilaWhatsAppRoutingCredentialProvider.TryCreateRoutingCredential
        Dim id As Integer
        If Not TryParseSessionId(sessionId, id) Then
            Return Nothing
        End If
        ' Canonical form, so " 007 " and "7" share one memo and one cooldown entry, both keyed
        ' "7".
        Dim sanitizedSessionId = id.ToString(CultureInfo.InvariantCulture)
        Dim remembered = RememberedKey(sanitizedSessionId)
        If remembered IsNot Nothing Then
            Return remembered
        End If
        'THIS LINE WAS MODIFIED FOR THE WHATSAPP LINKING OPTIMISATION PATCH: block a cooling-down session before any network call.
        Dim cooling = ActiveCooldown(sanitizedSessionId)
        ' The cooldown exception is rebuilt from the stored code and HTTP status, so the caller
        ' sees the same diagnostic as the original failure.
        If cooling IsNot Nothing Then
            Throw cooling
        End If
        ' Recording WA_BROKER_NOT_AVAILABLE makes it a refusal, so later calls for this session
        ' throw from the cooldown check for the refusal period.
        If _transport Is Nothing Then
            Dim unavailable = Failure("WA_BROKER_NOT_AVAILABLE", Nothing)
            RecordHealFailure(sanitizedSessionId, unavailable)
            Throw unavailable
        End If
        Dim phone = DevicePhone(id)
        ' A missing or unnormalizable phone throws without recording a cooldown, so the next call
        ' tries again as soon as a phone is available.
        If phone.Length = 0 Then
            Throw Failure("WA_SESSION_CREDENTIAL_UNAVAILABLE", Nothing)
        End If
        Try
            ' The async resolve runs on the thread pool and is awaited synchronously;
            ' GetAwaiter().GetResult() rethrows the original provider exception rather than an
            ' AggregateException, which lets the Catch below see it.
            Return Task.Run(Function() ResolveKeyByIdAsync(id, phone)).GetAwaiter().GetResult()
        Catch refused As VelratoWhatsAppProviderException
            'THIS LINE WAS MODIFIED FOR THE WHATSAPP LINKING RESTRUCTURE PATCH: a stale per-device session id is self-healed upward (relink expected), never sent to the device cabinet.
            Dim healed = HealFailure(refused)
            ' Records the healed code, not the raw one, so not-found and phone-mismatch answers
            ' are stored as WA_SESSION_CREDENTIAL_UNAVAILABLE and paused as refusals.
            RecordHealFailure(sanitizedSessionId, healed)
            Throw healed
        End Try
    End Function

    ''' <summary>
    ''' Trims before the prefix check, so " MVWSabc" is rejected as well as "mvwsabc". Null, empty
    ''' and whitespace are also rejected.
    ''' </summary>
    Public Function AcceptsCredential(key As String) As Boolean Implements ISilaWhatsAppRoutingCredentialProvider.AcceptsCredential
        'THIS LINE WAS MODIFIED FOR THE WHATSAPP LINKING OPTIMISATION PATCH: a "mvws" value is a child-owned legacy broker session token, never a session key.
        Return Not String.IsNullOrWhiteSpace(key) AndAlso Not key.Trim().StartsWith("mvws", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Registers a key loaded from elsewhere only in the reverse map, so a later rejection can be
    ''' refreshed. Unlike Remember, it neither memoizes the key nor clears a cooldown. Invalid ids
    ''' or unacceptable keys are ignored silently.
    ''' </summary>
    Public Sub CredentialLoaded(sessionId As String, key As String) Implements ISilaWhatsAppSessionCredentialObserver.CredentialLoaded
        Dim id As Integer
        If Not TryParseSessionId(sessionId, id) OrElse Not AcceptsCredential(key) Then
            Return
        End If
        NoteSession(key.Trim(), id.ToString(CultureInfo.InvariantCulture))
    End Sub

    ''' <summary>
    ''' Returns empty when no lookup is configured or the number cannot be normalized; the caller
    ''' treats empty as a missing credential.
    ''' </summary>
    Private Function DevicePhone(id As Integer) As String
        If _phoneLookup Is Nothing Then
            Return String.Empty
        End If
        Return SafePhone(_phoneLookup(id.ToString(CultureInfo.InvariantCulture)))
    End Function

    ''' <summary>
    ''' Collapses the three answers meaning the id or phone no longer matches a broker session into
    ''' one relink code, keeping the HTTP status. Any other failure passes through unchanged.
    ''' </summary>
    Private Shared Function HealFailure(refused As VelratoWhatsAppProviderException) As VelratoWhatsAppProviderException
        Select Case refused.DiagnosticCode
            Case "WA_SESSION_NOT_FOUND", "WA_SESSION_LINK_NOT_FOUND", "WA_SESSION_LINK_PHONE_MISMATCH"
                Return Failure("WA_SESSION_CREDENTIAL_UNAVAILABLE", refused.HttpStatusCode)
            Case Else
                Return refused
        End Select
    End Function

    ''' <summary>
    ''' The predicate always returns False, so only a thrown rejection (WA_CREDENTIAL_REJECTED or
    ''' HTTP 401) triggers a key refresh for status checks.
    ''' </summary>
    Public Function GetSessionStatusAsync(sessionApiKey As String, cancellationToken As Threading.CancellationToken) As Task(Of SilaWhatsAppSessionStatusResult) Implements ISilaWhatsAppProvider.GetSessionStatusAsync
        Return WithSessionKeyAsync(sessionApiKey,
            Function(key) _direct.GetSessionStatusAsync(key, cancellationToken),
            Function(result) False)
    End Function

    ''' <summary>
    ''' Upload failures arrive as results, so a failed result carrying WA_CREDENTIAL_REJECTED is
    ''' treated like a thrown rejection and leads to one refresh and retry.
    ''' </summary>
    Public Function UploadMediaAsync(sessionApiKey As String, request As SilaWhatsAppMediaUploadRequest, cancellationToken As Threading.CancellationToken) As Task(Of SilaWhatsAppMediaUploadResult) Implements ISilaWhatsAppProvider.UploadMediaAsync
        Return WithSessionKeyAsync(sessionApiKey,
            Function(key) _direct.UploadMediaAsync(key, request, cancellationToken),
            Function(result) result IsNot Nothing AndAlso Not result.Success AndAlso IsRejectedCode(result.DiagnosticCode))
    End Function

    ''' <summary>
    ''' Every send variant shares IsRejectedSend, so a failed send carrying the rejected-credential
    ''' code refreshes the key and is sent once more.
    ''' </summary>
    Public Function SendTextAsync(sessionApiKey As String, request As SilaWhatsAppSendRequest, cancellationToken As Threading.CancellationToken) As Task(Of SilaWhatsAppSendResult) Implements ISilaWhatsAppProvider.SendTextAsync
        Return WithSessionKeyAsync(sessionApiKey, Function(key) _direct.SendTextAsync(key, request, cancellationToken), AddressOf IsRejectedSend)
    End Function

    Public Function SendImageAsync(sessionApiKey As String, request As SilaWhatsAppSendRequest, cancellationToken As Threading.CancellationToken) As Task(Of SilaWhatsAppSendResult) Implements ISilaWhatsAppProvider.SendImageAsync
        Return WithSessionKeyAsync(sessionApiKey, Function(key) _direct.SendImageAsync(key, request, cancellationToken), AddressOf IsRejectedSend)
    End Function

    Public Function SendDocumentAsync(sessionApiKey As String, request As SilaWhatsAppSendRequest, cancellationToken As Threading.CancellationToken) As Task(Of SilaWhatsAppSendResult) Implements ISilaWhatsAppProvider.SendDocumentAsync
        Return WithSessionKeyAsync(sessionApiKey, Function(key) _direct.SendDocumentAsync(key, request, cancellationToken), AddressOf IsRejectedSend)
    End Function

    Public Function SendVideoAsync(sessionApiKey As String, request As SilaWhatsAppSendRequest, cancellationToken As Threading.CancellationToken) As Task(Of SilaWhatsAppSendResult) Implements ISilaWhatsAppExtendedMediaProvider.SendVideoAsync
        Return WithSessionKeyAsync(sessionApiKey, Function(key) _direct.SendVideoAsync(key, request, cancellationToken), AddressOf IsRejectedSend)
    End Function

    Public Function SendAudioAsync(sessionApiKey As String, request As SilaWhatsAppSendRequest, cancellationToken As Threading.CancellationToken) As Task(Of SilaWhatsAppSendResult) Implements ISilaWhatsAppExtendedMediaProvider.SendAudioAsync
        Return WithSessionKeyAsync(sessionApiKey, Function(key) _direct.SendAudioAsync(key, request, cancellationToken), AddressOf IsRejectedSend)
    End Function

    Public Function SendStickerAsync(sessionApiKey As String, request As SilaWhatsAppSendRequest, cancellationToken As Threading.CancellationToken) As Task(Of SilaWhatsAppSendResult) Implements ISilaWhatsAppExtendedMediaProvider.SendStickerAsync
        Return WithSessionKeyAsync(sessionApiKey, Function(key) _direct.SendStickerAsync(key, request, cancellationToken), AddressOf IsRejectedSend)
    End Function

    ''' <summary>
    ''' As with status checks, only thrown rejections lead to a refresh; a negative verification
    ''' result is returned as is.
    ''' </summary>
    Public Function IsOnWhatsAppAsync(sessionApiKey As String, recipientE164 As String, cancellationToken As Threading.CancellationToken) As Task(Of SilaWhatsAppPhoneVerificationResult) Implements ISilaWhatsAppPhoneVerificationProvider.IsOnWhatsAppAsync
        Return WithSessionKeyAsync(sessionApiKey,
            Function(key) _direct.IsOnWhatsAppAsync(key, recipientE164, cancellationToken),
            Function(result) False)
    End Function

    Public Function GetSessionUserInfoAsync(sessionApiKey As String, cancellationToken As Threading.CancellationToken) As Task(Of SilaWhatsAppSessionUserInfo) Implements ISilaWhatsAppSessionAdministrationProvider.GetSessionUserInfoAsync
        Return WithSessionKeyAsync(sessionApiKey,
            Function(key) _direct.GetSessionUserInfoAsync(key, cancellationToken),
            Function(result) False)
    End Function

    ''' <summary>
    ''' A null result is never treated as rejected, so it is returned to the caller unchanged.
    ''' </summary>
    Private Shared Function IsRejectedSend(result As SilaWhatsAppSendResult) As Boolean
        Return result IsNot Nothing AndAlso result.Failed AndAlso IsRejectedCode(result.DiagnosticCode)
    End Function

    ''' <summary>
    ''' Treats HTTP 401 as a rejected key even when the diagnostic code differs, e.g. a provider
    ''' exception with code WA_PROVIDER_TRANSIENT and status 401.
    ''' </summary>
    Private Shared Function IsRejectedFailure(failure As VelratoWhatsAppProviderException) As Boolean
        Return IsRejectedCode(failure.DiagnosticCode) OrElse
               (failure.HttpStatusCode.HasValue AndAlso failure.HttpStatusCode.Value = 401)
    End Function

    ''' <summary>
    ''' Ordinal exact match; a null code never matches.
    ''' </summary>
    Private Shared Function IsRejectedCode(code As String) As Boolean
        Return String.Equals(code, "WA_CREDENTIAL_REJECTED", StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Returns the trimmed key, or throws the relink failure for a value AcceptsCredential refuses.
    ''' </summary>
    Private Function RequireSessionKey(value As String) As String
        ' Null, empty or whitespace input is returned unchanged rather than rejected, leaving its
        ' handling to the direct provider.
        If String.IsNullOrWhiteSpace(value) Then Return value
        If Not AcceptsCredential(value) Then
            Throw Failure("WA_SESSION_CREDENTIAL_UNAVAILABLE", Nothing)
        End If
        Return value.Trim()
    End Function

    ''' <summary>
    ''' With an inner exception, the diagnostic carries the exception type name, e.g.
    ''' "WA_BROKER_UNREACHABLE|HttpRequestException", and the inner exception is kept for logging.
    ''' </summary>
    Private Shared Function Unreachable(inner As Exception) As VelratoWhatsAppProviderException
        If inner Is Nothing Then Return Failure("WA_BROKER_UNREACHABLE", Nothing)
        Return New VelratoWhatsAppProviderException("WA_BROKER_UNREACHABLE", UnreachableMessage, Nothing, Nothing, "WA_BROKER_UNREACHABLE|" & inner.GetType().Name, inner)
    End Function

    Private Shared Function ResponseInvalid() As VelratoWhatsAppProviderException
        Return Failure("WA_SESSION_RESPONSE_INVALID", Nothing)
    End Function

    ''' <summary>
    ''' Builds every provider failure from a code, using the user message chosen by MessageFor.
    ''' </summary>
    Private Shared Function Failure(code As String, http As Integer?) As VelratoWhatsAppProviderException
        ' The diagnostic appends the status when known: code WA_RATE_LIMITED with 429 gives
        ' "WA_RATE_LIMITED|HTTP 429"; without a status, the code alone is used.
        Dim diagnostic = code & If(http.HasValue, "|HTTP " & http.Value.ToString(CultureInfo.InvariantCulture), String.Empty)
        Return New VelratoWhatsAppProviderException(code, MessageFor(code), http, Nothing, diagnostic)
    End Function

    ''' <summary>
    ''' User-facing messages shown to the end user, selected by diagnostic code in MessageFor; the
    ''' text is what the user sees, so changing it changes the product's wording.
    ''' </summary>
    Private Const UnreachableMessage As String = "تعذر الاتصال بخدمة alronor. أعد المحاولة بعد قليل."
    Private Const NotAvailableMessage As String = "إدارة جلسة واتساب تحتاج خدمة alronor، وهي غير متاحة لهذا الترخيص. تواصل مع alronor."
    Private Const UnauthorizedMessage As String = "لم تقبل خدمة alronor تفعيل هذا الجهاز لواتساب. تواصل مع alronor."
    Private Const NotConfiguredMessage As String = "خدمة واتساب لدى alronor غير جاهزة الآن. تواصل مع alronor."
    Private Const SessionNotFoundMessage As String = "هذه الجلسة لم تعد موجودة في حساب واتساب. أزل ربطها من هذا الجهاز، ثم اربط جلسة موجودة أو أنشئ جلسة جديدة."
    Private Const LinkNotFoundMessage As String = "لم نجد جلسة بهذا المفتاح في حساب alronor على موقع واتساب. انسخ المفتاح مرة أخرى من صفحة الجلسة."
    Private Const OwnedElsewhereMessage As String = "هذه الجلسة مربوطة بعميل آخر لدى alronor. تواصل مع alronor."
    Private Const PhoneMismatchMessage As String = "رقم هذه الجلسة لا يطابق رقم واتساب المحفوظ لهذا الجهاز. الصق مفتاح الجلسة في «ربط جلسة موجودة»."
    Private Const PlanLimitMessage As String = "بلغ حساب واتساب الحد المسموح لعدد الجلسات. تواصل مع alronor."
    Private Const PhoneLinkedMessage As String = "يوجد بالفعل جلسة واتساب لهذا الرقم. انسخ مفتاحها من موقع واتساب والصقه في «ربط جلسة موجودة»."
    Private Const FieldInvalidMessage As String = "اسم الجلسة أو رقم الهاتف غير صالح. راجعهما ثم أعد المحاولة."
    Private Const RateLimitedMessage As String = "طلبات كثيرة على خدمة واتساب الآن. انتظر دقيقة ثم أعد المحاولة."
    Private Const TransientMessage As String = "خدمة واتساب غير متاحة مؤقتًا. أعد المحاولة بعد قليل."
    Private Const CredentialRejectedMessage As String = "رفض مزوّد واتساب اعتماد alronor. تواصل مع alronor."
    Private Const RequestFailedMessage As String = "تعذر تنفيذ طلب واتساب لدى خدمة alronor. أعد المحاولة بعد قليل."
    Private Const ResponseInvalidMessage As String = "تعذر قراءة رد خدمة alronor لواتساب. أعد المحاولة بعد قليل."
    'THIS LINE WAS MODIFIED FOR THE WHATSAPP LINKING RESTRUCTURE PATCH: repair guidance for a discarded routing credential (re-entry replaces the single cabinet key).
    Private Const RelinkMessage As String = "انقطع ربط واتساب بهذا الجهاز. افتح «إدارة الجلسة» والصق مفتاح الجلسة أو رابطها في «جلسة موجودة»، ثم اضغط «ربط جلسة موجودة»."

    ''' <summary>
    ''' Maps each known diagnostic code to its user-facing message; the relink message is used for
    ''' WA_SESSION_CREDENTIAL_UNAVAILABLE.
    ''' </summary>
    Friend Shared Function MessageFor(code As String) As String
        Select Case code
            Case "WA_BROKER_UNREACHABLE" : Return UnreachableMessage
            Case "WA_BROKER_NOT_AVAILABLE" : Return NotAvailableMessage
            Case "WA_BROKER_UNAUTHORIZED" : Return UnauthorizedMessage
            Case "WA_BROKER_NOT_CONFIGURED" : Return NotConfiguredMessage
            Case "WA_SESSION_NOT_FOUND" : Return SessionNotFoundMessage
            Case "WA_SESSION_LINK_NOT_FOUND" : Return LinkNotFoundMessage
            Case "WA_SESSION_OWNED_ELSEWHERE" : Return OwnedElsewhereMessage
            Case "WA_SESSION_LINK_PHONE_MISMATCH" : Return PhoneMismatchMessage
            Case "WA_SESSION_PLAN_LIMIT" : Return PlanLimitMessage
            Case "WA_SESSION_PHONE_ALREADY_LINKED" : Return PhoneLinkedMessage
            Case "WA_SESSION_FIELD_INVALID" : Return FieldInvalidMessage
            Case "WA_RATE_LIMITED" : Return RateLimitedMessage
            Case "WA_PROVIDER_TRANSIENT" : Return TransientMessage
            Case "WA_CREDENTIAL_REJECTED" : Return CredentialRejectedMessage
            Case "WA_SESSION_CREDENTIAL_UNAVAILABLE" : Return RelinkMessage
            Case "WA_SESSION_RESPONSE_INVALID" : Return ResponseInvalidMessage
            ' Unknown codes, including WA_SESSION_REQUEST_FAILED and Nothing, fall back to the
            ' generic request-failed message.
            Case Else : Return RequestFailedMessage
        End Select
    End Function

    ''' <summary>
    ''' Turns a non-2xx broker answer into a provider exception. A recognised server code is kept as
    ''' is, whatever the status; otherwise the code is derived from the HTTP status.
    ''' </summary>
    Friend Shared Function ToBrokerException(status As Integer, serverCode As String) As VelratoWhatsAppProviderException
        Dim code = (If(serverCode, String.Empty)).Trim()
        ' Server codes that are not 1 to 80 characters of upper-case letters, digits and
        ' underscores are discarded, so lower-case or punctuated text is never carried into
        ' diagnostics.
        If Not Regex.IsMatch(code, "\A[A-Z0-9_]{1,80}\z", RegexOptions.CultureInvariant) Then code = String.Empty
        Select Case code
            Case "WA_SESSION_NOT_FOUND", "WA_SESSION_LINK_NOT_FOUND", "WA_SESSION_OWNED_ELSEWHERE",
                 "WA_SESSION_LINK_PHONE_MISMATCH", "WA_BROKER_UNAUTHORIZED", "WA_BROKER_NOT_CONFIGURED",
                 "WA_SESSION_PLAN_LIMIT", "WA_SESSION_PHONE_ALREADY_LINKED", "WA_SESSION_FIELD_INVALID",
                 "WA_RATE_LIMITED", "WA_PROVIDER_TRANSIENT", "WA_CREDENTIAL_REJECTED"
                ' Known codes keep their meaning even with an unexpected status, e.g.
                ' WA_SESSION_NOT_FOUND sent with 500 stays WA_SESSION_NOT_FOUND.
                Exit Select
            Case Else
                ' Any OFFSITE_ code, or status 401 or 403, becomes WA_BROKER_UNAUTHORIZED. For
                ' example, status 503 with an unrecognised code falls through to
                ' WA_PROVIDER_TRANSIENT and gives "WA_PROVIDER_TRANSIENT|HTTP 503".
                If code.StartsWith("OFFSITE_", StringComparison.Ordinal) OrElse status = 401 OrElse status = 403 Then
                    code = "WA_BROKER_UNAUTHORIZED"
                ElseIf status = 404 Then
                    code = "WA_BROKER_NOT_CONFIGURED"
                ElseIf status = 429 Then
                    code = "WA_RATE_LIMITED"
                ElseIf status = 408 OrElse status >= 500 Then
                    code = "WA_PROVIDER_TRANSIENT"
                Else
                    code = "WA_SESSION_REQUEST_FAILED"
                End If
        End Select
        Return Failure(code, status)
    End Function

    'THIS LINE WAS MODIFIED FOR THE WHATSAPP LINKING OPTIMISATION PATCH: only these definite answers (including owned-elsewhere) earn the 30-minute pause.
    Friend Shared Function IsRefusal(code As String) As Boolean
        ' Codes not listed here, such as WA_RATE_LIMITED, WA_PROVIDER_TRANSIENT,
        ' WA_CREDENTIAL_REJECTED, WA_SESSION_PLAN_LIMIT and WA_BROKER_UNREACHABLE, are treated as
        ' transient and get the escalating backoff steps.
        Select Case code
            Case "WA_SESSION_NOT_FOUND", "WA_SESSION_OWNED_ELSEWHERE", "WA_BROKER_UNAUTHORIZED",
                 "WA_BROKER_NOT_AVAILABLE", "WA_BROKER_NOT_CONFIGURED", "WA_SESSION_CREDENTIAL_UNAVAILABLE",
                 "WA_SESSION_LINK_NOT_FOUND", "WA_SESSION_LINK_PHONE_MISMATCH"
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Loads the cooldown table once per instance on first use. Callers must already hold _sync,
    ''' since the field is assigned here without its own lock.
    ''' </summary>
    Private Function Cooldowns() As Dictionary(Of String, SilaCloudBrokerCooldown)
        If _cooldowns Is Nothing Then
            _cooldowns = If(_cooldownStore Is Nothing, Nothing, _cooldownStore.Load())
            ' A missing store, or a store returning Nothing, starts an empty ordinal table, so
            ' cooldown lookups never see Nothing.
            If _cooldowns Is Nothing Then _cooldowns = New Dictionary(Of String, SilaCloudBrokerCooldown)(StringComparer.Ordinal)
        End If
        Return _cooldowns
    End Function

    ''' <summary>
    ''' Returns an exception to throw while the session's cooldown runs, or Nothing when there is no
    ''' entry or its deadline has passed. Expired entries are left in place, so their attempt count
    ''' still feeds RecordHealFailure.
    ''' </summary>
    Private Function ActiveCooldown(sessionId As String) As VelratoWhatsAppProviderException
        SyncLock _sync
            Dim cooldown As SilaCloudBrokerCooldown = Nothing
            If Not Cooldowns().TryGetValue(sessionId, cooldown) OrElse _clock() >= cooldown.UntilUtc Then Return Nothing
            ' Http is stored as 0 when absent, so 0 turns back into no status and avoids a
            ' spurious "|HTTP 0" in the diagnostic.
            Return Failure(cooldown.Code, If(cooldown.Http > 0, CType(cooldown.Http, Integer?), Nothing))
        End SyncLock
    End Function

    ''' <summary>
    ''' Stores or replaces the session's cooldown entry and persists the whole table when a store
    ''' exists.
    ''' </summary>
    Private Sub RecordHealFailure(sessionId As String, failure As VelratoWhatsAppProviderException)
        SyncLock _sync
            Dim data = Cooldowns()
            Dim cooldown As SilaCloudBrokerCooldown = Nothing
            data.TryGetValue(sessionId, cooldown)
            Dim refusal = IsRefusal(failure.DiagnosticCode)
            ' The count grows only while successive failures stay in the same class. For example,
            ' refusal, transient, transient gives attempts 1, 1, 2, and an expired entry still
            ' continues the count.
            Dim attempts = If(cooldown Is Nothing OrElse IsRefusal(cooldown.Code) <> refusal, 1, cooldown.Attempts + 1)
            ' A transient failure with attempts 3 uses TransientSteps(2); attempts 7 is capped to
            ' 4 and uses TransientSteps(3). A refusal ignores the count and uses RefusalCooldown.
            Dim pause = If(refusal, RefusalCooldown, TransientSteps(Math.Min(attempts, TransientSteps.Length) - 1))
            data(sessionId) = New SilaCloudBrokerCooldown With {
                .Code = failure.DiagnosticCode,
                .Http = If(failure.HttpStatusCode.HasValue, failure.HttpStatusCode.Value, 0),
                .UntilUtc = _clock().Add(pause),
                .Attempts = attempts
            }
            ' The whole table is saved after each change, so it survives the restart that makes
            ' Cooldowns reload it.
            If _cooldownStore IsNot Nothing Then _cooldownStore.Save(data)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Called from Remember once a key is obtained, lifting the pause and resetting the attempt
    ''' count for that session.
    ''' </summary>
    Private Sub ClearCooldown(sessionId As String)
        SyncLock _sync
            ' The store is written only when an entry was actually removed, so successful calls
            ' for uncooled sessions cause no store traffic.
            If Cooldowns().Remove(sessionId) AndAlso _cooldownStore IsNot Nothing Then _cooldownStore.Save(_cooldowns)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Creates a broker session and requires the response to carry an acceptable key, which is
    ''' memoized so an immediate TryCreateRoutingCredential for the new id needs no resolve call.
    ''' </summary>
    Public Async Function CreateSessionAsync(request As VelratoWhatsAppSessionCreateRequest, cancellationToken As CancellationToken) As Task(Of VelratoWhatsAppSessionDetails) Implements ISilaWhatsAppProvider.CreateSessionAsync
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
        If String.IsNullOrWhiteSpace(request.Name) Then Throw New ArgumentException("Session name is required.", NameOf(request))
        Dim normalizedPhone = VelratoWhatsAppE164.Normalize(request.PhoneNumber)
        Dim payload = New JObject() From {
            {"name", request.Name.Trim()},
            {"phoneNumber", normalizedPhone}
        }
        Dim data = Await CallAsync(HttpMethod.Post, "sessions", payload, cancellationToken).ConfigureAwait(False)
        Dim session = ReadSession(data, requireKey:=True)
        ' Falls back to the submitted normalized phone when the broker omits the number or returns
        ' one SafePhone cannot normalize.
        If String.IsNullOrWhiteSpace(session.PhoneNumber) Then session.PhoneNumber = normalizedPhone
        Remember(session.SessionId, session.ApiKey)
        Return session
    End Function

    ''' <summary>
    ''' A blank QR code in the response becomes Nothing rather than an empty payload; a missing
    ''' status is passed to NormalizeStatus as Nothing.
    ''' </summary>
    Public Async Function ConnectSessionAsync(sessionId As String, cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSessionConnectResult) Implements ISilaWhatsAppProvider.ConnectSessionAsync
        Dim data = Await CallAsync(HttpMethod.Post, SessionRoute(sessionId) & "/connect", New JObject(), cancellationToken).ConfigureAwait(False)
        Dim qr = GetString(data, "qrCode")
        Return New SilaWhatsAppSessionConnectResult With {
            .Status = SilaWasenderWhatsAppProvider.NormalizeStatus(GetString(data, "status")),
            .QrPayload = If(String.IsNullOrWhiteSpace(qr), Nothing, qr.Trim())
        }
    End Function

    ''' <summary>
    ''' Unlike ConnectSessionAsync, a missing or blank qrCode here is an invalid response.
    ''' </summary>
    Public Async Function GetQrCodeAsync(sessionId As String, cancellationToken As CancellationToken) As Task(Of SilaWhatsAppQrCodeResult) Implements ISilaWhatsAppProvider.GetQrCodeAsync
        Dim data = Await CallAsync(HttpMethod.Get, SessionRoute(sessionId) & "/qrcode", Nothing, cancellationToken).ConfigureAwait(False)
        Return New SilaWhatsAppQrCodeResult With {.QrPayload = GetRequiredString(data, "qrCode").Trim()}
    End Function

    Public Async Function DisconnectSessionAsync(sessionId As String, cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSessionStatusResult) Implements ISilaWhatsAppProvider.DisconnectSessionAsync
        Dim data = Await CallAsync(HttpMethod.Post, SessionRoute(sessionId) & "/disconnect", New JObject(), cancellationToken).ConfigureAwait(False)
        Return New SilaWhatsAppSessionStatusResult With {.Status = SilaWasenderWhatsAppProvider.NormalizeStatus(GetString(data, "status"))}
    End Function

    ''' <summary>
    ''' SessionRoute runs before the Try, so a malformed id throws ArgumentException without a
    ''' broker call and without forgetting anything.
    ''' </summary>
    Public Async Function DeleteSessionAsync(sessionId As String, cancellationToken As CancellationToken) As Task Implements ISilaWhatsAppProvider.DeleteSessionAsync
        Dim route = SessionRoute(sessionId)
        Try
            Await CallAsync(HttpMethod.Delete, route, Nothing, cancellationToken).ConfigureAwait(False)
        Finally
            ' The memo is dropped even when the delete fails, so a stale key is not handed out
            ' afterwards. The reverse map and any cooldown entry are left as they are.
            Forget(RequireSessionId(sessionId).ToString(CultureInfo.InvariantCulture))
        End Try
    End Function

    ''' <summary>
    ''' The response is read without requiring a key, and any key it carries is cleared, so update
    ''' results never expose a session key to callers.
    ''' </summary>
    Public Async Function UpdateSessionAsync(sessionId As String, request As SilaWhatsAppSessionUpdateRequest, cancellationToken As CancellationToken) As Task(Of VelratoWhatsAppSessionDetails) Implements ISilaWhatsAppSessionAdministrationProvider.UpdateSessionAsync
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
        Dim payload = CreateUpdatePayload(request)
        Dim data = Await CallAsync(HttpMethod.Put, SessionRoute(sessionId), payload, cancellationToken).ConfigureAwait(False)
        Dim session = ReadSession(data, requireKey:=False)
        session.ApiKey = Nothing
        Return session
    End Function

    Public Async Function RestartSessionAsync(sessionId As String, cancellationToken As CancellationToken) As Task Implements ISilaWhatsAppSessionAdministrationProvider.RestartSessionAsync
        Await CallAsync(HttpMethod.Post, SessionRoute(sessionId) & "/restart", New JObject(), cancellationToken).ConfigureAwait(False)
    End Function

    Public Async Function GetSessionLogsAsync(sessionId As String, page As Integer, perPage As Integer, cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSessionLogPage) Implements ISilaWhatsAppSessionAdministrationProvider.GetSessionLogsAsync
        If page < 1 Then Throw New ArgumentException("Page must be at least one.", NameOf(page))
        If perPage < 1 OrElse perPage > 100 Then Throw New ArgumentException("Per-page must be between one and one hundred.", NameOf(perPage))
        ' page and perPage are validated integers and the id is canonical, so the query string
        ' needs no escaping, e.g. "sessions/42/logs?page=1&perPage=25".
        Dim route = SessionRoute(sessionId) & "/logs?page=" & page.ToString(CultureInfo.InvariantCulture) & "&perPage=" & perPage.ToString(CultureInfo.InvariantCulture)
        Dim data = Await CallAsync(HttpMethod.Get, route, Nothing, cancellationToken).ConfigureAwait(False)
        Return ReadLogPage(data)
    End Function

    ''' <summary>
    ''' The new key is validated and memoized, which also maps it in the reverse map and clears the
    ''' session's cooldown.
    ''' </summary>
    Public Async Function RegenerateSessionApiKeyAsync(sessionId As String, cancellationToken As CancellationToken) As Task(Of String) Implements ISilaWhatsAppSessionAdministrationProvider.RegenerateSessionApiKeyAsync
        Dim data = Await CallAsync(HttpMethod.Post, SessionRoute(sessionId) & "/regenerate-key", New JObject(), cancellationToken).ConfigureAwait(False)
        Dim key = GetRequiredString(data, "apiKey").Trim()
        ' A regenerated value in the excluded prefix form is treated as a broken response rather
        ' than stored.
        If Not AcceptsCredential(key) Then
            Throw ResponseInvalid()
        End If
        Remember(RequireSessionId(sessionId).ToString(CultureInfo.InvariantCulture), key)
        Return key
    End Function

    ''' <summary>
    ''' Builds session details from a broker response. The id must be a positive 32-bit integer and
    ''' the phone is normalized or left empty. When a key is required it must be present and
    ''' acceptable; otherwise a present key is passed through trimmed.
    ''' </summary>
    Private Function ReadSession(data As JObject, requireKey As Boolean) As VelratoWhatsAppSessionDetails
        Dim key = GetString(data, "apiKey")
        If requireKey AndAlso (String.IsNullOrWhiteSpace(key) OrElse Not AcceptsCredential(key)) Then
            Throw ResponseInvalid()
        End If
        Return New VelratoWhatsAppSessionDetails With {
            .SessionId = GetRequiredIdentifier(data, "sessionId"),
            .Status = SilaWasenderWhatsAppProvider.NormalizeStatus(GetString(data, "status")),
            .PhoneNumber = SafePhone(GetString(data, "phoneNumber")),
            .ApiKey = If(String.IsNullOrWhiteSpace(key), Nothing, key.Trim())
        }
    End Function

    ''' <summary>
    ''' Every item must be a JSON object, and its id, session id and timestamp must parse; a single
    ''' malformed entry invalidates the whole page instead of being skipped.
    ''' </summary>
    Private Shared Function ReadLogPage(data As JObject) As SilaWhatsAppSessionLogPage
        Dim items = TryCast(data("items"), JArray)
        If items Is Nothing Then Throw ResponseInvalid()
        Dim entries As New List(Of SilaWhatsAppSessionLogEntry)()
        For Each item In items
            Dim entry = TryCast(item, JObject)
            If entry Is Nothing Then Throw ResponseInvalid()
            entries.Add(New SilaWhatsAppSessionLogEntry With {
                .Id = GetRequiredInt64(entry, "id"),
                .WhatsAppSessionId = GetRequiredInt64(entry, "whatsAppSessionId"),
                .EventType = If(GetString(entry, "eventType"), String.Empty),
                .Status = If(GetString(entry, "status"), String.Empty),
                .OccurredAt = ReadDate(entry, "occurredAt")
            })
        Next
        ' Paging numbers are read as 64-bit and narrowed with CInt, so they must fit in Int32.
        Return New SilaWhatsAppSessionLogPage With {
            .CurrentPage = CInt(GetRequiredInt64(data, "currentPage")),
            .LastPage = CInt(GetRequiredInt64(data, "lastPage")),
            .PerPage = CInt(GetRequiredInt64(data, "perPage")),
            .Total = CInt(GetRequiredInt64(data, "total")),
            .Items = entries
        }
    End Function

    ''' <summary>
    ''' Accepts either a token Json.NET already parsed as a date or a date string; anything else, or
    ''' a missing value, is an invalid response.
    ''' </summary>
    Private Shared Function ReadDate(entry As JObject, name As String) As DateTimeOffset
        Dim value = entry(name)
        If value Is Nothing Then Throw ResponseInvalid()
        If value.Type = JTokenType.Date Then
            Dim utc = value.Value(Of DateTime)()
            ' An Unspecified kind is treated as UTC rather than local time, so the offset does not
            ' depend on the machine's time zone.
            If utc.Kind = DateTimeKind.Unspecified Then utc = DateTime.SpecifyKind(utc, DateTimeKind.Utc)
            Return New DateTimeOffset(utc)
        End If
        Dim parsed As DateTimeOffset
        ' AssumeUniversal makes a string with no offset read as UTC, matching the Date-token
        ' branch; surrounding and inner whitespace are tolerated.
        If value.Type = JTokenType.String AndAlso DateTimeOffset.TryParse(value.ToString(), CultureInfo.InvariantCulture, DateTimeStyles.AllowLeadingWhite Or DateTimeStyles.AllowTrailingWhite Or DateTimeStyles.AllowInnerWhite Or DateTimeStyles.AssumeUniversal, parsed) Then
            Return parsed
        End If
        Throw ResponseInvalid()
    End Function

    ''' <summary>
    ''' Builds a partial update containing only the fields the caller set. Webhook changes are
    ''' refused outright, and a request that sets nothing fails instead of sending an empty body.
    ''' </summary>
    Private Shared Function CreateUpdatePayload(request As SilaWhatsAppSessionUpdateRequest) As JObject
        If request.WebhookUrl IsNot Nothing OrElse request.WebhookEnabled.HasValue OrElse request.WebhookEvents IsNot Nothing Then
            Throw New ArgumentException("Webhook updates are disabled in this phase.", NameOf(request))
        End If
        ' Nothing means leave unchanged, but a non-null blank string is rejected, because a field
        ' cannot be cleared through this payload.
        RejectBlankOptional(request.Name, NameOf(request.Name))
        RejectBlankOptional(request.PhoneNumber, NameOf(request.PhoneNumber))
        RejectBlankOptional(request.ProxyUrl, NameOf(request.ProxyUrl))
        Dim payload As New JObject()
        If Not String.IsNullOrWhiteSpace(request.Name) Then payload.Add("name", request.Name.Trim())
        If Not String.IsNullOrWhiteSpace(request.PhoneNumber) Then payload.Add("phoneNumber", VelratoWhatsAppE164.Normalize(request.PhoneNumber))
        If request.AccountProtection.HasValue Then payload.Add("accountProtection", request.AccountProtection.Value)
        If request.LogMessages.HasValue Then payload.Add("logMessages", request.LogMessages.Value)
        If request.ReadIncomingMessages.HasValue Then payload.Add("readIncomingMessages", request.ReadIncomingMessages.Value)
        If request.AutoRejectCalls.HasValue Then payload.Add("autoRejectCalls", request.AutoRejectCalls.Value)
        If request.IgnoreGroups.HasValue Then payload.Add("ignoreGroups", request.IgnoreGroups.Value)
        If request.IgnoreChannels.HasValue Then payload.Add("ignoreChannels", request.IgnoreChannels.Value)
        If request.IgnoreBroadcasts.HasValue Then payload.Add("ignoreBroadcasts", request.IgnoreBroadcasts.Value)
        If request.AlwaysOnline.HasValue Then payload.Add("alwaysOnline", request.AlwaysOnline.Value)
        If Not String.IsNullOrWhiteSpace(request.ProxyUrl) Then payload.Add("proxyUrl", request.ProxyUrl.Trim())
        ' HasValues is false only when no field was added, e.g. a request with every property left
        ' Nothing.
        If Not payload.HasValues Then Throw New ArgumentException("At least one session update field is required.", NameOf(request))
        Return payload
    End Function

    Private Shared Sub RejectBlankOptional(value As String, propertyName As String)
        If value IsNot Nothing AndAlso String.IsNullOrWhiteSpace(value) Then
            Throw New ArgumentException(propertyName & " cannot be cleared with an empty value.", "request")
        End If
    End Sub

    ''' <summary>
    ''' Reads an optional text field. A missing or JSON-null field gives Nothing; an integer is
    ''' rendered invariantly, e.g. 42 becomes "42"; booleans, floats, arrays and objects are invalid
    ''' responses.
    ''' </summary>
    Private Shared Function GetString(value As JObject, key As String) As String
        If value Is Nothing Then
            Return Nothing
        End If
        Dim token = value(key)
        If token Is Nothing OrElse token.Type = JTokenType.Null Then Return Nothing
        If token.Type = JTokenType.String Then Return token.ToString()
        If token.Type = JTokenType.Integer Then Return Convert.ToString(token.Value(Of Long)(), CultureInfo.InvariantCulture)
        Throw ResponseInvalid()
    End Function

    Private Shared Function GetRequiredString(value As JObject, key As String) As String
        Dim result = GetString(value, key)
        If String.IsNullOrWhiteSpace(result) Then Throw ResponseInvalid()
        Return result
    End Function

    ''' <summary>
    ''' Accepts a JSON integer or a numeric string such as "42"; a missing field, JSON null or
    ''' non-numeric text is an invalid response.
    ''' </summary>
    Private Shared Function GetRequiredInt64(value As JObject, key As String) As Long
        Dim token = value(key)
        If token Is Nothing Then Throw ResponseInvalid()
        If token.Type = JTokenType.Integer Then Return token.Value(Of Long)()
        Dim parsed As Long
        ' NumberStyles.Integer allows surrounding whitespace and a leading sign, so " -5 " parses
        ' here; GetRequiredIdentifier rejects such values afterwards.
        If token.Type = JTokenType.String AndAlso Long.TryParse(token.ToString(), NumberStyles.Integer, CultureInfo.InvariantCulture, parsed) Then Return parsed
        Throw ResponseInvalid()
    End Function

    ''' <summary>
    ''' Returns the id in canonical invariant text, so "007" and 7 both become "7", matching the
    ''' form used for memo and cooldown keys.
    ''' </summary>
    Private Shared Function GetRequiredIdentifier(value As JObject, key As String) As String
        Dim parsed = GetRequiredInt64(value, key)
        If parsed <= 0 OrElse parsed > Integer.MaxValue Then Throw ResponseInvalid()
        Return parsed.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Returns an E.164 form or empty; an ArgumentException from normalization becomes empty
    ''' instead of failing the whole response.
    ''' </summary>
    Private Shared Function SafePhone(value As String) As String
        If String.IsNullOrWhiteSpace(value) Then Return String.Empty
        Try
            Return VelratoWhatsAppE164.Normalize(value)
        Catch ex As ArgumentException
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' NumberStyles.None allows digits only after trimming, so "+5", "-3", "1,000", "0" and values
    ''' beyond Int32 all fail, while " 007 " gives 7.
    ''' </summary>
    Private Shared Function TryParseSessionId(value As String, ByRef id As Integer) As Boolean
        id = 0
        Return Not String.IsNullOrWhiteSpace(value) AndAlso
               Integer.TryParse(value.Trim(), NumberStyles.None, CultureInfo.InvariantCulture, id) AndAlso
               id > 0
    End Function

    ''' <summary>
    ''' Throwing variant used by routes that need a valid id before any broker call is made.
    ''' </summary>
    Private Shared Function RequireSessionId(value As String) As Integer
        Dim id As Integer
        If Not TryParseSessionId(value, id) Then
            Throw New ArgumentException("A positive numeric session id is required.", NameOf(value))
        End If
        Return id
    End Function

    ''' <summary>
    ''' Always emits the canonical id, e.g. " 042 " becomes "sessions/42".
    ''' </summary>
    Private Shared Function SessionRoute(sessionId As String) As String
        Return "sessions/" & RequireSessionId(sessionId).ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Records a key obtained from the broker in three steps: a memo with a fresh expiry, a
    ''' reverse-map entry, and removal of the session's cooldown. Invalid ids or unacceptable keys
    ''' are ignored.
    ''' </summary>
    Private Sub Remember(sessionId As String, key As String)
        If String.IsNullOrWhiteSpace(sessionId) OrElse Not AcceptsCredential(key) Then Return
        Dim id = sessionId.Trim()
        SyncLock _sync
            ' An existing memo is overwritten, so the newest key wins and its ten-minute lifetime
            ' restarts.
            _keys(id) = New KeyMemo With {.Key = key.Trim(), .UntilUtc = _clock().Add(KeyMemoLifetime)}
        End SyncLock
        NoteSession(key.Trim(), id)
        ClearCooldown(id)
    End Sub

    Private Sub NoteSession(key As String, sessionId As String)
        SyncLock _sync
            ' When full, the map is cleared instead of evicting one entry; keys mapped before the
            ' clear can no longer be refreshed until noted again.
            If _sessionByKey.Count >= MaximumRememberedKeys Then _sessionByKey.Clear()
            _sessionByKey(key) = sessionId
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns Nothing for a key never seen or lost in a clear, which makes RefreshRejectedKeyAsync
    ''' give up without a network call.
    ''' </summary>
    Private Function SessionFor(key As String) As String
        SyncLock _sync
            Dim sessionId As String = Nothing
            If _sessionByKey.TryGetValue(key, sessionId) Then Return sessionId
            Return Nothing
        End SyncLock
    End Function

    ''' <summary>
    ''' Returns a key whose memo is still valid; an expired memo is removed here so the next caller
    ''' goes to the broker.
    ''' </summary>
    Private Function RememberedKey(sessionId As String) As String
        SyncLock _sync
            Dim memo As KeyMemo = Nothing
            If Not _keys.TryGetValue(sessionId, memo) Then Return Nothing
            If _clock() < memo.UntilUtc Then Return memo.Key
            _keys.Remove(sessionId)
            Return Nothing
        End SyncLock
    End Function

    Private Sub Forget(sessionId As String)
        If String.IsNullOrWhiteSpace(sessionId) Then Return
        SyncLock _sync
            _keys.Remove(sessionId.Trim())
        End SyncLock
    End Sub

    ''' <summary>
    ''' Asks the broker to resolve a key from the session id and device phone. The call ignores
    ''' cancellation because its caller blocks synchronously.
    ''' </summary>
    Private Async Function ResolveKeyByIdAsync(id As Integer, phone As String) As Task(Of String)
        Dim body = New JObject() From {{"sessionId", id}, {"phoneNumber", phone}}
        Dim data = Await CallAsync(HttpMethod.Post, "resolve", body, CancellationToken.None).ConfigureAwait(False)
        Dim session = ReadSession(data, requireKey:=True)
        ' The returned id must equal the requested one, so a key for a different session is never
        ' memoized or returned.
        If Not String.Equals(session.SessionId, id.ToString(CultureInfo.InvariantCulture), StringComparison.Ordinal) Then
            Throw ResponseInvalid()
        End If
        Remember(session.SessionId, session.ApiKey)
        Return session.ApiKey
    End Function

    ''' <summary>
    ''' Runs a messaging operation with the caller's key. If it is rejected, by result predicate or
    ''' by thrown rejection, the key is refreshed at most once and the operation runs one more time.
    ''' The second outcome is returned or thrown as is.
    ''' </summary>
    Private Async Function WithSessionKeyAsync(Of T)(sessionApiKey As String,
                                              operation As Func(Of String, Task(Of T)),
                                              isRejected As Func(Of T, Boolean)) As Task(Of T)
        Dim key = RequireSessionKey(sessionApiKey)
        Dim result As T = Nothing
        Dim refused As VelratoWhatsAppProviderException = Nothing
        Try
            result = Await operation(key).ConfigureAwait(False)
            ' Non-rejection exceptions escape the Try directly, so only rejections reach the
            ' refresh below.
            If Not isRejected(result) Then Return result
        Catch ex As VelratoWhatsAppProviderException When IsRejectedFailure(ex)
            refused = ex
        End Try
        Dim fresh = Await RefreshRejectedKeyAsync(key).ConfigureAwait(False)
        If fresh Is Nothing Then
            ' When no fresh key is available, a thrown rejection is rethrown and a rejected result
            ' is returned unchanged.
            If refused IsNot Nothing Then Throw refused
            Return result
        End If
        Return Await operation(fresh).ConfigureAwait(False)
    End Function

    ''' <summary>
    ''' Fetches a replacement for a rejected key. Returns Nothing if the key's session is unknown,
    ''' no transport exists, the session is cooling down, the lookup fails, or the broker returns
    ''' the same key again. A new key is memoized and passed to the sink.
    ''' </summary>
    Private Async Function RefreshRejectedKeyAsync(rejectedKey As String) As Task(Of String)
        Dim sessionId = SessionFor(rejectedKey)
        If sessionId Is Nothing Then Return Nothing
        ' The memo is dropped first so TryCreateRoutingCredential cannot hand out the rejected key
        ' while the refresh is in progress or after it fails.
        SyncLock _sync
            _keys.Remove(sessionId)
        End SyncLock
        If _transport Is Nothing OrElse ActiveCooldown(sessionId) IsNot Nothing Then Return Nothing

        'THIS LINE WAS MODIFIED FOR THE WHATSAPP LINKING RESTRUCTURE PATCH: a refreshed key is obtained through the broker metadata lookup (the phone stays at home), never the session-by-phone resolve route; it replaces the cabinet credential.
        Dim fresh As String = Nothing
        Dim refused As VelratoWhatsAppProviderException = Nothing
        ' The session id from the reverse map is already canonical, so it is appended to the route
        ' without reparsing.
        Try
            Dim session = ReadSession(Await CallAsync(HttpMethod.Get, "sessions/" & sessionId, Nothing, CancellationToken.None).ConfigureAwait(False), requireKey:=True)
            If String.Equals(session.SessionId, sessionId, StringComparison.Ordinal) Then fresh = session.ApiKey
        Catch failure As VelratoWhatsAppProviderException
            refused = failure
        End Try
        ' Failures are healed and recorded as cooldowns. Only refusals also tell the sink to
        ' discard the stored credential; transient errors keep it.
        If refused IsNot Nothing Then
            Dim healed = HealFailure(refused)
            RecordHealFailure(sessionId, healed)
            If IsRefusal(healed.DiagnosticCode) AndAlso _credentialSink IsNot Nothing Then _credentialSink.Discard(sessionId)
            Return Nothing
        End If
        ' Getting back the same key returns Nothing, so the caller does not retry with a key
        ' already rejected.
        If String.IsNullOrWhiteSpace(fresh) OrElse String.Equals(fresh.Trim(), rejectedKey, StringComparison.Ordinal) Then Return Nothing
        Remember(sessionId, fresh)
        If _credentialSink IsNot Nothing Then _credentialSink.Replace(sessionId, fresh.Trim())
        Return fresh.Trim()
    End Function

    ''' <summary>
    ''' Sends one broker request and returns the JSON body of a 2xx answer. Every other outcome is
    ''' raised as a provider exception, except cancellation requested through the caller's token,
    ''' which propagates as is.
    ''' </summary>
    Private Async Function CallAsync(method As HttpMethod, relativeRoute As String, payload As JObject, cancellationToken As CancellationToken) As Task(Of JObject)
        ' Checked before the transport check, so a cancelled token wins even when no broker is
        ' configured.
        cancellationToken.ThrowIfCancellationRequested()
        If _transport Is Nothing Then Throw Failure("WA_BROKER_NOT_AVAILABLE", Nothing)
        Dim serialized As String = Nothing
        If payload IsNot Nothing Then serialized = payload.ToString(Newtonsoft.Json.Formatting.None)
        Dim answer As SilaCloudBrokerAnswer = Nothing
        Try
            answer = Await _transport.SendAsync(method, RoutePrefix & relativeRoute, serialized, cancellationToken).ConfigureAwait(False)
        Catch ex As OperationCanceledException When cancellationToken.IsCancellationRequested
            Throw
        Catch ex As VelratoWhatsAppProviderException
            Throw
        Catch ex As Exception
            ' Any other transport exception becomes WA_BROKER_UNREACHABLE with its type name in
            ' the diagnostic, so callers only need to handle provider exceptions.
            Throw Unreachable(ex)
        End Try
        ' A missing answer and status 0 both count as unreachable. An answer marked not applicable
        ' means the broker is unavailable for this caller. Other non-2xx statuses are classified
        ' by ToBrokerException.
        If answer Is Nothing Then
            Throw Unreachable(Nothing)
        ElseIf Not answer.Applicable Then
            Throw Failure("WA_BROKER_NOT_AVAILABLE", Nothing)
        ElseIf answer.Status = 0 Then
            Throw Unreachable(Nothing)
        ElseIf answer.Status < 200 OrElse answer.Status >= 300 Then
            Throw ToBrokerException(answer.Status, answer.Code)
        Else
            ' A 2xx answer with no body gives an empty object, so readers report missing required
            ' fields as invalid responses instead of failing on Nothing.
            Return If(answer.Body, New JObject())
        End If
    End Function

    ''' <summary>
    ''' Pairs a memoized key with the UTC instant after which RememberedKey stops returning it.
    ''' </summary>
    Private NotInheritable Class KeyMemo
        Public Key As String
        Public UntilUtc As DateTime
    End Class

End Class
