' Wraps the vendor client behind the gateway interface, turning its session and messaging results
' into the program's own record types. GetShared hands out one gateway per trimmed access token,
' keyed by a SHA-256 hex digest of that token and guarded by a shared lock. Each public method
' checks the cancellation token, starts the vendor call and maps the result, with null or
' mismatched replies either passed back as null or empty or raised as coded
' InvalidOperationException messages. Only the QR-code read can stop waiting once the call is
' running; it abandons the vendor task and observes any later fault.
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports CalbeRo

Friend NotInheritable Class SilaCalbeRoGateway
    Implements ISilaCalbeRoGateway

    ''' <summary>
    ''' One vendor client per gateway, built from the trimmed token and reused by every call on this
    ''' instance.
    ''' </summary>
    Private ReadOnly _client As MVWhatsAppClient
    ''' <summary>
    ''' Set once in the constructor from ResolveAccountScope, either the caller's validated scope or
    ''' the token digest.
    ''' </summary>
    Private ReadOnly _accountScope As String
    ''' <summary>
    ''' Lock object serializing every lookup and insert on SharedInstances, so concurrent callers
    ''' with the same token end up with a single instance.
    ''' </summary>
    Private Shared ReadOnly SharedSync As New Object()
    ''' <summary>
    ''' Registry of shared gateways keyed by the token digest, compared ordinally. No code here
    ''' removes entries, so an instance lives as long as the process.
    ''' </summary>
    Private Shared ReadOnly SharedInstances As New Dictionary(Of String, SilaCalbeRoGateway)(StringComparer.Ordinal)

    Public ReadOnly Property AccountScope As String Implements ISilaCalbeRoGateway.AccountScope
        Get
            Return _accountScope
        End Get
    End Property

    ''' <summary>
    ''' Trims the token before hashing, so "abc" and " abc " map to the same key and the same
    ''' instance. The key is always the digest, never the explicit scope. A later call with a
    ''' different explicit scope therefore gets back the instance created first, carrying its first
    ''' scope.
    ''' </summary>
    Friend Shared Function GetShared(personalAccessToken As String, Optional explicitAccountScope As String = Nothing) As SilaCalbeRoGateway
        If String.IsNullOrWhiteSpace(personalAccessToken) Then
            Throw New ArgumentException("Personal access token is required.", "personalAccessToken")
        End If

        Dim normalizedToken = personalAccessToken.Trim()
        ' Hashing and scope validation run outside the lock to keep the locked section short. An
        ' invalid explicit scope throws here even when a cached instance already exists.
        Dim sharedKey = ComputeAccountScope(normalizedToken)
        Dim resolvedScope = ResolveAccountScope(normalizedToken, explicitAccountScope)
        SyncLock SharedSync
            Dim instance As SilaCalbeRoGateway = Nothing
            ' The check and the add happen inside one lock, so two threads cannot both miss and
            ' then add the same key.
            If Not SharedInstances.TryGetValue(sharedKey, instance) Then
                instance = New SilaCalbeRoGateway(normalizedToken, resolvedScope)
                SharedInstances.Add(sharedKey, instance)
            End If

            Return instance
        End SyncLock
    End Function

    ''' <summary>
    ''' Private so instances come only through GetShared and its registry. The token is checked and
    ''' trimmed again here, which keeps the client's token normalized whatever the caller passes.
    ''' </summary>
    Private Sub New(personalAccessToken As String, scope As String)
        If String.IsNullOrWhiteSpace(personalAccessToken) Then
            Throw New ArgumentException("Personal access token is required.", "personalAccessToken")
        End If

        _accountScope = scope
        _client = New MVWhatsAppClient(personalAccessToken.Trim())
    End Sub

    Public Function RestartSessionAsync(sessionId As Integer, cancellationToken As CancellationToken) As Task Implements ISilaCalbeRoGateway.RestartSessionAsync
        ' The token is checked only before the restart starts. The vendor call does not receive
        ' it, so cancelling later does not stop the restart.
        Return AwaitVendorTaskAsync(Function() _client.Sessions.RestartAsync(sessionId), cancellationToken)
    End Function

    ''' <summary>
    ''' Null in gives null out, which lets ListSessionsAsync and the update and create methods pass
    ''' null vendor replies straight through.
    ''' </summary>
    Private Shared Function ToRecord(session As MVWhatsAppSession) As SilaMicroVisionSessionRecord
        If session Is Nothing Then
            Return Nothing
        End If

        Return New SilaMicroVisionSessionRecord With {
            .Id = session.Id,
            .Name = session.Name,
            .PhoneNumber = session.PhoneNumber,
            .Status = session.Status,
            .ApiKey = session.ApiKey
        }
    End Function

    Private Shared Function ToMessage(message As MVWhatsAppMessage) As SilaMicroVisionMessageRecord
        If message Is Nothing Then
            Return Nothing
        End If

        Return New SilaMicroVisionMessageRecord With {
            .MessageId = message.MsgId.ToString(Globalization.CultureInfo.InvariantCulture),
            .Jid = message.Jid,
            .Status = message.Status
        }
    End Function

    ''' <summary>
    ''' The combined options let the continuation run only when the task faults. Reading Exception
    ''' marks the fault as observed, so a task nobody awaits any longer does not raise an
    ''' unobserved-task-exception event when it is collected.
    ''' </summary>
    Private Shared Sub ObserveAbandonedReadOnlyVendorTask(Of T)(vendorTask As Task(Of T))
        DirectCast(vendorTask, Task).ContinueWith(
            Sub(faulted As Task)
                Dim ignored = faulted.Exception
            End Sub,
            CancellationToken.None,
            TaskContinuationOptions.NotOnRanToCompletion Or
            TaskContinuationOptions.NotOnCanceled Or
            TaskContinuationOptions.ExecuteSynchronously,
            TaskScheduler.Default)
    End Sub

    ''' <summary>
    ''' The 32-byte SHA-256 of the UTF-8 token becomes "AB-12-..." from BitConverter, 95 characters
    ''' including 31 dashes. Stripping the dashes and lowercasing gives a 64-character hex string.
    ''' </summary>
    Private Shared Function ComputeAccountScope(personalAccessToken As String) As String
        Using sha As SHA256 = SHA256.Create()
            Return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(personalAccessToken))).Replace("-", String.Empty).ToLowerInvariant()
        End Using
    End Function

    ''' <summary>
    ''' A blank explicit scope falls back to the trimmed token's digest. Otherwise the trimmed scope
    ''' is returned as given.
    ''' </summary>
    Friend Shared Function ResolveAccountScope(
        personalAccessToken As String,
        explicitAccountScope As String
    ) As String
        If String.IsNullOrWhiteSpace(personalAccessToken) Then
            Throw New ArgumentException("Personal access token is required.", "personalAccessToken")
        End If

        If String.IsNullOrWhiteSpace(explicitAccountScope) Then
            Return ComputeAccountScope(personalAccessToken.Trim())
        End If

        Dim normalizedScope = explicitAccountScope.Trim()
        ' Rejects more than 128 characters or any character outside letters, digits, dot,
        ' underscore and hyphen. For example " team-a " passes as "team-a", while "team a" throws.
        ' \A and \z anchor the whole string, so even a trailing newline fails. The message
        ' mentions characters even when length is the cause.
        If normalizedScope.Length > 128 OrElse
           Not Regex.IsMatch(normalizedScope, "\A[A-Za-z0-9._-]+\z", RegexOptions.CultureInvariant) Then
            Throw New ArgumentException("Account scope contains unsupported characters.", "explicitAccountScope")
        End If

        Return normalizedScope
    End Function

    Public Async Function ListSessionsAsync(
        cancellationToken As CancellationToken
    ) As Task(Of IList(Of SilaMicroVisionSessionRecord)) Implements ISilaCalbeRoGateway.ListSessionsAsync
        Dim sessions = Await AwaitVendorAsync(Function() _client.Sessions.GetAllAsync(), cancellationToken).ConfigureAwait(False)
        Dim result As New List(Of SilaMicroVisionSessionRecord)()
        ' A null session list from the vendor becomes an empty list rather than null.
        If sessions Is Nothing Then Return result

        For Each session In sessions
            ' Null entries are kept as null records, so the result has the same count as the
            ' vendor list.
            result.Add(ToRecord(session))
        Next

        Return result
    End Function

    Public Async Function ConnectSessionAsync(sessionId As Integer, cancellationToken As CancellationToken) As Task(Of SilaMicroVisionConnectionRecord) Implements ISilaCalbeRoGateway.ConnectSessionAsync
        Dim connection = Await AwaitVendorAsync(Function() _client.Sessions.ConnectAsync(sessionId), cancellationToken).ConfigureAwait(False)
        ' A null vendor reply yields null rather than a record with empty fields.
        If connection Is Nothing Then Return Nothing

        Return New SilaMicroVisionConnectionRecord With {
            .Status = connection.Status,
            .QrPayload = connection.QRCode
        }
    End Function

    Public Async Function GetQrCodeAsync(sessionId As Integer, cancellationToken As CancellationToken) As Task(Of String) Implements ISilaCalbeRoGateway.GetQrCodeAsync
        ' The vendor call in the next line starts as soon as its argument is evaluated, so this
        ' check is what keeps an already-cancelled request from issuing it.
        cancellationToken.ThrowIfCancellationRequested()
        ' Unlike the other reads, this one stops waiting when the token fires. The vendor request
        ' is left running.
        Dim qrCode = Await AwaitCancelableReadOnlyVendorAsync(_client.Sessions.GetQRCodeAsync(sessionId), cancellationToken).ConfigureAwait(False)
        Return qrCode?.QRCode
    End Function

    Public Async Function GetStatusAsync(sessionId As Integer, cancellationToken As CancellationToken) As Task(Of String) Implements ISilaCalbeRoGateway.GetStatusAsync
        Dim status = Await AwaitVendorAsync(Function() _client.Sessions.GetStatusAsync(sessionId), cancellationToken).ConfigureAwait(False)
        Return status?.Status
    End Function

    Public Async Function VerifyConnectedSessionAsync(
        sessionId As Integer,
        cancellationToken As CancellationToken
    ) As Task Implements ISilaCalbeRoGateway.VerifyConnectedSessionAsync
        Dim verifiedSession = Await AwaitVendorAsync(
            Function() _client.Sessions.GetVerifiedSessionAsync(sessionId),
            cancellationToken).ConfigureAwait(False)
        ' A reply for a different session id counts as invalid, the same as no reply.
        If verifiedSession Is Nothing OrElse verifiedSession.Id <> sessionId Then
            Throw New InvalidOperationException("WA_SESSION_RESPONSE_INVALID")
        End If
    End Function

    Public Async Function ResolveSessionIdAsync(
        sessionApiKey As String,
        cancellationToken As CancellationToken
    ) As Task(Of Integer) Implements ISilaCalbeRoGateway.ResolveSessionIdAsync
        Dim sessions = Await AwaitVendorAsync(
            Function() _client.Sessions.GetAllAsync(),
            cancellationToken).ConfigureAwait(False)
        ' Zero means no session carries the key. It is returned both for a null list and for no
        ' match.
        Dim resolvedSessionId = 0
        If sessions Is Nothing Then Return resolvedSessionId

        For Each session In sessions
            If session IsNot Nothing AndAlso String.Equals(session.ApiKey, sessionApiKey, StringComparison.Ordinal) Then
                ' Several entries with the same id are allowed; a match on a second, different id
                ' throws. For example, ids 5 and 5 return 5, while 5 then 7 throws.
                If resolvedSessionId <> 0 AndAlso resolvedSessionId <> session.Id Then
                    Throw New InvalidOperationException("WA_SESSION_CREDENTIAL_AMBIGUOUS")
                End If
                resolvedSessionId = session.Id
            End If
        Next

        Return resolvedSessionId
    End Function

    Public Async Function GetSessionApiKeyAsync(
        sessionId As Integer,
        cancellationToken As CancellationToken
    ) As Task(Of String) Implements ISilaCalbeRoGateway.GetSessionApiKeyAsync
        Dim session = Await AwaitVendorAsync(
            Function() _client.Sessions.GetAsync(sessionId),
            cancellationToken).ConfigureAwait(False)
        ' A missing session or one whose id differs yields null instead of throwing.
        If session Is Nothing OrElse session.Id <> sessionId Then Return Nothing

        Return session.ApiKey
    End Function

    Public Async Function DisconnectSessionAsync(sessionId As Integer, cancellationToken As CancellationToken) As Task(Of String) Implements ISilaCalbeRoGateway.DisconnectSessionAsync
        Await AwaitVendorTaskAsync(Function() _client.Sessions.DisconnectAsync(sessionId), cancellationToken).ConfigureAwait(False)
        ' The fixed text is returned whenever the vendor call completes without an exception; the
        ' vendor result is not read.
        Return "disconnected"
    End Function

    Public Async Function UpdateSessionAsync(sessionId As Integer, request As SilaWhatsAppSessionUpdateRequest, cancellationToken As CancellationToken) As Task(Of SilaMicroVisionSessionRecord) Implements ISilaCalbeRoGateway.UpdateSessionAsync
        ' Copies every request field onto the vendor options.
        Dim options = New MVWhatsAppSessionOptions With {
            .Name = request.Name,
            .PhoneNumber = request.PhoneNumber,
            .AccountProtection = request.AccountProtection,
            .LogMessages = request.LogMessages,
            .ReadIncomingMessages = request.ReadIncomingMessages,
            .AutoRejectCalls = request.AutoRejectCalls,
            .IgnoreGroups = request.IgnoreGroups,
            .IgnoreChannels = request.IgnoreChannels,
            .IgnoreBroadcasts = request.IgnoreBroadcasts,
            .ProxyUrl = request.ProxyUrl,
            .AlwaysOnline = request.AlwaysOnline,
            .WebhookUrl = request.WebhookUrl,
            .WebhookEnabled = request.WebhookEnabled,
            .WebhookEvents = If(request.WebhookEvents Is Nothing, Nothing, New List(Of String)(request.WebhookEvents))
        }
        Dim session = Await AwaitVendorAsync(Function() _client.Sessions.UpdateAsync(sessionId, options), cancellationToken).ConfigureAwait(False)
        Return ToRecord(session)
    End Function

    Public Async Function GetUserInfoAsync(sessionId As Integer, cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSessionUserInfo) Implements ISilaCalbeRoGateway.GetUserInfoAsync
        Dim userInfo = Await AwaitVendorAsync(Function() _client.Sessions.GetUserInfoAsync(sessionId), cancellationToken).ConfigureAwait(False)
        ' Unlike GetStatusAsync, a null reply here throws instead of returning null.
        If userInfo Is Nothing Then Throw New InvalidOperationException("WA_SESSION_RESPONSE_INVALID")
        Return New SilaWhatsAppSessionUserInfo With {
            .Id = userInfo.Id,
            .Name = userInfo.Name,
            .Lid = userInfo.Lid
        }
    End Function

    Public Async Function GetSessionLogsAsync(sessionId As Integer, page As Integer, perPage As Integer, cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSessionLogPage) Implements ISilaCalbeRoGateway.GetSessionLogsAsync
        Dim logsPage = Await AwaitVendorAsync(Function() _client.Sessions.GetSessionLogsAsync(sessionId, page, perPage), cancellationToken).ConfigureAwait(False)
        If logsPage Is Nothing Then Throw New InvalidOperationException("WA_SESSION_RESPONSE_INVALID")

        Dim items As New List(Of SilaWhatsAppSessionLogEntry)()
        If logsPage.Data IsNot Nothing Then
            For Each log In logsPage.Data
                ' Null log entries are dropped, so Items can hold fewer entries than the vendor
                ' page even though Total is copied as reported.
                If log Is Nothing Then Continue For
                items.Add(New SilaWhatsAppSessionLogEntry With {
                    .Id = log.Id,
                    .WhatsAppSessionId = log.WhatsAppSessionId,
                    .EventType = log.EventType,
                    .Status = log.Status,
                    .OccurredAt = If(log.OccurredAt Is Nothing, DateTimeOffset.MinValue, New DateTimeOffset(DateTime.SpecifyKind(log.OccurredAt.Value, DateTimeKind.Utc)))
                })
            Next
        End If

        Return New SilaWhatsAppSessionLogPage With {
            .CurrentPage = logsPage.CurrentPage,
            .LastPage = logsPage.LastPage,
            .PerPage = logsPage.PerPage,
            .Total = logsPage.Total,
            .Items = items
        }
    End Function

    Public Async Function RegenerateApiKeyAsync(sessionId As Integer, cancellationToken As CancellationToken) As Task Implements ISilaCalbeRoGateway.RegenerateApiKeyAsync
        Dim result = Await AwaitVendorAsync(Function() _client.Sessions.RegenerateApiKeyAsync(sessionId), cancellationToken).ConfigureAwait(False)
        ' The new key is only checked for presence and then discarded; callers needing it read it
        ' again, for example through GetSessionApiKeyAsync.
        If result Is Nothing OrElse String.IsNullOrWhiteSpace(result.ApiKey) Then Throw New InvalidOperationException("WA_SESSION_RESPONSE_INVALID")
    End Function

    Public Async Function SendTextAsync(sessionId As Integer, recipientE164 As String, text As String, cancellationToken As CancellationToken) As Task(Of SilaMicroVisionMessageRecord) Implements ISilaCalbeRoGateway.SendTextAsync
        Dim message = Await AwaitVendorAsync(Function() _client.Messaging.SendTextAsync(sessionId, recipientE164, text), cancellationToken).ConfigureAwait(False)
        Return ToMessage(message)
    End Function

    Public Async Function SendImageUrlAsync(sessionId As Integer, recipientE164 As String, url As String, text As String, cancellationToken As CancellationToken) As Task(Of SilaMicroVisionMessageRecord) Implements ISilaCalbeRoGateway.SendImageUrlAsync
        Dim message = Await AwaitVendorAsync(Function() _client.Messaging.SendImageUrlAsync(sessionId, recipientE164, url, text), cancellationToken).ConfigureAwait(False)
        Return ToMessage(message)
    End Function

    Public Async Function SendDocumentUrlAsync(sessionId As Integer, recipientE164 As String, url As String, text As String, fileName As String, cancellationToken As CancellationToken) As Task(Of SilaMicroVisionMessageRecord) Implements ISilaCalbeRoGateway.SendDocumentUrlAsync
        Dim message = Await AwaitVendorAsync(Function() _client.Messaging.SendDocumentUrlAsync(sessionId, recipientE164, url, text, fileName), cancellationToken).ConfigureAwait(False)
        Return ToMessage(message)
    End Function

    Public Async Function SendVideoUrlAsync(sessionId As Integer, recipientE164 As String, url As String, text As String, cancellationToken As CancellationToken) As Task(Of SilaMicroVisionMessageRecord) Implements ISilaCalbeRoGateway.SendVideoUrlAsync
        ' Unlike the image and document calls, the vendor methods for video, audio and sticker
        ' have no "Url" in their names, but each receives the same url argument.
        Dim message = Await AwaitVendorAsync(Function() _client.Messaging.SendVideoAsync(sessionId, recipientE164, url, text), cancellationToken).ConfigureAwait(False)
        Return ToMessage(message)
    End Function

    Public Async Function SendAudioUrlAsync(sessionId As Integer, recipientE164 As String, url As String, cancellationToken As CancellationToken) As Task(Of SilaMicroVisionMessageRecord) Implements ISilaCalbeRoGateway.SendAudioUrlAsync
        Dim message = Await AwaitVendorAsync(Function() _client.Messaging.SendAudioAsync(sessionId, recipientE164, url), cancellationToken).ConfigureAwait(False)
        Return ToMessage(message)
    End Function

    Public Async Function SendStickerUrlAsync(sessionId As Integer, recipientE164 As String, url As String, cancellationToken As CancellationToken) As Task(Of SilaMicroVisionMessageRecord) Implements ISilaCalbeRoGateway.SendStickerUrlAsync
        Dim message = Await AwaitVendorAsync(Function() _client.Messaging.SendStickerAsync(sessionId, recipientE164, url), cancellationToken).ConfigureAwait(False)
        Return ToMessage(message)
    End Function

    ''' <summary>
    ''' Checks cancellation once and then awaits the vendor call without the token, so a call
    ''' already started always runs to completion or fault. ConfigureAwait(False) avoids returning
    ''' to a captured context.
    ''' </summary>
    Private Shared Async Function AwaitVendorAsync(Of T)(operation As Func(Of Task(Of T)), cancellationToken As CancellationToken) As Task(Of T)
        cancellationToken.ThrowIfCancellationRequested()
        Return Await operation().ConfigureAwait(False)
    End Function

    ''' <summary>
    ''' A null task throws at once rather than hanging or failing inside WhenAny.
    ''' </summary>
    Friend Shared Async Function AwaitCancelableReadOnlyVendorAsync(Of T)(vendorTask As Task(Of T), cancellationToken As CancellationToken) As Task(Of T)
        If vendorTask Is Nothing Then
            Throw New InvalidOperationException("WA_VENDOR_TASK_INVALID")
        End If

        cancellationToken.ThrowIfCancellationRequested()
        ' A token that can never fire would leave the delay below pending forever, so the vendor
        ' task is awaited directly.
        If Not cancellationToken.CanBeCanceled Then
            Return Await vendorTask.ConfigureAwait(False)
        End If

        ' The infinite delay finishes only when the token is cancelled, which makes it a
        ' cancellation signal that WhenAny can race against the vendor task.
        Dim cancellationTimeout = Task.Delay(Timeout.Infinite, cancellationToken)
        Dim completedTask = Await Task.WhenAny(vendorTask, cancellationTimeout).ConfigureAwait(False)
        ' The delay won the race: the vendor task is handed to the fault observer and the method
        ' throws OperationCanceledException. The explicit throw covers the case where the token's
        ' check does not fire.
        If Not ReferenceEquals(completedTask, vendorTask) Then
            ObserveAbandonedReadOnlyVendorTask(vendorTask)
            cancellationToken.ThrowIfCancellationRequested()
            Throw New OperationCanceledException(cancellationToken)
        End If

        ' Awaiting the completed task returns its result or rethrows its own exception or
        ' cancellation.
        Return Await vendorTask.ConfigureAwait(False)
    End Function

    ''' <summary>
    ''' Same check-then-await pattern as AwaitVendorAsync, for vendor calls that return no value.
    ''' </summary>
    Private Shared Async Function AwaitVendorTaskAsync(operation As Func(Of Task), cancellationToken As CancellationToken) As Task
        cancellationToken.ThrowIfCancellationRequested()
        Await operation().ConfigureAwait(False)
    End Function

    Public Async Function CreateSessionAsync(request As VelratoWhatsAppSessionCreateRequest, cancellationToken As CancellationToken) As Task(Of SilaMicroVisionSessionRecord) Implements ISilaCalbeRoGateway.CreateSessionAsync
        ' New sessions always have AccountProtection set to true. Every other option keeps the
        ' default from MVWhatsAppSessionOptions.
        Dim options = New MVWhatsAppSessionOptions With {
            .Name = request.Name,
            .PhoneNumber = request.PhoneNumber,
            .AccountProtection = True
        }
        Dim session = Await AwaitVendorAsync(Function() _client.Sessions.CreateAsync(options), cancellationToken).ConfigureAwait(False)
        Return ToRecord(session)
    End Function

End Class
