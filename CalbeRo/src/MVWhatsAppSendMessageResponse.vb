''' <summary>
''' The server's reply to a sent message; keys bind to these names ignoring case.
''' </summary>
Class MVWhatsAppSendMessageResponse
    Public Property Success As Boolean
    Public Property Data As MVWhatsAppMessage
    Public Property Message As String
End Class
