' Polls a session's status until the server reports it as connected or expired, and fetches a
' session's QR code over HTTP, unwrapping the JSON envelope the server returns. The wait loop
' calls GetStatusAsync repeatedly with a delay between calls, while the QR method calls the shared
' _wasenderClient directly. Both methods let MVWhatsAppException pass through unchanged and wrap
' other unexpected errors in one, with the original as the inner exception.
Imports System.Data.SQLite
Imports System.Net.Http
Imports Newtonsoft.Json

Partial Public Class MVWhatsAppSessions

    ''' <summary>
    ''' Waits until the session connection process reaches a final state.
    ''' </summary>
    ''' <param name="sessionId">CalbeRo session identifier.</param>
    ''' <param name="timeoutSeconds">Maximum wait time in seconds.</param>
    ''' <param name="pollingIntervalMilliseconds">Polling interval in milliseconds.</param>
    ''' <param name="cancellationToken">Cancellation token.</param>
    ''' <param name="statusChanged">Optional callback invoked when the status changes.</param>
    ''' <returns>The last status returned by the server.</returns>
    Public Async Function WaitForConnectionAsync(sessionId As Integer,
                                                 Optional timeoutSeconds As Integer = 120,
                                                 Optional pollingIntervalMilliseconds As Integer = 2000,
                                                 Optional cancellationToken As Threading.CancellationToken = Nothing,
                                                 Optional statusChanged As Action(Of MVWhatsAppSessionStatus) = Nothing) As Task(Of MVWhatsAppSessionStatus)
        ' Basic validations for the session identifier and timeout.
        ValidateSessionId(sessionId)
        If timeoutSeconds <= 0 Then
            Throw New ArgumentException("The timeout must be greater than zero.", "timeoutSeconds")
        End If
        ' A zero interval would make Task.Delay return at once, so the loop would query the server
        ' without pausing.
        If pollingIntervalMilliseconds <= 0 Then
            Throw New ArgumentException("The polling interval must be greater than zero.", "pollingIntervalMilliseconds")
        End If
        ' This is the start time for the timeout, and it uses UTC so local clock shifts do not
        ' change the elapsed time. Elapsed time includes the time spent inside GetStatusAsync, not
        ' just the delays.
        Dim junto As DateTime = DateTime.UtcNow
        ' Starting at Nothing makes the first non-Nothing status count as a change, so the
        ' callback fires on the first poll.
        Dim lastStatusMessage As String = Nothing
        Try
            While True
                ' Stops the waiting process when the caller requests cancellation.
                cancellationToken.ThrowIfCancellationRequested()
                ' The cancellation token is not passed here, so cancellation is only seen between
                ' polls and during the delay.
                Dim status As MVWhatsAppSessionStatus = Await Me.GetStatusAsync(sessionId)
                If status Is Nothing Then
                    Throw New MVWhatsAppException("The server did not return the session status.")
                End If
                ' Notifies the caller when the status has changed.
                If Not String.Equals(lastStatusMessage, status.Status, StringComparison.OrdinalIgnoreCase) Then
                    lastStatusMessage = status.Status
                    If statusChanged IsNot Nothing Then
                        statusChanged.Invoke(status)
                    End If
                End If
                ' The loop ends when the server reports a final status.
                Dim Fin As Boolean = String.Equals(status.Status, "connected", StringComparison.OrdinalIgnoreCase)
                If Fin Then
                    Return status
                End If
                ' An expired session is returned rather than thrown, so callers must inspect
                ' Status to tell it apart from a connected one.
                If String.Equals(status.Status, "expired", StringComparison.OrdinalIgnoreCase) Then
                    Return status
                End If
                Dim espera As TimeSpan = DateTime.UtcNow - junto
                ' The check runs only after a poll. With a 120 s timeout and 2000 ms interval, a
                ' check at 119.9 s passes, the next poll runs near 121.9 s, and a connected result
                ' then is still returned.
                If espera.TotalSeconds >= timeoutSeconds Then
                    Throw New TimeoutException("The session was not connected within the allowed time.")
                End If
                ' When cancelled, the delay throws TaskCanceledException, an
                ' OperationCanceledException, which the first catch rethrows.
                Await Task.Delay(pollingIntervalMilliseconds, cancellationToken)
            End While
        Catch ex As OperationCanceledException
            ' These rethrowing catches must stay above the general catch so cancellation, timeout
            ' and API errors reach the caller unwrapped.
            Throw
        Catch ex As MVWhatsAppException
            Throw
        Catch ex As TimeoutException
            Throw
        Catch ex As Exception
            Throw New MVWhatsAppException("An error occurred while waiting for the session connection.", ex)
        End Try
    End Function

    Public Async Function GetQRCodeAsync(sessionId As Integer) As Task(Of MVWhatsAppQRCode)
        ValidateSessionId(sessionId)
        Try
            Dim response As HttpResponseMessage = Await _wasenderClient.GetAsync("/session/" & sessionId.ToString() & "/qr-code")
            ' The body is read before the status check so CreateApiException can include the
            ' server's error text.
            Dim envelopeText As String = Await response.Content.ReadAsStringAsync()
            If Not response.IsSuccessStatusCode Then Throw CreateApiException("The QR code could not be retrieved.", response, envelopeText)
            Dim envelope As MVWhatsAppQRCodeResponse = JsonConvert.DeserializeObject(Of MVWhatsAppQRCodeResponse)(envelopeText)
            If envelope Is Nothing Then Throw New MVWhatsAppException("The server returned an empty response.")
            ' A 2xx response can still report failure inside the envelope.
            If Not envelope.Success Then Throw New MVWhatsAppException(GetMessageOrDefault(envelope.Message, "The QR code could not be retrieved."))
            If envelope.Data Is Nothing Then Throw New MVWhatsAppException("The server did not return QR code data.")
            Return envelope.Data
        Catch ex As MVWhatsAppException
            Throw
        Catch ex As Exception
            ' This also covers JSON parse failures and network errors from GetAsync.
            Throw New MVWhatsAppException("An error occurred while retrieving the QR code.", ex)
        End Try
    End Function
End Class
