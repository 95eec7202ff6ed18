''' <summary>
''' خيارات طلب شات مع الأدوات. أغلب الحقول كـ VelratoAiRequestOptions.
''' </summary>
Public Class VelratoAiChatOptions
    Public Property Model As String = ""
    ''' <summary>
    ''' These defaults apply when a caller leaves a field unset: 2048 output tokens, a 45-second
    ''' timeout and temperature 0.2.
    ''' </summary>
    Public Property MaxOutputTokens As Integer = 2048
    Public Property TimeoutSeconds As Integer = 45
    Public Property Temperature As Double = 0.2

    ''' <summary>
    ''' مستوى الجهد المرجعي (xhigh, high, medium, low). يترجمه كل
    ''' محوّل لقيمه الخاصة.
    ''' </summary>
    Public Property Effort As String = "low"

    Public Property LogContext As SilaAiLogContext

    ''' <summary>الاستعلام الخام لقياس الحجم في سجل الكوتة.</summary>
    Public Property UserQuestionForQuota As String = ""
End Class
