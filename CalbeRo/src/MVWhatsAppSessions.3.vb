' Gets a session's availability status by loading the session by id, calling /Sessions/Status with
' that session's API key, and deserializing the JSON reply; other failures are wrapped in
' MVWhatsAppException.
Option Strict On
Option Explicit On
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Net.Http
Imports System.Net.Http.Headers
Partial Public Class MVWhatsAppSessions

    ' ==================== Disponibilidad (Status) ====================
    Public Async Function GetStatusAsync(sessionId As Integer) As Task(Of MVWhatsAppSessionStatus)
        ValidateSessionId(sessionId)
        Try
            Dim S = Await GetAsync(sessionId)
            ' A missing session and a blank key raise the same message, so callers cannot tell the
            ' two apart.
            If S Is Nothing Then
                Throw New MVWhatsAppException("Falta ApiKey de la sesión para consultar Status.")
            End If
            If String.IsNullOrWhiteSpace(S.ApiKey) Then
                Throw New MVWhatsAppException("Falta ApiKey de la sesión para consultar Status.")
            End If

            Dim resp As HttpResponseMessage = Await _wasenderClient.GetWithTokenAsync("/Sessions/Status", S.ApiKey)
            ' The body is read before the status check so that an error response's text can go
            ' into the exception.
            Dim body As String = Await resp.Content.ReadAsStringAsync()

            If Not resp.IsSuccessStatusCode Then
                Throw CreateApiException("GET /Sessions/Status", resp, body)
            End If

            Dim st = JsonConvert.DeserializeObject(Of MVWhatsAppSessionStatus)(body)
            ' A body of literal JSON null deserializes to Nothing.
            If st Is Nothing Then Throw New MVWhatsAppException("No se pudo interpretar el Status de la sesión.")
            Return st
        Catch ex As MVWhatsAppException
            Throw
        Catch ex As Exception
            Throw New MVWhatsAppException("Error consultando Status.", ex)
        End Try
    End Function

End Class
