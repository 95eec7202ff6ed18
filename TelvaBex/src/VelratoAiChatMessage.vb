Imports Newtonsoft.Json.Linq

''' <summary>
''' رسالة واحدة في محادثة، تُدرج في السجل بترتيب زمني.
''' أدوار User/Assistant تحوي Text فقط. ويُستخدم ToolCalls/ToolCallId/ToolName
''' عند تمرير نتائج الأدوات في حلقة الـ Agent.
''' </summary>
Public Class VelratoAiChatMessage
    Public Property Role As SilaAiChatRole
    Public Property Text As String = ""

    ''' <summary>فقط عند Role=Assistant، متى الجواب طلب تنفيذ أداة.</summary>
    Public Property ToolCalls As New List(Of SilaAiToolCall)

    ''' <summary>فقط عند Role=Tool، لربط النتيجة باستدعاء سابق.</summary>
    Public Property ToolCallId As String = ""

    ''' <summary>فقط عند Role=Tool، اسم الأداة المنفّذة.</summary>
    Public Property ToolName As String = ""

    ''' <summary>فقط عند Role=Tool، هل المنفّذ رجع خطأ.</summary>
    Public Property IsToolError As Boolean

    ''' <summary>
    ''' المحتوى الخام كما رجع من المزود، مثل reasoning items
    ''' أو أي حقول زيادة. عند بناء الطلب نعيده كما هو بدل إعادة
    ''' تركيبه من الـ Text/ToolCalls.
    ''' </summary>
    Public Property ProviderRawContent As JToken

    ''' <summary>
    ''' Both factories turn a Nothing argument into an empty string, so messages built through
    ''' them never hold Nothing in their string fields.
    ''' </summary>
    Public Shared Function FromUser(text As String) As VelratoAiChatMessage
        Return New VelratoAiChatMessage() With {.Role = SilaAiChatRole.User, .Text = If(text, "")}
    End Function

    Public Shared Function FromAssistant(text As String) As VelratoAiChatMessage
        Return New VelratoAiChatMessage() With {.Role = SilaAiChatRole.Assistant, .Text = If(text, "")}
    End Function

    ''' <summary>
    ''' callId ties this result to an earlier assistant tool call. Nothing arguments become
    ''' empty strings, and isError defaults to False, so a failed run must pass True.
    ''' </summary>
    Public Shared Function FromToolResult(callId As String, toolName As String, content As String, Optional isError As Boolean = False) As VelratoAiChatMessage
        Return New VelratoAiChatMessage() With {
            .Role = SilaAiChatRole.Tool,
            .ToolCallId = If(callId, ""),
            .ToolName = If(toolName, ""),
            .Text = If(content, ""),
            .IsToolError = isError
        }
    End Function
End Class
