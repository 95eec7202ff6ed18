' Connects or disconnects one WhatsApp session by sending an authenticated GET through
' _wasenderClient to a path built from the session ID. Both methods validate the ID before any
' request and turn a non-success HTTP status into an exception built by CreateApiException. Any
' other exception is wrapped in MVWhatsAppException, while MVWhatsAppException itself passes
' through unchanged. Only connecting parses the JSON body and returns a result.
Imports System.Net.Http
Imports Newtonsoft.Json

Partial Public Class MVWhatsAppSessions

#Region "Conexión y desconexión"

    ''' <summary>
    ''' Conecta una sesión con WhatsApp.
    ''' </summary>
    ''' <param name="sessionId">ID de la sesión a conectar.</param>
    ''' <returns>Resultado de la conexión.</returns>
    Public Async Function ConnectAsync(sessionId As Integer) As Task(Of MVWhatsAppConnectionResult)
        ValidateSessionId(sessionId)
        Try
            Dim response As HttpResponseMessage = Await _wasenderClient.GetWithTokenAsync(
                "v1/connect/" & sessionId.ToString & "/tenant_id", "&deep=""")

            ' The body is read before the status check so that an error exception can include the
            ' server's response text.
            Dim responseJson As String = Await response.Content.ReadAsStringAsync
            If Not response.IsSuccessStatusCode Then
                Throw CreateApiException("connect", response, responseJson)
            Else
                Dim result As MVWhatsAppConnectionResponse = JsonConvert.DeserializeObject(Of MVWhatsAppConnectionResponse)(responseJson)

                ' A null parse result, Success set to false, and missing Data each raise
                ' MVWhatsAppException, so callers handle a single exception type.
                If result Is Nothing Then
                    Throw New MVWhatsAppException("No se pudo deserializar la respuesta de conexión.")
                ElseIf Not result.Success Then
                    Throw New MVWhatsAppException(GetMessageOrDefault(result.Message, "La desconexión de la sesión falló."))
                End If

                If result.Data Is Nothing Then
                    Throw New MVWhatsAppException("La respuesta de conexión no contiene datos.")
                End If

                Return result.Data
            End If
        Catch ex As MVWhatsAppException
            ' This rethrows as is, so the specific messages above are not replaced by the generic
            ' wrapper below.
            Throw
        Catch ex As Exception
            Throw New MVWhatsAppException("Ocurrió un error al conectar con WhatsApp.", ex)
        End Try
    End Function

    ''' <summary>
    ''' Desconecta una sesión de WhatsApp.
    ''' </summary>
    ''' <param name="sessionId">ID de la sesión a desconectar.</param>
    Public Async Function DisconnectAsync(sessionId As Integer) As Task
        ValidateSessionId(sessionId)
        Try
            Dim response As HttpResponseMessage = Await _wasenderClient.GetWithTokenAsync(
                "v1/disconnect/" & sessionId.ToString & "/tenant_id", "&deep=""")

            ' The body is used only to build the error; a successful disconnect ignores it and
            ' returns nothing.
            Dim responseJson As String = Await response.Content.ReadAsStringAsync
            If response.IsSuccessStatusCode = False Then
                Throw CreateApiException("disconnect", response, responseJson)
            End If
        Catch ex As MVWhatsAppException
            Throw
        Catch ex As Exception
            Throw New MVWhatsAppException("Ocurrió un error al desconectar con WhatsApp.", ex)
        End Try
    End Function

#End Region

End Class
