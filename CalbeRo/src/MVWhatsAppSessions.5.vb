' Two admin calls for one session: fetching a page of log entries and generating a new API key.
' Both follow the same path: validate the session id, send the request through _wasenderClient,
' read the body as text, reject a non-success status through CreateApiException, deserialize with
' Newtonsoft.Json, and then check the Success flag and the payload. An MVWhatsAppException is
' rethrown unchanged, and any other exception is wrapped as "code 99".
Imports System.Net.Http
Imports Newtonsoft.Json

Partial Public Class MVWhatsAppSessions

    ''' <summary>
    ''' Holt Log-Einträge einer Session
    ''' </summary>
    Public Async Function GetSessionLogsAsync(sessionId As Integer, Optional page As Integer = 1, Optional perPage As Integer = 20) As Task(Of MVWhatsAppSessionLogsPage)
        ValidateSessionId(sessionId)

        ' A page or page size of zero or less is rejected before any request is sent.
        If page <= 0 Then Throw New ArgumentException("Page muss größer 0 sein.", NameOf(page))
        If perPage <= 0 Then Throw New ArgumentException("PerPage muss größer 0 sein.", NameOf(perPage))

        Try
            ' The values are appended directly to the prefix, so sessionId 5, page 2 and perPage
            ' 20 give the prefix followed by "5/logs?page=2&per_page=20".
            Dim url As String = WHATSAPP_CONVERT_ADMIN_SESSIONS & sessionId.ToString() & "/logs?page=" & page.ToString() & "&per_page=" & perPage.ToString()

            Dim resp As HttpResponseMessage = Await _wasenderClient.GetAsync(url)

            ' The body is read before the status check so that it can be passed to
            ' CreateApiException on failure.
            Dim strContent As String = Await resp.Content.ReadAsStringAsync()

            If Not resp.IsSuccessStatusCode Then
                Throw CreateApiException("HTTP-Fehler", resp, strContent)
            End If

            Dim apiResponse As MVWhatsAppSessionLogsResponse = JsonConvert.DeserializeObject(Of MVWhatsAppSessionLogsResponse)(strContent)

            If apiResponse Is Nothing Then Throw New MVWhatsAppException("Antwort war nicht im erwarteten JSON-Format")

            If Not apiResponse.Success Then Throw New MVWhatsAppException(GetMessageOrDefault(apiResponse.Message, "Ungültige Antwort code 1"))

            If apiResponse.Data Is Nothing Then
                Throw New MVWhatsAppException("Ungültige Antwort code 2")
            End If

            ' A missing list is replaced with an empty one, so callers can iterate the entries
            ' without a null check.
            If apiResponse.Data.Data Is Nothing Then
                apiResponse.Data.Data = New List(Of MVWhatsAppSessionLog)()
            End If

            Return apiResponse.Data

        Catch ex As MVWhatsAppException
            ' Rethrowing here keeps this method's own errors from being wrapped as "code 99" by
            ' the general handler below.
            Throw
        Catch ex As Exception
            Throw New MVWhatsAppException("Ungültige Antwort code 99", ex)
        End Try
    End Function

    ''' <summary>
    ''' Generiert einen neuen API-Key für eine Session
    ''' </summary>
    Public Async Function RegenerateApiKeyAsync(sessionId As Integer) As Task(Of MVWhatsAppApiKeyResult)
        ValidateSessionId(sessionId)

        Try
            ' The request body is an empty JSON object.
            Dim response As HttpResponseMessage = Await _wasenderClient.PostStringAsync(WHATSAPP_CONVERT_ADMIN_SESSIONS & sessionId.ToString() & "/regenerate-key", "{}")
            Dim strContent As String = Await response.Content.ReadAsStringAsync()

            If Not response.IsSuccessStatusCode Then
                Throw CreateApiException("HTTP-Fehler", response, strContent)
            End If

            Dim apiResponse As MVWhatsAppApiKeyResponse = JsonConvert.DeserializeObject(Of MVWhatsAppApiKeyResponse)(strContent)

            If apiResponse Is Nothing Then Throw New MVWhatsAppException("Antwort war nicht im erwarteten JSON-Format")

            If Not apiResponse.Success Then
                Throw New MVWhatsAppException(GetMessageOrDefault(apiResponse.Message, "Ungültige Antwort code 3"))
            End If

            ' A blank key counts as a failure even when Success is true.
            If apiResponse.Data Is Nothing OrElse String.IsNullOrWhiteSpace(apiResponse.Data.ApiKey) Then Throw New MVWhatsAppException("Ungültige Antwort code 4")

            Dim result As New MVWhatsAppApiKeyResult()
            result.ApiKey = apiResponse.Data.ApiKey

            Return result
        Catch ex As MVWhatsAppException
            Throw
        Catch ex As Exception
            Throw New MVWhatsAppException("Ungültige Antwort code 99", ex)
        End Try
    End Function

End Class
