' Exposes a remote WhatsApp session service through the provider interfaces, splitting the work
' between a gateway and an account transport. The gateway handles session lifecycle, status,
' sending and key lookup. The transport handles deletion, media upload and number checks.
' Arguments checked before ExecuteProviderAsync starts reach the caller as plain argument
' exceptions, while anything thrown inside the wrapped lambda is converted by
' SafeProviderException. Sessions are named either by a positive numeric id or by a credential.
' Credentials of the form prefix:id:scope:guid are minted by CreateRoutingCredential and decoded
' locally, while any other credential is resolved by the gateway.
Imports System.Text.RegularExpressions

''' <summary>
''' Adapts the MicroVision gateway to the Sila WhatsApp provider interfaces. Every remote call goes
''' through ExecuteProviderAsync, so failures surface as VelratoWhatsAppProviderException with a WA_
''' code and an Arabic message.
''' </summary>
Public NotInheritable Class SilaCalbeRoProvider
    Implements ISilaWhatsAppProvider, ISilaWhatsAppExtendedMediaProvider,
        ISilaWhatsAppPhoneVerificationProvider, ISilaWhatsAppRemoteSessionDiscoveryProvider,
        ISilaWhatsAppSessionAdministrationProvider, ISilaWhatsAppRoutingCredentialProvider,
        ISilaWhatsAppSessionAdoptionProvider

    ''' <summary>
    ''' Marks credentials minted by this class. TryParseRoutingCredential separately checks the
    ''' first segment against the literal "mvws", so that literal and this prefix must stay in step.
    ''' ResolveSessionIdAsync also uses the prefix to tell a credential that failed to parse apart
    ''' from a gateway key.
    ''' </summary>
    Private Const RoutingPrefix As String = "mvws:"

    ''' <summary>
    ''' Performs most remote calls. Its AccountScope is written into every routing credential and is
    ''' compared again when one is parsed, so credentials only decode under a gateway with the same
    ''' scope.
    ''' </summary>
    Private ReadOnly _gateway As ISilaCalbeRoGateway
    ''' <summary>
    ''' Used for deletion, media upload and number checks. Upload and number checks receive a
    ''' per-session key that is fetched from the gateway on each call.
    ''' </summary>
    Private ReadOnly _accountTransport As ISilaMicroVisionAccountTransport

    ''' <summary>
    ''' Returns Nothing instead of throwing when the id is not a plain positive integer. Surrounding
    ''' spaces are trimmed first, but NumberStyles.None rejects signs, inner spaces and separators.
    ''' For example, " 42 " yields "mvws:42:" plus the scope and a 32-hex guid, while "-3", "4.0"
    ''' and "0" yield Nothing. Each call draws a new guid, so two calls for the same id return
    ''' different strings.
    ''' </summary>
    Public Function TryCreateRoutingCredential(sessionId As String) As String _
        Implements ISilaWhatsAppRoutingCredentialProvider.TryCreateRoutingCredential
        Dim numericSessionId As Integer
        If String.IsNullOrWhiteSpace(sessionId) OrElse
           Not Integer.TryParse(sessionId.Trim(), Global.System.Globalization.NumberStyles.None,
                                Global.System.Globalization.CultureInfo.InvariantCulture, numericSessionId) OrElse
           numericSessionId <= 0 Then
            Return Nothing
        End If
        Return CreateRoutingCredential(numericSessionId)
    End Function

    ''' <summary>
    ''' Returns True for every key, including null or empty, without inspecting it.
    ''' </summary>
    Public Function AcceptsCredential(key As String) As Boolean _
        Implements ISilaWhatsAppRoutingCredentialProvider.AcceptsCredential
        Return True
    End Function

    ''' <summary>
    ''' Finds the one remote session a reference points to. With an API key, a record matches when
    ''' its trimmed ApiKey equals the reference key ordinally. Without one, the record's invariant
    ''' decimal id must equal reference.SessionId exactly, so "007" does not match id 7.
    ''' </summary>
    Friend Function ResolveExistingSessionAsync(reference As VelratoWhatsAppSessionReference,
                                                cancellationToken As System.Threading.CancellationToken) As System.Threading.Tasks.Task(Of VelratoWhatsAppRemoteSessionSummary) _
        Implements ISilaWhatsAppSessionAdoptionProvider.ResolveExistingSessionAsync
        ' Checked before the wrapper, so this argument exception is not converted into a provider
        ' exception.
        If reference Is Nothing Then
            Throw New ArgumentNullException(NameOf(reference))
        End If

        ' The whole scan runs inside the wrapper. Gateway failures and the ambiguity exception
        ' therefore surface as provider exceptions, with WA_SESSION_REQUEST_FAILED as the fallback
        ' code.
        Return ExecuteProviderAsync(Async Function() As Task(Of VelratoWhatsAppRemoteSessionSummary)
                                        Dim sessions = Await _gateway.ListSessionsAsync(cancellationToken).ConfigureAwait(False)
                                        Dim matched As SilaMicroVisionSessionRecord = Nothing
                                        If sessions IsNot Nothing Then
                                            For Each item In sessions
                                                ' Null records and non-positive ids are skipped, the
                                                ' same filter ListRemoteSessionsAsync applies.
                                                If item Is Nothing OrElse item.Id <= 0 Then Continue For
                                                Dim identifiesSession = If(
                                                    reference.HasApiKey,
                                                    String.Equals((If(item.ApiKey, String.Empty)).Trim(),
                                                                  reference.ApiKey, StringComparison.Ordinal),
                                                    String.Equals(item.Id.ToString(Global.System.Globalization.CultureInfo.InvariantCulture),
                                                                  reference.SessionId, StringComparison.Ordinal))
                                                If Not identifiesSession Then Continue For
                                                ' Repeated records with the same id count as one
                                                ' match, and the later record replaces the earlier
                                                ' one. Two different ids matching the same key raise
                                                ' a WA_ message, which SafeProviderException adopts
                                                ' as the diagnostic code.
                                                If matched IsNot Nothing AndAlso matched.Id <> item.Id Then
                                                    Throw New InvalidOperationException("WA_SESSION_CREDENTIAL_AMBIGUOUS")
                                                End If
                                                matched = item
                                            Next
                                        End If

                                        ' No match is not an error here; the caller receives
                                        ' Nothing.
                                        If matched Is Nothing Then Return Nothing

                                        ' Built the same way as in ListRemoteSessionsAsync: a
                                        ' phone that cannot be normalized becomes empty, and the
                                        ' status is folded by NormalizeStatus.
                                        Return New VelratoWhatsAppRemoteSessionSummary With {
                                            .SessionId = matched.Id.ToString(Global.System.Globalization.CultureInfo.InvariantCulture),
                                            .Name = If(matched.Name, String.Empty),
                                            .PhoneNumber = SafePhoneOrFallback(matched.PhoneNumber, String.Empty),
                                            .Status = NormalizeStatus(matched.Status)
                                        }
                                    End Function, cancellationToken, "WA_SESSION_REQUEST_FAILED", "تعذر قراءة جلسات واتساب.")
    End Function

    ''' <summary>
    ''' Reads the account token once. A blank token throws before any gateway is obtained. A scope
    ''' is read only when the token source also implements ISilaWhatsAppAccountScopeSource;
    ''' otherwise Nothing is passed to GetShared along with the trimmed token. The media upload
    ''' provider is wrapped in a new account transport.
    ''' </summary>
    Public Sub New(accountTokenSource As ISilaWhatsAppAccountTokenSource,
                   mediaUploadProvider As ISilaWhatsAppProvider)
        If accountTokenSource Is Nothing Then Throw New ArgumentNullException(NameOf(accountTokenSource))
        If mediaUploadProvider Is Nothing Then Throw New ArgumentNullException(NameOf(mediaUploadProvider))
        Dim accountToken = accountTokenSource.GetAccountToken()
        If String.IsNullOrWhiteSpace(accountToken) Then
            ' Thrown from the constructor, outside any wrapper, so the caller sees this
            ' InvalidOperationException directly.
            Throw New InvalidOperationException("WA_ACCOUNT_CREDENTIAL_UNAVAILABLE")
        End If
        Dim scopeSource = TryCast(accountTokenSource, ISilaWhatsAppAccountScopeSource)
        Dim accountScope = If(scopeSource Is Nothing, Nothing, scopeSource.GetAccountScope())
        _gateway = SilaCalbeRoGateway.GetShared(accountToken.Trim(), accountScope)
        _accountTransport = New SilaMicroVisionAccountTransport(mediaUploadProvider)
    End Sub

    ''' <summary>
    ''' Takes both collaborators ready-made and does no token lookup or scope discovery. Only null
    ''' checks are applied.
    ''' </summary>
    Friend Sub New(gateway As ISilaCalbeRoGateway,
                   accountTransport As ISilaMicroVisionAccountTransport)
        If gateway Is Nothing Then Throw New ArgumentNullException(NameOf(gateway))
        If accountTransport Is Nothing Then Throw New ArgumentNullException(NameOf(accountTransport))
        _gateway = gateway
        _accountTransport = accountTransport
    End Sub

    Public Function CreateSessionAsync(request As VelratoWhatsAppSessionCreateRequest,
                                       cancellationToken As System.Threading.CancellationToken) As System.Threading.Tasks.Task(Of VelratoWhatsAppSessionDetails) _
        Implements ISilaWhatsAppProvider.CreateSessionAsync
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
        ' Arguments are checked before ExecuteProviderAsync runs, so these exceptions reach the
        ' caller directly instead of being converted to provider exceptions. The same holds for
        ' any exception thrown by VelratoWhatsAppE164.Normalize on the next line.
        If String.IsNullOrWhiteSpace(request.Name) Then Throw New ArgumentException("Session name is required.", NameOf(request))
        Dim normalizedPhone = VelratoWhatsAppE164.Normalize(request.PhoneNumber)
        Dim normalizedRequest As New VelratoWhatsAppSessionCreateRequest With {
            .Name = request.Name.Trim(),
            .PhoneNumber = normalizedPhone
        }

        ' The request copy carries the trimmed name and normalized phone, so the gateway never
        ' sees the caller's raw values.
        Return ExecuteProviderAsync(Async Function() As Task(Of VelratoWhatsAppSessionDetails)
                                        Dim created = Await _gateway.CreateSessionAsync(normalizedRequest, cancellationToken).ConfigureAwait(False)
                                        ' A missing response or a non-positive id fails the call,
                                        ' because a routing credential cannot be minted for an id
                                        ' of zero or below.
                                        If created Is Nothing OrElse created.Id <= 0 Then
                                            Throw New InvalidOperationException("WA_SESSION_CREATE_RESPONSE_INVALID")
                                        End If
                                        ' The phone from the response is kept only if it
                                        ' normalizes; otherwise the normalized request phone is
                                        ' used. ApiKey is a freshly minted routing credential, not
                                        ' a key returned by the remote side.
                                        Return New VelratoWhatsAppSessionDetails With {
                                            .SessionId = created.Id.ToString(Global.System.Globalization.CultureInfo.InvariantCulture),
                                            .Status = NormalizeStatus(created.Status),
                                            .PhoneNumber = SafePhoneOrFallback(created.PhoneNumber, normalizedPhone),
                                            .ApiKey = CreateRoutingCredential(created.Id)
                                        }
                                    End Function, cancellationToken, "WA_SESSION_REQUEST_FAILED", "تعذر إنشاء جلسة واتساب.")
    End Function

    ''' <summary>
    ''' A null list from the gateway yields an empty list rather than an error. Null entries and
    ''' non-positive ids are dropped, and the remote order is preserved.
    ''' </summary>
    Public Function ListRemoteSessionsAsync(cancellationToken As System.Threading.CancellationToken) As System.Threading.Tasks.Task(Of System.Collections.Generic.IList(Of VelratoWhatsAppRemoteSessionSummary)) _
        Implements ISilaWhatsAppRemoteSessionDiscoveryProvider.ListRemoteSessionsAsync
        Return ExecuteProviderAsync(Async Function() As Task(Of IList(Of VelratoWhatsAppRemoteSessionSummary))
                                        Dim sessions = Await _gateway.ListSessionsAsync(cancellationToken).ConfigureAwait(False)
                                        Dim result As New List(Of VelratoWhatsAppRemoteSessionSummary)()
                                        If sessions Is Nothing Then Return result
                                        For Each item In sessions
                                            If item Is Nothing OrElse item.Id <= 0 Then Continue For
                                            result.Add(New VelratoWhatsAppRemoteSessionSummary With {
                                                .SessionId = item.Id.ToString(Global.System.Globalization.CultureInfo.InvariantCulture),
                                                .Name = If(item.Name, String.Empty),
                                                .PhoneNumber = SafePhoneOrFallback(item.PhoneNumber, String.Empty),
                                                .Status = NormalizeStatus(item.Status)
                                            })
                                        Next
                                        Return result
                                    End Function, cancellationToken, "WA_SESSION_REQUEST_FAILED", "تعذر قراءة جلسات واتساب.")
    End Function

    ''' <summary>
    ''' RequireSessionId runs before the wrapper, so a bad id reaches the caller as an
    ''' ArgumentException. Only failures of the remote call are converted.
    ''' </summary>
    Public Function ConnectSessionAsync(sessionId As String,
                                        cancellationToken As System.Threading.CancellationToken) As System.Threading.Tasks.Task(Of SilaWhatsAppSessionConnectResult) _
        Implements ISilaWhatsAppProvider.ConnectSessionAsync
        Dim numericSessionId = RequireSessionId(sessionId)
        Return ExecuteProviderAsync(Async Function() As Task(Of SilaWhatsAppSessionConnectResult)
                                        Dim connected = Await _gateway.ConnectSessionAsync(numericSessionId, cancellationToken).ConfigureAwait(False)
                                        If connected Is Nothing Then
                                            Throw New InvalidOperationException("WA_SESSION_CONNECT_RESPONSE_INVALID")
                                        End If
                                        ' A QR payload is optional here: a blank one becomes
                                        ' Nothing, otherwise it is trimmed.
                                        Return New SilaWhatsAppSessionConnectResult With {
                                            .Status = NormalizeStatus(connected.Status),
                                            .QrPayload = If(String.IsNullOrWhiteSpace(connected.QrPayload), Nothing, connected.QrPayload.Trim())
                                        }
                                    End Function, cancellationToken, "WA_SESSION_REQUEST_FAILED", "تعذر بدء ربط جلسة واتساب.")
    End Function

    ''' <summary>
    ''' Unlike ConnectSessionAsync, a blank payload here fails the call with
    ''' WA_SESSION_QR_RESPONSE_INVALID.
    ''' </summary>
    Public Function GetQrCodeAsync(sessionId As String,
                                   cancellationToken As System.Threading.CancellationToken) As System.Threading.Tasks.Task(Of SilaWhatsAppQrCodeResult) _
        Implements ISilaWhatsAppProvider.GetQrCodeAsync
        Dim numericSessionId = RequireSessionId(sessionId)
        Return ExecuteProviderAsync(Async Function() As Task(Of SilaWhatsAppQrCodeResult)
                                        Dim qrPayload = Await _gateway.GetQrCodeAsync(numericSessionId, cancellationToken).ConfigureAwait(False)
                                        If String.IsNullOrWhiteSpace(qrPayload) Then
                                            Throw New InvalidOperationException("WA_SESSION_QR_RESPONSE_INVALID")
                                        End If
                                        Return New SilaWhatsAppQrCodeResult With {
                                            .QrPayload = qrPayload.Trim()
                                        }
                                    End Function, cancellationToken, "WA_SESSION_REQUEST_FAILED", "تعذر الحصول على رمز ربط واتساب.")
    End Function

    ''' <summary>
    ''' Takes a credential rather than an id. It is resolved inside the wrapper, so credential
    ''' errors become provider exceptions that carry their own WA_ code.
    ''' </summary>
    Public Function GetSessionStatusAsync(sessionApiKey As String,
                                          cancellationToken As System.Threading.CancellationToken) As System.Threading.Tasks.Task(Of SilaWhatsAppSessionStatusResult) _
        Implements ISilaWhatsAppProvider.GetSessionStatusAsync
        Return ExecuteProviderAsync(Async Function() As Task(Of SilaWhatsAppSessionStatusResult)
                                        Dim sessionId = Await ResolveSessionIdAsync(sessionApiKey, cancellationToken).ConfigureAwait(False)
                                        Dim rawStatus = Await _gateway.GetStatusAsync(sessionId, cancellationToken).ConfigureAwait(False)
                                        Dim normalizedStatus = NormalizeStatus(rawStatus)
                                        ' A Connected status is confirmed by
                                        ' VerifyConnectedSessionAsync before it is returned. If
                                        ' that call throws, the whole call fails instead of
                                        ' reporting Connected.
                                        If normalizedStatus = SilaWhatsAppSessionStatus.Connected Then
                                            Await _gateway.VerifyConnectedSessionAsync(sessionId, cancellationToken).ConfigureAwait(False)
                                        End If
                                        Return New SilaWhatsAppSessionStatusResult With {
                                            .Status = normalizedStatus
                                        }
                                    End Function, cancellationToken, "WA_SESSION_REQUEST_FAILED", "تعذر تحديث حالة جلسة واتساب.")
    End Function

    ''' <summary>
    ''' Returns whatever status the gateway reports after the disconnect, folded by NormalizeStatus.
    ''' </summary>
    Public Function DisconnectSessionAsync(sessionId As String,
                                           cancellationToken As System.Threading.CancellationToken) As System.Threading.Tasks.Task(Of SilaWhatsAppSessionStatusResult) _
        Implements ISilaWhatsAppProvider.DisconnectSessionAsync
        Dim numericSessionId = RequireSessionId(sessionId)
        Return ExecuteProviderAsync(Async Function() As Task(Of SilaWhatsAppSessionStatusResult)
                                        Dim rawStatus = Await _gateway.DisconnectSessionAsync(numericSessionId, cancellationToken).ConfigureAwait(False)
                                        Return New SilaWhatsAppSessionStatusResult With {
                                            .Status = NormalizeStatus(rawStatus)
                                        }
                                    End Function, cancellationToken, "WA_SESSION_REQUEST_FAILED", "تعذر فصل جلسة واتساب.")
    End Function

    ''' <summary>
    ''' Deletion goes through the account transport, not the gateway. RequireSessionId runs inside
    ''' the lambda here, so a bad id is caught by the wrapper and converted with the fallback code.
    ''' The other id-based methods check the id before the wrapper instead. The id is re-rendered as
    ''' invariant text, so " 12 " is sent as "12".
    ''' </summary>
    Public Function DeleteSessionAsync(sessionId As String,
                                       cancellationToken As System.Threading.CancellationToken) As System.Threading.Tasks.Task _
        Implements ISilaWhatsAppProvider.DeleteSessionAsync
        Return ExecuteProviderTaskAsync(
            Function() _accountTransport.DeleteSessionAsync(RequireSessionId(sessionId).ToString(
                Global.System.Globalization.CultureInfo.InvariantCulture), cancellationToken),
            cancellationToken, "WA_SESSION_REQUEST_FAILED", "تعذر حذف جلسة واتساب.")
    End Function

    ''' <summary>
    ''' Resolves the session, fetches that session's key from the gateway, and hands the key to the
    ''' transport. Failures fall back to WA_UPLOAD_TRANSPORT.
    ''' </summary>
    Public Function UploadMediaAsync(sessionApiKey As String,
                                     request As SilaWhatsAppMediaUploadRequest,
                                     cancellationToken As System.Threading.CancellationToken) As System.Threading.Tasks.Task(Of SilaWhatsAppMediaUploadResult) _
        Implements ISilaWhatsAppProvider.UploadMediaAsync
        ' Only the request is checked before the wrapper; a blank or unknown credential fails
        ' inside it.
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
        Return ExecuteProviderAsync(Async Function() As Task(Of SilaWhatsAppMediaUploadResult)
                                        Dim sessionId = Await ResolveSessionIdAsync(sessionApiKey, cancellationToken).ConfigureAwait(False)
                                        Dim credential As String = Nothing
                                        Try
                                            credential = Await _gateway.GetSessionApiKeyAsync(sessionId, cancellationToken).ConfigureAwait(False)
                                            If String.IsNullOrWhiteSpace(credential) Then
                                                Throw New InvalidOperationException("WA_SESSION_CREDENTIAL_UNAVAILABLE")
                                            End If
                                            Return Await _accountTransport.UploadMediaAsync(credential, request, cancellationToken).ConfigureAwait(False)
                                        Finally
                                            credential = Nothing
                                        End Try
                                    End Function, cancellationToken, "WA_UPLOAD_TRANSPORT", "تعذر رفع المرفق إلى واتساب.")
    End Function

    ''' <summary>
    ''' Passing Nothing as the media kind selects the text branch of SendAsyncCore.
    ''' </summary>
    Public Function SendTextAsync(sessionApiKey As String,
                                  request As SilaWhatsAppSendRequest,
                                  cancellationToken As System.Threading.CancellationToken) As System.Threading.Tasks.Task(Of SilaWhatsAppSendResult) _
        Implements ISilaWhatsAppProvider.SendTextAsync
        Return SendAsyncCore(sessionApiKey, request, Nothing, cancellationToken)
    End Function

    ''' <summary>
    ''' Each media kind string must match a Case label in SendAsyncCore exactly, with the same
    ''' casing. Any other string falls through to the text branch.
    ''' </summary>
    Public Function SendImageAsync(sessionApiKey As String,
                                   request As SilaWhatsAppSendRequest,
                                   cancellationToken As System.Threading.CancellationToken) As System.Threading.Tasks.Task(Of SilaWhatsAppSendResult) _
        Implements ISilaWhatsAppProvider.SendImageAsync
        Return SendAsyncCore(sessionApiKey, request, "image", cancellationToken)
    End Function

    Public Function SendDocumentAsync(sessionApiKey As String,
                                      request As SilaWhatsAppSendRequest,
                                      cancellationToken As System.Threading.CancellationToken) As System.Threading.Tasks.Task(Of SilaWhatsAppSendResult) _
        Implements ISilaWhatsAppProvider.SendDocumentAsync
        Return SendAsyncCore(sessionApiKey, request, "document", cancellationToken)
    End Function

    Public Function SendVideoAsync(sessionApiKey As String,
                                   request As SilaWhatsAppSendRequest,
                                   cancellationToken As System.Threading.CancellationToken) As System.Threading.Tasks.Task(Of SilaWhatsAppSendResult) _
        Implements ISilaWhatsAppExtendedMediaProvider.SendVideoAsync
        Return SendAsyncCore(sessionApiKey, request, "video", cancellationToken)
    End Function

    Public Function SendAudioAsync(sessionApiKey As String,
                                   request As SilaWhatsAppSendRequest,
                                   cancellationToken As System.Threading.CancellationToken) As System.Threading.Tasks.Task(Of SilaWhatsAppSendResult) _
        Implements ISilaWhatsAppExtendedMediaProvider.SendAudioAsync
        Return SendAsyncCore(sessionApiKey, request, "audio", cancellationToken)
    End Function

    Public Function SendStickerAsync(sessionApiKey As String,
                                     request As SilaWhatsAppSendRequest,
                                     cancellationToken As System.Threading.CancellationToken) As System.Threading.Tasks.Task(Of SilaWhatsAppSendResult) _
        Implements ISilaWhatsAppExtendedMediaProvider.SendStickerAsync
        Return SendAsyncCore(sessionApiKey, request, "sticker", cancellationToken)
    End Function

    ''' <summary>
    ''' The recipient is normalized before the wrapper, so normalization errors reach the caller
    ''' unconverted. Key fetching follows the same steps as UploadMediaAsync, and failures fall back
    ''' to WA_PHONE_VERIFICATION_FAILED.
    ''' </summary>
    Public Function IsOnWhatsAppAsync(sessionApiKey As String,
                                      recipientE164 As String,
                                      cancellationToken As System.Threading.CancellationToken) As System.Threading.Tasks.Task(Of SilaWhatsAppPhoneVerificationResult) _
        Implements ISilaWhatsAppPhoneVerificationProvider.IsOnWhatsAppAsync
        Dim normalizedRecipient = VelratoWhatsAppE164.Normalize(recipientE164)
        Return ExecuteProviderAsync(Async Function() As Task(Of SilaWhatsAppPhoneVerificationResult)
                                        Dim sessionId = Await ResolveSessionIdAsync(sessionApiKey, cancellationToken).ConfigureAwait(False)
                                        Dim credential As String = Nothing
                                        Try
                                            credential = Await _gateway.GetSessionApiKeyAsync(sessionId, cancellationToken).ConfigureAwait(False)
                                            If String.IsNullOrWhiteSpace(credential) Then
                                                Throw New InvalidOperationException("WA_SESSION_CREDENTIAL_UNAVAILABLE")
                                            End If
                                            Dim verified = Await _accountTransport.IsOnWhatsAppAsync(
                                                credential, normalizedRecipient, cancellationToken).ConfigureAwait(False)
                                            ' A null answer from the transport is treated as a
                                            ' failure, never as "not on WhatsApp".
                                            If verified Is Nothing Then
                                                Throw New InvalidOperationException("WA_PHONE_VERIFICATION_RESPONSE_INVALID")
                                            End If
                                            Return verified
                                        Finally
                                            credential = Nothing
                                        End Try
                                    End Function, cancellationToken, "WA_PHONE_VERIFICATION_FAILED", "تعذر التحقق من رقم واتساب.")
    End Function

    ''' <summary>
    ''' The request and the id are both checked before the wrapper.
    ''' </summary>
    Public Function UpdateSessionAsync(sessionId As String,
                                       request As SilaWhatsAppSessionUpdateRequest,
                                       cancellationToken As System.Threading.CancellationToken) As System.Threading.Tasks.Task(Of VelratoWhatsAppSessionDetails) _
        Implements ISilaWhatsAppSessionAdministrationProvider.UpdateSessionAsync
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
        Dim numericSessionId = RequireSessionId(sessionId)
        Return ExecuteProviderAsync(Async Function() As Task(Of VelratoWhatsAppSessionDetails)
                                        Dim updated = Await _gateway.UpdateSessionAsync(numericSessionId, request, cancellationToken).ConfigureAwait(False)
                                        ' The response must describe the same session that was
                                        ' asked for; any other id fails the call.
                                        If updated Is Nothing OrElse updated.Id <> numericSessionId Then
                                            Throw New InvalidOperationException("WA_SESSION_RESPONSE_INVALID")
                                        End If
                                        ' The phone fallback is the request's raw value, not a
                                        ' normalized one. ApiKey stays Nothing because an update
                                        ' mints no credential.
                                        Return New VelratoWhatsAppSessionDetails With {
                                            .SessionId = numericSessionId.ToString(Global.System.Globalization.CultureInfo.InvariantCulture),
                                            .Status = NormalizeStatus(updated.Status),
                                            .PhoneNumber = SafePhoneOrFallback(updated.PhoneNumber, If(request.PhoneNumber, String.Empty)),
                                            .ApiKey = Nothing
                                        }
                                    End Function, cancellationToken, "WA_SESSION_REQUEST_FAILED", "تعذر تحديث إعدادات جلسة واتساب.")
    End Function

    ''' <summary>
    ''' Completes with no result. Errors other than caller cancellation are converted with the
    ''' fallback code.
    ''' </summary>
    Public Function RestartSessionAsync(sessionId As String,
                                        cancellationToken As System.Threading.CancellationToken) As System.Threading.Tasks.Task _
        Implements ISilaWhatsAppSessionAdministrationProvider.RestartSessionAsync
        Dim numericSessionId = RequireSessionId(sessionId)
        Return ExecuteProviderTaskAsync(Function() _gateway.RestartSessionAsync(numericSessionId, cancellationToken),
                                        cancellationToken, "WA_SESSION_REQUEST_FAILED",
                                        "تعذر إعادة تشغيل جلسة واتساب.")
    End Function

    ''' <summary>
    ''' The gateway's user info is returned unchanged, with no null check on it.
    ''' </summary>
    Public Function GetSessionUserInfoAsync(sessionApiKey As String,
                                            cancellationToken As System.Threading.CancellationToken) As System.Threading.Tasks.Task(Of SilaWhatsAppSessionUserInfo) _
        Implements ISilaWhatsAppSessionAdministrationProvider.GetSessionUserInfoAsync
        Return ExecuteProviderAsync(Async Function() As Task(Of SilaWhatsAppSessionUserInfo)
                                        Dim sessionId = Await ResolveSessionIdAsync(sessionApiKey, cancellationToken).ConfigureAwait(False)
                                        Return Await _gateway.GetUserInfoAsync(sessionId, cancellationToken).ConfigureAwait(False)
                                    End Function, cancellationToken, "WA_SESSION_REQUEST_FAILED", "تعذر قراءة معلومات مستخدم جلسة واتساب.")
    End Function

    ''' <summary>
    ''' Paging bounds are enforced before the wrapper. For example, page 0, perPage 0 or perPage 101
    ''' throws ArgumentOutOfRangeException directly. The gateway's task is passed to the wrapper as
    ''' it is, and its page is returned unchanged.
    ''' </summary>
    Public Function GetSessionLogsAsync(sessionId As String,
                                        page As Integer,
                                        perPage As Integer,
                                        cancellationToken As System.Threading.CancellationToken) As System.Threading.Tasks.Task(Of SilaWhatsAppSessionLogPage) _
        Implements ISilaWhatsAppSessionAdministrationProvider.GetSessionLogsAsync
        If page < 1 Then Throw New ArgumentOutOfRangeException(NameOf(page))
        If perPage < 1 OrElse perPage > 100 Then Throw New ArgumentOutOfRangeException(NameOf(perPage))
        Dim numericSessionId = RequireSessionId(sessionId)
        Return ExecuteProviderAsync(Function() _gateway.GetSessionLogsAsync(numericSessionId, page, perPage, cancellationToken),
                                    cancellationToken, "WA_SESSION_REQUEST_FAILED",
                                    "تعذر قراءة سجل جلسة واتساب.")
    End Function

    Public Function RegenerateSessionApiKeyAsync(sessionId As String,
                                                 cancellationToken As System.Threading.CancellationToken) As System.Threading.Tasks.Task(Of String) _
        Implements ISilaWhatsAppSessionAdministrationProvider.RegenerateSessionApiKeyAsync
        Dim numericSessionId = RequireSessionId(sessionId)
        ' The remote key is regenerated, but the value returned is a new routing credential built
        ' from the id and scope. Parsing compares only format, id and scope, never the guid.
        ' Routing credentials issued earlier for this session therefore still resolve to it.
        Return ExecuteProviderAsync(Async Function() As Task(Of String)
                                        Await _gateway.RegenerateApiKeyAsync(numericSessionId, cancellationToken).ConfigureAwait(False)
                                        Return CreateRoutingCredential(numericSessionId)
                                    End Function, cancellationToken, "WA_SESSION_REQUEST_FAILED", "تعذر تدوير مفتاح جلسة واتساب.")
    End Function

    ''' <summary>
    ''' Shared by all send methods. Recipient normalization happens outside the wrapper, while
    ''' attachment and text checks happen inside it. Those checks' ArgumentExceptions are therefore
    ''' converted, and because the fallback code starts with WA_SEND_, the conversion goes through
    ''' VelratoWhatsAppFailureDiagnostics.FromException.
    ''' </summary>
    Private Function SendAsyncCore(sessionApiKey As String,
                                   request As SilaWhatsAppSendRequest,
                                   mediaKind As String,
                                   cancellationToken As System.Threading.CancellationToken) As System.Threading.Tasks.Task(Of SilaWhatsAppSendResult)
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
        Dim recipientJid = VelratoWhatsAppE164.Normalize(request.Recipient)
        Return ExecuteProviderAsync(Async Function() As Task(Of SilaWhatsAppSendResult)
                                        ' The session is resolved before any attachment check, so
                                        ' a bad credential is reported ahead of a bad URL.
                                        Dim sessionId = Await ResolveSessionIdAsync(sessionApiKey, cancellationToken).ConfigureAwait(False)
                                        Dim record As SilaMicroVisionMessageRecord
                                        ' A Nothing media kind becomes an empty string and lands
                                        ' in Case Else, the text path.
                                        Select Case If(mediaKind, String.Empty)
                                            Case "image"
                                                ' Image and video send request.Text as a caption, or
                                                ' an empty string when it is null.
                                                RequireAttachmentUrl(request, requireFileName:=False)
                                                record = Await _gateway.SendImageUrlAsync(sessionId, recipientJid,
                                                    request.AttachmentUrl.Trim(), If(request.Text, String.Empty), cancellationToken).ConfigureAwait(False)
                                            Case "document"
                                                ' Documents also need a file name, which is trimmed
                                                ' before sending.
                                                RequireAttachmentUrl(request, requireFileName:=True)
                                                record = Await _gateway.SendDocumentUrlAsync(sessionId, recipientJid,
                                                    request.AttachmentUrl.Trim(), If(request.Text, String.Empty),
                                                    request.AttachmentFileName.Trim(), cancellationToken).ConfigureAwait(False)
                                            Case "video"
                                                RequireAttachmentUrl(request, requireFileName:=False)
                                                record = Await _gateway.SendVideoUrlAsync(sessionId, recipientJid,
                                                    request.AttachmentUrl.Trim(), If(request.Text, String.Empty), cancellationToken).ConfigureAwait(False)
                                            ' Audio and sticker sends pass no caption, so
                                            ' request.Text is ignored for them.
                                            Case "audio"
                                                RequireAttachmentUrl(request, requireFileName:=False)
                                                record = Await _gateway.SendAudioUrlAsync(sessionId, recipientJid,
                                                    request.AttachmentUrl.Trim(), cancellationToken).ConfigureAwait(False)
                                            Case "sticker"
                                                RequireAttachmentUrl(request, requireFileName:=False)
                                                record = Await _gateway.SendStickerUrlAsync(sessionId, recipientJid,
                                                    request.AttachmentUrl.Trim(), cancellationToken).ConfigureAwait(False)
                                            Case Else
                                                ' Text is required only on this path and is sent
                                                ' untrimmed.
                                                If String.IsNullOrWhiteSpace(request.Text) Then
                                                    Throw New ArgumentException("Message text is required.", "request")
                                                End If
                                                record = Await _gateway.SendTextAsync(sessionId, recipientJid,
                                                    request.Text, cancellationToken).ConfigureAwait(False)
                                        End Select
                                        ' A missing record, a blank id or an id of exactly "0" is
                                        ' not thrown. It is returned as an unknown outcome, and
                                        ' Accepted stays unset.
                                        If record Is Nothing OrElse String.IsNullOrWhiteSpace(record.MessageId) OrElse
                                           record.MessageId = "0" Then
                                            Return New SilaWhatsAppSendResult With {
                                                .UnknownOutcome = True,
                                                .DiagnosticCode = "WA_SEND_RESPONSE_UNKNOWN",
                                                .UserMessageArabic = "تعذر التحقق من استجابة إرسال واتساب."
                                            }
                                        End If
                                        ' Only this branch sets Accepted. Null fields from the
                                        ' record become empty strings.
                                        Return New SilaWhatsAppSendResult With {
                                            .ProviderMessageId = If(record.MessageId, String.Empty),
                                            .ProviderJid = If(record.Jid, String.Empty),
                                            .ProviderStatus = If(record.Status, String.Empty),
                                            .Accepted = True
                                        }
                                    End Function, cancellationToken, "WA_SEND_OUTCOME_UNKNOWN",
                                                 "تعذر التحقق من نتيجة إرسال واتساب.")
    End Function

    ''' <summary>
    ''' Builds the prefix, decimal id, gateway scope and a 32-hex guid, joined by colons. For
    ''' example, id 42 with scope "acct" gives "mvws:42:acct:" followed by the guid. The result only
    ''' parses back when the scope contains no colon, because parsing needs exactly four parts.
    ''' </summary>
    Private Function CreateRoutingCredential(sessionId As Integer) As String
        ' Every caller either checks the id first or passes a value from RequireSessionId, so this
        ' guard only stops direct misuse.
        If sessionId <= 0 Then Throw New ArgumentOutOfRangeException(NameOf(sessionId))
        Return RoutingPrefix & sessionId.ToString(Global.System.Globalization.CultureInfo.InvariantCulture) & ":" &
               _gateway.AccountScope & ":" & Guid.NewGuid().ToString("N")
    End Function

    ''' <summary>
    ''' Succeeds only when all of these hold: the prefix is present, there are exactly four
    ''' colon-separated parts, the scope equals the current gateway scope ordinally, the last part
    ''' is an N-format guid, and the id is a plain positive integer. No trimming is done, so a
    ''' leading space fails the prefix test. For example, "mvws:42:acct:&lt;guid&gt;" gives True and
    ''' 42 under scope "acct", and False under any other scope.
    ''' </summary>
    Private Function TryParseRoutingCredential(value As String, ByRef sessionId As Integer) As Boolean
        ' Cleared first so every False path leaves the id at zero.
        sessionId = 0
        If String.IsNullOrWhiteSpace(value) OrElse Not value.StartsWith(RoutingPrefix, StringComparison.Ordinal) Then
            Return False
        End If
        Dim parts = value.Split(":"c)
        Dim parsedGuid As Guid
        If parts.Length <> 4 OrElse parts(0) <> "mvws" OrElse
           Not String.Equals(parts(2), _gateway.AccountScope, StringComparison.Ordinal) OrElse
           Not Guid.TryParseExact(parts(3), "N", parsedGuid) Then
            Return False
        End If
        If Not Integer.TryParse(parts(1), Global.System.Globalization.NumberStyles.None,
                                Global.System.Globalization.CultureInfo.InvariantCulture, sessionId) OrElse
           sessionId <= 0 Then
            ' Reset explicitly so a parsed "0" still leaves the documented zero on the False path.
            sessionId = 0
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Uses the same parsing rules as TryCreateRoutingCredential but throws instead of returning
    ''' Nothing. For example, " 15 " gives 15, while "+15", "1,000", "0" and values above
    ''' Int32.MaxValue throw ArgumentException.
    ''' </summary>
    Private Shared Function RequireSessionId(value As String) As Integer
        Dim id As Integer
        If String.IsNullOrWhiteSpace(value) OrElse
           Not Integer.TryParse(value.Trim(), Global.System.Globalization.NumberStyles.None,
                                Global.System.Globalization.CultureInfo.InvariantCulture, id) OrElse
           id <= 0 Then
            Throw New ArgumentException("A positive numeric session id is required.", NameOf(value))
        End If
        Return id
    End Function

    Private Shared Sub RequireAttachmentUrl(request As SilaWhatsAppSendRequest, requireFileName As Boolean)
        If String.IsNullOrWhiteSpace(request.AttachmentUrl) Then
            Throw New ArgumentException("Attachment URL is required.", NameOf(request))
        End If
        Dim attachmentUri As Uri = Nothing
        If Not Uri.TryCreate(request.AttachmentUrl.Trim(), UriKind.Absolute, attachmentUri) OrElse
           Not String.Equals(attachmentUri.Scheme, Uri.UriSchemeHttps, StringComparison.OrdinalIgnoreCase) Then
            Throw New ArgumentException("Attachment URL must use HTTPS.", NameOf(request))
        End If
        If requireFileName AndAlso String.IsNullOrWhiteSpace(request.AttachmentFileName) Then
            Throw New ArgumentException("Attachment file name is required.", NameOf(request))
        End If
    End Sub

    ''' <summary>
    ''' Never lets a remote phone value fail a call. A blank value, or one that Normalize rejects,
    ''' yields the fallback, and a null fallback becomes an empty string.
    ''' </summary>
    Private Shared Function SafePhoneOrFallback(value As String, fallback As String) As String
        If String.IsNullOrWhiteSpace(value) Then Return If(fallback, String.Empty)
        Try
            Return VelratoWhatsAppE164.Normalize(value)
        Catch
            Return If(fallback, String.Empty)
        End Try
    End Function

    ''' <summary>
    ''' Trims, lowercases invariantly and turns hyphens into underscores before matching. For
    ''' example, " Need-Scan" becomes "need_scan" and maps to NeedScan, and "LOGGED-OUT" maps to
    ''' LoggedOut. Null, empty and unlisted values such as "needscan" map to Unknown.
    ''' </summary>
    Private Shared Function NormalizeStatus(value As String) As SilaWhatsAppSessionStatus
        Select Case (If(value, String.Empty)).Trim().ToLowerInvariant().Replace("-", "_")
            Case "connected", "authenticated" : Return SilaWhatsAppSessionStatus.Connected
            Case "connecting", "initializing" : Return SilaWhatsAppSessionStatus.Connecting
            Case "disconnected" : Return SilaWhatsAppSessionStatus.Disconnected
            Case "need_scan", "needs_scan", "scan_qr", "qr" : Return SilaWhatsAppSessionStatus.NeedScan
            Case "need_passkey", "needs_passkey" : Return SilaWhatsAppSessionStatus.NeedPasskey
            Case "logged_out", "loggedout" : Return SilaWhatsAppSessionStatus.LoggedOut
            Case "expired" : Return SilaWhatsAppSessionStatus.Expired
            Case Else : Return SilaWhatsAppSessionStatus.Unknown
        End Select
    End Function

    ''' <summary>
    ''' Send-related fallback codes are handed entirely to VelratoWhatsAppFailureDiagnostics. For
    ''' all other codes, the exception type picks the code: architecture mismatch, missing runtime
    ''' pieces, or an InvalidOperationException whose message is itself a WA_ code. Any other
    ''' exception keeps the fallback code and message.
    ''' </summary>
    Private Shared Function SafeProviderException(ex As Exception,
                                                  fallbackCode As String,
                                                  fallbackMessage As String) As VelratoWhatsAppProviderException
        If fallbackCode.StartsWith("WA_SEND_", StringComparison.Ordinal) Then
            Return VelratoWhatsAppFailureDiagnostics.FromException(ex, fallbackCode, fallbackMessage)
        End If
        Dim diagnosticCode = fallbackCode
        Dim userMessage = fallbackMessage
        If TypeOf ex Is BadImageFormatException Then
            diagnosticCode = "WA_VENDOR_RUNTIME_ARCHITECTURE"
            userMessage = "تعذر تحميل مكوّن واتساب بسبب اختلاف معمارية التشغيل."
        ElseIf TypeOf ex Is IO.FileNotFoundException OrElse
               TypeOf ex Is IO.FileLoadException OrElse
               TypeOf ex Is TypeInitializationException Then
            diagnosticCode = "WA_VENDOR_RUNTIME_UNAVAILABLE"
            userMessage = "مكوّن واتساب غير مكتمل في نسخة البرنامج."
        ElseIf TypeOf ex Is InvalidOperationException Then
            ' The \A and \z anchors require the whole message to be the code. For example,
            ' "WA_SESSION_CREDENTIAL_AMBIGUOUS" is adopted, while the same text followed by a
            ' newline or extra words is not. Only the code changes; the user message stays the
            ' fallback.
            Dim code = Regex.Match(If(ex.Message, String.Empty),
                                   "\AWA_[A-Z0-9_]{1,72}\z", RegexOptions.CultureInvariant)
            If code.Success Then diagnosticCode = code.Value
        End If
        Dim retryAfterSeconds As Integer?
        ' A retry hint is computed only when the final code equals the fallback. Runtime codes and
        ' codes taken from messages therefore carry no hint.
        If String.Equals(diagnosticCode, fallbackCode, StringComparison.Ordinal) Then
            retryAfterSeconds = VelratoWhatsAppFailureDiagnostics.ClassifySessionFailure(
                ex, diagnosticCode, userMessage)
        End If
        ' The fifth argument joins the code and the exception type name, for example
        ' "WA_SESSION_REQUEST_FAILED|HttpRequestException". The original exception is kept as the
        ' inner exception.
        Return New VelratoWhatsAppProviderException(diagnosticCode, userMessage, retryAfterSeconds,
            Nothing, diagnosticCode & "|" & ex.[GetType]().Name, ex)
    End Function

    ''' <summary>
    ''' Tries four steps in order. A blank credential fails. A routing credential that parses yields
    ''' its id with no remote call. A prefixed credential that fails to parse, whether malformed or
    ''' minted under another scope, fails with ACCOUNT_MISMATCH, also with no remote call. Anything
    ''' else is resolved by the gateway. Each failure is a WA_ InvalidOperationException, so
    ''' SafeProviderException adopts its code.
    ''' </summary>
    Private Async Function ResolveSessionIdAsync(sessionCredential As String,
                                                 cancellationToken As System.Threading.CancellationToken) As System.Threading.Tasks.Task(Of Integer)
        If String.IsNullOrWhiteSpace(sessionCredential) Then
            Throw New InvalidOperationException("WA_SESSION_CREDENTIAL_UNAVAILABLE")
        End If
        Dim encodedSessionId As Integer
        If TryParseRoutingCredential(sessionCredential, encodedSessionId) Then Return encodedSessionId
        If sessionCredential.StartsWith(RoutingPrefix, StringComparison.Ordinal) Then
            Throw New InvalidOperationException("WA_SESSION_CREDENTIAL_ACCOUNT_MISMATCH")
        End If
        Dim sessionId = Await _gateway.ResolveSessionIdAsync(sessionCredential, cancellationToken).ConfigureAwait(False)
        ' A non-positive id from the gateway is treated as an unknown credential.
        If sessionId <= 0 Then Throw New InvalidOperationException("WA_SESSION_CREDENTIAL_UNAVAILABLE")
        Return sessionId
    End Function

    ''' <summary>
    ''' Because this is an Async function, a pre-cancelled token yields a cancelled task rather than
    ''' a synchronous throw. Calling operation() inside the Try also catches exceptions the lambda
    ''' throws before returning its task.
    ''' </summary>
    Private Shared Async Function ExecuteProviderAsync(Of T)(operation As Func(Of Task(Of T)),
                                                             cancellationToken As System.Threading.CancellationToken,
                                                             diagnosticCode As String,
                                                             userMessageArabic As String) As System.Threading.Tasks.Task(Of T)
        cancellationToken.ThrowIfCancellationRequested()
        Try
            Return Await operation().ConfigureAwait(False)
        Catch ex As OperationCanceledException When cancellationToken.IsCancellationRequested
            Throw
        Catch ex As VelratoWhatsAppProviderException
            Throw
        Catch ex As Exception
            Throw SafeProviderException(ex, diagnosticCode, userMessageArabic)
        End Try
    End Function

    ''' <summary>
    ''' Adapts a plain Task to the generic wrapper so both kinds share one error path. The Boolean
    ''' result is discarded.
    ''' </summary>
    Private Shared Async Function ExecuteProviderTaskAsync(operation As Func(Of Task),
                                                            cancellationToken As System.Threading.CancellationToken,
                                                            diagnosticCode As String,
                                                            userMessageArabic As String) As Task
        Await ExecuteProviderAsync(Async Function() As Task(Of Boolean)
                                       Await operation().ConfigureAwait(False)
                                       Return True
                                   End Function, cancellationToken, diagnosticCode, userMessageArabic).ConfigureAwait(False)
    End Function

End Class
