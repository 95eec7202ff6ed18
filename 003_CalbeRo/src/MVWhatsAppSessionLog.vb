Imports System

''' <summary>
''' Without JsonProperty names, only keys matching these property names (any case) bind.
''' </summary>
Public Class MVWhatsAppSessionLog
	Public Property Id As Integer

	Public Property WhatsAppSessionId As Integer

	Public Property EventType As String

	Public Property Status As String

	Public Property OccurredAt As DateTime?
End Class
