Imports System
Imports Newtonsoft.Json

''' <summary>
''' JsonProperty names map the server's snake_case keys; the others bind by name (any case).
''' </summary>
Public Class MVWhatsAppSessionLog
	Public Property Id As Integer

	<JsonProperty("whatsapp_session_id")> Public Property WhatsAppSessionId As Integer

	<JsonProperty("event_type")> Public Property EventType As String

	Public Property Status As String

	<JsonProperty("occurred_at")> Public Property OccurredAt As DateTime?
End Class
