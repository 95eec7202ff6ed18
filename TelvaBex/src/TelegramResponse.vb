' Carries one Telegram reply: its text, parse mode, markup and optional document attachments, plus
' request ID, token counts, costs and model name, which start empty or zero.
Imports Telegram.Bot.Types.Enums

Public Class TelegramResponse
    Public Property Text As String
    Public Property ParseMode As ParseMode = ParseMode.None
    ''' <summary>
    ''' Typed as Object, so any markup value can be assigned without a compile-time type check.
    ''' </summary>
    Public Property ReplyMarkup As Object = Nothing
    Public Property DocumentPath As String = Nothing
    Public Property DocumentCaption As String = Nothing
    Public Property DocumentFileName As String = Nothing
    Public Property DocumentMimeType As String = Nothing
    ''' <summary>
    ''' Starts as an empty list rather than Nothing, so attachments can be added without creating it
    ''' first.
    ''' </summary>
    Public Property Documents As New List(Of SilaTelegramDocumentAttachment)
    Public Property RequestId As String = Nothing
    Public Property InputTokens As Long = 0
    Public Property OutputTokens As Long = 0
    Public Property CachedTokens As Long = 0
    Public Property ReasoningTokens As Long = 0
    Public Property ActualTokens As Long = 0
    Public Property EstimatedTokens As Long = 0
    Public Property ActualCostUsd As Decimal = 0D
    Public Property EstimatedCostUsd As Decimal = 0D
    Public Property ModelName As String = ""
    Public Property AiRequestCount As Integer = 0
End Class
