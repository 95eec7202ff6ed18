' Fetches the user information tied to a stored session by loading the session, calling the
' userinfo endpoint with that session's API key, and unwrapping the JSON success/data envelope.
' Every failure leaves as MVWhatsAppException: its own checks throw one directly, and any other
' exception is wrapped with the original kept as the inner exception.
Imports Newtonsoft.Json
Imports System.Net.Http

Partial Public Class MVWhatsAppSessions


#Region "User Info"

    ''' <summary>
    ''' Get user information (user ID, name) for a session
    ''' </summary>
    Public Async Function GetUserInfoAsync(sessionId As Integer) As Task(Of MVWhatsAppUserInfo)
        ValidateSessionId(sessionId)
        Try
            ' A missing session or blank key stops the call before any HTTP request is sent.
            Dim session = Await GetAsync(sessionId)
            If session Is Nothing Then
                Throw New MVWhatsAppException("Session not found")
            End If
            If String.IsNullOrWhiteSpace(session.ApiKey) Then
                Throw New MVWhatsAppException("ApiKey is empty")
            End If
            Dim response As HttpResponseMessage = Await _wasenderClient.GetWithTokenAsync("/api/sessions/userinfo", session.ApiKey)
            ' The body is read before the status check so error text can be passed into the API
            ' exception.
            Dim responseText As String = Await response.Content.ReadAsStringAsync()
            If Not response.IsSuccessStatusCode Then
                Throw CreateApiException("GetUserInfo failed", response, responseText)
            End If
            Dim userInfoResponse As MVWhatsAppUserInfoResponse = JsonConvert.DeserializeObject(Of MVWhatsAppUserInfoResponse)(responseText)
            If userInfoResponse Is Nothing Then
                Throw New MVWhatsAppException("Cannot deserialize server response (GetUserInfo)")
            End If
            If Not userInfoResponse.Success Then
                Throw New MVWhatsAppException(GetMessageOrDefault(userInfoResponse.Message, "MVWhatsAppSessions.GetUserInfoAsync"))
            End If
            If userInfoResponse.Data Is Nothing Then
                Throw New MVWhatsAppException("Server response has no data (GetUserInfo)")
            End If
            Return userInfoResponse.Data
        Catch ex As MVWhatsAppException
            Throw
        Catch ex As Exception
            Throw New MVWhatsAppException("GetUserInfo error", ex)
        End Try
    End Function

#End Region

End Class
