' Fetches one session by number or creates one through the API client, returning the session
' object from the reply's JSON envelope. Both methods take the same path: send the request, read
' the body, turn a non-success status into an exception, deserialize, then check that data is
' present before checking the success flag. Failures reach the caller as MVWhatsAppException,
' either passed through as thrown or wrapping another error with a short description of the
' action.
Imports System.Net.Http
Imports Newtonsoft.Json

Partial Public Class MVWhatsAppSessions

    Public Async Function GetAsync(sessionId As Integer) As Task(Of MVWhatsAppSession)
        Dim resp As HttpResponseMessage
        Dim respText As String
        Dim respData As MVWhatsAppSessionResponse
        ' This runs before the Try, so whatever it throws reaches the caller unwrapped.
        ValidateSessionId(sessionId)
        Try
            resp = Await _wasenderClient.GetAsync(("/session/" & sessionId.ToString))
            ' The body is read before the status check so that CreateApiException can be given the
            ' reply text.
            respText = Await resp.Content.ReadAsStringAsync
            If (Not resp.IsSuccessStatusCode) Then
                Throw CreateApiException(NameOf(GetAsync), resp, respText)
            End If
            respData = Newtonsoft.Json.JsonConvert.DeserializeObject(Of MVWhatsAppSessionResponse)(respText)
            ' Missing data is checked first, so a failed reply that has no data reports "No
            ' session data" rather than its own message.
            If respData Is Nothing OrElse respData.Data Is Nothing Then
                Throw New MVWhatsAppException("No session data was returned.")
            ElseIf Not respData.Success Then
                Throw New MVWhatsAppException(GetMessageOrDefault(respData.Message, "Request failed"))
            Else
                Return respData.Data
            End If
        Catch ex As MVWhatsAppException
            ' Rethrowing keeps the exceptions raised above from being wrapped again by the general
            ' catch below.
            Throw
        Catch ex As System.Exception
            Throw New MVWhatsAppException("get a session", ex)
        End Try
    End Function

    Public Async Function CreateAsync(options As MVWhatsAppSessionOptions) As Task(Of MVWhatsAppSession)
        Dim argsList As Dictionary(Of String, Object)
        Dim resp As HttpResponseMessage
        Dim respText As String
        Dim respData As MVWhatsAppSessionResponse
        ' This check is outside the Try, so callers get ArgumentNullException rather than a
        ' wrapped error.
        If options Is Nothing Then
            Throw New System.ArgumentNullException(NameOf(options))
        End If
        Try
            argsList = BuildOptionsPayload(options)
            ' The request body is the dictionary from BuildOptionsPayload, serialized as a JSON
            ' object.
            Dim json As String = JsonConvert.SerializeObject(argsList)
            resp = Await _wasenderClient.PostStringAsync("/session", json)
            respText = Await resp.Content.ReadAsStringAsync
            If (Not resp.IsSuccessStatusCode) Then
                Throw CreateApiException(NameOf(CreateAsync), resp, respText)
            End If
            respData = Newtonsoft.Json.JsonConvert.DeserializeObject(Of MVWhatsAppSessionResponse)(respText)
            If respData Is Nothing OrElse respData.Data Is Nothing Then
                Throw New MVWhatsAppException("No session data was returned.")
            ElseIf Not respData.Success Then
                Throw New MVWhatsAppException(GetMessageOrDefault(respData.Message, "Request failed"))
            Else
                Return respData.Data
            End If
        Catch ex As MVWhatsAppException
            Throw
        Catch ex As System.Exception
            Throw New MVWhatsAppException("create a session", ex)
        End Try
    End Function

End Class
