' Keeps a per-chat replay memory for the assistant. Load rebuilds a message array from the most
' recent stored turns. SaveTurn writes each finished turn's API messages as an extra row beside
' the question and answer that the conversation store saves. Stored rows are grouped by request id
' into turns, and each turn is replayed from its saved raw message list or, failing that, as plain
' question and answer text. Normalize then reshapes everything into alternating user and assistant
' messages with matched tool calls and results, thinking is stripped on both save and load, and a
' size cap drops whole turns from the front until the serialized array fits.
Option Strict On

Imports Newtonsoft.Json.Linq

''' <summary>
''' ذاكرة سيلا AI المستمرة.
''' السؤال-الجواب يُخزَّن في TblTelegramMessage، والمسار الكامل يُخزَّن كأدوار raw.
''' ما يسترجعه النموذج (ذاكرته التنفيذية) هو مسار API المُنظَّف من الفكر: بلوكات نصية
''' + استدعاءات الأدوات المنفَّذة فعلاً مع نتائجها — لا منقَّح ولا مفهرَس.
''' </summary>
Public NotInheritable Class SilaAiMemory

    ''' <summary>
    ''' Role value of the extra row that holds a turn's cleaned API messages as JSON; Load matches
    ''' it when grouping rows, while the insert in SaveTurn writes the same literal directly in its
    ''' SQL.
    ''' </summary>
    Public Const RawRole As String = "raw"
    ''' <summary>
    ''' Number of most recent grouped turns that Load replays.
    ''' </summary>
    Private Const ReplayTurns As Integer = 6
    ''' <summary>
    ''' Upper bound on the compact JSON length of the replayed array, enforced in Load by dropping
    ''' whole turns from the front.
    ''' </summary>
    Private Const MaxReplayChars As Integer = 60000

    ''' <summary>
    ''' The private constructor keeps the class from being instantiated; all of its methods are
    ''' Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Result of Load and the object SaveTurn updates: Prompt comes from the conversation store,
    ''' and Messages is either empty or a normalized array that starts with a user message and ends
    ''' with an assistant message.
    ''' </summary>
    Public NotInheritable Class Context
        Public Property Prompt As SilaAgentConversationStore.PromptContext
        ''' <summary>الذاكرة التنفيذية: محادثة نظيفة مُعقَّمة، كل استدعاء أداة معها نتيجته.</summary>
        Public Property Messages As JArray = New JArray()
    End Class

    ''' <summary>
    ''' Builds the context for one chat. Without a positive conversation id or a ready store it
    ''' falls back to the store's prompt messages; otherwise it reads up to 80 recent rows, groups
    ''' them into turns and replays the last ReplayTurns of them.
    ''' </summary>
    Public Shared Function Load(chatId As Long, session As SilaTelegramAuthSession) As Context
        Dim ctx As New Context With {.Prompt = SilaAgentConversationStore.LoadForPrompt(chatId, session)}
        Dim convId As Long = ctx.Prompt.ConversationId
        ' Fallback path: each prompt message becomes a plain text message, with every role other
        ' than User mapped to assistant, and Normalize then merges and trims them.
        If convId <= 0 OrElse Not SilaAgentConversationStore.IsReady() Then
            For Each m In ctx.Prompt.Messages
                Append(ctx.Messages, If(m.Role = SilaAiChatRole.User, "user", "assistant"), New JValue(If(m.Text, "")))
            Next
            ctx.Messages = Normalize(ctx.Messages)
            Return ctx
        End If
        Try
            ' أحدث 80 صفاً أدوار (≈40 سؤال-جواب).
            Dim dt As DataTable = SilaSqlExecutor.ExecuteLookup(
                "SELECT TOP (80) MessageID, Role, ISNULL(Content,N'') AS Content, ISNULL(RequestId,N'') AS RequestId
FROM dbo.TblTelegramMessage
WHERE ConversationID = @conv AND ISNULL(Del,0) = 0 AND Role IN (N'user', N'assistant', N'raw')
ORDER BY MessageID DESC",
                {New SqlClient.SqlParameter("@conv", SqlDbType.BigInt) With {.Value = convId}}, Nothing)
            ' الصفوف تُقرأ بالترتيب الزمني وتُجمَّع حسب الطلب.
            Dim turns As New List(Of Tuple(Of String, String, String, String))()      ' rid, user, assistant, raw
            Dim idx As New Dictionary(Of String, Integer)(StringComparer.Ordinal)
            ' The query returns newest first, so walking backwards gives chronological order;
            ' turns are added in the order their request id first appears.
            For i = dt.Rows.Count - 1 To 0 Step -1
                Dim r As DataRow = dt.Rows(i)
                Dim rid As String = Convert.ToString(r("RequestId"), Globalization.CultureInfo.InvariantCulture)
                ' Rows without a request id become a turn of their own: MessageID 57 gives key
                ' m57, which no other row can share. When one id has two rows of the same role,
                ' the newer row overwrites the older one.
                If rid = "" Then rid = "m" & Convert.ToString(r("MessageID"), Globalization.CultureInfo.InvariantCulture)
                Dim k As Integer
                If Not idx.TryGetValue(rid, k) Then
                    turns.Add(Tuple.Create(rid, "", "", "")) : k = turns.Count - 1 : idx(rid) = k
                End If
                Dim t = turns(k)
                Dim rc = Convert.ToString(r("Content"), Globalization.CultureInfo.InvariantCulture)
                Select Case Convert.ToString(r("Role"), Globalization.CultureInfo.InvariantCulture)
                    Case "user" : turns(k) = Tuple.Create(t.Item1, rc, t.Item3, t.Item4)
                    Case "assistant" : turns(k) = Tuple.Create(t.Item1, t.Item2, rc, t.Item4)
                    Case RawRole : turns(k) = Tuple.Create(t.Item1, t.Item2, t.Item3, rc)
                End Select
            Next
            ' آخر 6 لفات من الذاكرة التنفيذية، بلا أي منقّي.
            Dim msgs As New JArray()
            ' Keeps only the last ReplayTurns turns: with 10 turns Skip(4) leaves 6, and with 3
            ' turns Math.Max keeps the skip at 0.
            For Each t In turns.Skip(Math.Max(0, turns.Count - ReplayTurns))
                If t.Item2.Trim() = "" AndAlso t.Item1.StartsWith("notice-", StringComparison.Ordinal) AndAlso t.Item3.Trim() <> "" Then
                    ' تنبيه استباقي أرسله السيستم من تلقاء نفسه (لا سؤال مستخدم): يُستردّ
                    ' جوابه منه حتى لا يكرّره ولتكون متابعة "سؤال فالرد" ممكنة لاحقاً.
                    Append(msgs, "user", New JValue("[رسالة أرسلها سيلا AI تلقائيًا دون سؤال]"))
                    Append(msgs, "assistant", New JValue(SilaAgentText.Truncate(t.Item3, 1500)))
                ElseIf t.Item2.Trim() <> "" Then
                    Append(msgs, "user", New JValue(t.Item2))
                    Dim replayed As Boolean = False
                    ' When a raw row exists, its stored messages replace the text answer; each
                    ' entry is stripped of thinking again, and entries left empty are not
                    ' appended.
                    If Not String.IsNullOrEmpty(t.Item4) Then
                        Try
                            ' A row that does not parse as a JSON object throws and is caught, and
                            ' one without a messages array gives Nothing; both fall through to the
                            ' text answer.
                            Dim raw = TryCast(JObject.Parse(t.Item4)("messages"), JArray)
                            If raw IsNot Nothing AndAlso raw.Count > 0 Then
                                For Each m In raw.OfType(Of JObject)()
                                    Dim c = StripThinking(m("content"))
                                    If c IsNot Nothing Then Append(msgs, m.Value(Of String)("role"), c)
                                Next
                                ' replayed is set as soon as the array is non-empty, even if every
                                ' entry was dropped by StripThinking, and the text answer is then
                                ' not added for this turn.
                                replayed = True
                            End If
                        Catch
                            replayed = False
                        End Try
                    End If
                    ' لا مسار API هنا: الجواب يعود نصاً.
                    If Not replayed AndAlso t.Item3.Trim() <> "" Then
                        Append(msgs, "assistant", New JValue(SilaAgentText.Truncate(t.Item3, 1500)))
                    End If
                End If
            Next
            ' Normalize runs before the size loop so the array starts with a user message, which
            ' DropOldestTurn relies on. The loop ends when the JSON fits or no turn can be
            ' dropped, so a single oversized turn can stay above the limit.
            ctx.Messages = Normalize(msgs)
            ' مظلة الأمان: إن تجاوزت حزمة النافذة 60 ألف حرف قُطع أقدم لفة كاملة.
            Do While ctx.Messages.ToString(Newtonsoft.Json.Formatting.None).Length > MaxReplayChars AndAlso DropOldestTurn(ctx.Messages)
            Loop
        Catch ex As Exception
            ' Only the exception type name is logged; ctx is still returned, holding either the
            ' empty initial array or the normalized one if the failure came later.
            SilaAiRuntimeLogger.WriteRuntimeEvent("SILAAI_MEMORY_LOAD_FAILED", "",
                New Dictionary(Of String, Object) From {{"exception", ex.GetType().Name}})
        End Try
        Return ctx
    End Function

    ''' <summary>حفظ لفة كاملة: سؤال↔جواب + تنفيذ verbatim (مسار API المُنظَّف) كصف raw.</summary>
    Public Shared Function SaveTurn(chatId As Long,
                                    session As SilaTelegramAuthSession,
                                    memory As Context,
                                    userText As String,
                                    toolTrace As IList(Of SilaAiToolCall),
                                    toolFacts As IList(Of String),
                                    turnMessages As JArray,
                                    finalText As String,
                                    requestId As String,
                                    inputTokens As Long,
                                    outputTokens As Long,
                                    cost As Decimal,
                                    latencyMs As Long,
                                    classification As String,
                                    model As String) As Long
        ' The store receives the memory's current conversation id, which is not positive for a new
        ' chat, and returns the id the turn was saved under.
        Dim convId As Long = SilaAgentConversationStore.SaveTurn(chatId, session,
            memory.Prompt.ConversationId, userText, toolTrace, finalText, requestId,
            inputTokens, outputTokens, cost, latencyMs, classification, toolFacts)
        ' Copies a newly obtained id into the memory so later turns on the same Context reuse it.
        If convId > 0 AndAlso memory.Prompt.ConversationId <= 0 Then
            memory.Prompt.ConversationId = convId
        End If
        ' The raw row needs a positive conversation id, the session for SaveUser and at least one
        ' message; otherwise only the store's save applies.
        If convId <= 0 OrElse session Is Nothing OrElse turnMessages Is Nothing OrElse turnMessages.Count = 0 OrElse Not SilaAgentConversationStore.IsReady() Then Return convId
        Try
            ' مسار API المُنظَّف حرفياً: بلوكات النص والأدوات المنفَّذة فعلاً مع نتائجها،
            ' بلا بلوكات الفكر.
            Dim steps As New JArray()
            ' Thinking blocks are stripped before storage and entries left with no content are
            ' omitted, so Load replays only text and tool blocks.
            For Each m In turnMessages.OfType(Of JObject)()
                Dim cc = StripThinking(m("content"))
                If cc IsNot Nothing Then
                    steps.Add(New JObject From {{"role", m.Value(Of String)("role")}, {"content", cc}})
                End If
            Next
            ' Load reads only the messages field; v and model are stored alongside it.
            Dim payload As New JObject From {{"v", 1}, {"model", If(model, "")}, {"messages", steps}}
            ' صف واحد في TblTelegramMessage (Role=raw).
            Using cn As New SqlClient.SqlConnection(SilaSqlExecutor.GetConnectionString())
                cn.Open()
                ' Load groups rows by RequestId, so this row joins the turn whose rows carry the
                ' same id; tokens, cost and latency are written as zero and the classification is
                ' fixed.
                Using cm As New SqlClient.SqlCommand(
                    "INSERT INTO dbo.TblTelegramMessage (ConversationID, Role, Content, ToolName, ToolArgsJson, RequestId, InputTokens, OutputTokens, CostUsd, LatencyMs, ResultClassification, SaveUser, SaveDate, SaveTime, Del)
VALUES (@conv, N'raw', @content, N'', N'', @req, 0, 0, 0, 0, N'silaai_v2', @user, CAST(GETDATE() AS date), CAST(GETDATE() AS time), 0)", cn)
                    cm.Parameters.Add("@conv", SqlDbType.BigInt).Value = convId
                    cm.Parameters.Add("@content", SqlDbType.NVarChar, -1).Value = payload.ToString(Newtonsoft.Json.Formatting.None)
                    ' Left caps the id at the parameter's 64 characters and maps Nothing to an
                    ' empty string.
                    cm.Parameters.Add("@req", SqlDbType.NVarChar, 64).Value = Left(If(requestId, ""), 64)
                    cm.Parameters.Add("@user", SqlDbType.Int).Value = session.UserNo
                    cm.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            ' A failed raw insert is only logged; the returned id still reflects the store's save.
            SilaAiRuntimeLogger.WriteRuntimeEvent("SILAAI_MEMORY_SAVE_FAILED", "",
                New Dictionary(Of String, Object) From {{"exception", ex.GetType().Name}})
        End Try
        Return convId
    End Function

    ''' <summary>يُسقط بلوكات الفكر (thinking / redacted_thinking) من المحتوى ويُبقي الباقي.</summary>
    Friend Shared Function StripThinking(content As JToken) As JToken
        Dim arr As JArray
        If content Is Nothing Then Return Nothing
        If content.Type = JTokenType.String Then
            Return If(content.ToString().Trim() = "", Nothing, content.DeepClone())
        End If
        arr = TryCast(content, JArray)
        If arr Is Nothing Then Return Nothing
        Dim [out] As New JArray()
        For Each b In arr.OfType(Of JObject)()
            Dim t = If(b.Value(Of String)("type"), "")
            If t = "thinking" OrElse t = "redacted_thinking" Then Continue For
            ' Each block is cloned before _invalid_input and cache_control are removed, so the
            ' caller's token is left unchanged.
            Dim o = DirectCast(b.DeepClone(), JObject)
            o.Remove("_invalid_input")
            o.Remove("cache_control")
            [out].Add(o)
        Next
        Return If([out].Count = 0, Nothing, CType([out], JToken))
    End Function

    ''' <summary>
    ''' Skips Nothing content and maps every role other than assistant to user, so raw entries with
    ''' any other role are replayed as user messages.
    ''' </summary>
    Private Shared Sub Append(messages As JArray, role As String, content As JToken)
        If content Is Nothing Then Return
        messages.Add(New JObject From {{"role", If(role = "assistant", "assistant", "user")}, {"content", content}})
    End Sub

    ''' <summary>يدمج بلوكات الدور الواحد المتتالية، يرتق tool_use/tool_result، يبدأ بـ user
    ''' وينتهي بـ assistant.</summary>
    Friend Shared Function Normalize(messages As JArray) As JArray
        ' First pass: turns each content into a block array via AsBlocks, skips empty ones and
        ' merges consecutive messages of the same role into one.
        Dim msgs As New JArray()
        For Each m In messages.OfType(Of JObject)()
            Dim role As String = m.Value(Of String)("role")
            Dim blocks As JArray = AsBlocks(m("content"))
            If blocks.Count = 0 Then Continue For
            Dim last As JObject = If(msgs.Count > 0, DirectCast(msgs(msgs.Count - 1), JObject), Nothing)
            If last IsNot Nothing AndAlso last.Value(Of String)("role") = role Then
                For Each b In blocks
                    DirectCast(last("content"), JArray).Add(b)
                Next
            Else
                msgs.Add(New JObject From {{"role", role}, {"content", blocks}})
            End If
        Next
        ' Leading assistant messages are dropped so the array starts with user.
        While msgs.Count > 0 AndAlso msgs(0).Value(Of String)("role") <> "user"
            msgs.RemoveAt(0)
        End While
        ' إن لم تكتمل نتائج أدوات لفةٍ تُسقَط منها tool_use/tool_result
        ' ويُبقى كلامها نصاً.
        For i = 0 To msgs.Count - 1
            Dim m As JObject = DirectCast(msgs(i), JObject)
            If m.Value(Of String)("role") <> "assistant" Then Continue For
            Dim uses = DirectCast(m("content"), JArray).OfType(Of JObject)().Where(Function(b) b.Value(Of String)("type") = "tool_use").Select(Function(b) b.Value(Of String)("id")).ToList()
            If uses.Count = 0 Then Continue For
            Dim nxt As JObject = If(i + 1 < msgs.Count, DirectCast(msgs(i + 1), JObject), Nothing)
            Dim results As New List(Of String)
            If nxt IsNot Nothing Then
                results = DirectCast(nxt("content"), JArray).OfType(Of JObject)().Where(Function(b) b.Value(Of String)("type") = "tool_result").Select(Function(b) b.Value(Of String)("tool_use_id")).ToList()
            End If
            If Not uses.All(Function(id) results.Contains(id)) Then
                RemoveBlocks(m, "tool_use")
                If nxt IsNot Nothing Then RemoveBlocks(nxt, "tool_result")
            End If
        Next
        ' Next, any tool_result whose id is not a tool_use in the directly preceding message is
        ' removed, including results in the first message.
        For i = 0 To msgs.Count - 1
            Dim m As JObject = DirectCast(msgs(i), JObject)
            If m.Value(Of String)("role") <> "user" Then Continue For
            Dim prev As JObject = If(i > 0, DirectCast(msgs(i - 1), JObject), Nothing)
            Dim use = If(prev Is Nothing, New List(Of String)(),
                DirectCast(prev("content"), JArray).OfType(Of JObject)().Where(Function(b) b.Value(Of String)("type") = "tool_use").Select(Function(b) b.Value(Of String)("id")).ToList())
            For Each rb In DirectCast(m("content"), JArray).OfType(Of JObject)().ToList()
                If rb.Value(Of String)("type") = "tool_result" AndAlso Not use.Contains(rb.Value(Of String)("tool_use_id")) Then
                    rb.Remove()
                End If
            Next
        Next
        ' Removing blocks can empty a message; empty messages are dropped and their neighbours,
        ' now of equal role, are merged again, so user, tool-only assistant, user becomes one user
        ' message.
        Dim outArr As New JArray()
        For Each m In msgs.OfType(Of JObject)()
            If DirectCast(m("content"), JArray).Count = 0 Then Continue For
            Dim last As JObject = If(outArr.Count > 0, DirectCast(outArr(outArr.Count - 1), JObject), Nothing)
            If last IsNot Nothing AndAlso last.Value(Of String)("role") = m.Value(Of String)("role") Then
                For Each b In DirectCast(m("content"), JArray)
                    DirectCast(last("content"), JArray).Add(b.DeepClone())
                Next
            Else
                outArr.Add(m)
            End If
        Next
        ' Trailing user messages are removed so the array ends with assistant; an array without
        ' any assistant message becomes empty.
        While outArr.Count > 0 AndAlso outArr(outArr.Count - 1).Value(Of String)("role") <> "assistant"
            outArr.RemoveAt(outArr.Count - 1)
        End While
        Return outArr
    End Function

    Private Shared Sub RemoveBlocks(message As JObject, type As String)
        ' ToList copies the blocks first because Remove detaches each one from the array being
        ' iterated.
        For Each b In DirectCast(message("content"), JArray).OfType(Of JObject)().ToList()
            If b.Value(Of String)("type") = type Then b.Remove()
        Next
    End Sub

    ''' <summary>
    ''' Always returns a fresh array: a non-blank string becomes one text block, an array is
    ''' deep-cloned with blank text blocks removed, and anything else yields an empty array.
    ''' </summary>
    Private Shared Function AsBlocks(content As JToken) As JArray
        If content Is Nothing Then Return New JArray()
        If content.Type = JTokenType.String Then
            Dim s As String = content.ToString()
            Return If(s.Trim() = "", New JArray(), New JArray(New JObject From {{"type", "text"}, {"text", s}}))
        End If
        Dim arr As JArray = TryCast(content.DeepClone(), JArray)
        If arr Is Nothing Then Return New JArray()
        For Each b In arr.OfType(Of JObject)().ToList()
            If b.Value(Of String)("type") = "text" AndAlso If(b.Value(Of String)("text"), "").Trim() = "" Then
                b.Remove()
            End If
        Next
        Return arr
    End Function

    ''' <summary>يقطع أقدم لفة كاملة (من user إلى قبل user التالي).</summary>
    Private Shared Function DropOldestTurn(messages As JArray) As Boolean
        ' Returns False when two or fewer messages remain, so the last question and answer are
        ' never dropped.
        If messages.Count <= 2 Then Return False
        Dim cut As Integer = -1
        ' From index 1, finds the next user message made only of text blocks, which marks a new
        ' question rather than a tool_result carrier; user, assistant, user with tool_result,
        ' assistant, user, assistant gives cut 4.
        For i = 1 To messages.Count - 1
            Dim m As JObject = DirectCast(messages(i), JObject)
            If m.Value(Of String)("role") = "user" AndAlso
               DirectCast(m("content"), JArray).OfType(Of JObject)().All(Function(b) b.Value(Of String)("type") = "text") Then
                cut = i : Exit For
            End If
        Next
        ' With no later plain user message the array holds a single turn, and False ends the size
        ' loop in Load.
        If cut <= 0 Then Return False
        ' Removing index 0 cut times drops indexes 0 to cut-1, so the array again starts with a
        ' user message.
        For i = 1 To cut
            messages.RemoveAt(0)
        Next
        Return True
    End Function

End Class
