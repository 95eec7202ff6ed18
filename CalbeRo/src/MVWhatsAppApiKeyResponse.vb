' Maps a JSON reply with a success flag, a message, and a data object holding the key.
Imports Newtonsoft.Json

Class MVWhatsAppApiKeyResponse
    <JsonProperty("success")>
    Public Property Success As Boolean
    <JsonProperty("data")>
    Public Property Data As MVWhatsAppApiKeyResult
    <JsonProperty("message")>
    Public Property Message As String
End Class

Public Class MVWhatsAppApiKeyResult
    ''' <summary>
    ''' The attribute binds the snake_case JSON name to ApiKey.
    ''' </summary>
    <JsonProperty("api_key")>
    Public Property ApiKey As String
End Class
