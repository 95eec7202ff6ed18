''' <summary>
''' Holds read-only fields that tie a chat to an auth session and a license work item, with either a
''' Telegram sender ID or a web flag, each set by one of the two constructors.
''' </summary>
Public NotInheritable Class SilaAiResourceUse

    Public ReadOnly ChatId As Long
    Public ReadOnly TelegramUserId As Long
    Public ReadOnly Session As SilaTelegramAuthSession
    Public ReadOnly Work As SilaLicenseWork


    ''' <summary>
    ''' Leaves IsWeb at its default of False.
    ''' </summary>
    Friend Sub New(chat As Long, sender As Long, session As SilaTelegramAuthSession, work As SilaLicenseWork)
        ChatId = chat
        TelegramUserId = sender
        Me.Session = session
        Me.Work = work
    End Sub

    Public ReadOnly IsWeb As Boolean

    ''' <summary>
    ''' This form takes no sender, so TelegramUserId is fixed at 0.
    ''' </summary>
    Friend Sub New(chat As Long, session As SilaTelegramAuthSession, work As SilaLicenseWork, web As Boolean)
        ChatId = chat
        TelegramUserId = 0
        Me.Session = session
        Me.Work = work
        IsWeb = web
    End Sub

End Class
