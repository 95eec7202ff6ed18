''' <summary>
''' السياسة المشتركة لقنوات سيلا AI (Telegram + ويب مباشر داخل البرنامج).
''' يحدد هوية القناة من chat_id دون أن يربط بين القناتين.
''' </summary>
Public NotInheritable Class VelratoAiChannelPolicy

    Public Const ChannelTelegram As String = "telegram"
    Public Const ChannelWeb As String = "web"

    ''' <summary>قاعدة معرّفات محادثات الويب (خارج نطاق chat_id الحقيقي للتيليجرام).</summary>
    Public Const WebChatIdBase As Long = 9007199254740992L

    Private Sub New()
    End Sub

    ''' <summary>يحوّل معرّف مستخدم سيلا إلى chat_id افتراضي للويب.</summary>
    Public Shared Function ChatIdForWebUser(userNo As Integer) As Long
        ' Web ids start at base + 1 because userNo must be positive, and base plus
        ' Integer.MaxValue still fits in a Long. For example, user 7 gives 9007199254740999.
        If userNo <= 0 Then Throw New ArgumentOutOfRangeException(NameOf(userNo))
        Return WebChatIdBase + userNo
    End Function

    ''' <summary>true إذا كان chat_id افتراضياً للويب لا يعود إلى Telegram.</summary>
    Public Shared Function IsWebChat(chatId As Long) As Boolean
        ' The comparison is strictly greater, so the base value itself counts as a Telegram chat.
        Return chatId > WebChatIdBase
    End Function

    ''' <summary>
    ''' Returns 0 for any non-web chat or any offset beyond the Integer range. Ids built by
    ''' ChatIdForWebUser always hold a positive user, so 0 never names one of them.
    ''' </summary>
    Public Shared Function WebUserNo(chatId As Long) As Integer
        If Not IsWebChat(chatId) Then Return 0
        Dim n As Long = chatId - WebChatIdBase
        If n > Integer.MaxValue Then Return 0
        Return CInt(n)
    End Function

    Public Shared Function ChannelOf(chatId As Long) As String
        Return If(IsWebChat(chatId), ChannelWeb, ChannelTelegram)
    End Function

    Public Shared Function Describe(chatId As Long) As String
        ' Invariant culture keeps the id as plain ASCII digits with no grouping.
        Return ChannelOf(chatId) & ":" & chatId.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function
End Class
