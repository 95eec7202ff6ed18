' Guards a WhatsApp session at the resource boundary: it reads the session's account id from the
' provider, normalizes it to PhoneE164, and checks the digits against the acquire and evaluate
' delegates, each of which returns Nothing to allow or a denial code. AuthorizeAsync runs seat
' check, identity read, acquire, then a full re-check through IsAuthorizedAsync. StartMonitoring
' runs that same re-check in a background loop until one revocation or disposal. A seat built with
' a beginOperation factory refuses direct use, so callers must obtain a bound instance through
' BeginOperation first.
Imports System.Threading
Imports System.Threading.Tasks

''' <summary>
''' Verifies the current WhatsApp seat at the resource boundary.
''' </summary>
Public NotInheritable Class VelratoWhatsAppResourceAuthorization

    ''' <summary>
    ''' Bounds one provider read; ReadPhoneAsync may make two reads, so a lookup can take about
    ''' twice this.
    ''' </summary>
    Private Shared ReadOnly IdentityReadTimeout As TimeSpan = TimeSpan.FromSeconds(10)
    ''' <summary>
    ''' Pause between monitor checks, counted after each check that still authorizes.
    ''' </summary>
    Private Shared ReadOnly IdentityPollInterval As TimeSpan = TimeSpan.FromSeconds(5)
    Private ReadOnly _provider As ISilaWhatsAppProvider
    ''' <summary>
    ''' Acquire and evaluate receive the phone without its leading '+' and return Nothing to allow
    ''' or a denial code to refuse.
    ''' </summary>
    Private ReadOnly _acquire As Func(Of String, String)
    Private ReadOnly _evaluate As Func(Of String, String)
    ''' <summary>
    ''' When set, EnsureCurrent always throws on this instance, so work has to run on the instance
    ''' the factory returns.
    ''' </summary>
    Private ReadOnly _beginOperation As Func(Of VelratoWhatsAppResourceAuthorization)
    ''' <summary>
    ''' Optional staleness probe; when Nothing, the seat never counts as stale.
    ''' </summary>
    Private ReadOnly _isCurrent As Func(Of Boolean)

    Public Sub New(provider As ISilaWhatsAppProvider, acquire As Func(Of String, String), evaluate As Func(Of String, String),
                   Optional beginOperation As Func(Of VelratoWhatsAppResourceAuthorization) = Nothing,
                   Optional isCurrent As Func(Of Boolean) = Nothing)
        If provider Is Nothing OrElse acquire Is Nothing OrElse evaluate Is Nothing Then Throw New ArgumentNullException("resourceAuthorization")
        _provider = provider
        _acquire = acquire
        _evaluate = evaluate
        _beginOperation = beginOperation
        _isCurrent = isCurrent
    End Sub

    ''' <summary>
    ''' Creates one validated session operation from this WhatsApp resource seat.
    ''' Configured seats refuse unbound callers explicitly.
    ''' </summary>
    Public Function BeginOperation() As VelratoWhatsAppResourceAuthorization
        ' Without a factory the seat serves as its own operation.
        Dim operation = If(_beginOperation Is Nothing, Me, _beginOperation.Invoke())
        If operation Is Nothing Then Throw New InvalidOperationException("WA_RESOURCE_SEAT_REQUIRED")
        ' The new operation is checked at once, so a stale instance, or one that itself has a
        ' factory, is refused before the caller gets it.
        operation.EnsureCurrent()
        Return operation
    End Function

    ''' <summary>
    ''' Refuses a stale WhatsApp session room immediately before infrastructure I/O.
    ''' Yielding seats always bind at their boundary.
    ''' </summary>
    Public Sub EnsureCurrent()
        ' A seat with a factory always fails here; any other seat fails only when isCurrent
        ' reports False.
        If _beginOperation IsNot Nothing OrElse
           (_isCurrent IsNot Nothing AndAlso Not _isCurrent.Invoke()) Then
            Throw New InvalidOperationException("WA_RESOURCE_SEAT_REQUIRED")
        End If
    End Sub

    ''' <summary>
    ''' Converts a WhatsApp chat or account id into canonical PhoneE164.
    ''' </summary>
    Friend Shared Function NormalizeAccountId(accountId As String) As String
        Dim value = (If(accountId, String.Empty)).Trim()
        Dim domainIndex = value.IndexOf("@"c)
        If domainIndex >= 0 Then
            Dim domain = value.Substring(domainIndex)
            ' Only these two exact, case-sensitive suffixes are accepted.
            If domain <> "@c.us" AndAlso domain <> "@s.whatsapp.net" Then
                Throw New InvalidOperationException("WA_RESOURCE_IDENTITY_REQUIRED")
            End If
            value = value.Substring(0, domainIndex)
            Dim deviceIndex = value.IndexOf(":"c)
            If deviceIndex >= 0 Then
                Dim device = value.Substring(deviceIndex + 1)
                If device.Length = 0 OrElse Not device.All(Function(ch) ch >= "0"c AndAlso ch <= "9"c) Then
                    Throw New InvalidOperationException("WA_RESOURCE_IDENTITY_REQUIRED")
                End If
                value = value.Substring(0, deviceIndex)
            End If
            If value.Length = 0 OrElse Not value.All(Function(ch) ch >= "0"c AndAlso ch <= "9"c) Then
                Throw New InvalidOperationException("WA_RESOURCE_IDENTITY_REQUIRED")
            End If
            value = "+" & value
        End If
        Try
            Return VelratoWhatsAppE164.Normalize(value)
        Catch ex As ArgumentException
            Throw New InvalidOperationException("WA_RESOURCE_IDENTITY_REQUIRED", ex)
        End Try
    End Function

    ''' <summary>
    ''' Used after IsAuthorizedAsync refused. When evaluate allows, for example because the refusal
    ''' came from an identity mismatch, or when it throws, the code falls back to "IDENTITY".
    ''' </summary>
    Private Function ResolveEvaluateDenial(phone As String) As String
        Try
            Return If(_evaluate.Invoke(phone.Substring(1)), "IDENTITY")
        Catch
            Return "IDENTITY"
        End Try
    End Function

    ''' <summary>
    ''' Any exception, including a stale seat, yields False. A non-blank phone is expected to start
    ''' with '+', which Substring(1) drops.
    ''' </summary>
    Public Function IsLocallyAuthorized(phone As String) As Boolean
        Try
            EnsureCurrent()
            Return Not String.IsNullOrWhiteSpace(phone) AndAlso
                   _evaluate.Invoke(phone.Substring(1)) Is Nothing
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Monitors the accepted session until disposal and raises one revocation
    ''' when the provider identity leaves the authorized PhoneE164.
    ''' </summary>
    Public Function StartMonitoring(key As String, phone As String, onRevoked As Action, cancellationToken As CancellationToken) As IDisposable
        ' IsAuthorizedAsync turns provider errors and timeouts into False, so those also trigger
        ' revocation unless the monitor is already cancelled.
        Return New IdentityMonitor(Function(token) IsAuthorizedAsync(key, phone, token), onRevoked, cancellationToken)
    End Function

    Private NotInheritable Class IdentityMonitor
        Implements IDisposable
        ''' <summary>
        ''' Serializes the revoke callback with Dispose, so no revoke can start once Dispose has set
        ''' _disposed.
        ''' </summary>
        Private ReadOnly _gate As New Object()
        Private ReadOnly _lifetime As CancellationTokenSource
        Private ReadOnly _watch As Task
        Private _disposed As Boolean
        Private _finished As Boolean
        Private _cancellationIssued As Boolean
        ''' <summary>
        ''' Holds the thread id while revoke runs, so Dispose called from inside the callback skips
        ''' waiting on the loop. Waiting there would never return. SyncLock is reentrant, so that
        ''' Dispose can still take the gate.
        ''' </summary>
        Private _callbackThread As Integer

        Public Sub New(check As Func(Of CancellationToken, Task(Of Boolean)), revoke As Action, cancellationToken As CancellationToken)
            ' Linked, so either the caller's token or Dispose stops the loop.
            _lifetime = CancellationTokenSource.CreateLinkedTokenSource(cancellationToken)
            _watch = Task.Run(Async Function()
                                  Try
                                      While Not _lifetime.IsCancellationRequested
                                          Dim authorized = Await check.Invoke(_lifetime.Token).ConfigureAwait(False)
                                          SyncLock _gate
                                              ' A check that completes after disposal or
                                              ' cancellation is dropped. This includes a False
                                              ' caused by cancellation itself.
                                              If _disposed OrElse _lifetime.IsCancellationRequested Then Exit While
                                              If Not authorized Then
                                                  _callbackThread = Environment.CurrentManagedThreadId
                                                  Try
                                                      ' Runs under the gate, at most once, and the loop
                                                      ' then ends.
                                                      revoke()
                                                  Finally
                                                      _callbackThread = 0
                                                  End Try
                                                  Exit While
                                              End If
                                          End SyncLock
                                          ' Cancellation during the delay throws
                                          ' OperationCanceledException, which the filtered Catch
                                          ' swallows.
                                          Await Task.Delay(IdentityPollInterval, _lifetime.Token).ConfigureAwait(False)
                                      End While
                                  Catch ex As OperationCanceledException When _lifetime.IsCancellationRequested
                                  Finally
                                      ' Whichever of loop end or Dispose comes second disposes the
                                      ' source. The loop disposes it only after Dispose has issued
                                      ' Cancel, so Cancel never runs on a disposed source.
                                      SyncLock _gate
                                          _finished = True
                                          If _disposed AndAlso _cancellationIssued Then _lifetime.Dispose()
                                      End SyncLock
                                  End Try
                              End Function)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dim ownCallback As Boolean
            SyncLock _gate
                ' A repeated Dispose does nothing.
                If _disposed Then Return
                _disposed = True
                If _finished Then
                    _lifetime.Dispose()
                    Return
                End If
                ' True only when Dispose runs inside revoke on the loop's own thread.
                ownCallback = _callbackThread = Thread.CurrentThread.ManagedThreadId
                _lifetime.Cancel()
                _cancellationIssued = True
                If _finished Then _lifetime.Dispose()
            End SyncLock
            ' Waits until the loop has ended, so no check outlives Dispose. An exception thrown by
            ' revoke resurfaces here.
            If Not ownCallback Then _watch.GetAwaiter().GetResult()
        End Sub
    End Class

    ''' <summary>
    ''' Retries once, and only after a TimeoutException. Cancellation and other errors propagate.
    ''' </summary>
    Private Async Function ReadPhoneAsync(key As String, cancellationToken As CancellationToken) As Task(Of String)
        Dim timedOut As Boolean = False
        Try
            Return Await ReadPhoneOnceAsync(key, cancellationToken).ConfigureAwait(False)
        Catch ex As TimeoutException
            timedOut = True
        End Try
        If timedOut Then
            Return Await ReadPhoneOnceAsync(key, cancellationToken).ConfigureAwait(False)
        End If
        Return Nothing
    End Function

    Private Async Function ReadPhoneOnceAsync(key As String, cancellationToken As CancellationToken) As Task(Of String)
        ' Without the administration interface the provider cannot report the session identity, so
        ' the read is refused.
        Dim administration = TryCast(_provider, ISilaWhatsAppSessionAdministrationProvider)
        If administration Is Nothing OrElse String.IsNullOrWhiteSpace(key) Then
            Throw New InvalidOperationException("WA_RESOURCE_IDENTITY_REQUIRED")
        End If

        ' One guard cancels both the provider read and the timer.
        Using guard = CancellationTokenSource.CreateLinkedTokenSource(cancellationToken)
            Dim identityRead = administration.GetSessionUserInfoAsync(key, guard.Token)
            Dim timeout = Task.Delay(IdentityReadTimeout, guard.Token)
            Dim finished = Await Task.WhenAny(identityRead, timeout).ConfigureAwait(False)
            ' Reached when the timer completes or is cancelled by the caller's token before the
            ' read finishes.
            If Not ReferenceEquals(finished, identityRead) Then
                guard.Cancel()
                ' Observes the abandoned read's fault so it is not left unobserved. The
                ' continuation runs only if that read faults.
                DirectCast(identityRead, Task).ContinueWith(Sub(failed As Task)
                                                                Dim unused = failed.Exception
                                                            End Sub,
                                                            CancellationToken.None,
                                                            TaskContinuationOptions.NotOnRanToCompletion Or
                                                            TaskContinuationOptions.NotOnCanceled Or
                                                            TaskContinuationOptions.ExecuteSynchronously,
                                                            TaskScheduler.Default)
                ' Caller cancellation surfaces as cancellation rather than a timeout, so
                ' ReadPhoneAsync does not retry.
                cancellationToken.ThrowIfCancellationRequested()
                Throw New TimeoutException("WA_RESOURCE_IDENTITY_UNAVAILABLE")
            End If
            Dim info = Await identityRead.ConfigureAwait(False)
            cancellationToken.ThrowIfCancellationRequested()
            ' A missing info or Id reaches NormalizeAccountId as an empty string.
            Return NormalizeAccountId(info?.Id)
        End Using
    End Function

    ''' <summary>
    ''' Verifies the seat and evaluates the mandatory deny list before processing.
    ''' </summary>
    Public Async Function AuthorizeAsync(key As String, cancellationToken As CancellationToken) As Task(Of String)
        ' The seat is checked before and after the await because it can go stale during the read.
        EnsureCurrent()
        Dim phone As String = Await ReadPhoneAsync(key, cancellationToken).ConfigureAwait(False)

        EnsureCurrent()
        ' A denial code from acquire becomes the refusal exception's code.
        Dim denial As String = _acquire.Invoke(phone.Substring(1))
        If denial IsNot Nothing Then Throw New VelratoWhatsAppSeatRefusedException(denial)

        cancellationToken.ThrowIfCancellationRequested()

        ' Reads the identity again and runs evaluate. If the account changed between the two
        ' reads, the refusal carries evaluate's code or "IDENTITY".
        If Not Await IsAuthorizedAsync(key, phone, cancellationToken).ConfigureAwait(False) Then
            Throw New VelratoWhatsAppSeatRefusedException(ResolveEvaluateDenial(phone))
        End If
        Return phone
    End Function

    ''' <summary>
    ''' True only when the seat is current, evaluate allows, and a fresh read equals phone
    ''' ordinally; any exception gives False.
    ''' </summary>
    Public Async Function IsAuthorizedAsync(key As String, phone As String, cancellationToken As CancellationToken) As Task(Of Boolean)
        Try
            If Not IsLocallyAuthorized(phone) Then Return False
            Dim current As String = Await ReadPhoneAsync(key, cancellationToken).ConfigureAwait(False)
            Return String.Equals(current, phone, StringComparison.Ordinal) AndAlso _evaluate.Invoke(phone.Substring(1)) Is Nothing
        Catch
            Return False
        End Try
    End Function
End Class
