''' <summary>محلل استوديو التقارير: يحوّل الطلب الإداري العربي إلى استدعاءات أدوات (تقرير موثق، استعلام SELECT على
''' حزم البيانات، عرض قيم عمود، بحث عن كيان، سؤال المستخدم، تسليم النتيجة). النموذج يختار الأداة ويملأ وسائطها،
''' والكود يتحقق من كل أداة وينفذها ويعيد ملخص النتيجة أو سبب الرفض.</summary>
Friend NotInheritable Class VelratoReportStudioAnalyst

#Region "الحدود والرسائل"

    ''' <summary>
    ''' AskAsync makes at most this many model requests per turn. On the last one, tools are
    ''' switched off with tool_choice "none" and a system note asks for a closing answer.
    ''' </summary>
    Friend Const MaxModelCalls As Integer = 7
    ''' <summary>
    ''' This is the wall-clock budget for a whole turn. AskAsync links a token source that cancels
    ''' after this many seconds, and the loop swallows that cancellation, so the last successful
    ''' result can still be delivered.
    ''' </summary>
    Friend Const TurnBudgetSeconds As Integer = 180
    ''' <summary>
    ''' run_query and peek_values both pass this as the per-query timeout to the pack runner.
    ''' </summary>
    Friend Const QueryTimeoutSeconds As Integer = 20
    ''' <summary>
    ''' Summary starts from this many sample rows and halves the count until the JSON fits
    ''' ToolResultChars.
    ''' </summary>
    Friend Const SampleRows As Integer = 30
    ''' <summary>
    ''' This caps the text of a tool result returned to the model. Summary tries to stay under it,
    ''' and AskAsync truncates every tool reply to this length anyway.
    ''' </summary>
    Friend Const ToolResultChars As Integer = 7000
    ''' <summary>
    ''' A prompt longer than this is rejected with ArgumentException before any quota check or model
    ''' request. The check uses the untrimmed length.
    ''' </summary>
    Friend Const MaxPromptLength As Integer = 6000
    ''' <summary>
    ''' This is max_tokens for each model request. A reply cut off at this limit while requesting
    ''' tools is not executed; the model is sent a note asking for shorter arguments instead.
    ''' </summary>
    Private Const MaxOutputTokens As Integer = 8000

    ''' <summary>
    ''' This is the fallback message when the turn ends with a usable result but no acceptable
    ''' explanation. CleanLead returns it when the model's lead text is empty or fails narrative
    ''' validation.
    ''' </summary>
    Friend Const UnfinishedText As String =
        "جهزت النتيجة، ولم يكتمل الشرح. اطلب «اشرح النتيجة» إن أردت."

    ''' <summary>
    ''' This is the final message when the turn ends with no result, no budget note, and no
    ''' acceptable lead text (lead text is rejected if empty or if it contains any digit).
    ''' </summary>
    Friend Const NothingText As String =
        "لم أصل إلى نتيجة لهذا الطلب. اكتبه بصيغة أبسط، أو اختر تقريرًا من «تقارير جاهزة»."

#End Region

    ''' <summary>
    ''' The private constructor means the class only holds shared members and is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

#Region "أدوات النموذج"

    ''' <summary>
    ''' Builds the six tool entries sent with every model request of a turn. Each entry comes from
    ''' Tool, which wraps a JSON-schema input. The array is rebuilt on each AskAsync call and reused
    ''' unchanged across that turn's requests.
    ''' </summary>
    Private Shared Function ToolDefinitions() As Newtonsoft.Json.Linq.JArray
        ' The definition schema is only an object with a description. The structure of a v:1
        ' definition is checked later, by the handlers and the report engine, not by this schema.
        Dim definition = New Newtonsoft.Json.Linq.JObject From {
            {"type", "object"},
            {"description", "تعريف تقرير v:1 كما في «شكل التعريف»."}}
        ' This is the period schema for run_query: a preset or explicit from/to dates. Neither
        ' part is marked required; PeriodOf enforces the same three presets and the exact
        ' yyyy-MM-dd format.
        Dim period = New Newtonsoft.Json.Linq.JObject From {
            {"type", "object"},
            {"properties", New Newtonsoft.Json.Linq.JObject From {
                {"preset", New Newtonsoft.Json.Linq.JObject From {
                    {"type", "string"},
                    {"enum", New Newtonsoft.Json.Linq.JArray("this_month", "last_month", "year_to_date")}}},
                {"from", New Newtonsoft.Json.Linq.JObject From {{"type", "string"}, {"description", "yyyy-MM-dd"}}},
                {"to", New Newtonsoft.Json.Linq.JObject From {{"type", "string"}, {"description", "yyyy-MM-dd"}}}}}}
        ' This is the common string schema. Every use below takes its own DeepClone, so no schema
        ' node is shared between two properties.
        Dim text = New Newtonsoft.Json.Linq.JObject From {{"type", "string"}}
        Dim tools = New Newtonsoft.Json.Linq.JArray()
        ' run_report requires only definition. Its description steers the model to try this tool
        ' before run_query.
        tools.Add(Tool("run_report",
                       "يشغّل تقرير سيلا الرسمي (source.kind='catalog') أو تعريفًا منظّمًا على مصدر موثق " &
                       "(source.kind='semantic' مع filters وhaving وlimit وbucket). يعيد ملخص النتيجة أو سبب الرفض. " &
                       "هذه الأداة أولًا لكل سؤال تكفيه.",
                       New Newtonsoft.Json.Linq.JObject From {{"definition", definition}}, "definition"))
        ' run_query requires sql and purpose. period is optional, and PeriodOf defaults it to the
        ' year_to_date preset.
        tools.Add(Tool("run_query",
                       "ينفّذ استعلام SELECT واحدًا على حزم البيانات (القاموس في التعليمات). " &
                       "استعملها فقط حين لا يكفي run_report: ربط مصدرين، نسبة من الإجمالي، مقارنة فترتين، " &
                       "ترتيب داخل مجموعات.",
                       New Newtonsoft.Json.Linq.JObject From {
                       {"sql", text.DeepClone()}, {"period", period},
                       {"purpose", New Newtonsoft.Json.Linq.JObject From {{"type", "string"}, {"description", "جملة عربية قصيرة: ماذا يحسب الاستعلام."}}}},
                       "sql", "purpose"))
        ' peek_values requires pack and column. search is optional, and PeekValues shortens it to
        ' 60 characters.
        tools.Add(Tool("peek_values",
                       "يعرض حتى 30 قيمة مختلفة لعمود نصي في حزمة بيانات (مع بحث اختياري)، لتعرف كيف كُتب " &
                       "الاسم قبل أن تصفّي به.",
                       New Newtonsoft.Json.Linq.JObject From {{"pack", text.DeepClone()}, {"column", text.DeepClone()}, {"search", text.DeepClone()}}, "pack", "column"))
        ' The kind enum must stay identical to the list FindEntity checks, which rejects any other
        ' kind. Identifiers returned by this tool are recorded in turn.Grounded.
        tools.Add(Tool("find_entity",
                       "يبحث عن حساب أو عملة أو فرع أو مركز تكلفة أو مشروع أو صنف أو مخزن باسمه أو رقمه، ويعيد " &
                       "المعرفات المسموحة لهذا المستخدم. المعرف الذي تضعه في بارامتر *_id يجب أن يأتي من هذه الأداة.",
                       New Newtonsoft.Json.Linq.JObject From {
                       {"kind", New Newtonsoft.Json.Linq.JObject From {
                           {"type", "string"},
                           {"enum", New Newtonsoft.Json.Linq.JArray("account", "currency", "branch", "cost", "project", "item", "store")}}},
                       {"text", text.DeepClone()}}, "kind", "text"))
        ' Only question is required. AskUser keeps at most four string choices whatever the model
        ' sends, matching maxItems here.
        tools.Add(Tool("ask_user",
                       "يسأل المستخدم سؤالًا واحدًا قصيرًا وينهي الدور. فقط حين يحتمل الطلب معنيين ماليين مختلفين " &
                       "أو سُمّي شيء لم تجده.",
                       New Newtonsoft.Json.Linq.JObject From {
                       {"question", text.DeepClone()},
                       {"choices", New Newtonsoft.Json.Linq.JObject From {
                           {"type", "array"}, {"items", text.DeepClone()}, {"maxItems", 4}}}}, "question"))
        ' present requires title and findings; columns, chart and suggestions are optional. They
        ' are applied to a copy of the last successful definition, so present fails until
        ' run_report or run_query has succeeded in this turn.
        tools.Add(Tool("present",
                       "يسلّم آخر نتيجة ناجحة للمستخدم وينهي الدور: العنوان، عناوين الأعمدة العربية، الرسم إن " &
                       "أفاد، والشرح بقالب الروابط.",
                       New Newtonsoft.Json.Linq.JObject From {
                       {"title", text.DeepClone()},
                       {"columns", New Newtonsoft.Json.Linq.JObject From {
                           {"type", "array"},
                           {"items", New Newtonsoft.Json.Linq.JObject From {
                               {"type", "object"},
                               {"properties", New Newtonsoft.Json.Linq.JObject From {
                                   {"key", text.DeepClone()}, {"caption", text.DeepClone()},
                                   {"visible", New Newtonsoft.Json.Linq.JObject From {{"type", "boolean"}}}}},
                               {"required", New Newtonsoft.Json.Linq.JArray("key", "caption")}}}}},
                       {"chart", New Newtonsoft.Json.Linq.JObject From {
                           {"type", "object"},
                           {"properties", New Newtonsoft.Json.Linq.JObject From {
                               {"type", New Newtonsoft.Json.Linq.JObject From {
                                   {"type", "string"}, {"enum", New Newtonsoft.Json.Linq.JArray("bar", "line", "pie")}}},
                               {"category_key", text.DeepClone()},
                               {"value_keys", New Newtonsoft.Json.Linq.JObject From {{"type", "array"}, {"items", text.DeepClone()}}}}}}},
                       {"findings", New Newtonsoft.Json.Linq.JObject From {
                           {"type", "string"},
                           {"description", "شرح عربي قصير بقالب الروابط؛ لا أرقام مكتوبة باليد."}}},
                       {"suggestions", New Newtonsoft.Json.Linq.JObject From {{"type", "array"}, {"items", text.DeepClone()}, {"maxItems", 4}}}},
                       "title", "findings"))
        Return tools
    End Function

    ''' <summary>
    ''' Wraps one tool in the name, description and input_schema shape. required is a ParamArray, so
    ''' each call lists its required names inline. For example, Tool("run_query", …, "sql",
    ''' "purpose") yields "required": ["sql","purpose"].
    ''' </summary>
    Private Shared Function Tool(name As String, description As String,
                                 properties As Newtonsoft.Json.Linq.JObject,
                                 ParamArray required As String()) As Newtonsoft.Json.Linq.JObject
        Return New Newtonsoft.Json.Linq.JObject From {
            {"name", name},
            {"description", description},
            {"input_schema", New Newtonsoft.Json.Linq.JObject From {
                {"type", "object"}, {"properties", properties},
                {"required", New Newtonsoft.Json.Linq.JArray(required)}}}}
    End Function

    ''' <summary>
    ''' Holds the result of one tool execution. Text becomes the tool_result content sent back to
    ''' the model, and Failed becomes its is_error flag.
    ''' </summary>
    Private NotInheritable Class ToolReply
        Public Text As String
        Public Failed As Boolean
        Public Shared Function Ok(text As String) As ToolReply
            Return New ToolReply() With {.Text = text}
        End Function
        Public Shared Function Fail(text As String) As ToolReply
            Return New ToolReply() With {.Text = text, .Failed = True}
        End Function
    End Class

    ''' <summary>
    ''' Holds per-turn state shared by all tool handlers of one AskAsync call. The Last* fields
    ''' describe the latest successful run and are overwritten by each successful run_report or
    ''' run_query. Present and the end-of-turn fallback read them. Once ask_user or present sets
    ''' Outcome, the turn ends.
    ''' </summary>
    Private NotInheritable Class Turn

        Public Context As VelratoReportStudioContext
        Public Prompt As String
        ''' <summary>
        ''' This is the definition the user has open. GroundCurrent trusts its identifier parameters
        ''' before the first model request.
        ''' </summary>
        Public Current As Newtonsoft.Json.Linq.JObject
        Public Progress As Action(Of String)
        ''' <summary>
        ''' Starts as the caller's token and is replaced by the budget-linked token during the model
        ''' loop. It is restored before final delivery, so Deliver is not cut short by an expired
        ''' turn budget.
        ''' </summary>
        Public Token As Threading.CancellationToken
        Public YearStart As Date?
        Public LastDefinition As Newtonsoft.Json.Linq.JObject
        Public LastRun As VelratoReportRunResult
        Public LastTable As Data.DataTable
        Public LastComplete As Boolean
        ''' <summary>
        ''' Defaults to True. run_report always resets it to True, and run_query copies the
        ''' verdict's AutoTotals. The narrative filler uses it to decide whether total/avg/share
        ''' links are allowed.
        ''' </summary>
        Public LastAutoTotals As Boolean = True
        ''' <summary>
        ''' True when the last result came from run_query. LastRun is Nothing in that case, and
        ''' Deliver always reruns the definition instead of reusing a run.
        ''' </summary>
        Public LastIsQuery As Boolean
        ''' <summary>
        ''' Holds "kind:id" keys the model may put in *_id parameters. They come from the open
        ''' definition, from find_entity rows, and from the choice lists run_report returns. The
        ''' comparison is ordinal, so "x:12" and "x:012" are different keys.
        ''' </summary>
        Public Grounded As New HashSet(Of String)(StringComparer.Ordinal)
        ''' <summary>
        ''' Holds keys made of the tool name plus its argument JSON with all whitespace removed. A
        ''' call whose key is already present is refused instead of executed.
        ''' </summary>
        Public Seen As New HashSet(Of String)(StringComparer.Ordinal)
        Public Outcome As VelratoReportStudioAnalystOutcome
        ''' <summary>
        ''' Counts only tool calls that actually reach Execute. Calls refused as invalid, duplicate,
        ''' or made after the turn ended are not counted.
        ''' </summary>
        Public ToolCalls As Integer
    End Class

    ''' <summary>ينفّذ أداة واحدة داخل حواجز الدور. لا يرمي إلى النموذج.</summary>
    Private Shared Function Execute(turn As Turn, name As String, input As Newtonsoft.Json.Linq.JObject) As ToolReply
        ' The catch order matters. OperationCanceledException is rethrown before the general
        ' handler, so the turn budget and user cancellation still stop the loop instead of
        ' appearing as a tool failure.
        Try
            ' The token is checked before dispatch, so a turn that is already cancelled does not
            ' start a query or report run.
            turn.Token.ThrowIfCancellationRequested()
            Select Case name
                Case "run_report"
                    ' Progress text is reported before each handler runs. ask_user is the only
                    ' tool that reports nothing.
                    Report(turn, "يشغّل التقرير…") : Return RunReport(turn, input)
                Case "run_query"
                    Report(turn, "ينفّذ الاستعلام…") : Return RunQuery(turn, input)
                Case "peek_values"
                    Report(turn, "يتحقق من القيم…") : Return PeekValues(turn, input)
                Case "find_entity"
                    Report(turn, "يبحث عن الاسم…") : Return FindEntity(turn, input)
                Case "ask_user"
                    Return AskUser(turn, input)
                Case "present"
                    Report(turn, "يجهّز النتيجة…") : Return Present(turn, input)
                Case Else
                    Return ToolReply.Fail("أداة غير معروفة: " & name)
            End Select
        Catch ex As OperationCanceledException
            Throw
        Catch ex As UnauthorizedAccessException
            ' For authorization failures, the exception's message is passed on when it has one;
            ' otherwise a fixed scope message is used.
            Return ToolReply.Fail(If(String.IsNullOrWhiteSpace(ex.Message), "النطاق لا يسمح بقراءة هذه البيانات.", ex.Message))
        Catch ex As ArgumentException
            ' Argument and invalid-operation exceptions are treated as validation outcomes. Their
            ' message goes to the model unchanged so it can correct the call.
            Return ToolReply.Fail(ex.Message)
        Catch ex As InvalidOperationException
            Return ToolReply.Fail(ex.Message)
        Catch ex As Exception
            ' Any other exception is captured for diagnostics, tagged with the tool name. The
            ' model gets only a generic retry message.
            VelratoFailureDiagnostics.Capture(ex, "ReportStudio.Analyst." & name, "", Nothing)
            Return ToolReply.Fail("تعذر تنفيذ الأداة الآن. جرّب طريقة أخرى.")
        End Try
    End Function

    ''' <summary>run_report: يشغّل تعريف v:1 على مصدر موثق أو تقريرًا رسميًا. إن لم تُحدَّد الكيانات المطلوبة
    ''' أعاد قائمة المعرفات المتاحة للاختيار.</summary>
    Private Shared Function RunReport(turn As Turn, input As Newtonsoft.Json.Linq.JObject) As ToolReply
        ' A missing or non-object definition fails immediately.
        Dim definition = TryCast(input("definition"), Newtonsoft.Json.Linq.JObject)
        If definition Is Nothing Then Return ToolReply.Fail("definition مطلوب.")
        ' Later steps work on a copy, so the definition stored in LastDefinition is a separate
        ' object from the tool input.
        definition = CType(definition.DeepClone(), Newtonsoft.Json.Linq.JObject)
        Dim source = TryCast(definition("source"), Newtonsoft.Json.Linq.JObject)
        ' A missing source or kind becomes "", which falls into the rejection branch. Analysis SQL
        ' must go through run_query.
        Select Case If(source?.Value(Of String)("kind"), "")
            Case "semantic", "catalog"
            Case Else
                Return ToolReply.Fail("run_report يقبل source.kind = 'semantic' أو 'catalog' فقط. للاستعلام على الحزم استعمل run_query.")
        End Select
        ' Resolve receives only identifier parameters that are already grounded (see
        ' GroundedPrior). A non-null result means a required entity is still unresolved and
        ' carries entity_choices.
        Dim choices = VelratoReportStudioEntityResolution.Resolve(turn.Context, turn.Prompt, GroundedPrior(turn, definition), definition)
        If choices IsNot Nothing Then
            ' The choice list is returned as a failed reply, so the model either picks an id and
            ' calls again or asks the user; it is never treated as a result.
            Dim reply As New Text.StringBuilder("لم يُحدَّد كيان مطلوب. اختر معرفًا من القائمة وضعه في البارامتر، أو اسأل المستخدم بـ ask_user:")
            For Each group In choices("entity_choices").OfType(Of Newtonsoft.Json.Linq.JObject)()
                Dim [key] = group.Value(Of String)("param_key")
                reply.AppendLine().Append("- ").Append([key]).Append(" (").Append(group.Value(Of String)("caption")).Append("): ")
                Dim items = TryCast(group("items"), Newtonsoft.Json.Linq.JArray)
                If items Is Nothing OrElse items.Count = 0 Then
                    reply.Append("لا نتائج بهذا الاسم.")
                Else
                    ' At most 12 items per group are listed. Each listed id is added to Grounded
                    ' under KindFor(param_key), so a later run_report that uses it survives
                    ' GroundedPrior.
                    For Each row In items.OfType(Of Newtonsoft.Json.Linq.JObject)().Take(12)
                        Dim id = If(row.Value(Of String)("id"), "")
                        turn.Grounded.Add(VelratoReportStudioEntityResolution.KindFor([key]) & ":" & id)
                        reply.Append(id).Append(" = ").Append(row.Value(Of String)("label")).Append("؛ ")
                    Next
                End If
            Next
            Return ToolReply.Fail(reply.ToString())
        End If
        Dim run = SilaReportStudio.Run(turn.Context, definition, turn.Token)
        ' A null run, or one that is not Ok, yields its message or a fixed text. The Last* state
        ' is left untouched, so the previous result is still available to present.
        If run Is Nothing OrElse Not run.Ok Then
            Return ToolReply.Fail(If(run Is Nothing OrElse String.IsNullOrWhiteSpace(run.Message), "تعذر تشغيل التقرير.", run.Message))
        End If
        Dim preview = TryCast(run.PreviewJson("preview"), Newtonsoft.Json.Linq.JObject)
        ' A missing preview, or a preview without a complete flag, counts as complete.
        Dim complete = preview Is Nothing OrElse preview.Value(Of Boolean?)("complete").GetValueOrDefault(True)
        Dim notes As New List(Of String)
        Dim validation = If(preview Is Nothing, Nothing, TryCast(preview("validation"), Newtonsoft.Json.Linq.JObject))
        If validation IsNot Nothing Then
            ' Any validation state other than "verified", including a missing one, is reported as
            ' unverified. At most six validation messages are passed on.
            notes.Add("الحالة: " & If(validation.Value(Of String)("state") = "verified", "موثقة", "غير موثقة"))
            Dim messages = TryCast(validation("messages"), Newtonsoft.Json.Linq.JArray)
            If messages IsNot Nothing Then notes.AddRange(messages.Select(Function(m) CStr(m)).Take(6))
        End If
        ' Official totals are passed as compact JSON exactly as the report engine returned them.
        If preview IsNot Nothing AndAlso TypeOf preview("totals") Is Newtonsoft.Json.Linq.JObject Then
            notes.Add("المجاميع الرسمية: " & preview("totals").ToString(Newtonsoft.Json.Formatting.None))
        End If
        ' The turn state is only updated after a successful run. Both LastAutoTotals and
        ' LastIsQuery are reset, because the previous result may have come from run_query.
        turn.LastDefinition = definition
        turn.LastRun = run
        turn.LastTable = run.OutputTable
        turn.LastComplete = complete
        turn.LastAutoTotals = True
        turn.LastIsQuery = False
        Return ToolReply.Ok(Summary(run.OutputTable, complete, notes))
    End Function

    ''' <summary>run_query: استعلام SELECT حر على حزم البيانات بمهلة محدودة. يُبنى منه تعريف تحليل بأعمدة النتيجة
    ''' ومجاميع الأعمدة الرقمية الجمعية.</summary>
    Private Shared Function RunQuery(turn As Turn, input As Newtonsoft.Json.Linq.JObject) As ToolReply
        ' Missing sql or purpose becomes "". The purpose is cut to 200 characters and later serves
        ' as the default title.
        Dim sql = (If(input.Value(Of String)("sql"), "")).Trim()
        Dim purpose = Truncate((If(input.Value(Of String)("purpose"), "")).Trim(), 200)
        If sql = "" Then Return ToolReply.Fail("sql مطلوب.")
        ' The source records the SQL and purpose. PeriodOf then adds params and optionally a
        ' period object, so Deliver can rerun this definition later.
        Dim source As New Newtonsoft.Json.Linq.JObject From {
            {"kind", "analysis"}, {"sql", sql}, {"purpose", purpose}}
        Dim [from] As Date, [to] As Date
        ' PeriodOf sets from and to through ByRef parameters. It returns an error text, or Nothing
        ' on success.
        Dim periodProblem = PeriodOf(turn, TryCast(input("period"), Newtonsoft.Json.Linq.JObject), source, [from], [to])
        If periodProblem IsNot Nothing Then Return ToolReply.Fail(periodProblem)
        ' The runner receives the same resolved range that the notes report to the model.
        Dim result = SilaReportStudioPackRunner.Execute(turn.Context, sql, [from], [to], QueryTimeoutSeconds, turn.Token)
        If Not result.Ok Then Return ToolReply.Fail(result.Message)
        ' The definition is built from the actual result columns. Captions equal the column names
        ' until present supplies others.
        Dim definition As New Newtonsoft.Json.Linq.JObject From {
            {"v", 1}, {"title", If(purpose = "", "تحليل", purpose)}, {"source", source}}
        Dim columns As New Newtonsoft.Json.Linq.JArray()
        For Each pc As Data.DataColumn In result.Table.Columns
            columns.Add(New Newtonsoft.Json.Linq.JObject From {
                {"key", pc.ColumnName}, {"caption", pc.ColumnName}, {"visible", True}})
        Next
        definition("columns") = columns
        Dim metrics As New Newtonsoft.Json.Linq.JArray()
        ' A sum metric is added only for columns that the verdict marks additive, that exist in
        ' the table, and whose .NET type is numeric. For example, an additive column typed String
        ' gets no metric.
        For Each additive In result.Verdict.Columns.Where(Function(c) c.Additive AndAlso result.Table.Columns.Contains(c.Name))
            Dim pc = result.Table.Columns(additive.Name)
            Select Case Type.GetTypeCode(pc.DataType)
                Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32,
                     TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                    metrics.Add(New Newtonsoft.Json.Linq.JObject From {{"key", additive.Name}, {"aggregate", "sum"}})
            End Select
        Next
        If metrics.Count > 0 Then definition("metrics") = metrics
        ' More than six columns selects landscape orientation. Totals are shown only when at least
        ' one metric exists and the result was not truncated.
        definition("layout") = New Newtonsoft.Json.Linq.JObject From {
            {"orientation", If(result.Table.Columns.Count > 6, "landscape", "portrait")},
            {"paper", "A4"},
            {"show_totals", metrics.Count > 0 AndAlso result.Complete}}
        ' The notes give the model the resolved period as yyyy-MM-dd and label the result as a
        ' free analysis.
        Dim notes As New List(Of String) From {
            "الفترة: من " & [from].ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & " إلى " &
            [to].ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture),
            "الشارة: تحليل حر"}
        ' When the verdict disallows automatic totals, the model is told not to use
        ' total/avg/share links. Present's narrative check receives the same flag through
        ' LastAutoTotals.
        If Not result.Verdict.AutoTotals Then
            notes.Add("النتيجة ربط بين مصادر: لا مجاميع آلية ولا روابط total/avg/share في الشرح.")
        End If
        If Not result.Complete Then
            ' The note states a 50,000-row limit and asks the model to aggregate or narrow the
            ' period.
            notes.Add("النتيجة ناقصة: بلغت حد " & (50000).ToString(Globalization.CultureInfo.InvariantCulture) & " صف. اجمع في الاستعلام أو ضيّق الفترة.")
        End If
        turn.LastDefinition = definition
        ' LastRun is cleared because a query has no run result object. Deliver then runs the
        ' generated definition through the report engine.
        turn.LastRun = Nothing
        turn.LastTable = result.Table
        turn.LastComplete = result.Complete
        turn.LastAutoTotals = result.Verdict.AutoTotals
        turn.LastIsQuery = True
        Return ToolReply.Ok(Summary(result.Table, result.Complete, notes))
    End Function

    ''' <summary>
    ''' With neither from nor to given, a preset (default year_to_date) is resolved against today
    ''' and the fiscal year start. The source then stores the preset instead of fixed dates.
    ''' Otherwise both dates must parse exactly, and the source stores them as params.
    ''' </summary>
    Private Shared Function PeriodOf(turn As Turn, period As Newtonsoft.Json.Linq.JObject, source As Newtonsoft.Json.Linq.JObject,
                                     ByRef fromDate As Date, ByRef toDate As Date) As String
        Dim preset = If(period Is Nothing, Nothing, period.Value(Of String)("preset"))
        Dim fromText = If(period Is Nothing, Nothing, period.Value(Of String)("from"))
        Dim toText = If(period Is Nothing, Nothing, period.Value(Of String)("to"))
        ' If only one of from and to is given, the code skips this branch. Exact parsing then
        ' fails on the empty one, and the format message is returned.
        If String.IsNullOrWhiteSpace(fromText) AndAlso String.IsNullOrWhiteSpace(toText) Then
            If String.IsNullOrWhiteSpace(preset) Then preset = "year_to_date"
            Select Case preset
                Case "this_month", "last_month", "year_to_date"
                Case Else
                    Return "period.preset غير معروف."
            End Select
            Dim periodDefinition As New VelratoReportPeriod() With {
                .Preset = preset, .FromKey = "date_from", .ToKey = "date_to"}
            ' Resolve returns a pair: Key is the start date and Value is the end date.
            ' turn.YearStart may be Nothing when the fiscal start could not be read.
            Dim range = periodDefinition.Resolve(Date.Today, turn.YearStart)
            fromDate = range.Key
            toDate = range.Value
            ' Params are emptied because the period object supplies the date_from and date_to keys
            ' when the definition is rerun.
            source("params") = New Newtonsoft.Json.Linq.JObject()
            source("period") = New Newtonsoft.Json.Linq.JObject From {
                {"preset", preset}, {"from_key", "date_from"}, {"to_key", "date_to"}}
            Return Nothing
        End If
        If Not Date.TryParseExact((If(fromText, "")).Trim(), "yyyy-MM-dd",
                                  Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, fromDate) OrElse
           Not Date.TryParseExact((If(toText, "")).Trim(), "yyyy-MM-dd",
                                  Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, toDate) Then
            Return "period يحتاج from و to بصيغة yyyy-MM-dd، أو preset."
        End If
        ' Equal dates are accepted, giving a one-day range. Only a start after the end is
        ' rejected.
        If fromDate > toDate Then Return "بداية الفترة بعد نهايتها."
        ' Explicit dates are written as params under the same keys the preset path uses, and no
        ' period object is added.
        source("params") = New Newtonsoft.Json.Linq.JObject From {
            {"date_from", fromDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)},
            {"date_to", toDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)}}
        Return Nothing
    End Function

    ''' <summary>peek_values: حتى 30 قيمة مختلفة لعمود في حزمة خلال آخر سنتين، لتعرف كيف كُتب الاسم قبل التصفية.
    ''' لا يغيّر آخر نتيجة.</summary>
    Private Shared Function PeekValues(turn As Turn, input As Newtonsoft.Json.Linq.JObject) As ToolReply
        Dim pack = (If(input.Value(Of String)("pack"), "")).Trim()
        Dim column = (If(input.Value(Of String)("column"), "")).Trim()
        Dim search = (If(input.Value(Of String)("search"), "")).Trim()
        ' Both names must start with a lowercase letter or underscore and contain only lowercase
        ' letters, digits and underscores, at most 41 characters. This matters because they are
        ' concatenated directly into the SQL text.
        If Not Text.RegularExpressions.Regex.IsMatch(pack, "^[a-z_][a-z0-9_]{0,40}$") OrElse
           Not Text.RegularExpressions.Regex.IsMatch(column, "^[a-z_][a-z0-9_]{0,40}$") Then
            Return ToolReply.Fail("اسم الحزمة أو العمود غير صالح.")
        End If
        ' The search text is capped at 60 characters before escaping.
        If search.Length > 60 Then search = search.Substring(0, 60)
        ' In the search text, single quotes are doubled, '[' and '%' are removed, and '_' becomes
        ' a space before it is placed in N'%…%'. For example, "o'neil_%" becomes N'%o''neil %'.
        Dim sql = "SELECT DISTINCT TOP 30 " & column & " AS value FROM " & pack &
                  If(search = "", "", " WHERE " & column & " LIKE N'%" &
                     search.Replace("'", "''").Replace("[", "").Replace("%", "").Replace("_", " ") & "%'") &
                  " ORDER BY value"
        ' The window is fixed to the last two years ending today, whatever period the model used
        ' elsewhere.
        Dim [to] = Date.Today
        Dim result = SilaReportStudioPackRunner.Execute(turn.Context, sql, [to].AddYears(-2), [to], QueryTimeoutSeconds, turn.Token)
        If Not result.Ok Then Return ToolReply.Fail(result.Message)
        ' Null values are skipped, and the rest are converted with the invariant culture. An empty
        ' list returns a successful "no matching values" reply.
        Dim values = result.Table.Rows.Cast(Of Data.DataRow)() _
            .Where(Function(r) Not r.IsNull(0)) _
            .Select(Function(r) Convert.ToString(r(0), Globalization.CultureInfo.InvariantCulture)).ToList()
        If values.Count = 0 Then Return ToolReply.Ok("لا قيم مطابقة في آخر سنتين.")
        Return ToolReply.Ok("القيم (آخر سنتين): " & String.Join(" | ", values))
    End Function

    ''' <summary>find_entity: يبحث عن كيان باسمه أو رقمه، ويسجل المعرفات المعادة كمعرفات موثوقة يجوز وضعها
    ''' في بارامترات *_id لاحقًا.</summary>
    Private Shared Function FindEntity(turn As Turn, input As Newtonsoft.Json.Linq.JObject) As ToolReply
        Dim kind = (If(input.Value(Of String)("kind"), "")).Trim()
        Dim search = (If(input.Value(Of String)("text"), "")).Trim()
        ' The kind list matches the tool schema's enum.
        If Not {"account", "currency", "branch", "cost", "project", "item", "store"}.Contains(kind) Then
            Return ToolReply.Fail("kind غير معروف.")
        End If
        ' The search text must be 2 to 120 characters after trimming. Both the too-short and
        ' too-long cases return the same message.
        If search.Length < 2 OrElse search.Length > 120 Then
            Return ToolReply.Fail("اكتب حرفين على الأقل من الاسم أو الرقم.")
        End If
        Dim rows = VelratoReportStudioEntityResolution.Lookup(turn.Context, kind, search, Nothing, Nothing)
        If rows.Count = 0 Then Return ToolReply.Ok("لا نتائج بهذا الاسم. جرّب جزءًا آخر منه أو اسأل المستخدم.")
        Dim reply As New Text.StringBuilder("النتائج (المعرف = الاسم):")
        ' At most 12 rows are listed. Each id is grounded as kind:id, so a later *_id parameter
        ' carrying it is kept by GroundedPrior.
        For Each row In rows.OfType(Of Newtonsoft.Json.Linq.JObject)().Take(12)
            Dim id = If(row.Value(Of String)("id"), "")
            turn.Grounded.Add(kind & ":" & id)
            reply.AppendLine().Append(id).Append(" = ").Append(row.Value(Of String)("label"))
            ' Rows whose exact flag is true are marked as exact matches. A missing flag counts as
            ' false.
            If row.Value(Of Boolean?)("exact").GetValueOrDefault(False) Then reply.Append(" (مطابقة تامة)")
        Next
        Return ToolReply.Ok(reply.ToString())
    End Function

    ''' <summary>ask_user: يعرض على المستخدم سؤالًا واحدًا مع حتى أربعة خيارات، وينهي الدور.</summary>
    Private Shared Function AskUser(turn As Turn, input As Newtonsoft.Json.Linq.JObject) As ToolReply
        ' The question is reduced to plain text, trimmed, and cut to 300 characters. Only an empty
        ' result is rejected.
        Dim question = Truncate(SilaReportStudioNarrative.PlainText(If(input.Value(Of String)("question"), "")).Trim(), 300)
        If question = "" Then Return ToolReply.Fail("question مطلوب.")
        Dim outcome As New VelratoReportStudioAnalystOutcome() With {.Kind = "question", .Message = question}
        Dim choices = TryCast(input("choices"), Newtonsoft.Json.Linq.JArray)
        If choices IsNot Nothing Then
            ' Non-string entries and blank strings are dropped, and the first four remaining are
            ' kept. Each is cut to 80 characters and used as both label and value.
            For Each choice In choices.Where(Function(c) c.Type = Newtonsoft.Json.Linq.JTokenType.String) _
                                    .Select(Function(c) CStr(c).Trim()).Where(Function(c) c <> "").Take(4)
                Dim text = Truncate(SilaReportStudioNarrative.PlainText(choice), 80)
                outcome.Choices.Add(New Newtonsoft.Json.Linq.JObject From {
                    {"label", text}, {"value", text}})
            Next
        End If
        ' Setting Outcome ends the turn. Any later tool use in the same model reply is refused,
        ' and the loop stops after this batch.
        turn.Outcome = outcome
        Return ToolReply.Ok("عُرض السؤال على المستخدم وانتهى الدور.")
    End Function

    ''' <summary>present: يطبّق العنوان وعناوين الأعمدة والرسم على آخر تعريف ناجح، ويتحقق من الشرح مقابل جدول
    ''' النتيجة، ثم يسلّم النتيجة وينهي الدور.</summary>
    Private Shared Function Present(turn As Turn, input As Newtonsoft.Json.Linq.JObject) As ToolReply
        ' Presenting needs both a stored definition and a table, which only a successful
        ' run_report or run_query sets.
        If turn.LastDefinition Is Nothing OrElse turn.LastTable Is Nothing Then
            Return ToolReply.Fail("لا توجد نتيجة ناجحة بعد. شغّل run_report أو run_query أولًا.")
        End If
        ' Edits go to a copy, so a failed present (for example, an unknown column key) leaves
        ' LastDefinition intact for a retry.
        Dim definition = CType(turn.LastDefinition.DeepClone(), Newtonsoft.Json.Linq.JObject)
        Dim title = Truncate((If(input.Value(Of String)("title"), "")).Trim(), 120)
        If title <> "" Then definition("title") = title
        Dim columns = TryCast(input("columns"), Newtonsoft.Json.Linq.JArray)
        If columns IsNot Nothing Then
            ' The dictionary holds the column JObjects that live inside the copied definition.
            ' Caption and visibility changes below therefore edit the definition in place.
            Dim shown = definition("columns").OfType(Of Newtonsoft.Json.Linq.JObject)().ToDictionary(Function(c) CStr(c("key")), StringComparer.Ordinal)
            For Each item In columns.OfType(Of Newtonsoft.Json.Linq.JObject)()
                Dim [key] = If(item.Value(Of String)("key"), "")
                ' One unknown key fails the whole present call and lists the valid keys, so no
                ' partial column edits are delivered.
                If Not shown.ContainsKey([key]) Then
                    Return ToolReply.Fail("العمود " & [key] & " ليس من أعمدة النتيجة: " & String.Join("، ", shown.Keys) & ".")
                End If
                Dim caption = Truncate((If(item.Value(Of String)("caption"), "")).Trim(), 120)
                ' An empty caption keeps the existing one. visible is applied only when the model
                ' sent a real boolean.
                If caption <> "" Then shown([key])("caption") = caption
                If item("visible") IsNot Nothing AndAlso item("visible").Type = Newtonsoft.Json.Linq.JTokenType.Boolean Then
                    shown([key])("visible") = item.Value(Of Boolean)("visible")
                End If
            Next
        End If
        Dim chart = TryCast(input("chart"), Newtonsoft.Json.Linq.JObject)
        ' An empty chart object is ignored. A non-empty chart is refused when the last result was
        ' truncated.
        If chart IsNot Nothing AndAlso chart.HasValues Then
            If Not turn.LastComplete Then
                Return ToolReply.Fail("النتيجة ناقصة؛ لا رسم فوقها. سلّم بلا chart أو اجمع في الاستعلام.")
            End If
            ' type defaults to bar. category_key may end up null, and value_keys defaults to an
            ' empty array.
            definition("chart") = New Newtonsoft.Json.Linq.JObject From {
                {"type", If(chart.Value(Of String)("type"), "bar")},
                {"category_key", chart.Value(Of String)("category_key")},
                {"value_keys", If(TryCast(chart("value_keys"), Newtonsoft.Json.Linq.JArray), New Newtonsoft.Json.Linq.JArray())}}
        End If
        Dim findings = (If(input.Value(Of String)("findings"), "")).Trim()
        ' Fill checks the findings against the last table, respecting completeness and the
        ' auto-totals flag. It receives the possibly updated title.
        Dim narrative = SilaReportStudioNarrative.Fill(findings, turn.LastTable, turn.LastComplete, turn.LastAutoTotals, CStr(definition("title")))
        If Not narrative.Ok Then Return ToolReply.Fail(narrative.Problem)
        ' The model's raw findings are stored in the definition, while the filled text from Fill
        ' becomes the outcome message. Blank findings remove any earlier narrative.
        If findings <> "" Then
            definition("narrative") = findings
        Else
            definition.Remove("narrative")
        End If
        Dim suggestions As New Newtonsoft.Json.Linq.JArray()
        Dim rawSuggestions = TryCast(input("suggestions"), Newtonsoft.Json.Linq.JArray)
        If rawSuggestions IsNot Nothing Then
            ' Only string suggestions are kept. Each is trimmed and cut to 80 characters, blanks
            ' are dropped, and at most four are kept.
            For Each suggestion In rawSuggestions.Where(Function(s) s.Type = Newtonsoft.Json.Linq.JTokenType.String) _
                                                 .Select(Function(s) Truncate(CStr(s).Trim(), 80)) _
                                                 .Where(Function(s) s <> "").Take(4)
                suggestions.Add(suggestion)
            Next
        End If
        ' If Deliver returns anything other than a result, present fails with that message, so the
        ' model can adjust and call present again.
        Dim delivered = Deliver(turn, definition, narrative.Text, suggestions)
        If delivered.Kind <> "result" Then Return ToolReply.Fail(delivered.Message)
        turn.Outcome = delivered
        Return ToolReply.Ok("سُلِّمت النتيجة للمستخدم وانتهى الدور.")
    End Function

    ''' <summary>يعيد استعمال آخر تشغيل للتقرير إن لم يتغير شكل التعريف، وإلا يتحقق من التعريف ويشغّله من جديد.</summary>
    Private Shared Function Deliver(turn As Turn, definition As Newtonsoft.Json.Linq.JObject, message As String,
                                    suggestions As Newtonsoft.Json.Linq.JArray) As VelratoReportStudioAnalystOutcome
        Dim run As VelratoReportRunResult
        ' The last run is reused only when it came from run_report and the two definitions differ
        ' only in title, narrative, chart or captions. Toggling a column's visible flag changes
        ' the shape and forces a rerun.
        If Not turn.LastIsQuery AndAlso turn.LastRun IsNot Nothing AndAlso
           Newtonsoft.Json.Linq.JToken.DeepEquals(Shape(definition), Shape(turn.LastDefinition)) Then
            run = turn.LastRun
        Else
            Try
                ' Validation runs on a copy, so it cannot alter the definition that is then run
                ' and returned.
                SilaReportStudioService.Validate(turn.Context, CType(definition.DeepClone(), Newtonsoft.Json.Linq.JObject))
                run = SilaReportStudio.Run(turn.Context, definition, turn.Token)
            Catch ex As OperationCanceledException
                Throw
            Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is UnauthorizedAccessException
                Return New VelratoReportStudioAnalystOutcome() With {.Kind = "message", .Message = ex.Message}
            End Try
        End If
        If run Is Nothing OrElse Not run.Ok Then
            Return New VelratoReportStudioAnalystOutcome() With {
                .Kind = "message", .Message = If(run Is Nothing OrElse String.IsNullOrWhiteSpace(run.Message), "تعذر تجهيز النتيجة.", run.Message)}
        End If
        Return New VelratoReportStudioAnalystOutcome() With {
            .Kind = "result", .Definition = definition, .Run = run,
            .Message = If(message, ""), .Suggestions = suggestions}
    End Function

    ''' <summary>
    ''' Removes presentation-only fields so JToken.DeepEquals compares only what affects the data.
    ''' For example, two definitions that differ only in title produce equal shapes.
    ''' </summary>
    Private Shared Function Shape(definition As Newtonsoft.Json.Linq.JObject) As Newtonsoft.Json.Linq.JToken
        Dim copy = CType(definition.DeepClone(), Newtonsoft.Json.Linq.JObject)
        copy.Remove("title")
        copy.Remove("narrative")
        copy.Remove("chart")
        For Each column In VelratoReportDefinition.ObjectsOf(copy("columns"))
            column.Remove("caption")
        Next
        Return copy
    End Function

    ''' <summary>يسجل معرفات حقول الهوية في التعريف الحالي كمعرفات موثوقة لهذا الدور.</summary>
    Private Shared Sub GroundCurrent(turn As Turn)
        ' With no open definition, or no source.params object, nothing is grounded.
        Dim parameters = If(turn.Current Is Nothing, Nothing, TryCast(turn.Current.SelectToken("source.params"), Newtonsoft.Json.Linq.JObject))
        If parameters Is Nothing Then Return
        For Each [property] In parameters.Properties()
            ' Only identifier parameters with integer or string values are trusted. CStr gives the
            ' same text for 15 and "15", so both produce the key kind:15.
            If VelratoReportStudioEntityResolution.IsIdentifier([property].Name) AndAlso
               ({Newtonsoft.Json.Linq.JTokenType.Integer, Newtonsoft.Json.Linq.JTokenType.String}) _
                   .Contains([property].Value.Type) Then
                turn.Grounded.Add(VelratoReportStudioEntityResolution.KindFor([property].Name) & ":" & CStr([property].Value))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns a copy of the definition in which ungrounded identifier parameters are removed and
    ''' other parameters stay. It returns Nothing unless at least one identifier parameter is
    ''' grounded.
    ''' </summary>
    Private Shared Function GroundedPrior(turn As Turn, definition As Newtonsoft.Json.Linq.JObject) As Newtonsoft.Json.Linq.JObject
        definition = CType(definition.DeepClone(), Newtonsoft.Json.Linq.JObject)
        Dim parameters = TryCast(definition.SelectToken("source.params"), Newtonsoft.Json.Linq.JObject)
        If parameters Is Nothing Then Return Nothing
        Dim trusted = False
        ' ToList snapshots the properties, because removing them while enumerating Properties()
        ' directly would break the enumeration.
        For Each [property] In parameters.Properties().ToList()
            If VelratoReportStudioEntityResolution.IsIdentifier([property].Name) AndAlso
               ({Newtonsoft.Json.Linq.JTokenType.Integer, Newtonsoft.Json.Linq.JTokenType.String}) _
                   .Contains([property].Value.Type) AndAlso
               turn.Grounded.Contains(VelratoReportStudioEntityResolution.KindFor([property].Name) & ":" & CStr([property].Value)) Then
                trusted = True
            ElseIf VelratoReportStudioEntityResolution.IsIdentifier([property].Name) Then
                [property].Remove()
            End If
        Next
        Return If(trusted, definition, Nothing)
    End Function

    ''' <summary>
    ''' Builds the compact JSON the model sees for a result: per-column type and statistics, row
    ''' count, completeness, first rows, and notes.
    ''' </summary>
    Private Shared Function Summary(table As Data.DataTable, complete As Boolean, notes As IEnumerable(Of String)) As String
        Dim columns As New Newtonsoft.Json.Linq.JArray()
        For Each column As Data.DataColumn In table.Columns
            Dim entry As New Newtonsoft.Json.Linq.JObject From {{"key", column.ColumnName}}
            ' Numeric columns are summed and ranged as Decimal. sum, min and max are omitted when
            ' every value is null.
            If SilaReportStudioNarrative.IsNumeric(column) Then
                entry("type") = "number"
                Dim values = table.Rows.Cast(Of Data.DataRow)().Where(Function(r) Not r.IsNull(column)) _
                    .Select(Function(r) Convert.ToDecimal(r(column), Globalization.CultureInfo.InvariantCulture)).ToList()
                If values.Count > 0 Then
                    entry("sum") = values.Sum() : entry("min") = values.Min() : entry("max") = values.Max()
                End If
            Else
                ' For non-numeric columns, distinct string forms are counted with a cap of 1001. A
                ' count of 1001 therefore means more than 1000 distinct values.
                entry("type") = If(column.DataType Is GetType(Date), "date", "text")
                entry("distinct") = table.Rows.Cast(Of Data.DataRow)() _
                    .Select(Function(r) Convert.ToString(r(column), Globalization.CultureInfo.InvariantCulture)) _
                    .Distinct(StringComparer.Ordinal).Take(1001).Count()
            End If
            columns.Add(entry)
        Next
        ' If the JSON is too long, the sample halves: 30, 15, 7, 3, 1, 0. At zero sample rows the
        ' JSON is returned even if over the cap, and AskAsync's Truncate then cuts it.
        Dim sample = Math.Min(SampleRows, table.Rows.Count)
        Do
            Dim rows As New Newtonsoft.Json.Linq.JArray()
            For rowIndex = 0 To sample - 1
                Dim entries As New Newtonsoft.Json.Linq.JArray()
                For Each column As Data.DataColumn In table.Columns
                    Dim value = table.Rows(rowIndex)(column)
                    If value Is Nothing OrElse value Is DBNull.Value Then
                        entries.Add(Newtonsoft.Json.Linq.JValue.CreateNull())
                    ElseIf TypeOf value Is Date Then
                        entries.Add(CType(value, Date).ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture))
                    ElseIf TypeOf value Is String Then
                        entries.Add(Truncate(CStr(value), 80))
                    Else
                        entries.Add(Newtonsoft.Json.Linq.JToken.FromObject(value))
                    End If
                Next
                rows.Add(entries)
            Next
            Dim result = (New Newtonsoft.Json.Linq.JObject From {
                {"rows", table.Rows.Count}, {"complete", complete}, {"columns", columns},
                {"first_rows", rows}, {"notes", New Newtonsoft.Json.Linq.JArray(notes.ToArray())}}).ToString(Newtonsoft.Json.Formatting.None)
            If result.Length <= ToolResultChars OrElse sample = 0 Then Return result
            sample \= 2
        Loop
    End Function

#End Region

#Region "التعليمات الثابتة تُبنى مرة واحدة"

    ''' <summary>
    ''' This lock guards the lazy build of the shared static prompt.
    ''' </summary>
    Private Shared ReadOnly _staticLock As New Object()
    Private Shared _static As String

    Friend Shared Function StaticPrompt() As String
        SyncLock _staticLock
            ' The prompt is built once per process from two knowledge documents and the pack
            ' dictionary. Every later turn receives the identical string, which keeps the first
            ' system block stable for caching.
            If _static Is Nothing Then
                Dim awareness As New Text.StringBuilder()
                awareness.AppendLine(VelratoAiEngine.Knowledge("VELRATO_AI_PERSONA.md"))
                awareness.AppendLine()
                awareness.AppendLine(VelratoAiEngine.Knowledge("VELRATO_STUDIO_ANALYST.md"))
                awareness.AppendLine()
                awareness.AppendLine(SilaReportStudioPacks.Dictionary())
                _static = awareness.ToString().Trim()
            End If
            Return _static
        End SyncLock
    End Function

    ''' <summary>
    ''' Produces two system blocks. The static one is cached with a one-hour lifetime. The per-turn
    ''' one holds today's date, the fiscal start as dd/MM, pack notes and the catalogue JSON, with a
    ''' default ephemeral cache mark. The static block comes first so its cached prefix stays
    ''' reusable when the per-turn text changes.
    ''' </summary>
    Private Shared Function BuildSystem(catalogue As Newtonsoft.Json.Linq.JObject, packNotes As String,
                                        today As Date, yearStart As Date?) As Newtonsoft.Json.Linq.JArray
        Dim volatileText As New Text.StringBuilder()
        volatileText.AppendLine("تاريخ اليوم: " & today.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture))
        If yearStart.HasValue Then
            volatileText.AppendLine("بداية السنة المالية (يوم/شهر): " & yearStart.Value.ToString("dd/MM", Globalization.CultureInfo.InvariantCulture))
        End If
        If packNotes <> "" Then volatileText.AppendLine(packNotes)
        volatileText.AppendLine("قاموس المصادر الموثقة والتقارير الرسمية لهذا المستخدم (لأداة run_report، JSON):")
        volatileText.Append(catalogue.ToString(Newtonsoft.Json.Formatting.None))
        Return New Newtonsoft.Json.Linq.JArray(
            New Newtonsoft.Json.Linq.JObject From {
                {"type", "text"}, {"text", StaticPrompt()},
                {"cache_control", New Newtonsoft.Json.Linq.JObject From {{"type", "ephemeral"}, {"ttl", "1h"}}}},
            New Newtonsoft.Json.Linq.JObject From {
                {"type", "text"}, {"text", volatileText.ToString()},
                {"cache_control", New Newtonsoft.Json.Linq.JObject From {{"type", "ephemeral"}}}})
    End Function

#End Region

#Region "الدور"

    ''' <summary>يدير دور المحلل: يستدعي النموذج حتى سبع مرات داخل سقف زمني، وينفذ أدواته، ثم يعيد النتيجة أو
    ''' السؤال أو رسالة، ويسجل الاستهلاك.</summary>
    Friend Shared Async Function AskAsync(context As VelratoReportStudioContext, prompt As String,
                                          current As Newtonsoft.Json.Linq.JObject,
                                          history As Newtonsoft.Json.Linq.JArray,
                                          progress As Action(Of String),
                                          token As Threading.CancellationToken) As Task(Of VelratoReportStudioAnalystOutcome)
        ' The stopwatch starts before validation, so ElapsedMs covers the whole call.
        Dim elapsed = Stopwatch.StartNew()
        ' DemandAi runs before the prompt checks, so its failure takes precedence over an empty or
        ' long prompt.
        Dim ai = SilaReportStudioService.DemandAi(context)
        If String.IsNullOrWhiteSpace(prompt) Then Throw New ArgumentException("اكتب طلبك أولًا.")
        If prompt.Length > MaxPromptLength Then Throw New ArgumentException("الطلب أطول من المسموح؛ اختصره.")
        ' The prompt is trimmed only after the length check.
        Dim turn As New Turn() With {
            .Context = context, .Prompt = prompt.Trim(), .Current = current, .Progress = progress, .Token = token}
        Report(turn, "يفهم الطلب…")
        ' Four catalogue sections are removed. The rest is serialized verbatim into the per-turn
        ' system block.
        Dim catalogue = SilaReportStudioService.Catalog(context)
        catalogue.Remove("sharing")
        catalogue.Remove("templates")
        catalogue.Remove("capabilities")
        catalogue.Remove("free_query")
        Dim logContext As New SilaAiLogContext() With {
            .Source = "report-studio-analyst",
            .UserText = turn.Prompt}
        Dim adminRoute As SilaAiClaudeClient.Route = Nothing
        Dim clientID = ""
        Dim liteOnly = False
        Dim notes As String
        ' The route or quota check, fiscal start and pack notes are read inside the actor scope.
        Using SilaReportStudioService.EnterActor(context)
            ' Admin mode needs a configured route. Otherwise the quota decision must allow
            ' execution and be neither blocked nor AI-disabled. Its client id and lite-only flag
            ' are kept for usage registration and model choice.
            If ai.AiMode = "admin" Then
                adminRoute = SilaAiAdminCredential.ResolveRoute()
                If adminRoute Is Nothing Then Throw New InvalidOperationException("وضع الإدارة غير مهيأ على هذا الجهاز.")
            Else
                Dim decision = SilaAiQuotaService.EvaluateExecution("", logContext, turn.Prompt)
                If decision Is Nothing OrElse Not decision.CanExecute OrElse decision.IsBlocked OrElse decision.IsAiDisabled Then
                    Throw New VelratoAiQuotaException(If(decision Is Nothing, "تعذر التحقق من الحصة.", decision.MessageText), "studio_quota", Nothing)
                End If
                clientID = decision.ClientID
                liteOnly = decision.IsLiteOnly
            End If
            ' A failure reading the fiscal start is ignored. YearStart stays Nothing and presets
            ' resolve without it.
            Try
                Dim yearStart As Date? = SilaSchemaCatalog.GetProgramYearStartDate()
                If yearStart.HasValue Then turn.YearStart = yearStart.Value
            Catch
            End Try
            notes = SilaReportStudioPacks.UserNotes(context)
        End Using
        ' Identifiers in the open definition are grounded before the first request, so the model
        ' can reuse them without calling find_entity.
        GroundCurrent(turn)
        ' The first model string is chosen only when not in admin mode and the quota is lite-only;
        ' every other case uses the second.
        Dim model As String = If(ai.AiMode <> "admin" AndAlso liteOnly, "claude-haiku-5-5", "claude-sonnet-5-5")
        Dim systemBlocks = BuildSystem(catalogue, notes, Date.Today, turn.YearStart)
        Dim tools = ToolDefinitions()
        Dim history_ As New Newtonsoft.Json.Linq.JArray()
        ' The first user message is one text block of JSON: the request, the open definition or
        ' null, and the normalized history when it is not empty.
        Dim carrier As New Newtonsoft.Json.Linq.JObject From {
            {"request", turn.Prompt}, {"current_definition", If(current Is Nothing, Newtonsoft.Json.Linq.JValue.CreateNull(), CType(current.DeepClone(), Newtonsoft.Json.Linq.JToken))}}
        Dim prior = SilaReportStudioService.NormalizeHistory(history)
        If prior.Count > 0 Then carrier("history") = prior
        history_.Add(New Newtonsoft.Json.Linq.JObject From {
            {"role", "user"}, {"content", New Newtonsoft.Json.Linq.JArray(VelratoAiEngine.TextBlock(carrier.ToString(Newtonsoft.Json.Formatting.None)))}})
        Dim outcome As New VelratoReportStudioAnalystOutcome()
        Dim leadText = ""
        Dim budgetNote As String = Nothing
        ' The linked source cancels on the caller's token or after TurnBudgetSeconds. Tool
        ' executions see that budget through turn.Token.
        Using budget = Threading.CancellationTokenSource.CreateLinkedTokenSource(token)
            budget.CancelAfter(TimeSpan.FromSeconds(TurnBudgetSeconds))
            turn.Token = budget.Token
            Try
                For step_ = 1 To MaxModelCalls
                    budget.Token.ThrowIfCancellationRequested()
                    ' On the last step, a system note is added and tools are disabled. The final
                    ' request can only answer in text, which becomes leadText.
                    Dim mustAnswer = step_ = MaxModelCalls
                    If mustAnswer Then
                        history_.Add(Note("[تنبيه من النظام وليس من المستخدم] انتهت الخطوات المتاحة لهذا الطلب. إن " &
                                          "كانت لديك نتيجة ناجحة فاكتب شرحها في سطرين بلا أرقام، وإلا فقل بوضوح ما الذي " &
                                          "تعذّر واقترح صيغة أدق."))
                    End If
                    Dim reply = Await SilaAiClaudeClient.SendAsync(
                        New Newtonsoft.Json.Linq.JObject From {
                            {"model", model},
                            {"max_tokens", MaxOutputTokens},
                            {"system", systemBlocks},
                            {"messages", WithCacheBreakpoint(history_)},
                            {"output_config", New Newtonsoft.Json.Linq.JObject From {{"effort", "medium"}}},
                            {"fallbacks", "default"},
                            {"tools", tools},
                            {"tool_choice", New Newtonsoft.Json.Linq.JObject From {{"type", If(mustAnswer, "none", "auto")}}}},
                        Nothing, budget.Token, adminRoute).ConfigureAwait(False)
                    ' Model calls and cost are counted and usage is registered for every reply,
                    ' including failed ones.
                    outcome.ModelCalls += 1 : outcome.CostUsd += reply.CostUsd
                    SilaReportStudioService.RegisterGenerateUsage(reply, ai, clientID, liteOnly, turn.Prompt, logContext)
                    If Not reply.Succeeded Then
                        Dim errorCode = If(reply.ErrorCode, "")
                        ' Error codes starting with budget_ produce budget text with the reset
                        ' time; other failures produce a generic failure text. Either way the loop
                        ' ends, and the note later becomes the message or is appended to a result.
                        budgetNote = If(errorCode.StartsWith("budget_", StringComparison.Ordinal),
                            VelratoAiEngine.BudgetText(errorCode, reply.ResetUtc), VelratoAiEngine.FailureText(reply))
                        Exit For
                    End If
                    Dim uses = reply.ToolUses
                    ' A reply with no tool use ends the loop, and its trimmed text is kept as the
                    ' lead text.
                    If uses.Count = 0 Then
                        leadText = If(reply.Text, "").Trim()
                        Exit For
                    End If
                    ' In a reply cut off at max_tokens, no tool use is executed. Only its text
                    ' with " …" is recorded, followed by a correction note, and the step is still
                    ' spent.
                    If reply.StopReason = "max_tokens" Then
                        history_.Add(New Newtonsoft.Json.Linq.JObject From {
                            {"role", "assistant"}, {"content", New Newtonsoft.Json.Linq.JArray(VelratoAiEngine.TextBlock((If(reply.Text, "").Trim() & " …")))}})
                        history_.Add(Note("[تنبيه من النظام] انقطع ردك قبل اكتمال طلب الأداة. أعد الطلب بوسائط أقصر."))
                        Continue For
                    End If
                    ' The assistant content is recorded before the tool results, so each
                    ' tool_result that follows answers a tool_use in the preceding assistant
                    ' message.
                    history_.Add(New Newtonsoft.Json.Linq.JObject From {
                        {"role", "assistant"}, {"content", CleanContent(reply.Content)}})
                    Dim results As New Newtonsoft.Json.Linq.JArray()
                    For Each toolUse In uses
                        Dim name = If(toolUse.Value(Of String)("name"), "")
                        Dim input = TryCast(toolUse("input"), Newtonsoft.Json.Linq.JObject)
                        Dim replyTool As ToolReply
                        ' Checks run in order: invalid input, turn already ended, then duplicate.
                        ' Seen.Add records a key only when the earlier checks pass. Because all
                        ' whitespace is stripped, a text argument "a b" duplicates an otherwise
                        ' identical call with "ab".
                        If toolUse.Value(Of Boolean?)("_invalid_input").GetValueOrDefault(False) OrElse input Is Nothing Then
                            replyTool = ToolReply.Fail("وسائط الأداة غير مكتملة أو ليست JSON صالحًا. أعد الاستدعاء بوسائط صحيحة.")
                        ElseIf turn.Outcome IsNot Nothing Then
                            replyTool = ToolReply.Fail("انتهى الدور بالتسليم أو بسؤال المستخدم؛ لا أدوات بعده.")
                        ElseIf Not turn.Seen.Add(name & "|" & Text.RegularExpressions.Regex.Replace(input.ToString(Newtonsoft.Json.Formatting.None), "\s+", "")) Then
                            replyTool = ToolReply.Fail("استدعيت هذه الأداة بالوسائط نفسها في هذا الدور؛ استعمل نتيجتها السابقة أو غيّر الطلب.")
                        Else
                            turn.ToolCalls += 1
                            ' Execute runs on a thread-pool thread with the budget token, so a
                            ' synchronous query does not block the awaiting caller.
                            replyTool = Await Task.Run(Function() Execute(turn, name, input), budget.Token).ConfigureAwait(False)
                        End If
                        ' Every tool_use gets a tool_result, including refused ones. Each result's
                        ' content is cut to ToolResultChars.
                        results.Add(New Newtonsoft.Json.Linq.JObject From {
                            {"type", "tool_result"}, {"tool_use_id", toolUse.Value(Of String)("id")},
                            {"content", Truncate(If(replyTool.Text, ""), ToolResultChars)}, {"is_error", replyTool.Failed}})
                    Next
                    history_.Add(New Newtonsoft.Json.Linq.JObject From {{"role", "user"}, {"content", results}})
                    ' The loop stops only after the whole batch has results. Any tool uses after
                    ' the one that set Outcome were refused above.
                    If turn.Outcome IsNot Nothing Then Exit For
                Next
            Catch ex As OperationCanceledException When Not token.IsCancellationRequested
                ' سقف الدور: يُسلَّم بالنتيجة الناجحة الأخيرة إن وُجدت
            End Try
        End Using
        ' The exception filter above swallows only the budget timeout; user cancellation
        ' propagates. The caller's token is restored here so the fallback delivery is not
        ' cancelled by the spent budget.
        turn.Token = token
        token.ThrowIfCancellationRequested()
        Dim final = turn.Outcome
        If final Is Nothing Then
            ' With no outcome but an earlier successful run, that result is delivered with the
            ' cleaned lead text or UnfinishedText, and with no suggestions.
            If turn.LastDefinition IsNot Nothing Then
                final = Deliver(turn, turn.LastDefinition, CleanLead(turn, leadText, UnfinishedText), New Newtonsoft.Json.Linq.JArray())
            Else
                ' Without a result, the budget note wins. Next comes the lead text, only if it has
                ' no Western or Arabic-Indic digit. Otherwise NothingText is used. For example, a
                ' lead reading "2 accounts" is replaced by NothingText.
                final = New VelratoReportStudioAnalystOutcome() With {
                    .Kind = "message",
                    .Message = If(budgetNote, If(leadText <> "" AndAlso Not Text.RegularExpressions.Regex.IsMatch(leadText, "[0-9٠-٩]"), SilaReportStudioNarrative.PlainText(leadText), NothingText))}
            End If
        End If
        ' A budget failure after a usable result is appended to the result message instead of
        ' replacing it.
        If budgetNote IsNot Nothing AndAlso final.Kind = "result" Then final.Message = (final.Message & vbLf & budgetNote).Trim()
        ' Counters are copied from the accumulator, because final is a different object from
        ' outcome.
        final.ModelCalls = outcome.ModelCalls
        final.CostUsd = outcome.CostUsd
        final.ToolCalls = turn.ToolCalls
        SilaReportStudioService.ReconfirmAi(context, ai.AiMode)
        final.ElapsedMs = elapsed.ElapsedMilliseconds
        Log(context, turn, final)
        Return final
    End Function

    ''' <summary>
    ''' The lead text is cut to 1500 characters and validated with Fill against the last table,
    ''' using the prompt as the title argument. On failure or empty output, the fallback is
    ''' returned.
    ''' </summary>
    Private Shared Function CleanLead(turn As Turn, lead As String, fallback As String) As String
        If String.IsNullOrWhiteSpace(lead) Then Return fallback
        Dim narrative = SilaReportStudioNarrative.Fill(Truncate(lead, 1500), turn.LastTable, turn.LastComplete,
                                                       turn.LastAutoTotals, turn.Prompt)
        Return If(narrative.Ok AndAlso narrative.Text <> "", narrative.Text, fallback)
    End Function

    ''' <summary>
    ''' System notes are sent as user-role text messages. Their wording marks them as coming from
    ''' the system.
    ''' </summary>
    Private Shared Function Note(text As String) As Newtonsoft.Json.Linq.JObject
        Return New Newtonsoft.Json.Linq.JObject From {
            {"role", "user"}, {"content", New Newtonsoft.Json.Linq.JArray(VelratoAiEngine.TextBlock(text))}}
    End Function

    ''' <summary>
    ''' Removes the internal _invalid_input flag and empty text blocks before the reply is stored in
    ''' the history. If nothing is left, a "…" text block is added so the assistant message is never
    ''' empty.
    ''' </summary>
    Private Shared Function CleanContent(content As Newtonsoft.Json.Linq.JArray) As Newtonsoft.Json.Linq.JArray
        Dim parts As New Newtonsoft.Json.Linq.JArray()
        For Each part In content.OfType(Of Newtonsoft.Json.Linq.JObject)()
            Dim item = CType(part.DeepClone(), Newtonsoft.Json.Linq.JObject)
            item.Remove("_invalid_input")
            If item.Value(Of String)("type") = "text" AndAlso (If(item.Value(Of String)("text"), "")) = "" Then Continue For
            parts.Add(item)
        Next
        If parts.Count = 0 Then
            parts.Add(VelratoAiEngine.TextBlock("…"))
        End If
        Return parts
    End Function

    ''' <summary>
    ''' Marks only the last message's last non-thinking block with cache_control, working backwards
    ''' past thinking blocks. The copy keeps history_ itself unmarked, so earlier messages never
    ''' accumulate marks.
    ''' </summary>
    Private Shared Function WithCacheBreakpoint(messages As Newtonsoft.Json.Linq.JArray) As Newtonsoft.Json.Linq.JArray
        Dim withCache = CType(messages.DeepClone(), Newtonsoft.Json.Linq.JArray)
        If withCache.Count = 0 Then Return withCache
        Dim content = TryCast(withCache(withCache.Count - 1)("content"), Newtonsoft.Json.Linq.JArray)
        If content Is Nothing Then Return withCache
        For i = content.Count - 1 To 0 Step -1
            Dim part = TryCast(content(i), Newtonsoft.Json.Linq.JObject)
            If part Is Nothing Then Continue For
            Select Case part.Value(Of String)("type")
                Case "thinking", "redacted_thinking"
                Case Else
                    part("cache_control") = New Newtonsoft.Json.Linq.JObject From {{"type", "ephemeral"}}
                    Exit For
            End Select
        Next
        Return withCache
    End Function

    ''' <summary>
    ''' Nothing becomes "". Longer text is cut to the given number of characters with no ellipsis.
    ''' </summary>
    Private Shared Function Truncate(text As String, length As Integer) As String
        If text Is Nothing Then Return ""
        Return If(text.Length <= length, text, text.Substring(0, length))
    End Function

    ''' <summary>
    ''' Any logging failure is swallowed, so logging can never change or break the returned outcome.
    ''' </summary>
    Private Shared Sub Log(context As VelratoReportStudioContext, turn As Turn, outcome As VelratoReportStudioAnalystOutcome)
        Try
            SilaAiRuntimeLogger.WriteRuntimeEvent("STUDIO_ANALYST_TURN", "", New Dictionary(Of String, Object) From {
                {"user_no", context.Actor}, {"kind", outcome.Kind}, {"model_calls", outcome.ModelCalls},
                {"tool_calls", outcome.ToolCalls}, {"cost_usd", outcome.CostUsd}, {"elapsed_ms", outcome.ElapsedMs},
                {"query", turn.LastIsQuery}, {"rows", If(turn.LastTable Is Nothing, 0, turn.LastTable.Rows.Count)}})
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Progress callbacks can run on a thread-pool thread during tool execution. Their exceptions
    ''' are swallowed so they cannot fail a tool.
    ''' </summary>
    Private Shared Sub Report(turn As Turn, text As String)
        Try
            If turn.Progress IsNot Nothing Then turn.Progress(text)
        Catch
        End Try
    End Sub

#End Region

End Class
