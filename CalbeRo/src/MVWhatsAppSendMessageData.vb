''' <summary>
''' The fields of one outgoing message. Blank fields are left out of the request payload.
''' </summary>
Friend Class MVWhatsAppSendMessageData
    Public Property ToNumber As String
    Public Property Text As String
    Public Property ImageUrl As String
    Public Property VideoUrl As String
    Public Property DocumentUrl As String
    Public Property FileName As String
    Public Property AudioUrl As String
    Public Property StickerUrl As String
    ''' <summary>
    ''' Id of the message replied to, sent only when it has a value.
    ''' </summary>
    Public Property ReplyTo As Integer?
End Class
