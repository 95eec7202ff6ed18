' Mirrors one WhatsApp session record for Newtonsoft.Json, with each property bound to its
' snake_case JSON key through JsonProperty. The class holds no logic. Behaviour flags are plain
' booleans, webhook settings sit beside the connection fields, and the timestamps are nullable.
Imports Newtonsoft.Json
Imports System.Collections.Generic
Imports System

Public Class MVWhatsAppSession
	<JsonProperty("id")>
	Public Property Id As Integer

	<JsonProperty("name")>
	Public Property Name As String

	<JsonProperty("phone_number")>
	Public Property PhoneNumber As String

	<JsonProperty("status")>
	Public Property Status As String

	''' <summary>
	''' A boolean key missing from the JSON leaves the default False.
	''' </summary>
	<JsonProperty("account_protection")>
	Public Property AccountProtection As Boolean

	<JsonProperty("log_messages")>
	Public Property LogMessages As Boolean

	<JsonProperty("read_incoming_messages")>
	Public Property ReadIncomingMessages As Boolean

	<JsonProperty("auto_reject_calls")>
	Public Property AutoRejectCalls As Boolean

	<JsonProperty("ignore_groups")>
	Public Property IgnoreGroups As Boolean

	<JsonProperty("ignore_channels")>
	Public Property IgnoreChannels As Boolean

	<JsonProperty("ignore_broadcasts")>
	Public Property IgnoreBroadcasts As Boolean

	<JsonProperty("webhook_url")>
	Public Property WebhookUrl As String

	<JsonProperty("webhook_enabled")>
	Public Property WebhookEnabled As Boolean

	''' <summary>
	''' This stays Nothing when the key is absent, so check it before iterating.
	''' </summary>
	<JsonProperty("webhook_events")>
	Public Property WebhookEvents As List(Of String)

	<JsonProperty("api_key")>
	Public Property ApiKey As String

	<JsonProperty("webhook_secret")>
	Public Property WebhookSecret As String

	<JsonProperty("proxy_url")>
	Public Property ProxyUrl As String

	<JsonProperty("always_online")>
	Public Property AlwaysOnline As Boolean

	''' <summary>
	''' Nullable, so a JSON null binds to Nothing instead of raising a conversion error.
	''' </summary>
	<JsonProperty("created_at")>
	Public Property CreatedAt As DateTime?

	<JsonProperty("updated_at")>
	Public Property UpdatedAt As DateTime?
End Class
