''' <summary>
''' CreatedAt takes local Date.Now when constructed; OriginalText starts empty rather than Nothing.
''' </summary>
Friend Class SilaSmartJournalBadDebtDraft

    ''' <summary>
    ''' النص الكامل الذي ذكره المستخدم.
    ''' </summary>
    Public Property OriginalText As String = ""

    ''' <summary>
    ''' هل يستخدم مخصص ديون مشكوك فيها لتغذية هذا القيد؟
    ''' </summary>
    Public Property UseAllowance As Boolean

    ''' <summary>
    ''' وقت إنشاء المسودة.
    ''' </summary>
    Public Property CreatedAt As Date = Date.Now

End Class
