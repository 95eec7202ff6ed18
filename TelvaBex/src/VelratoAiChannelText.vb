''' <summary>
''' تصفية نصوص الرد واسم القناة: محادثة الويب تُقدّم كـ«سيلا AI» بدل «Telegram»/«تيليجرام»
''' لتجربة متكاملة داخل البرنامج، بينما تبقى ردود Telegram كما كانت.
''' </summary>
Public NotInheritable Class VelratoAiChannelText

    Private Sub New()
    End Sub

    ''' <summary>اسم القناة للعرض.</summary>
    Public Shared Function ChannelName(chatId As Long) As String
        Return If(VelratoAiChannelPolicy.IsWebChat(chatId), "سيلا ويب", "Telegram")
    End Function

    ''' <summary>يبدّل مصطلح «Telegram» بـ«سيلا AI» للردود الموجهة للويب فقط (لا يؤثر على Telegram).</summary>
    Public Shared Function ForChannel(chatId As Long, text As String) As String
        ' Null or empty text and every Telegram chat come back unchanged.
        If String.IsNullOrEmpty(text) OrElse Not VelratoAiChannelPolicy.IsWebChat(chatId) Then Return text
        ' The order matters: the «بوت» phrases must be replaced before the bare names, or «بوت
        ' Telegram» would become «بوت سيلا ويب».
        Return text _
            .Replace("بوت Telegram", "سيلا AI") _
            .Replace("بوت تيليجرام", "سيلا AI") _
            .Replace("بوت تليجرام", "سيلا AI") _
            .Replace("Telegram", "سيلا ويب") _
            .Replace("تيليجرام", "سيلا ويب") _
            .Replace("تليجرام", "سيلا ويب")
    End Function
End Class
