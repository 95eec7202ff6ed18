Imports System.Net.Http
Imports Newtonsoft.Json

Partial Public Class MVWhatsAppSessions
    ''' <summary>
    ''' Updates a WhatsApp session
    ''' </summary>
    ''' <param name="sessionId">The ID of the session to update</param>
    ''' <param name="options">The session update options</param>
    ''' <returns>The updated session</returns>
    Public Async Function UpdateAsync(sessionId As Integer, options As MVWhatsAppSessionOptions) As Task(Of MVWhatsAppSession)
        ' Argument checks run outside the Try, so their exceptions reach the caller unwrapped.
        ValidateSessionId(sessionId)
        If options Is Nothing Then Throw New ArgumentNullException("options")

        Try
            ' Create the session data to send
            Dim updateData = BuildOptionsPayload(options)

            ' Serialize the data
            Dim jsonData = JsonConvert.SerializeObject(updateData)

            ' Send the request
            Dim response As HttpResponseMessage = Await _wasenderClient.PutStringAsync("/sessions/" & sessionId.ToString(), jsonData)
            ' The body is read before the status check so that error replies can pass their
            ' content to CreateApiException.
            Dim responseJson = Await response.Content.ReadAsStringAsync()

            ' Check for errors
            If Not response.IsSuccessStatusCode Then
                Throw CreateApiException("Failed to update session", response, responseJson)
            End If

            ' Parse the response
            Dim sessionResponse = JsonConvert.DeserializeObject(Of MVWhatsAppSessionResponse)(responseJson)

            ' Because this runs before the Success check, a reply without Data is reported as
            ' invalid even when it carries an error message.
            If sessionResponse Is Nothing OrElse sessionResponse.Data Is Nothing Then
                Throw New MVWhatsAppException("Invalid response when updating session")
            End If

            If Not sessionResponse.Success Then
                Throw New MVWhatsAppException(GetMessageOrDefault(sessionResponse.Message, "Failed to update session"))
            End If

            Return sessionResponse.Data
        Catch ex As MVWhatsAppException
            Throw
        Catch ex As Exception
            Throw New MVWhatsAppException("Error updating session", ex)
        End Try
    End Function

    ''' <summary>
    ''' Deletes a WhatsApp session
    ''' </summary>
    ''' <param name="sessionId">The ID of the session to delete</param>
    Public Async Function DeleteAsync(sessionId As Integer) As Task
        ValidateSessionId(sessionId)

        Try
            ' Send the request
            Dim response As HttpResponseMessage = Await _wasenderClient.DeleteAsync("/sessions/" & sessionId.ToString())
            Dim responseJson = Await response.Content.ReadAsStringAsync()

            ' Check for errors
            If Not response.IsSuccessStatusCode Then
                ' Throwing here skips the store removal, so a failed delete leaves the local
                ' session entry in place.
                Throw CreateApiException("Failed to delete session", response, responseJson)
            End If

            ' Remove from cache
            _sessionStore.Delete(sessionId)
        Catch ex As MVWhatsAppException
            Throw
        Catch ex As Exception
            Throw New MVWhatsAppException("Error deleting session", ex)
        End Try
    End Function

End Class
