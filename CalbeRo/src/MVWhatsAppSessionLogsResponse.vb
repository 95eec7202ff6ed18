' Models one page of session log entries with its page numbers, neighbouring-page URLs and totals.
' A response wraps the page together with a success flag and a message.
Imports Newtonsoft.Json

Public Class MVWhatsAppSessionLogsPage
	<JsonProperty("current_page")> Public Property CurrentPage As Integer

	Public Property Data As List(Of MVWhatsAppSessionLog)

	<JsonProperty("first_page_url")> Public Property FirstPageUrl As String

	''' <summary>
	''' Nullable, so a JSON null binds to Nothing instead of failing conversion.
	''' </summary>
	Public Property From As Integer?

	<JsonProperty("last_page")> Public Property LastPage As Integer

	<JsonProperty("last_page_url")> Public Property LastPageUrl As String

	<JsonProperty("next_page_url")> Public Property NextPageUrl As String

	Public Property Path As String

	<JsonProperty("per_page")> Public Property PerPage As Integer

	<JsonProperty("prev_page_url")> Public Property PrevPageUrl As String

	''' <summary>
	''' The brackets escape the VB keyword To, and the property still binds to the key "to".
	''' </summary>
	Public Property [To] As Integer?

	Public Property Total As Integer
End Class

Class MVWhatsAppSessionLogsResponse

       Public Property Success As Boolean

       Public Property Data As MVWhatsAppSessionLogsPage

       Public Property Message As String
   End Class
