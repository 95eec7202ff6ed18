''' <summary>
''' Keeps a chat user's message text with its creation time and an expiry ten minutes after
''' construction.
''' </summary>
Public Class SilaTelegramPendingPostLoginRequest
    Public Property ChatId As Long
    Public Property TelegramUserId As Long
    Public Property Text As String = ""
    Public Property CreatedAt As Date = Date.Now
    Public Property ExpiresAt As Date = Date.Now.AddMinutes(10)
End Class
