' Fetches WhatsApp sessions from a remote HTTP API through the shared _wasenderClient and turns
' the JSON replies into session objects. Both methods read the response body before checking the
' status, then deserialize the reply and check its Success flag. Errors the methods raise
' themselves pass through unchanged. Any other failure, such as a network or JSON parse error, is
' wrapped in an MVWhatsAppException with a generic message.
Imports System.Data.SQLite
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Newtonsoft.Json

Partial Public Class MVWhatsAppSessions

    ''' <summary>
    ''' Get a session by Id and confirm that the server returned the requested session,
    ''' that it has an ApiKey and a PhoneNumber, and that it is active.
    ''' </summary>
    Public Async Function GetVerifiedSessionAsync(sessionId As Integer) As Task(Of MVWhatsAppSession)
        ' This call sits outside the Try, so any exception it throws reaches the caller unwrapped.
        ValidateSessionId(sessionId)

        Try
            Dim response = Await _wasenderClient.GetAsync($"{GET_SESSION_ENDPOINT}{sessionId}")
            ' The body is read before the status check so that the error built below can include
            ' the server's reply text.
            Dim json = Await response.Content.ReadAsStringAsync()

            If Not response.IsSuccessStatusCode Then
                Throw CreateApiException("CalbeRo API Session Error", response, json)
            End If

            Dim mvSessionResponse = JsonConvert.DeserializeObject(Of MVWhatsAppSessionResponse)(json)

            ' A reply without Data is rejected before Success is checked, so a failure reply
            ' lacking Data gives this generic message rather than the server's own.
            If mvSessionResponse Is Nothing OrElse mvSessionResponse.Data Is Nothing Then
                Throw New MVWhatsAppException("MVWhatsAppSessionResponse Error: Unable to get a valid response.")
            End If

            If Not mvSessionResponse.Success Then
                Throw New MVWhatsAppException(GetMessageOrDefault(mvSessionResponse.Message, "CalbeRo Session API Error"))
            End If

            Dim session = mvSessionResponse.Data

            'Verify the returned session is the requested one.
            If Not (session.Id = sessionId) Then
                Throw New MVWhatsAppException("Session identity mismatch: the returned session is not the requested one.")
            End If

            ' A key made only of whitespace counts as missing, just like Nothing or an empty
            ' string.
            If String.IsNullOrWhiteSpace(session.ApiKey) Then
                Throw New MVWhatsAppException("Session identity is confirmed but session.ApiKey is missing")
            End If

            If String.IsNullOrWhiteSpace(session.PhoneNumber) Then
                Throw New MVWhatsAppException("Session identity is confirmed but session.Number is missing")
            End If

            'Content checks
            If Not String.Equals(session.Status, STATUS_ACTIVE, StringComparison.OrdinalIgnoreCase) Then
                ' The comparison ignores case, so "active" passes. A blank status is reported as
                ' UNKNOWN in the message.
                Throw New MVWhatsAppException("Session must be ACTIVE, current status is " & If(String.IsNullOrWhiteSpace(session.Status), "UNKNOWN", session.Status))
            End If

            Return session

        Catch ex As MVWhatsAppException
            ' Rethrowing keeps the specific messages from the checks above and stops them being
            ' wrapped by the general handler below.
            Throw
        Catch ex As Exception
            Throw New MVWhatsAppException("Cannot get a valid session.", ex)
        End Try
    End Function

    ''' <summary>
    ''' Get all sessions.
    ''' </summary>
    Public Async Function GetAllAsync() As Task(Of List(Of MVWhatsAppSession))
        Try
            Dim httpRequest = Await _wasenderClient.GetAsync($"{GET_SESSIONS_ENDPOINT}")
            Dim json = Await httpRequest.Content.ReadAsStringAsync()

            If Not httpRequest.IsSuccessStatusCode Then
                Throw CreateApiException("CalbeRo API Sessions Error", httpRequest, json)
            End If

            Dim mvSessionsResponse = JsonConvert.DeserializeObject(Of MVWhatsAppSessionsResponse)(json)

            If mvSessionsResponse Is Nothing Then
                Throw New MVWhatsAppException("MVWhatsAppSessionResponse Error: Unable to get a valid response.")
            End If

            If Not mvSessionsResponse.Success Then
                Throw New MVWhatsAppException(GetMessageOrDefault(mvSessionsResponse.Message, "CalbeRo Session API Error"))
            End If

            ' A successful reply with no Data becomes an empty list, so this path never returns
            ' Nothing.
            If mvSessionsResponse.Data Is Nothing Then
                Return New List(Of MVWhatsAppSession)
            Else
                Return mvSessionsResponse.Data
            End If
        Catch ex As MVWhatsAppException
            Throw
        Catch ex As Exception
            Throw New MVWhatsAppException("Cannot get a valid session.", ex)
        End Try


    End Function

End Class
