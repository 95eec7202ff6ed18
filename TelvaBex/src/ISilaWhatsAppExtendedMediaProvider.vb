' Sends video, audio and sticker messages, each with a session API key and a
' SilaWhatsAppSendRequest, returning a SilaWhatsAppSendResult task. All three share one signature,
' so they differ only in which media kind is sent.
Imports System.Threading

Public Interface ISilaWhatsAppExtendedMediaProvider
    Function SendVideoAsync(ByVal sessionApiKey As String, ByVal request As SilaWhatsAppSendRequest, ByVal cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSendResult)
    Function SendAudioAsync(ByVal sessionApiKey As String, ByVal request As SilaWhatsAppSendRequest, ByVal cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSendResult)
    Function SendStickerAsync(ByVal sessionApiKey As String, ByVal request As SilaWhatsAppSendRequest, ByVal cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSendResult)
End Interface
