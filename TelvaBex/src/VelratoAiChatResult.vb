''' <summary>
''' نتيجة طلب شات. يطابق VelratoAiRequestResult في الحقول العامة، مع إضافة
''' ToolCalls/StopReason/ProviderRawContent لدعم حلقة الـ Agent.
''' </summary>
Public Class VelratoAiChatResult
    Public Property Succeeded As Boolean
    Public Property ErrorText As String = ""
    Public Property Text As String = ""
    Public Property ToolCalls As New List(Of SilaAiToolCall)
    Public Property StopReason As String = ""
    Public Property ModelUsed As String = ""
    Public Property InputTokens As Long
    Public Property OutputTokens As Long
    Public Property CachedTokens As Long
    Public Property ReasoningTokens As Long
    Public Property CostUsd As Decimal
    Public Property LatencyMs As Long

    ''' <summary>
    ''' المحتوى الخام كما رجع، ويُمرَّر كما هو في الدورة الجاية.
    ''' </summary>
    Public Property ProviderRawContent As Newtonsoft.Json.Linq.JToken

    Public Property Refused As Boolean

    Public ReadOnly Property HasToolCalls As Boolean
        Get
            ' Checks for Nothing as well as the count, because the public setter lets callers
            ' replace the list with Nothing.
            Return ToolCalls IsNot Nothing AndAlso ToolCalls.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Sets only the failure flag and the message. Token counts, cost and latency stay zero,
    ''' and Text stays empty.
    ''' </summary>
    Public Shared Function Failure(message As String) As VelratoAiChatResult
        Return New VelratoAiChatResult() With {.Succeeded = False, .ErrorText = If(message, "")}
    End Function
End Class
