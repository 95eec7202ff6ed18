' Turns a model's tool call into reviewable batches of accounting and inventory documents, then
' writes them through the web document runner. Draft checks and normalizes each requested
' document, picks its sheet, prices item lines, collects warnings and stores the batch in
' SilaAiPendingDraftStore under a draft id. It then either executes the batch at once for an
' explicit, warning-free create request or returns a review card with inline buttons. Button
' presses arrive through IsDocumentAction and HandleAction, and typed confirmations through
' Confirm; both end in Execute, which writes each row, records a per-row state inside the stored
' batch and then updates the batch state. Because rows keep their own state and effect ids,
' running Execute again on the same draft reports finished rows and attempts the rest.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq
Imports Telegram.Bot.Types.ReplyMarkups

''' <summary>«سيلا AI»: طبقة المستندات — تجهيز مسودات، بطاقة مراجعة، تنفيذ عبر مسار الويب الفعلي.
''' لا يُحفظ شيء إلا بعد زر/نداء تأكيد صريح، أو طلب إنشاء صريح ومكتمل بلا تحذيرات.
''' تُجهَّز دفعة مستندات دفعة واحدة (بطاقة قرار واحدة) حسب «طلبات المستخدم بالنص أو الصور».</summary>
Public NotInheritable Class SilaAiDocumentTools

    ''' <summary>
    ''' Marks callback data that belongs to this class. IsDocumentAction tests for it and
    ''' HandleAction strips it. Every button built here is this prefix, an action word, a colon and
    ''' the draft id in "N" form.
    ''' </summary>
    Friend Const ActionPrefix As String = "silaai_doc:"
    ''' <summary>حدّ عدد المستندات في الدفعة الواحدة.</summary>
    Friend Const MaxDocuments As Integer = 20

    ''' <summary>
    ''' Matches Arabic and English approval verbs anywhere in the text, ignoring case. Confirm
    ''' requires a match for action approve and also accepts one for save. WantsExplicitApproval
    ''' uses it only after negations are ruled out. Because it is an unanchored substring search,
    ''' any longer word that contains one of these forms also matches.
    ''' </summary>
    Private Shared ReadOnly ApproveWords As New Regex(
        "(اعتمد|اعتماد|اعتمدها|اعتمده|رحّل|رحل|ترحيل|approve|post)",
        RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
    ''' <summary>
    ''' Broader assent words, including generic agreement such as ok or yes. Only Confirm uses them,
    ''' and only to accept action save.
    ''' </summary>
    Private Shared ReadOnly SaveWords As New Regex(
        "(احفظ|حفظ|سجّل|سجل|نعم|موافق|تمام|اوكي|ok|yes)",
        RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)

    ''' <summary>
    ''' Private constructor: every member is Shared, so the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

#Region "Tools"

    ''' <summary>
    ''' Builds the draft_documents tool. Its JSON schema holds up to MaxDocuments document objects
    ''' plus an approve flag and an optional replace_draft_id, with nested schemas for journal lines
    ''' and item lines. The kind enum lists every registry kind, but the description names only
    ''' supported ones, and Draft rejects unsupported kinds itself. The handler runs Draft
    ''' synchronously and wraps its result in a completed task.
    ''' </summary>
    Public Shared Function DraftTool() As SilaAgentTool
        ' بند قيد عبر lines (side + account_id + amount)
        Dim lineSchema As JObject = New JObject(
            New JProperty("type", "object"),
            New JProperty("properties", New JObject(
                New JProperty("side", New JObject(New JProperty("type", "string"), New JProperty("enum", New JArray("debit", "credit")))),
                New JProperty("account_id", New JObject(New JProperty("type", "integer"), New JProperty("description", "المعرّف من find_account."))),
                New JProperty("amount", New JObject(New JProperty("type", "number"))),
                New JProperty("note", New JObject(New JProperty("type", "string")))
            )),
            New JProperty("required", New JArray("side", "account_id", "amount")))
        ' بند صنف (للمستندات ذات الأصناف): الفاتورة/المرتجع/العرض/الأمر/أذن الصرف/الإدخال/مذكرة المخزون
        Dim itemSchema As JObject = New JObject(
            New JProperty("type", "object"),
            New JProperty("properties", New JObject(
                New JProperty("item_id", New JObject(New JProperty("type", "integer"), New JProperty("description", "المعرّف من find_item."))),
                New JProperty("quantity", New JObject(New JProperty("type", "number"))),
                New JProperty("price", New JObject(New JProperty("type", "number"), New JProperty("description", "اختياري: فارغ = سعر سيلا للدفتر والعميل (الأفضل). اكتبه فقط إن ذكره المستخدم."))),
                New JProperty("unit_id", New JObject(New JProperty("type", "integer"), New JProperty("description", "اختياري: فارغ = الوحدة الافتراضية."))),
                New JProperty("paper_name", New JObject(New JProperty("type", "string"), New JProperty("description", "من صورة: اسم الصنف كما كُتب في الورقة (يُعرض «الورقة ← سيلا» ويُتعلَّم بعد الحفظ)."))))),
            New JProperty("required", New JArray("item_id", "quantity")))
        ' بند مستند عام (parameterized): حقول قليلة موحّدة؛ ما لا يناسبك يبقى فارغًا
        Dim docSchema As JObject = New JObject(
            New JProperty("type", "object"),
            New JProperty("properties", New JObject(
                New JProperty("kind", New JObject(New JProperty("type", "string"), New JProperty("enum", New JArray(VelratoAiDocumentRegistry.All.Select(Function(k) CObj(k.Kind)).ToArray())))),
                New JProperty("sheet_id", New JObject(New JProperty("type", "integer"), New JProperty("description", "الدفتر (اختياري؛ إن كان للمستخدم أكثر من دفتر للنوع تعيد الأداة الخيارات)."))),
                New JProperty("account_id", New JObject(New JProperty("type", "integer"), New JProperty("description", "قبض/دفع: حساب العميل أو المورد أو المصروف (من find_account)."))),
                New JProperty("cash_account_id", New JObject(New JProperty("type", "integer"), New JProperty("description", "الخزينة أو المصرف (اختياري؛ فارغ = خزينة المستخدم). للتحويل: الخزينة المستلمة."))),
                New JProperty("from_account_id", New JObject(New JProperty("type", "integer"), New JProperty("description", "تحويل خزينة: الخزينة أو المصرف المحوَّل منه."))),
                New JProperty("currency_account_id", New JObject(New JProperty("type", "integer"), New JProperty("description", "شراء/بيع عملة: حساب العملة الأجنبية."))),
                New JProperty("header_account_id", New JObject(New JProperty("type", "integer"), New JProperty("description", "سند مالي: الحساب الرئيسي (الخزينة أو المصرف)."))),
                New JProperty("amount", New JObject(New JProperty("type", "number"), New JProperty("description", "القيمة (للعملة: الكمية بالعملة الأجنبية)."))),
                New JProperty("currency_id", New JObject(New JProperty("type", "integer"), New JProperty("description", "العملة إن لم تكن عملة الدفتر/النظام (اختياري)."))),
                New JProperty("note", New JObject(New JProperty("type", "string"), New JProperty("description", "البيان كما سيظهر في المستند."))),
                New JProperty("lines", New JObject(New JProperty("type", "array"), New JProperty("items", lineSchema), New JProperty("description", "قيد: سطور متوازنة (سطران على الأقل). سند مالي: سطور الأطراف المقابلة للحساب الرئيسي."))),
                New JProperty("items", New JObject(New JProperty("type", "array"), New JProperty("items", itemSchema), New JProperty("description", "الفواتير والمرتجعات والعروض والأوامر وأذون المخزن: الأصناف (find_item). مذكرة الجرد: quantity = الكمية المعدودة فعليًا (صفر مقبول)."))),
                New JProperty("store_id", New JObject(New JProperty("type", "integer"), New JProperty("description", "المخزن (اختياري؛ فارغ = مخزن الدفتر ثم مخزن المستخدم). في مذكرة المخزون: مخزن الإخراج."))),
                New JProperty("to_store_id", New JObject(New JProperty("type", "integer"), New JProperty("description", "مذكرة المخزون (stock_transfer): مخزن الإدخال (مطلوب)."))),
                New JProperty("discount", New JObject(New JProperty("type", "number"), New JProperty("description", "خصم على المستند كله (اختياري)."))),
                New JProperty("source_ref", New JObject(New JProperty("type", "string"), New JProperty("description", "مصدر هذا المستند (مثل: السطر 3 في الصورة)."))),
                New JProperty("document_date", New JObject(New JProperty("type", "string"), New JProperty("description", "تاريخ الورقة yyyy-MM-dd إن ظهر فيها (الفواتير ومستندات المخزون تُسجَّل به؛ غيرها بتاريخ اليوم ويُذكر في البيان)."))),
                New JProperty("supplier_invoice_no", New JObject(New JProperty("type", "string"), New JProperty("description", "رقم فاتورة المورد كما في الورقة (يُكتب في البيان ويُفحص تكراره)."))))),
            New JProperty("required", New JArray("kind")))
        ' Top-level arguments: documents is the only required property. approve accepts yes, no or
        ' unspecified, and Draft maps any other value to unspecified.
        Dim schema As JObject = New JObject(
            New JProperty("type", "object"),
            New JProperty("properties", New JObject(
                New JProperty("documents", New JObject(
                    New JProperty("type", "array"),
                    New JProperty("items", docSchema),
                    New JProperty("maxItems", MaxDocuments))),
                New JProperty("approve", New JObject(
                    New JProperty("type", "string"),
                    New JProperty("enum", New JArray("yes", "no", "unspecified")),
                    New JProperty("description", "yes = قال المستخدم «اعتمد»؛ no = قال «معلّق/لا تعتمد»؛ unspecified = لم يقل (تسأله البطاقة)."))),
                New JProperty("replace_draft_id", New JObject(
                    New JProperty("type", "string"),
                    New JProperty("description", "عند تعديل مسودة معلّقة: معرّفها؛ تُستبدل بالجديدة.")))
            )),
            New JProperty("required", New JArray("documents")))

        ' The description is built from the registry each time this method runs, so adding a
        ' supported kind to the registry changes what the model is told without any edit here.
        Return New SilaAgentTool With {
            .Name = "draft_documents",
            .Description = "يجهّز مستندًا أو عدة مستندات سيلا دفعة واحدة (من نص أو صورة قائمة أو رسالة صوتية): " _
                & String.Join("، ", VelratoAiDocumentRegistry.All.Where(Function(k) k.Supported).Select(Function(k) k.Kind & " (" & k.Name & ")")) _
                & ". احسم كل حساب برقمه أولًا (find_account) وكل صنف (find_item) ثم ضع كل المستندات في نداء واحد. " _
                & "أسعار الأصناف يضعها سيلا كما في الشاشة؛ لا تكتب price إلا إن ذكره المستخدم. " _
                & "تعرض الأداة بطاقة مراجعة واحدة بأزرار «حفظ واعتماد الكل» و«حفظ الكل معلّقًا» و«إلغاء»؛ " _
                & "عند طلب إنشاء صريح ومكتمل بلا تحذيرات، تحفظ الأداة وفق سلوك شاشة سيلا وصلاحيات المستخدم؛ " _
                & "طلب المسودة أو المعاينة يعرض بطاقة مراجعة. " _
                & "لا تقل «حُفظ» أو «اعتُمد» قبل نتيجة التنفيذ الفعلية.",
            .Schema = schema,
            .Kind = SilaAgentToolKind.ConfirmRequired,
            .Handler = Function(ctx, args) Task.FromResult(Draft(ctx, args))}
    End Function

    ''' <summary>
    ''' Typed-confirmation path: the model passes the draft_id that Draft reported, plus approve,
    ''' save or cancel. Confirm then checks the user's latest text before it calls Execute.
    ''' </summary>
    Public Shared Function ConfirmTool() As SilaAgentTool
        Return New SilaAgentTool With {
            .Name = "confirm_documents",
            .Description = "ينفذ دفعة مسودات عرضتها draft_documents حين يكتب المستخدم موافقته صراحة بدل الضغط: " _
                & "action=approve فقط إن قال «اعتمد/اعتمدها/رحّل»، وaction=save إن قال «احفظها معلّقة»، " _
                & "وaction=cancel للإلغاء. إن لم يكن الكلام صريحًا لا تستدعها؛ اطلب منه الضغط على الزر.",
            .Schema = SilaAgentText.ObjectSchema(
                {SilaAgentText.Prop("draft_id", "string", "معرّف الدفعة من OUTCOME (draft_id=…).", Nothing),
                 SilaAgentText.Prop("action", "string", "الإجراء.", {"approve", "save", "cancel"})},
                {"draft_id", "action"}),
            .Kind = SilaAgentToolKind.ConfirmRequired,
            .Handler = Function(ctx, args) Task.FromResult(Confirm(ctx, args))}
    End Function

    ''' <summary>
    ''' Lists this chat's pending document batches. It takes no arguments and delegates to Pending.
    ''' </summary>
    Public Shared Function PendingTool() As SilaAgentTool
        Return New SilaAgentTool With {
            .Name = "pending_drafts",
            .Description = "يعرض دفعات المستندات المعلّقة في هذه المحادثة (لم تُحفظ بعد) بمعرّفاتها وملخصها ووقت انتهائها.",
            .Schema = SilaAgentText.ObjectSchema(New JProperty() {}, New String() {}),
            .Handler = Function(ctx, args) Task.FromResult(Pending(ctx))}
    End Function

#End Region

#Region "Direct vs review"

    ''' <summary>طلب إنشاء صريح ومكتمل لا غموض فيه: تحفظه الأداة مباشرة بلا بطاقة مراجعة.
    ''' أي سؤال أو مراجعة أو ناقص يبقى بطاقة مراجعة.</summary>
    Friend Shared Function HasDirectCreateIntent(text As String) As Boolean
        ' Null text counts as empty, which matches neither pattern and so returns False. The
        ' exclusion test runs first, so text that holds both a create verb and a draft, preview,
        ' review, negation or question word is never direct. For example, a request to create a
        ' draft returns False because the draft word matches.
        Dim t As String = If(text, "")
        ' ما ليس إنشاءً مباشرًا لا يصنَّف كذلك (المسودة/المعاينة/المراجعة/السؤال)
        If Regex.IsMatch(t, "مسودة|معاينة|راجع|قبل الحفظ|لا\s*(تحفظ|تنشئ|تسجل)|كيف|هل\s*(يمكن|تستطيع)", RegexOptions.IgnoreCase) Then Return False
        ' فعل إنشاء أو حفظ صريح
        Return Regex.IsMatch(t, "أنشئ|انشئ|إنشاء|انشاء|سج[ّ]?ل|احفظ|أصدر|اصدر|اعمل|أنشئ", RegexOptions.IgnoreCase)
    End Function

    ''' <summary>المستخدم حدد صراحةً اعتمادًا أو تركها معلّقة؟</summary>
    Friend Shared Function WantsExplicitApproval(text As String) As Boolean
        ' Negations win over approval words: text that says not to approve, without approval, or
        ' pending returns False even when it also contains an approval verb. Otherwise
        ' ApproveWords decides. Draft calls this only after HasDirectCreateIntent has passed.
        Dim t As String = If(text, "")
        Return Not Regex.IsMatch(t, "لا\s*تعتمد|بدون\s*اعتماد|معل[ّ]?ق", RegexOptions.IgnoreCase) AndAlso ApproveWords.IsMatch(t)
    End Function

#End Region

#Region "Draft"

    ''' <summary>نص JSON ثابت للوسائط (خصائص مرتّبة) لمقارنة إعادة المحاولة بالطلب الأول.</summary>
    Private Shared Function CanonicalArguments(value As JToken) As String
        ' Compact serialization of the canonical token. Draft stores it as request_payload and
        ' compares it again on retry, so two calls whose arguments differ only in property order
        ' compare equal.
        Return CanonicalToken(value).ToString(Newtonsoft.Json.Formatting.None)
    End Function

    ''' <summary>
    ''' Rebuilds objects recursively with properties sorted by ordinal name and keeps array order.
    ''' So {"b":1,"a":[{"y":2,"x":3}]} becomes {"a":[{"x":3,"y":2}],"b":1}, while reordering the
    ''' documents array still counts as a different request.
    ''' </summary>
    Private Shared Function CanonicalToken(value As JToken) As JToken
        If TypeOf value Is JObject Then
            Dim source = CType(value, JObject)
            Dim normalized As New JObject
            ' ترتيب أسماء الخصائص ترتيبيًّا (Ordinal) لا ثقافيًّا، فلا يتفاوت بين الخوادم.
            For Each prop In source.Properties().OrderBy(Function(p) p.Name, StringComparer.Ordinal)
                normalized.Add(prop.Name, CanonicalToken(prop.Value))
            Next
            Return normalized
        ElseIf TypeOf value Is JArray Then
            ' ترتيب المصفوفات معنوي (المستندات/السطور)، فلا نعيد ترتيبه.
            Return New JArray(CType(value, JArray).Select(Function(v) CanonicalToken(v)))
        Else
            ' Scalars and any other tokens are deep-cloned, so the canonical tree is detached from
            ' the original arguments.
            Return value.DeepClone()
        End If
    End Function

    ''' <summary>
    ''' Validates and normalizes every document before anything is stored. The first invalid
    ''' document ends the call with a failure naming its index, and an ambiguous sheet ends it with
    ''' BOOK_CHOICE text; in both cases no draft is saved. Only when every document passes is the
    ''' batch written to the pending store, after which the method either executes it immediately or
    ''' returns the review card.
    ''' </summary>
    Private Shared Function Draft(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        ' Company-level switch: when it is off, nothing is normalized or stored.
        If Not VelratoAiDocumentRegistry.DocumentModeOn() Then
            Return SilaAgentToolResult.Fail("حفظ المستندات واعتمادها من سيلا AI مطفأ في هذه الشركة (إعداد الدعم). استعمل draft_document للمسودة المعلّقة.")
        End If
        ' يتطلب جلسة سيلا ويب فعّالة
        Dim webSession As Guid = VelratoAiEngine.TurnWebSession
        ' Later writes go through the web document runner with this session id, and the stored
        ' entry keeps it for Execute, so a turn without a web session cannot draft at all.
        If webSession = Guid.Empty Then
            Return SilaAgentToolResult.Fail("إنشاء المستندات من سيلا AI يعمل من سيلا ويب فقط (جلسة دخول فعّالة).")
        End If
        Dim docs As JArray = TryCast(args("documents"), JArray)
        ' A missing, non-array or empty documents value fails here.
        If docs Is Nothing OrElse docs.Count = 0 Then Return SilaAgentToolResult.Fail("documents فارغة: ضع مستندًا واحدًا على الأقل.")
        If docs.Count > MaxDocuments Then Return SilaAgentToolResult.Fail("حتى " & MaxDocuments.ToString(CultureInfo.InvariantCulture) & " مستندًا في الدفعة الواحدة؛ قسّمها.")
        Dim cs As String = SilaSqlExecutor.GetConnectionString()
        ' Resolved once per call and used as the last currency fallback for every document in the
        ' batch.
        Dim baseCurrency As Integer = SilaAiWebDocumentRunner.BaseCurrency(cs)
        ' تطبيع كل بند مع دفتره وحساباته ومخزنه من دون أي كتابة
        Dim normalized As New JArray()
        ' Holds notes meant only for the model, such as rejected paper prices and similar recent
        ' receipts or payments. They are appended to the model report, not to the card.
        Dim priceNotes As New StringBuilder
        Dim index As Integer = 0
        For Each tok As JToken In docs
            ' The index is one-based. It becomes the row's index field, the number shown on the
            ' card, and the basis for each row's effect id in Execute.
            index += 1
            Dim d As JObject = TryCast(tok, JObject)
            If d Is Nothing Then Return SilaAgentToolResult.Fail("المستند " & index.ToString(CultureInfo.InvariantCulture) & " ليس كائنًا.")
            Dim kind As VelratoAiDocKind = VelratoAiDocumentRegistry.Find(SilaAgentText.Str(d, "kind"))
            If kind Is Nothing Then Return SilaAgentToolResult.Fail("المستند " & index.ToString(CultureInfo.InvariantCulture) & ": نوع غير معروف «" & SilaAgentText.Str(d, "kind") & "».")
            If Not kind.Supported Then Return SilaAgentToolResult.Fail("المستند " & index.ToString(CultureInfo.InvariantCulture) & " («" & kind.Name & "»): " & kind.Reason)
            ' source_ref is copied verbatim, so the stored batch keeps where each document came
            ' from.
            Dim row As New JObject From {{"index", index}, {"kind", kind.Kind}, {"source_ref", SilaAgentText.Str(d, "source_ref")}}
            ' Normalize fills row and returns error text; an empty string means the document
            ' passed.
            Dim bad As String = Normalize(kind, d, row, baseCurrency)
            If bad <> "" Then Return SilaAgentToolResult.Fail("المستند " & index.ToString(CultureInfo.InvariantCulture) & " («" & kind.Name & "»): " & bad)
            ' اختيار الدفتر من الدفاتر المسموحة للمستخدم
            Dim sheets As DataTable = SilaAiWebDocumentRunner.AllowedSheets(cs, ctx.Session.UserNo, webSession, kind.DocumentType)
            If sheets.Rows.Count = 0 Then Return SilaAgentToolResult.Fail("لا دفتر «" & kind.Name & "» ضمن دفاترك (مجموعتك وأدوارك وفرعك). اطلب من المدير ربطك بدفتر.")
            ' An explicit sheet_id must be one of the allowed sheets. With no sheet_id, a single
            ' allowed sheet is picked automatically, while two or more stop the call so the user
            ' chooses.
            Dim asked As Long = SilaAgentText.Int(d, "sheet_id", 0L)
            Dim chosen As DataRow = Nothing
            If asked > 0 Then
                chosen = sheets.Rows.Cast(Of DataRow)().FirstOrDefault(Function(r) Convert.ToInt64(r("SheetID"), CultureInfo.InvariantCulture) = asked)
                If chosen Is Nothing Then Return SilaAgentToolResult.Fail("الدفتر " & asked.ToString(CultureInfo.InvariantCulture) & " ليس من دفاترك لـ«" & kind.Name & "».")
            ElseIf sheets.Rows.Count = 1 Then
                chosen = sheets.Rows(0)
            Else
                ' أكثر من دفتر لهذا النوع: يُسأل المستخدم ولا يُختار عنه.
                Return SilaAgentToolResult.Text("BOOK_CHOICE: للمستخدم أكثر من دفتر لـ«" & kind.Name & "» (المستند " & index.ToString(CultureInfo.InvariantCulture) & "):" & ControlChars.Lf &
                    String.Join(ControlChars.Lf, sheets.Rows.Cast(Of DataRow)().Select(Function(r) "- «" & Convert.ToString(r("SheetName"), CultureInfo.InvariantCulture).Trim() & "» (sheet_id " & Convert.ToString(r("SheetID"), CultureInfo.InvariantCulture) & ")")) &
                    ControlChars.Lf & "اسأل المستخدم أي دفتر بـ ask_choice (الخيارات بأسماء الدفاتر)، ثم أعد draft_documents بالمستندات نفسها مع sheet_id. لا تختر الدفتر عنه ولا تحكم أن دفترًا «للاختبار» (إلا إن حفظ تفضيلًا لدفتر هذا النوع). لم يُجهَّز شيء بعد.", 0)
            End If
            ' The sheet id and trimmed name are stored on the row. Describe shows the name and
            ' Payload sends the id.
            row("sheet_id") = Convert.ToInt64(chosen("SheetID"), CultureInfo.InvariantCulture)
            row("sheet_name") = Convert.ToString(chosen("SheetName"), CultureInfo.InvariantCulture).Trim()
            ' The currency column depends on the family: item documents read FatoraCurrID, kinds
            ' 11 and 25 read QaidCurrID, and all others read EsalCurrID.
            Dim sheetCurrency As Integer = Convert.ToInt32(chosen(If(kind.HasItems, "FatoraCurrID", If(kind.DocumentType = 11 OrElse kind.DocumentType = 25, "QaidCurrID", "EsalCurrID"))), CultureInfo.InvariantCulture)
            ' Currency buy and sell (19, 20) get no currency_id. Their payload carries the
            ' currency account and a stored rate instead.
            If kind.DocumentType <> 19 AndAlso kind.DocumentType <> 20 Then
                Dim askedCur As Integer = CInt(SilaAgentText.Int(d, "currency_id", 0L))
                ' Priority is the sheet currency, then the requested currency_id, then the base
                ' currency. For example, a sheet currency of 0 with currency_id 5 gives 5, and
                ' with neither set it falls back to baseCurrency.
                row("currency_id") = If(sheetCurrency > 0, sheetCurrency, If(askedCur > 0, askedCur, baseCurrency))
            End If
            If kind.HasItems Then
                ' Pricing reads sheet_id, currency_id and account_id from the row, which is why it
                ' runs after sheet and currency selection.
                Dim priceFail As String = PriceItems(cs, ctx, kind, row, priceNotes)
                If priceFail <> "" Then Return SilaAgentToolResult.Fail("المستند " & index.ToString(CultureInfo.InvariantCulture) & " («" & kind.Name & "»): " & priceFail)
            End If
            ' التحذيرات: نفس رقابة الشاشة اللاحقة (الاعتماد/الإنشاء) — تُعلَّم هنا كي لا يلحقها تفاجؤ بعد الحفظ
            Dim warnings As New JArray()
            ' A non-empty denial blocks creation and also appears as a warning on the card.
            Dim createDenial As String = VelratoAiDocumentRegistry.CreateDenial(ctx.Session, kind)
            If createDenial <> "" Then warnings.Add(createDenial)
            row("can_create") = (createDenial = "")
            ' Approval is offered only when creation is allowed and the kind either posts on save
            ' or the user holds approve permission.
            row("can_approve") = (createDenial = "" AndAlso (kind.PostedOnSave OrElse VelratoAiDocumentRegistry.CanApprove(ctx.Session, kind)))
            ' فاتورة مشتريات: رقم مورد مسجّل مسبقاً أو مكرر في الدفعة = تحذير صريح
            Dim lineAccount As Long = SilaAgentText.Int(row, "account_id", 0L)
            Dim lineSupplierNo As String = row.Value(Of String)("supplier_invoice_no") & ""
            ' Duplicate checks apply only to purchase invoices (type 2) that carry a supplier
            ' number. One check is against saved invoices of the same supplier account; the other
            ' is against earlier rows in this batch with the same number and account.
            If lineSupplierNo <> "" AndAlso kind.DocumentType = 2 Then
                Dim seenIn As String = SupplierInvoiceSeen(lineAccount, lineSupplierNo)
                If seenIn <> "" Then warnings.Add("فاتورة المورد رقم " & lineSupplierNo & " مسجلة من قبل في فاتورة المشتريات رقم " & seenIn & " (قد تكون تكرارًا)")
                ' The current row is not in normalized yet, so this check compares only with
                ' documents before it. Of two identical rows, the second gets the warning and the
                ' first does not.
                If normalized.OfType(Of JObject)().Any(Function(r) r.Value(Of String)("supplier_invoice_no") = lineSupplierNo AndAlso r.Value(Of Long)("account_id") = lineAccount) Then _
                    warnings.Add("رقم فاتورة المورد " & lineSupplierNo & " مكرر في هذه الدفعة")
            End If
            ' تاريخ الورقة: الفواتير ومستندات المخزون تُسجَّل به؛ غيرها بتاريخ اليوم (كما في سيلا ويب، ويُذكر في البيان)
            If row("document_date") IsNot Nothing AndAlso Not DatedKind(kind) Then _
                warnings.Add("يُسجَّل بتاريخ اليوم (كما في سيلا ويب)، وتاريخ الورقة في البيان")
            ' قبض/دفع: تحذير من مستند مشابه حديث
            If lineAccount > 0 AndAlso (kind.DocumentType = 8 OrElse kind.DocumentType = 9) Then
                Dim insight As String = VelratoAiInsights.DraftWarning(ctx, lineAccount, row.Value(Of Decimal)("amount"))
                If insight <> "" Then warnings.Add("مستند مشابه حديث (قد يكون تكرارًا)")
                If insight <> "" Then priceNotes.AppendLine("المستند " & index.ToString(CultureInfo.InvariantCulture) & ": " & insight.Trim())
            End If
            ' Every row gets a warnings array, possibly empty. The direct-save check and the card
            ' loop below both read it.
            row("warnings") = warnings
            ' display is computed once here and stored with the batch, so the card text is fixed
            ' at draft time.
            row("display") = Describe(kind, row)
            normalized.Add(row)
        Next
        ' Any approve value other than yes or no, including a missing one, becomes unspecified.
        Dim approval As String = SilaAgentText.Str(args, "approve").ToLowerInvariant()
        If approval <> "yes" AndAlso approval <> "no" Then approval = "unspecified"
        ' The stored batch holds a version marker, the normalized approve choice, the rows, and
        ' the canonical arguments used for the retry comparison.
        Dim batchPayload As New JObject From {{"v", 1}, {"approve", approval}, {"documents", normalized}, {"request_payload", CanonicalArguments(args)}}
        ' Starts with a fresh random draft id, which is replaced below when the call carries a
        ' request id.
        Dim entry As New SilaAiPendingDraftStore.Entry With {.DraftId = Guid.NewGuid(), .ChatId = ctx.ChatId, .UserNo = ctx.Session.UserNo,
            .WebSessionId = webSession, .Batch = batchPayload, .Summary = Summary(normalized)}
        ' تعديل دفعة قائمة: يستبدلها بعد نجاح التجهيز الجديد
        Dim replace As Guid
        ' An absent or invalid replace_draft_id leaves replace as Guid.Empty.
        Guid.TryParse(SilaAgentText.Str(args, "replace_draft_id"), replace)
        ' نداء جديد لطلب محفوظ لا ينسخ المستند عند إعادة المحاولة؛ يعتمد المفتاح نفسه والمسودة الأولى.
        Dim retryKey As Guid
        ' With a parseable request id, the draft id is derived from it, so a repeated call for the
        ' same request can find the batch the first call stored. Different arguments under the
        ' same request id fail, while identical ones reuse the stored entry.
        If ctx.LogContext IsNot Nothing AndAlso Guid.TryParse(ctx.LogContext.RequestId, retryKey) Then
            entry.DraftId = SilaAiWebDocumentRunner.StableEffectId(retryKey, "document-batch")
            Dim existing = SilaAiPendingDraftStore.TryGet(entry.DraftId, ctx.ChatId, ctx.Session.UserNo, True)
            If existing IsNot Nothing Then
                If existing.Batch.Value(Of String)("request_payload") <> CanonicalArguments(args) Then
                    Return SilaAgentToolResult.Fail("سبق تجهيز مستندات مختلفة لهذه الرسالة؛ عدّل المسودة المحفوظة أو أرسل طلبًا جديدًا.")
                End If
                ' Both entry and normalized switch to the stored copy, so the permission flags,
                ' the direct path and the card all read the earlier rows.
                entry = existing : normalized = CType(entry.Batch("documents"), JArray)
            Else
                SilaAiPendingDraftStore.Save(entry, replace)
            End If
        Else
            ' Without a request id, every call saves a new batch.
            SilaAiPendingDraftStore.Save(entry, replace)
        End If

        ' حفظ مباشر مسموح فقط حين يكون طلب المستخدم إنشاءً صريحًا ولا توجد قرارات معلّقة داخل الدفعة.
        Dim rows = normalized.OfType(Of JObject)().ToList()
        ' allApprovable implies allCreatable. One row without approve permission makes the whole
        ' batch not approvable.
        Dim allCreatable As Boolean = rows.All(Function(r) r.Value(Of Boolean)("can_create"))
        Dim allApprovable As Boolean = allCreatable AndAlso rows.All(Function(r) r.Value(Of Boolean)("can_approve"))
        ' لا مستند في الدفعة يُعتمد تلقائيًّا عند حفظه (يُتاح «حفظ معلّقًا»).
        Dim nonePostedOnSave As Boolean = rows.All(Function(r) Not VelratoAiDocumentRegistry.Find(r.Value(Of String)("kind")).PostedOnSave)
        ' Direct execution needs all three conditions: an explicit create request, every row
        ' creatable, and no warning on any row. If the user also asked to approve but some row
        ' cannot be approved, the card is shown rather than saving part of the request pending.
        If HasDirectCreateIntent(ctx.UserText) AndAlso allCreatable AndAlso Not rows.Any(Function(r) CType(r("warnings"), JArray).Count > 0) Then
            If Not WantsExplicitApproval(ctx.UserText) OrElse allApprovable Then
                ' native_save lets Execute approve only kinds that post on save, while approve
                ' posts every row.
                Dim directAction As String = If(WantsExplicitApproval(ctx.UserText), "approve", "native_save")
                ' Execute reads the batch back from the store by draft id, which is why the batch
                ' must be saved before this call.
                Dim directResult = Execute(ctx.ChatId, ctx.Session, directAction, entry.DraftId)
                ' The loop stops when execution failed or Execute returned buttons (the
                ' manufacturing cost confirmation). Otherwise the model receives the plain result
                ' text and continues.
                Return New SilaAgentToolResult With {
                    .Succeeded = directResult.Succeeded,
                    .UserFacing = directResult,
                    .StopLoop = Not directResult.Succeeded OrElse directResult.ReplyMarkup IsNot Nothing,
                    .RowCount = rows.Count,
                    .TextForModel = VelratoAgentRuntime.PlainTextKeepingLines(If(directResult.MessageText, ""))}
            End If
        End If

        ' بطاقة مراجعة موحّدة؛ الاعتماد يُعرض زرًّا إلا إذا كان مستندٌ في الدفعة ممنوعًا من الاعتماد،
        ' فيبقى «حفظ معلّقًا» فقط كي لا يبدو الاعتماد أمرًا متاحًا ثم يُرفض بعد الضغط.
        Dim review As New StringBuilder
        ' Card heading with the document count, using singular wording for one document.
        review.AppendLine("**مراجعة قبل الحفظ (" & rows.Count.ToString(CultureInfo.InvariantCulture) & If(rows.Count = 1, " مستند", " مستندات") & ")**")
        For Each r As JObject In rows
            review.AppendLine(r.Value(Of Integer)("index").ToString(CultureInfo.InvariantCulture) & ") " & r.Value(Of String)("display"))
            ' Each warning is printed under its own document, so the user sees why the batch was
            ' not saved directly.
            For Each warning As JToken In CType(r("warnings"), JArray)
                review.AppendLine("   ⚠ " & warning.ToString())
            Next
        Next
        review.AppendLine()
        Dim buttons As New List(Of InlineKeyboardButton())
        ' Callback data is the prefix, the action, a colon and the 32-hex-digit id. For approve
        ' that is 11 + 8 + 32 = 51 characters, within Telegram's 64-byte callback data limit.
        Dim rawId As String = entry.DraftId.ToString("N")
        ' The approve button appears only when every row can be created and approved.
        If allApprovable Then buttons.Add({InlineKeyboardButton.WithCallbackData(If(rows.Count = 1, "حفظ واعتماد", "حفظ واعتماد الكل"), ActionPrefix & "approve:" & rawId)})
        ' The pending-save button needs every row creatable, no row that posts on save, and no
        ' prior choice of approve. A batch that cannot be created therefore shows only the cancel
        ' button.
        If allCreatable AndAlso nonePostedOnSave AndAlso approval <> "yes" Then
            buttons.Add({InlineKeyboardButton.WithCallbackData(If(rows.Count = 1, "حفظ معلّقًا", "حفظ الكل معلّقًا"), ActionPrefix & "save:" & rawId)})
        End If
        ' Cancel is always offered.
        buttons.Add({InlineKeyboardButton.WithCallbackData("إلغاء", ActionPrefix & "cancel:" & rawId)})
        ' Closing line: uncreatable batches are told to edit and resend, and approvable batches
        ' with no stated choice get the approve question, worded differently when some row posts
        ' on save. The remaining batches are told they will be saved pending.
        If Not allCreatable Then
            review.AppendLine("لا يمكن حفظ هذه الدفعة كما هي: عدّل المستندات المعلَّمة أو احذفها ثم أعد الطلب.")
        ElseIf allApprovable AndAlso approval = "unspecified" Then
            review.AppendLine(If(nonePostedOnSave,
                "هل تريد الاعتماد الآن؟ «حفظ واعتماد» يرحّلها كما من الشاشة، و«حفظ معلّقًا» يتركها للمراجعة.",
                "هذه المستندات تُعتمد عند حفظها كما في الشاشة. هل أحفظها الآن؟"))
        ElseIf Not allApprovable Then
            review.AppendLine("لا تملك صلاحية «اعتماد» لكل المستندات؛ تُحفظ معلّقة ويعتمدها صاحب الصلاحية.")
        End If
        ' A success result that carries the card; the buttons are attached on the next line.
        Dim result As SilaProcessResult = SilaProcessResult.CreateSuccess(review.ToString().Trim(), "", rows.Count, "silaai_docs_draft", "", "", "", "application/pdf")
        result.ReplyMarkup = New InlineKeyboardMarkup(buttons.ToArray())
        ' The model sees the draft id it needs for confirm_documents plus the hidden price and
        ' similarity notes, but not the card text.
        Dim modelReport As String = "draft_id=" & rawId & ControlChars.Lf &
            "[عُرضت بطاقة مراجعة " & rows.Count.ToString(CultureInfo.InvariantCulture) & " مستند بأزرار؛ لم يُحفظ شيء بعد. إن كتب المستخدم موافقته صراحة استدعِ confirm_documents بهذا draft_id. لا تكرر نص البطاقة.]" &
            (If(priceNotes.Length > 0, ControlChars.Lf & priceNotes.ToString().Trim(), ""))
        ' StopLoop ends the model's turn so the user can act on the card.
        Return New SilaAgentToolResult With {
            .Succeeded = True,
            .StopLoop = True,
            .UserFacing = result,
            .RowCount = rows.Count,
            .TextForModel = modelReport}
    End Function

    ''' <summary>تطبيع بند المستند بالمعرّفات وتطبيق شروط المستند المسبقة (توازن القيد، المخزن، طرفا التحويل). خطأ نصي أو فارغ.</summary>
    Private Shared Function Normalize(kind As VelratoAiDocKind, d As JObject, row As JObject, baseCurrency As Integer) As String
        ' Amount and note are read once for all branches. The note is capped at 480 characters
        ' here and again after every later addition.
        Dim amount As Decimal = SilaAiTools.DecimalArg(d, "amount")
        Dim note As String = SilaAgentText.Truncate(SilaAgentText.Str(d, "note"), 480)
        ' تاريخ الورقة يُقبل صالحًا وليس في المستقبل
        Dim paperDate As DateTime
        Dim paperDateText As String = SilaAgentText.Str(d, "document_date").Trim()
        ' A paper date must parse exactly as yyyy-MM-dd, be no later than tomorrow and not be
        ' before the year 2000; tomorrow is accepted and two days ahead is rejected. An empty
        ' value skips the check and sets no document_date.
        If paperDateText <> "" Then
            If Not DateTime.TryParseExact(paperDateText, "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, paperDate) _
                OrElse paperDate > DateTime.Today.AddDays(1) OrElse paperDate.Year < 2000 Then _
                Return "تاريخ الورقة «" & paperDateText & "» غير صالح (yyyy-MM-dd، وليس في المستقبل)."
            ' Stored reformatted with the invariant culture, so Payload and the card always see
            ' the same yyyy-MM-dd text.
            row("document_date") = paperDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        End If
        ' رقم فاتورة المورد يُكتب في البيان ليُفحص تكراره لاحقًا
        Dim supplierNo As String = SilaAgentText.Truncate(SilaAgentText.Str(d, "supplier_invoice_no").Trim(), 40)
        If supplierNo <> "" Then
            row("supplier_invoice_no") = supplierNo
            Dim canon As String = "فاتورة المورد رقم " & supplierNo
            ' The fixed phrase plus the number is put before the existing note, joined by a dash,
            ' unless the note already contains it. This phrase is exactly what SupplierInvoiceSeen
            ' searches for in saved invoices.
            If Not note.Contains(canon) Then note = SilaAgentText.Truncate(canon & If(note = "", "", " — " & note), 480)
        End If
        ' تاريخ الورقة للمستندات التي لا تُسجَّل به يظهر في البيان
        If paperDateText <> "" AndAlso Not DatedKind(kind) Then note = SilaAgentText.Truncate(note & If(note = "", "", " — ") & "تاريخ الورقة " & row.Value(Of String)("document_date"), 480)
        row("note") = note
        ' Item documents return from inside this block; the Select below handles only non-item
        ' kinds.
        If kind.HasItems Then
            Dim account As Long = SilaAgentText.Int(d, "account_id", 0L)
            ' AccountRequired kinds fail without an account, and NoAccount kinds drop any account
            ' they are given.
            If kind.AccountRequired AndAlso account <= 0 Then Return "حدد حساب المورد بمعرّفه (find_account)."
            If account > 0 AndAlso Not kind.NoAccount Then row("account_id") = account
            Dim docStore As Long = SilaAgentText.Int(d, "store_id", 0L)
            If docStore > 0 Then row("store_id") = docStore
            ' Stock transfer (10) needs a destination store that differs from the source. The
            ' comparison uses the store_id argument, which is 0 when omitted.
            If kind.DocumentType = 10 Then
                Dim toStore As Long = SilaAgentText.Int(d, "to_store_id", 0L)
                If toStore <= 0 Then Return "حدد مخزن الإدخال (to_store_id)؛ مخزن الإخراج store_id أو مخزن الدفتر."
                If toStore = docStore Then Return "مخزن الإدخال هو مخزن الإخراج نفسه."
                row("to_store_id") = toStore
            End If
            Dim discount As Decimal = SilaAiTools.DecimalArg(d, "discount")
            ' A discount is kept only when positive, and never for the count memo (24).
            If discount > 0 AndAlso kind.DocumentType <> 24 Then row("discount") = discount
            Dim items As JArray = TryCast(d("items"), JArray)
            If items Is Nothing OrElse items.Count = 0 Then Return "الأصناف مطلوبة (items بمعرّفاتها من find_item وكمياتها)."
            ' Per-document cap of 200 item lines.
            If items.Count > 200 Then Return "حتى 200 صنف في المستند الواحد."
            Dim cleaned As New JArray()
            Dim lineNo As Integer = 0
            For Each itTok As JToken In items
                lineNo += 1
                Dim it As JObject = TryCast(itTok, JObject)
                If it Is Nothing Then Return "الصنف " & lineNo.ToString(CultureInfo.InvariantCulture) & " غير صالح."
                Dim itemId As Long = SilaAgentText.Int(it, "item_id", 0L)
                Dim qty As Decimal = SilaAiTools.DecimalArg(it, "quantity")
                ' Zero quantity is accepted only for the count memo, where it means counted as
                ' none. Negative quantities and missing item ids always fail.
                If itemId <= 0 OrElse qty < 0 OrElse (qty = 0 AndAlso kind.DocumentType <> 24) Then Return "الصنف " & lineNo.ToString(CultureInfo.InvariantCulture) & " يحتاج item_id من find_item وكمية أكبر من صفر."
                ' Only these listed fields reach the stored line. A user price is kept as
                ' asked_price, so PriceItems decides the real price.
                Dim cleanLine As New JObject From {{"item_id", itemId}, {"quantity", qty}}
                ' السعر الذي يذكره المستخدم يُحفظ «سعرًا مطلوبًا» ويحسمه التسعير لاحقًا
                Dim itemAsked As Decimal = SilaAiTools.DecimalArg(it, "price")
                ' Zero or negative asked prices are dropped, which leaves pricing to the system.
                If itemAsked > 0 Then cleanLine("asked_price") = itemAsked
                Dim itemUnit As Long = SilaAgentText.Int(it, "unit_id", 0L)
                If itemUnit > 0 Then cleanLine("unit_id") = itemUnit
                ' اسم الصنف في الورقة (من صورة): يُعرض «الورقة ← سيلا» ويُتعلَّم بعد الحفظ
                Dim paperName As String = SilaAgentText.Truncate(SilaAgentText.Str(it, "paper_name").Trim(), 120)
                If paperName <> "" Then cleanLine("paper_name") = paperName
                cleaned.Add(cleanLine)
            Next
            row("items") = cleaned
            Return ""
        End If
        ' Non-item kinds: each branch checks its required ids and a positive amount, and stores
        ' optional ids only when they are positive.
        Select Case kind.DocumentType
            ' Receipt or payment: cash_account_id is stored as cashbox_id, the name Describe and
            ' Payload read.
            Case 8, 9
                Dim cashAccount As Long = SilaAgentText.Int(d, "account_id", 0L)
                If cashAccount <= 0 Then Return "حدد حساب الطرف بمعرّفه (find_account)."
                If amount <= 0 Then Return "القيمة مطلوبة وأكبر من صفر."
                row("account_id") = cashAccount
                row("amount") = amount
                Dim payCash As Long = SilaAgentText.Int(d, "cash_account_id", 0L)
                If payCash > 0 Then row("cashbox_id") = payCash
            ' Treasury transfer: cash_account_id becomes the receiving to_account_id. Without it,
            ' Describe shows the user's own cashbox.
            Case 12
                Dim fromId As Long = SilaAgentText.Int(d, "from_account_id", 0L)
                If fromId <= 0 Then Return "حدد الخزينة أو المصرف المحوَّل منه (from_account_id)."
                If amount <= 0 Then Return "القيمة مطلوبة وأكبر من صفر."
                row("from_account_id") = fromId
                row("amount") = amount
                Dim toId As Long = SilaAgentText.Int(d, "cash_account_id", 0L)
                If toId > 0 Then row("to_account_id") = toId
            ' Currency buy or sell: amount is the quantity in the foreign currency.
            Case 19, 20
                Dim curAcc As Long = SilaAgentText.Int(d, "currency_account_id", 0L)
                If curAcc <= 0 Then Return "حدد حساب العملة الأجنبية (currency_account_id)."
                If amount <= 0 Then Return "الكمية مطلوبة وأكبر من صفر."
                row("currency_account_id") = curAcc
                row("amount") = amount
                Dim curCash As Long = SilaAgentText.Int(d, "cash_account_id", 0L)
                If curCash > 0 Then row("cashbox_id") = curCash
            Case 11, 25
                Dim rawLines As JArray = TryCast(d("lines"), JArray)
                ' A journal (11) needs at least two lines; a financial voucher (25) needs one.
                Dim minLines As Integer = If(kind.DocumentType = 11, 2, 1)
                If rawLines Is Nothing OrElse rawLines.Count < minLines Then Return If(kind.DocumentType = 11, "القيد يحتاج سطرين على الأقل (lines).", "السند يحتاج سطرًا واحدًا على الأقل (lines).")
                Dim cleaned As New JArray()
                Dim debit As Decimal = 0D
                Dim credit As Decimal = 0D
                Dim lineNo As Integer = 0
                For Each lineTok As JToken In rawLines
                    Dim line As JObject = TryCast(lineTok, JObject)
                    ' A non-object line fails before lineNo is advanced, so its message names no
                    ' line number.
                    If line Is Nothing Then Return "سطر غير صالح."
                    lineNo += 1
                    Dim side As String = SilaAgentText.Str(line, "side").ToLowerInvariant()
                    Dim lineAccount As Long = SilaAgentText.Int(line, "account_id", 0L)
                    Dim lineAmount As Decimal = SilaAiTools.DecimalArg(line, "amount")
                    ' Each line needs side debit or credit (case-insensitive), a positive account
                    ' and a positive amount.
                    If (side <> "debit" AndAlso side <> "credit") OrElse lineAccount <= 0 OrElse lineAmount <= 0 Then
                        Return "السطر " & lineNo.ToString(CultureInfo.InvariantCulture) & " يحتاج side وaccount_id وamount أكبر من صفر."
                    End If
                    ' Running totals per side feed the balance check after the loop.
                    If side = "debit" Then debit += lineAmount Else credit += lineAmount
                    cleaned.Add(New JObject From {{"side", side}, {"account_id", lineAccount}, {"amount", lineAmount}, {"note", SilaAgentText.Truncate(SilaAgentText.Str(line, "note"), 280)}})
                Next
                ' Only journals must balance exactly. Debit 100 + 50 against credit 150 passes,
                ' while debit 100 against credit 90 fails with both totals formatted. Voucher
                ' lines face the header account, so no balance is required for them.
                If kind.DocumentType = 11 AndAlso debit <> credit Then Return "القيد غير متوازن: المدين " & debit.ToString("#,##0.###", CultureInfo.InvariantCulture) & " والدائن " & credit.ToString("#,##0.###", CultureInfo.InvariantCulture) & "."
                row("lines") = cleaned
                ' A journal without a note gets a default statement text, so Payload always sends
                ' a non-empty note for journals.
                If kind.DocumentType = 11 AndAlso note = "" Then row("note") = "قيد من سيلا AI"
                ' The voucher header account is checked after the lines, so a voucher with bad
                ' lines reports the line error first.
                If kind.DocumentType = 25 Then
                    Dim headerAccount As Long = SilaAgentText.Int(d, "header_account_id", 0L)
                    If headerAccount <= 0 Then Return "حدد الحساب الرئيسي للسند (الخزينة أو المصرف، header_account_id)."
                    row("header_account_id") = headerAccount
                End If
            Case Else
        End Select
        Return ""
    End Function

    ''' <summary>المستندات التي تُسجَّل بتاريخ الورقة (الفواتير ومستندات المخزون عدا الجرد والتصنيع).
    ''' غيرها تُسجَّل بتاريخ اليوم؛ تاريخ الورقة يُذكر في البيان مع تحذير.</summary>
    Private Shared Function DatedKind(kind As VelratoAiDocKind) As Boolean
        ' Item documents except the count memo (24) and manufacturing (14) keep the paper date,
        ' which Payload sends as document_date in the header. All other kinds get today's date,
        ' with the paper date in the note.
        Return kind.HasItems AndAlso kind.DocumentType <> 24 AndAlso kind.DocumentType <> 14
    End Function

    ''' <summary>هل رقم فاتورة المورد مسجّل مسبقاً في فاتورة مشتريات لنفس المورد؟ يُرجع رقم المستند أو فارغاً.
    ''' يُبحث عنه في بيان الفاتورة وملاحظتها.</summary>
    Private Shared Function SupplierInvoiceSeen(account As Long, supplierNo As String) As String
        ' There is nothing to look up without both an account and a number.
        If account <= 0 OrElse supplierNo = "" Then Return ""
        Try
            ' Searches non-deleted invoices whose sheet has document type 2 for this supplier
            ' account, newest first, in both note columns. A space is appended to each note and
            ' required after the number, so number 12 matches a note ending in 12 but not one
            ' containing 123.
            Dim seen As DataTable = SilaSqlExecutor.ExecuteLookup(
                "SELECT TOP(1) f.DocumentNo FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType " &
                "WHERE s.DocumentType=2 AND ISNULL(f.Del,0)<>1 AND f.TreeID=@a AND (ISNULL(f.FatoraNote,N'') + N' ' LIKE N'%فاتورة المورد رقم ' + @n + N' %' OR ISNULL(f.Note,N'') + N' ' LIKE N'%فاتورة المورد رقم ' + @n + N' %') ORDER BY f.FatoraID DESC",
                New SqlParameter() {New SqlParameter("@a", SqlDbType.BigInt) With {.Value = account}, New SqlParameter("@n", SqlDbType.NVarChar, 40) With {.Value = supplierNo}}, Nothing)
            Return If(seen.Rows.Count = 1, Convert.ToString(seen.Rows(0)("DocumentNo"), CultureInfo.InvariantCulture), "")
        Catch
            ' A lookup error is treated as not seen, so the warning is skipped instead of the
            ' draft failing.
            Return ""
        End Try
    End Function

    ''' <summary>يسعّر أصناف المستند كما تُسعّر الشاشة: سعر سيلا للدفتر هو الأصل، وسعر الورقة يُقبل بصلاحية
    ''' «تغيير السعر» أو للخدمة أو حين لا سعر في سيلا. نجاح = فارغ؛ وإلا نص الخطأ.</summary>
    Private Shared Function PriceItems(cs As String, ctx As SilaAgentToolContext, kind As VelratoAiDocKind, row As JObject, notes As StringBuilder) As String
        ' صلاحية «تغيير السعر عند البيع» تقبل أسعار الورقة
        Dim priceChange As Boolean = SilaAiAccess.Can(ctx.Session, "sales.changeprice.access")
        ' Resolve receives 0 as the account when the row has none.
        Dim accountId As Long = If(row("account_id") Is Nothing, 0L, row.Value(Of Long)("account_id"))
        ' Each stored item is changed in place: unit, names, price and total are written back into
        ' row, and Describe, Summary and Payload read these values.
        For Each item As JObject In CType(row("items"), JArray).OfType(Of JObject)()
            Dim itemId As Integer = item.Value(Of Integer)("item_id")
            ' A missing unit_id takes the item's default unit, and a non-positive unit fails the
            ' document.
            Dim unitId As Integer = If(item("unit_id") Is Nothing, VelratoAiInvoicePricing.DefaultUnit(cs, itemId), item.Value(Of Integer)("unit_id"))
            If unitId <= 0 Then Return "الصنف " & itemId.ToString(CultureInfo.InvariantCulture) & " بلا وحدة صالحة."
            ' Resolve returns Nothing for an unknown item or unit, which fails the whole document.
            Dim line = VelratoAiInvoicePricing.Resolve(cs, ctx.Session.UserNo, kind.DocumentType, row.Value(Of Long)("sheet_id"), accountId, row.Value(Of Integer)("currency_id"), itemId, unitId)
            If line Is Nothing Then Return "الصنف " & itemId.ToString(CultureInfo.InvariantCulture) & " غير موجود أو وحدته غير صالحة (find_item)."
            item("unit_id") = unitId
            item("item_name") = line.ItemName
            item("unit_name") = line.UnitName
            ' Manufacturing (14): services and items without a recipe fail. Price and total stay
            ' zero because approval computes the cost.
            If kind.DocumentType = 14 Then
                If line.IsService Then Return "«" & line.ItemName & "» خدمة ولا تُصنَّع."
                If Not SilaAiManufacturing.HasRecipe(cs, itemId) Then Return "«" & line.ItemName & "» بلا قالب تصنيع. أنشئ قالبه في «قوالب التصنيع» أولًا، أو اختر منتجًا له قالب."
                ' تكلفة التصنيع يحسبها الاعتماد؛ المسودة بلا قيمة.
                item("price") = 0D
                item("total") = 0D
            ElseIf kind.DocumentType = 24 Then
                If line.IsService Then Return "«" & line.ItemName & "» خدمة، والخدمات لا تُجرد."
                ' الجرد يعدّ الكمية فقط (كما في الشاشة)؛ القيمة يحسبها الاعتماد.
                item("price") = 0D
                item("total") = 0D
            Else
            Dim askedPrice As Decimal = If(item("asked_price") Is Nothing, 0D, item.Value(Of Decimal)("asked_price"))
            Dim unitPrice As Decimal ' مبلغ المسودة نفسه
            ' Cost-priced kinds take the resolved cost and ignore any asked price; Payload later
            ' omits price for them.
            If kind.CostPriced Then
                ' مستندات التكلفة: السعر تكلفة الصنف كما يعيدها التسعير
                item("price") = line.Price.GetValueOrDefault()
                ' The total is rounded to three decimals, for example 3 × 12.3456 = 37.0368 gives
                ' 37.037.
                item("total") = Decimal.Round(line.Price.GetValueOrDefault() * item.Value(Of Decimal)("quantity"), 3)
            Else
                ' A paper price is used when one was given and the user may change prices, the
                ' item is a service, or the system has no price or a zero price. Otherwise a
                ' positive system price wins, and a missing or non-positive one fails. For
                ' example, with asked 15 and system 12: with the permission the price is 15 and
                ' sila_price 12 is kept; without it the price is 12, paper_price_rejected is 15,
                ' and a note for the model explains why.
                Dim priceFallback As Boolean = askedPrice > 0 AndAlso (priceChange OrElse line.IsService OrElse Not line.Price.HasValue OrElse line.Price.Value = 0D)
                If priceFallback Then
                    unitPrice = askedPrice
                ElseIf line.Price.HasValue Then
                    If line.Price.Value <= 0D Then Return "سعر «" & line.ItemName & "» غير محدد في سيلا لهذا الدفتر. اسأل المستخدم عن سعر الوحدة ثم أعد الطلب مع price."
                    unitPrice = line.Price.Value
                    If askedPrice > 0 AndAlso askedPrice <> unitPrice Then
                        notes.AppendLine("سعر «" & line.ItemName & "» في سيلا لهذا الدفتر " & unitPrice.ToString("#,##0.###", CultureInfo.InvariantCulture) &
                            " (لا تملك «تغيير السعر» فلا يُقبل " & askedPrice.ToString("#,##0.###", CultureInfo.InvariantCulture) & "). أخبر المستخدم.")
                    End If
                Else
                    Return "سعر «" & line.ItemName & "» غير محدد في سيلا لهذا الدفتر. اسأل المستخدم عن سعر الوحدة ثم أعد الطلب مع price."
                End If
                ' القيمة بالسعر الكامل مقرّبة إلى ثلاث منازل
                item("price") = unitPrice
                ' Line total is the unit price times the quantity, rounded to three decimals.
                item("total") = Decimal.Round(unitPrice * item.Value(Of Decimal)("quantity"), 3)
                ' سعر الورقة غير المقبول يُعرض في البطاقة
                If askedPrice > 0 AndAlso askedPrice <> unitPrice Then item("paper_price_rejected") = askedPrice
                ' سعر سيلا الحالي يظهر في البطاقة حين يختلف عن سعر المسودة
                If line.Price.HasValue AndAlso line.Price.Value > 0 AndAlso unitPrice <> line.Price.Value Then _
                    item("sila_price") = line.Price.Value
            End If
            End If
        Next
        Return ""
    End Function

    ''' <summary>بطاقة ملخص الدفعة في مربع الرسالة: التفصيل بنص عادي (لا HTML).</summary>
    Private Shared Function Describe(kind As VelratoAiDocKind, row As JObject) As String
        ' Formats amounts with thousands separators and up to three decimals, for example 1234.5
        ' gives 1,234.5.
        Dim fmt = Function(v As Decimal) v.ToString("#,##0.###", CultureInfo.InvariantCulture)
        Dim sb As New StringBuilder("«" & kind.Name & "» — دفتر «" & row.Value(Of String)("sheet_name") & "»")
        If kind.HasItems Then
            ' Item documents show the account when there is one. Without one, types 1 and 3 say
            ' cash on the user's cashbox and other types show nothing.
            sb.Append(If(row("account_id") IsNot Nothing, " | الحساب: " & AccountLabel(row.Value(Of Long)("account_id")), If(kind.DocumentType = 1 OrElse kind.DocumentType = 3, " | نقدي على خزينتك", "")))
            ' For stock transfer the source store is always shown, falling back to the sheet's
            ' store when none was chosen.
            If row("store_id") IsNot Nothing OrElse kind.DocumentType = 10 Then sb.Append(" | " & If(kind.DocumentType = 10, "من مخزن: ", "المخزن: ") & If(row("store_id") IsNot Nothing, StoreLabel(row.Value(Of Long)("store_id")), "مخزن الدفتر"))
            If row("to_store_id") IsNot Nothing Then sb.Append(" | إلى مخزن: " & StoreLabel(row.Value(Of Long)("to_store_id")))
            ' The total sums the stored line totals. For manufacturing and count rows these are
            ' zero, and no total line is printed for them.
            Dim total As Decimal = 0D
            For Each item As JObject In CType(row("items"), JArray).OfType(Of JObject)()
                total += item.Value(Of Decimal)("total")
                If kind.DocumentType = 14 Then
                    sb.Append(ControlChars.Lf & "   • تصنيع «" & item.Value(Of String)("item_name") & "»: " & fmt(item.Value(Of Decimal)("quantity")) & " " & item.Value(Of String)("unit_name"))
                ElseIf kind.DocumentType = 24 Then
                    sb.Append(ControlChars.Lf & "   • «" & item.Value(Of String)("item_name") & "» المعدود: " & fmt(item.Value(Of Decimal)("quantity")) & " " & item.Value(Of String)("unit_name"))
                Else
                    Dim paperName As String = item.Value(Of String)("paper_name") & ""
                    ' The paper name is shown beside the system name only when the two differ, so
                    ' the user can check the match.
                    Dim prettyName As String = If(paperName <> "" AndAlso paperName <> item.Value(Of String)("item_name"),
                        "الورقة: «" & paperName & "» ← سيلا: «" & item.Value(Of String)("item_name") & "»",
                        "«" & item.Value(Of String)("item_name") & "»")
                    sb.Append(ControlChars.Lf & "   • " & prettyName & " " & fmt(item.Value(Of Decimal)("quantity")) & " " & item.Value(Of String)("unit_name") & " × " & fmt(item.Value(Of Decimal)("price")) & " = " & fmt(item.Value(Of Decimal)("total")))
                    If item("paper_price_rejected") IsNot Nothing Then sb.Append(" — سعر الورقة " & fmt(item.Value(Of Decimal)("paper_price_rejected")) & " لم يُقبل (يحتاج صلاحية «تغيير السعر»)")
                    If item("sila_price") IsNot Nothing Then
                        Dim silaPrice As Decimal = item.Value(Of Decimal)("sila_price")
                        ' Percentage change of the draft price over the system price, to one
                        ' decimal. A price of 15 against 12 gives (15 − 12) / 12 × 100 = 25.0,
                        ' printed as +25.0; negative values print their own minus sign.
                        Dim movePct As Decimal = Decimal.Round((item.Value(Of Decimal)("price") - silaPrice) / silaPrice * 100D, 1)
                        ' Types 2 and 4 label the reference price as the last purchase; other
                        ' types label it as the system price.
                        sb.Append(" — " & If(kind.DocumentType = 2 OrElse kind.DocumentType = 4, "آخر شراء ", "سعر سيلا ") & fmt(silaPrice) & " (" & If(movePct >= 0, "+", "") & movePct.ToString("0.0", CultureInfo.InvariantCulture) & "٪)")
                    End If
                End If
            Next
            Dim discount As Decimal = If(row("discount") Is Nothing, 0D, row.Value(Of Decimal)("discount"))
            If kind.DocumentType = 14 Then
                sb.Append(ControlChars.Lf & "   الخامات وكمياتها من قالب كل منتج، وتُصرف من مخزن الدفتر؛ التكلفة يحسبها سيلا كما في الشاشة.")
            ElseIf kind.DocumentType = 24 Then
                sb.Append(ControlChars.Lf & "   يُحفظ العد في مسودة مذكرة الجرد، والاعتماد يرحّل الفروقات بعد عد كل أصناف المخزن.")
            Else
                ' The discount and net line is added only when a discount exists.
                sb.Append(ControlChars.Lf & "   " & If(kind.CostPriced, "القيمة بالتكلفة: ", "الإجمالي: ") & fmt(total) &
                    If(discount > 0, " | الخصم: " & fmt(discount) & " | الصافي: " & fmt(total - discount), ""))
            End If
            If Not String.IsNullOrWhiteSpace(row.Value(Of String)("note")) Then sb.Append(ControlChars.Lf & "   البيان: " & row.Value(Of String)("note"))
            Return sb.ToString()
        End If
        ' Non-item kinds get one summary line per kind. The user's own cashbox is named when no
        ' cashbox or receiving account was chosen.
        Select Case kind.DocumentType
            Case 8 : sb.Append(" | من: " & AccountLabel(row.Value(Of Long)("account_id")) & " | المبلغ: " & fmt(row.Value(Of Decimal)("amount")) & If(row("cashbox_id") IsNot Nothing, " | إلى: " & AccountLabel(row.Value(Of Long)("cashbox_id")), " | إلى خزينتك"))
            Case 9 : sb.Append(" | إلى: " & AccountLabel(row.Value(Of Long)("account_id")) & " | المبلغ: " & fmt(row.Value(Of Decimal)("amount")) & If(row("cashbox_id") IsNot Nothing, " | من: " & AccountLabel(row.Value(Of Long)("cashbox_id")), " | من خزينتك"))
            Case 12 : sb.Append(" | من: " & AccountLabel(row.Value(Of Long)("from_account_id")) & " | إلى: " & If(row("to_account_id") IsNot Nothing, AccountLabel(row.Value(Of Long)("to_account_id")), "خزينتك") & " | المبلغ: " & fmt(row.Value(Of Decimal)("amount")))
            Case 19, 20 : sb.Append(" | العملة: " & AccountLabel(row.Value(Of Long)("currency_account_id")) & " | الكمية: " & fmt(row.Value(Of Decimal)("amount")))
            Case 11, 25
                If kind.DocumentType = 25 Then sb.Append(" | الحساب الرئيسي: " & AccountLabel(row.Value(Of Long)("header_account_id")))
                ' Journal and voucher lines are listed one per line with side, account label,
                ' amount and optional note.
                For Each line As JObject In CType(row("lines"), JArray).OfType(Of JObject)()
                    sb.Append(ControlChars.Lf & "   • " & If(line.Value(Of String)("side") = "debit", "مدين ", "دائن ") & AccountLabel(line.Value(Of Long)("account_id")) & ": " & fmt(line.Value(Of Decimal)("amount")) & If(String.IsNullOrWhiteSpace(line.Value(Of String)("note")), "", " — " & line.Value(Of String)("note")))
                Next
            Case Else
        End Select
        If Not String.IsNullOrWhiteSpace(row.Value(Of String)("note")) Then sb.Append(ControlChars.Lf & "   البيان: " & row.Value(Of String)("note"))
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Labels a non-deleted account by name and number. Each account shown on the card costs one
    ''' separate query.
    ''' </summary>
    Private Shared Function AccountLabel(treeId As Long) As String
        Try
            Dim found As DataTable = SilaSqlExecutor.ExecuteLookup(
                "SELECT TOP(1) ISNULL(TreeNum,N'') N, ISNULL(TreeName,N'') T FROM dbo.TblTree WHERE TreeID=@a AND ISNULL(Del,0)<>1",
                New SqlParameter() {New SqlParameter("@a", SqlDbType.BigInt) With {.Value = treeId}}, Nothing)
            If found.Rows.Count = 1 Then Return "«" & Convert.ToString(found.Rows(0)("T"), CultureInfo.InvariantCulture).Trim() & "» (" & Convert.ToString(found.Rows(0)("N"), CultureInfo.InvariantCulture).Trim() & ")"
        Catch
        End Try
        ' A missing or deleted account and a failed lookup all give the same not-found label, so
        ' building the card does not throw here.
        Return "حساب غير موجود"
    End Function

    ''' <summary>
    ''' Labels a store by name, with the same fallback as AccountLabel for missing rows and lookup
    ''' errors.
    ''' </summary>
    Private Shared Function StoreLabel(storeId As Long) As String
        Try
            Dim found As DataTable = SilaSqlExecutor.ExecuteLookup(
                "SELECT TOP(1) ISNULL(StoreName,N'') N FROM dbo.TblStore WHERE StoreID=@s",
                New SqlParameter() {New SqlParameter("@s", SqlDbType.BigInt) With {.Value = storeId}}, Nothing)
            If found.Rows.Count = 1 Then Return "«" & Convert.ToString(found.Rows(0)("N"), CultureInfo.InvariantCulture).Trim() & "»"
        Catch
        End Try
        Return "مخزن غير موجود"
    End Function

    ''' <summary>
    ''' Builds one short phrase per row, joined by Arabic commas; it is stored with the entry and
    ''' shown by Pending and PendingSection. Each phrase is the kind name followed by the amount, or
    ''' for item rows the sum of line totals, so two lines of 100 and 37.5 give the name followed by
    ''' 137.5.
    ''' </summary>
    Private Shared Function Summary(rows As JArray) As String
        Return String.Join("، ", rows.OfType(Of JObject)().Select(Function(r)
                                                                      Dim kindName As String = VelratoAiDocumentRegistry.Find(r.Value(Of String)("kind")).Name
                                                                      Dim tail As String = If(r("amount") Is Nothing,
                                                                        If(r("items") Is Nothing, "", " " & r("items").Sum(Function(x) x.Value(Of Decimal)("total")).ToString("#,##0.###", CultureInfo.InvariantCulture)),
                                                                        " " & r.Value(Of Decimal)("amount").ToString("#,##0.###", CultureInfo.InvariantCulture))
                                                                      Return kindName & tail
                                                                  End Function))
    End Function

    ''' <summary>نوع العائلة للطباعة: فاتورة أو سند أو قيد أو سند مالي أو عد، أو لا شيء لغيرها.</summary>
    Friend Shared Function PrintFamily(kind As VelratoAiDocKind) As String
        ' A null kind or an unmapped type gives an empty family, which RecordSavedDocumentPdf
        ' treats as nothing to print.
        If kind Is Nothing Then Return ""
        ' Every item kind except the count memo prints as an invoice, including manufacturing.
        If kind.HasItems AndAlso kind.DocumentType <> 24 Then Return "invoice"
        Select Case kind.DocumentType
            Case 8, 9, 12, 19, 20 : Return "receipt"
            Case 11 : Return "journal"
            Case 25 : Return "financialtxn"
            Case 24 : Return "count"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>يعرض ملف PDF لمستند حُفظ فعلًا (المنصّة تعرضه زرًّا مؤقتًا).
    ''' لا يُعرض إلا لمستند له دفتر ومعرّف محفوظان.</summary>
    Friend Shared Sub RecordSavedDocumentPdf(kind As VelratoAiDocKind, row As JObject)
        ' Does nothing without a kind, a row, or a printable family.
        If kind Is Nothing OrElse row Is Nothing Then Return
        Dim family As String = PrintFamily(kind)
        If family = "" Then Return
        Dim sheetId = If(row("saved_sheet_id") Is Nothing, 0L, row.Value(Of Long)("saved_sheet_id"))
        Dim docId = If(row("document_id") Is Nothing, 0L, row.Value(Of Long)("document_id"))
        ' Needs both a saved sheet id and a document id; these are set by the success paths in
        ' Execute, ExecuteCount and ExecuteManufacturing.
        If sheetId <= 0 OrElse docId <= 0 Then Return
        ' The label adds the document number only when the save returned one.
        Dim label As String = kind.Name & If(row("document_no") IsNot Nothing, " رقم " & row.Value(Of String)("document_no"), "")
        SilaAgentCommitments.OfferDocumentPdf(family, sheetId, docId, label)
    End Sub

#End Region

#Region "Batch confirmation"

    Private Shared Function Pending(ctx As SilaAgentToolContext) As SilaAgentToolResult
        ' Lists only entries in the documents category for this chat and user, each with its
        ' summary and its expiry in invariant yyyy-MM-dd HH:mm form.
        Dim drafts = SilaAiPendingDraftStore.ListPending(ctx.ChatId, ctx.Session.UserNo, "documents")
        If drafts.Count = 0 Then Return SilaAgentToolResult.Text("لا توجد مسودات مستندات معلّقة في هذه المحادثة.", 0)
        Return SilaAgentToolResult.Text("المسودات المعلّقة (لم تُحفظ):" & ControlChars.Lf &
            String.Join(ControlChars.Lf, drafts.Select(Function(e) "- draft_id=" & e.DraftId.ToString("N") & ": " & e.Summary & " (تنتهي " & e.ExpiresAt.ToString("yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture) & ")")), 0)
    End Function

    ''' <summary>
    ''' Typed confirmation: checks that the user's last message contains the matching consent words
    ''' before Execute runs. Cancel needs no words. The result always stops the loop and reports one
    ''' row, and a failure is prefixed with FAILED: for the model.
    ''' </summary>
    Private Shared Function Confirm(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        Dim action As String = SilaAgentText.Str(args, "action").ToLowerInvariant()
        Dim draftId As Guid
        If Not Guid.TryParse(SilaAgentText.Str(args, "draft_id"), draftId) Then Return SilaAgentToolResult.Fail("draft_id غير صالح.")
        Dim lastUser As String = If(ctx.UserText, "")
        ' لا يُنفَّذ إلا بكلمة موافقة صريحة من المستخدم
        If action = "approve" AndAlso Not ApproveWords.IsMatch(lastUser) Then Return SilaAgentToolResult.Fail("لم يكتب المستخدم «اعتمد» صراحة. اطلب منه الضغط على «حفظ واعتماد» أو كتابة «اعتمد».")
        If action = "save" AndAlso Not SaveWords.IsMatch(lastUser) AndAlso Not ApproveWords.IsMatch(lastUser) Then Return SilaAgentToolResult.Fail("لم يوافق المستخدم صراحة. اطلب منه الضغط على الزر.")
        ' Any action other than approve, save or cancel is rejected here; Execute's extra actions
        ' are reachable only from buttons and the direct path.
        If action <> "approve" AndAlso action <> "save" AndAlso action <> "cancel" Then Return SilaAgentToolResult.Fail("action يجب أن يكون approve أو save أو cancel.")
        Dim result As SilaProcessResult = Execute(ctx.ChatId, ctx.Session, action, draftId)
        Return New SilaAgentToolResult With {
            .Succeeded = result.Succeeded,
            .UserFacing = result,
            .StopLoop = True,
            .RowCount = 1,
            .TextForModel = If(result.Succeeded, "", "FAILED: ") & VelratoAgentRuntime.PlainTextKeepingLines(If(result.MessageText, ""))}
    End Function

#End Region

#Region "Callback / execute"

    Friend Shared Function IsDocumentAction(data As String) As Boolean
        ' Ordinal prefix test; null data counts as empty and returns False.
        Return (If(data, "")).StartsWith(ActionPrefix, StringComparison.Ordinal)
    End Function

    Friend Shared Function HandleAction(chatId As Long, session As SilaTelegramAuthSession, data As String) As SilaProcessResult
        ' After the prefix is removed, exactly one colon must remain, so silaai_doc:approve:<id>
        ' splits into approve and the id. Any other shape or an invalid id is rejected, and the
        ' action word itself is checked in Execute.
        Dim parts As String() = (If(data, "")).Substring(ActionPrefix.Length).Split(":"c)
        Dim guidPart As Guid
        If parts.Length <> 2 OrElse Not Guid.TryParse(parts(1), guidPart) Then Return SilaProcessResult.CreateFailure("زر غير صالح.", "")
        Return Execute(chatId, session, parts(0), guidPart)
    End Function

    ''' <summary>نتيجة دفعة: نجحت كلها، أو تُعذّر منها ما لم يُسجَّل (تُعاد حال الضغط عليها) مع بقاء الباقي محفوظًا.</summary>
    Private Shared Function Execute(chatId As Long, session As SilaTelegramAuthSession, action As String, draftId As Guid) As SilaProcessResult
        ' The entry is fetched by draft id, chat and user, so a button pressed in another chat or
        ' by another user finds nothing and gets the expired message.
        Dim entry = SilaAiPendingDraftStore.TryGet(draftId, chatId, session.UserNo, True)
        If entry Is Nothing Then Return SilaProcessResult.CreateFailure("انتهت هذه المسودة أو نُفذت من قبل. اطلب المستندات من جديد إن لزم.", "")
        ' Other draft categories share the store, so a batch without a documents array is refused.
        If Not TypeOf entry.Batch("documents") Is JArray Then Return SilaProcessResult.CreateFailure("هذه ليست دفعة مستندات؛ استعمل أزرار بطاقتها.", "")
        ' الإلغاء غير مسموح بعد حفظ الدفعة أو اعتمادها
        If action = "cancel" AndAlso (entry.State = "saved" OrElse entry.State = "approved" OrElse entry.State = "partial") Then
            Return SilaProcessResult.CreateFailure("حُفظت هذه المستندات أو بعضها بالفعل؛ لا يمكن إلغاء المسودة بعد التنفيذ.", "")
        End If
        ' Cancelling is allowed only while nothing has been written; it marks the entry cancelled
        ' and writes no document.
        If action = "cancel" Then
            SilaAiPendingDraftStore.Update(entry, "cancelled", Nothing)
            Return SilaProcessResult.CreateSuccess("ألغيتُ المسودة؛ لم يُحفظ شيء منها.", "", 0, "silaai_docs_cancelled", "", "", "", "application/pdf")
        End If
        ' Accepted actions are save, approve, confirm (from the cost re-evaluation button) and
        ' native_save (from the direct path in Draft).
        If action <> "save" AndAlso action <> "approve" AndAlso action <> "confirm" AndAlso action <> "native_save" Then Return SilaProcessResult.CreateFailure("إجراء غير معروف.", "")
        ' The company switch is checked again at execution time, because a button can be pressed
        ' after the switch was turned off.
        If Not VelratoAiDocumentRegistry.DocumentModeOn() Then Return SilaProcessResult.CreateFailure("حفظ المستندات من سيلا AI مطفأ في هذه الشركة.", "")
        ' «confirm» اعتماد بعد موافقة المستخدم على إعادة تقييم التكلفة؛ المستند المعتمد لا يُعاد اعتماده.
        Dim confirming As Boolean = (action = "confirm")
        ' confirm implies approving every row that still needs it.
        Dim approving As Boolean = (action = "approve") OrElse confirming
        Dim cs As String = SilaSqlExecutor.GetConnectionString()
        Dim done As New StringBuilder
        Dim savedCount As Integer = 0
        Dim failedCount As Integer = 0
        ' Rows are processed in order. Each row's outcome is written back into the stored batch
        ' JSON, which Update persists after the loop.
        For Each row As JObject In CType(entry.Batch("documents"), JArray).OfType(Of JObject)()
            ' مفتاح أثر ثابت لكل بند من معرّف الدفعة ورقم البند، فلا تتكرر الكتابة عند إعادة المحاولة.
            row("effect_id") = SilaAiWebDocumentRunner.StableEffectId(entry.DraftId, "line:" & row.Value(Of Integer)("index").ToString(CultureInfo.InvariantCulture)).ToString("D")
            Dim rowState As String = row.Value(Of String)("state") & ""
            Dim prefix As String = row.Value(Of Integer)("index").ToString(CultureInfo.InvariantCulture) & ") "
            Dim rowKind As VelratoAiDocKind = VelratoAiDocumentRegistry.Find(row.Value(Of String)("kind"))
            ' الحفظ المباشر يعتمد ما يُعتمد عند حفظه في الشاشة
            Dim rowApprove As Boolean = approving OrElse (action = "native_save" AndAlso rowKind.PostedOnSave)
            ' Only a saved manufacturing row waiting for cost confirmation is rerun under confirm.
            ' Every other approved or saved row is reported again from its stored result and
            ' counted as saved.
            Dim replayConfirm As Boolean = confirming AndAlso rowState = "saved" AndAlso row("confirm_pending") IsNot Nothing
            If rowState = "approved" OrElse rowState = "saved" Then
                If Not replayConfirm Then
                    done.AppendLine(prefix & row.Value(Of String)("result"))
                    SilaAiDocumentTools.RecordSavedDocumentPdf(rowKind, row)
                    savedCount += 1
                    Continue For
                End If
            End If
            ' صلاحية الإنشاء والاعتماد كما في الشاشة
            Dim rowDenial As String = VelratoAiDocumentRegistry.CreateDenial(session, rowKind)
            ' Permissions are rechecked at execution. A non-posting kind needs approve permission
            ' when approving, and a posts-on-save kind cannot be saved pending, so a plain save on
            ' such a row fails with a hint to use save and approve.
            If rowDenial = "" AndAlso rowApprove AndAlso Not rowKind.PostedOnSave AndAlso Not VelratoAiDocumentRegistry.CanApprove(session, rowKind) Then rowDenial = "لا تملك صلاحية «اعتماد» في «" & rowKind.Name & "»."
            If rowDenial = "" AndAlso Not rowApprove AndAlso rowKind.PostedOnSave Then rowDenial = "«" & rowKind.Name & "» يُعتمد عند الحفظ كما في الشاشة؛ اختر «حفظ واعتماد»."
            Dim writeResult As SilaAiWebDocumentRunner.Result
            ' Denied rows are marked failed without any write.
            If rowDenial <> "" Then
                done.AppendLine(prefix & "«" & rowKind.Name & "» لم يُحفظ: " & rowDenial)
                row("state") = "failed"
                failedCount += 1
            ElseIf rowKind.DocumentType = 14 Then
                ' مذكرة تصنيع: حفظ ثم اعتماد (الخامات من القوالب)
                Dim mfgResult As String = ExecuteManufacturing(cs, session.UserNo, entry.WebSessionId, row, rowApprove, replayConfirm)
                If row.Value(Of String)("state") = "failed" Then failedCount += 1 Else savedCount += 1
                ' فشل الاعتماد بعد الحفظ لا يمنع ظهور ملف المستند المحفوظ
                If row.Value(Of String)("state") <> "failed" Then SilaAiDocumentTools.RecordSavedDocumentPdf(rowKind, row)
                done.AppendLine(prefix & mfgResult)
            ElseIf rowKind.DocumentType = 24 Then
                ' مذكرة الجرد: حفظ العد، والاعتماد يرحّل الفروقات بعد عد كل أصناف المخزن
                Dim countResult As String = ExecuteCount(cs, session.UserNo, entry.WebSessionId, row, rowApprove)
                If row.Value(Of String)("state") = "failed" Then failedCount += 1 Else savedCount += 1
                If row.Value(Of String)("state") <> "failed" Then SilaAiDocumentTools.RecordSavedDocumentPdf(rowKind, row)
                done.AppendLine(prefix & countResult)
            Else
            ' Other kinds make one runner call with the row's payload and the save effect id.
            writeResult = SilaAiWebDocumentRunner.Execute(cs, session.UserNo, entry.WebSessionId, rowKind.WebKind, Payload(cs, rowKind, row, rowApprove), False, RowEffect(row, "save"))
            ' اعتماد هذا النوع من البرنامج فقط: يُحفظ معلّقًا ويُخبر المستخدم.
            Dim rescueNote As String = ""
            ' When the runner refuses web approval with WEB_APPROVE_IN_DESKTOP, an item row is
            ' resent as a pending save under its own effect id, so it is a separate write from the
            ' refused one. On success, the result line explains why the row is pending.
            If Not writeResult.Succeeded AndAlso rowApprove AndAlso rowKind.HasItems AndAlso writeResult.Code = "WEB_APPROVE_IN_DESKTOP" Then
                writeResult = SilaAiWebDocumentRunner.Execute(cs, session.UserNo, entry.WebSessionId, rowKind.WebKind, Payload(cs, rowKind, row, False), False, RowEffect(row, "save-pending"))
                If writeResult.Succeeded Then rescueNote = " — اعتماد هذا النوع في شركتك من البرنامج فقط."
            End If
            ' معتمد إن رحّله الخادم أو كان النوع يُعتمد عند حفظه
            Dim documentPosted As Boolean = writeResult.Succeeded AndAlso (writeResult.Posted OrElse rowKind.PostedOnSave)
            ' قيد حُفظ غير مرحَّل وطُلب اعتماده: يُرحَّل بخطوة مستقلة
            If writeResult.Succeeded AndAlso rowApprove AndAlso rowKind.DocumentType = 11 AndAlso Not writeResult.Posted Then
                Dim editStamp As String = SilaAiWebDocumentRunner.EditStamp(cs, "journal", writeResult.SheetId, writeResult.DocumentId)
                Dim postResult As SilaAiWebDocumentRunner.Result = SilaAiWebDocumentRunner.Execute(cs, session.UserNo,
                    entry.WebSessionId, "journal.post", New JObject From {{"version", "1"}, {"sheet_id", writeResult.SheetId},
                    {"document_id", writeResult.DocumentId}, {"edit_stamp", editStamp}}, False, RowEffect(row, "journal-post"))
                documentPosted = postResult.Succeeded
                If Not postResult.Succeeded Then rescueNote = " — حُفظ معلّقًا ولم يُرحَّل: " & postResult.Message
            End If
            ' On success the row keeps its number, id and sheet, so later runs skip it and the PDF
            ' can be offered.
            If writeResult.Succeeded Then
                Dim groupedLine As String = "«" & rowKind.Name & "» رقم " & writeResult.DocumentNo & If(documentPosted, " — حُفظ واعتُمد.", " — حُفظ معلّقًا." & rescueNote)
                row("state") = If(documentPosted, "approved", "saved")
                row("result") = groupedLine
                row("document_no") = writeResult.DocumentNo
                row("document_id") = writeResult.DocumentId
                row("saved_sheet_id") = writeResult.SheetId
                done.AppendLine(prefix & groupedLine)
                savedCount += 1
                ' ملف الطباعة بعد نجاح الحفظ
                SilaAiDocumentTools.RecordSavedDocumentPdf(rowKind, row)
                ' أسماء أصناف الورقة تُتعلَّم بعد الحفظ
                If rowKind.HasItems AndAlso row("items") IsNot Nothing Then
                    For Each bi As JObject In CType(row("items"), JArray).OfType(Of JObject)()
                        ' Item names read from paper are learned as aliases only after a
                        ' successful save.
                        If bi("paper_name") IsNot Nothing Then SilaAiItemAliases.Learn(session.UserNo, bi.Value(Of String)("paper_name"), bi.Value(Of Long)("item_id"), bi.Value(Of String)("item_name"))
                    Next
                End If
            Else
                ' Failed rows keep the runner's code in error, and the next press tries them
                ' again.
                row("state") = "failed"
                row("error") = writeResult.Code
                done.AppendLine(prefix & "«" & rowKind.Name & "» لم يُحفظ: " & If(writeResult.Message = "", writeResult.Code, writeResult.Message))
                failedCount += 1
            End If
            End If
        Next
        ' entryRows reads the same JArray the loop modified.
        Dim entryRows = CType(entry.Batch("documents"), JArray).OfType(Of JObject)()
        Dim allApproved As Boolean = entryRows.All(Function(r) r.Value(Of String)("state") = "approved")
        Dim anyConfirm As Boolean = entryRows.Any(Function(r) r("confirm_pending") IsNot Nothing)
        ' Batch state: any manufacturing row awaiting cost confirmation makes it partial.
        ' Otherwise, no failures gives approved when every row is approved and saved when not;
        ' failures with some rows saved give partial; and all failed stays pending, so cancel is
        ' still allowed. For example, two saved and one failed gives partial.
        Dim batchState As String = If(anyConfirm, "partial", If(failedCount = 0, If(allApproved, "approved", "saved"), If(savedCount > 0, "partial", "pending")))
        SilaAiPendingDraftStore.Update(entry, batchState, New JObject From {{"done", savedCount}, {"failed", failedCount}, {"action", action}})
        Dim reportText As String = done.ToString().Trim()
        ' The retry hint appears only when the outcomes are mixed.
        If failedCount > 0 AndAlso savedCount > 0 Then reportText &= ControlChars.Lf & ControlChars.Lf & "حُفظ " & savedCount.ToString(CultureInfo.InvariantCulture) & " وتعذر " & failedCount.ToString(CultureInfo.InvariantCulture) & ". يمكنك الضغط من جديد لإعادة المحاولة لما تعذر فقط."
        ' When nothing was saved, the result is a failure that carries the per-row report.
        If savedCount = 0 Then Return SilaProcessResult.CreateFailure(reportText, "")
        Dim result As SilaProcessResult = SilaProcessResult.CreateSuccess(reportText, "", savedCount, If(failedCount = 0 AndAlso allApproved, "silaai_docs_saved_approved", "silaai_docs_saved"), "", "", "", "application/pdf")
        ' The cost re-evaluation button replaces the card buttons and sends confirm for the same
        ' draft.
        If anyConfirm Then
            result.ReplyMarkup = New InlineKeyboardMarkup(New InlineKeyboardButton()() {
                New InlineKeyboardButton() {InlineKeyboardButton.WithCallbackData("اعتماد مع إعادة تقييم التكلفة", ActionPrefix & "confirm:" & entry.DraftId.ToString("N"))}})
        End If
        Return result
    End Function

    ''' <summary>
    ''' Derives a per-operation id from the row's effect id, so save, save-pending, journal-post and
    ''' each count and manufacturing step get their own id for the same row.
    ''' </summary>
    Private Shared Function RowEffect(row As JObject, operation As String) As Guid
        Dim baseEffect As Guid
        If Not Guid.TryParse(row.Value(Of String)("effect_id"), baseEffect) Then
            Throw New InvalidOperationException("Missing durable document effect identity.")
        End If
        Return SilaAiWebDocumentRunner.StableEffectId(baseEffect, operation)
    End Function

    ''' <summary>مذكرة الجرد: فتح جلسة الجرد ثم إرسال السطور المعدودة، فيُحفظ العد مسودةً قائمة؛
    ''' ومع الاعتماد تُرحَّل الفروقات. يُرجع نص النتيجة.</summary>
    Private Shared Function ExecuteCount(cs As String, userNo As Long, webSession As Guid, row As JObject, approve As Boolean) As String
        ' A stored count_session_id means an earlier run opened the session and sent its lines, so
        ' both steps are skipped and only approval can be retried.
        Dim count As Long = If(row("count_session_id") Is Nothing, 0L, row.Value(Of Long)("count_session_id"))
        If count <= 0 Then
            ' فتح جلسة الجرد على الدفتر والمخزن
            Dim open As New JObject From {{"version", "1"}, {"sheet_id", row.Value(Of Long)("sheet_id")}}
            If row("store_id") IsNot Nothing Then open("store_id") = row.Value(Of Long)("store_id")
            If Not String.IsNullOrWhiteSpace(row.Value(Of String)("note")) Then open("note") = row.Value(Of String)("note")
            Dim openResult = SilaAiWebDocumentRunner.Execute(cs, userNo, webSession, "stock.count.open", open, False, RowEffect(row, "count-open"))
            If Not openResult.Succeeded Then
                row("state") = "failed"
                row("error") = openResult.Code
                Return "«مذكرة جرد» لم تُفتح: " & If(openResult.Message = "", openResult.Code, openResult.Message)
            End If
            ' The runner's DocumentId is the count session id; it is stored on the row before the
            ' lines are sent.
            count = openResult.DocumentId
            row("count_session_id") = count
            ' السطور المعدودة دفعة واحدة؛ الصفر كمية معدودة
            Dim countLines As New JArray()
            Dim lineNo As Integer = 0
            For Each it As JObject In CType(row("items"), JArray).OfType(Of JObject)()
                lineNo += 1
                ' Lines are numbered c1, c2 and so on, and carry quantities as entered, zero
                ' included.
                countLines.Add(New JObject From {{"line_id", "c" & lineNo.ToString(CultureInfo.InvariantCulture)},
                    {"item_id", it.Value(Of Integer)("item_id")},
                    {"unit_id", it.Value(Of Integer)("unit_id")},
                    {"quantity", it.Value(Of Decimal)("quantity")}})
            Next
            Dim linesResult = SilaAiWebDocumentRunner.Execute(cs, userNo, webSession, "stock.count.lines",
                New JObject From {{"version", "1"}, {"session_id", count}, {"lines", countLines}}, False, RowEffect(row, "count-lines"))
            If Not linesResult.Succeeded Then
                ' A failed lines call removes the session id, so the next run goes through open
                ' again.
                row.Remove("count_session_id")
                row("state") = "failed"
                row("error") = linesResult.Code
                Return "«مذكرة جرد» لم تُحفظ سطورها: " & If(linesResult.Message = "", linesResult.Code, linesResult.Message)
            End If
        End If
        ' المذكرة تبقى قائمة بالكمية المعدودة حتى اكتمال كل أصناف المخزن
        Dim savedLine As String = "«مذكرة جرد» مسودة رقم " & count.ToString(CultureInfo.InvariantCulture) &
            " — حُفظ العد (" & CType(row("items"), JArray).Count.ToString(CultureInfo.InvariantCulture) & " صنف)."
        ' From here the row counts as saved. A failed approval leaves it saved, with the reason in
        ' the returned text but not in the stored result.
        row("state") = "saved"
        row("result") = savedLine
        row("document_id") = count
        row("saved_sheet_id") = row.Value(Of Long)("sheet_id")
        If Not approve Then Return savedLine
        ' الاعتماد يرحّل الفروقات
        Dim approveOutcome = SilaAiCountMemo.Approve(cs, userNo, row.Value(Of Long)("sheet_id"), count)
        If approveOutcome.Approved Then
            Dim approvedLine As String = "«مذكرة جرد» رقم " &
                If(approveOutcome.DocumentNo <> "", approveOutcome.DocumentNo, approveOutcome.FatoraId.ToString(CultureInfo.InvariantCulture)) &
                " — حُفظت واعتُمدت (رُحّلت الفروقات)."
            row("state") = "approved"
            row("result") = approvedLine
            row("document_no") = approveOutcome.DocumentNo
            Return approvedLine
        End If
        ' تعذّر الاعتماد: تبقى المذكرة محفوظة ويُبيَّن السبب
        row("result") = savedLine
        Return savedLine & " لم تُعتمد: " & approveOutcome.Message
    End Function

    ''' <summary>مذكرة التصنيع: حفظ المذكرة بالخامات من قالب كل منتج، ثم اعتمادها عبر invoice.approve
    ''' فتُصرف الخامات وتدخل المنتجات بتكلفتها. يُرجع نص النتيجة.</summary>
    Private Shared Function ExecuteManufacturing(cs As String, userNo As Long, webSession As Guid, row As JObject, approve As Boolean, Optional confirmed As Boolean = False) As String
        ' A stored document_id means an earlier run already created the memo, so creation is
        ' skipped and only approval is retried.
        Dim documentId As Long = If(row("document_id") Is Nothing, 0L, row.Value(Of Long)("document_id"))
        Dim documentNo As String = row.Value(Of String)("document_no") & ""
        If documentId <= 0 Then
            ' حفظ المذكرة مرة واحدة
            Dim goods As New List(Of SilaAiManufacturing.Product)
            For Each it As JObject In CType(row("items"), JArray).OfType(Of JObject)()
                ' Each product takes the row's store, or 0 when none was given.
                goods.Add(New SilaAiManufacturing.Product With {
                    .ItemId = it.Value(Of Long)("item_id"),
                    .UnitId = it.Value(Of Long)("unit_id"),
                    .Quantity = it.Value(Of Decimal)("quantity"),
                    .StoreId = If(row("store_id") IsNot Nothing, row.Value(Of Long)("store_id"), 0L)})
            Next
            ' Creation gets the sheet, the products, the note and its own effect id; a failure
            ' marks the row failed with a fixed error code.
            Dim made = SilaAiManufacturing.Create(cs, userNo, row.Value(Of Long)("sheet_id"), goods, row.Value(Of String)("note"), webSession, RowEffect(row, "manufacturing-create"))
            If Not made.Saved Then
                row("state") = "failed"
                row("error") = "SILAAI_MFG_CREATE"
                Return "«مذكرة تصنيع» لم تُحفظ: " & made.Message
            End If
            documentId = made.FatoraId
            documentNo = made.DocumentNo
            row("document_id") = documentId
            row("document_no") = documentNo
            row("saved_sheet_id") = row.Value(Of Long)("sheet_id")
        End If
        ' The row is marked saved before approval, so an approval failure still leaves the memo
        ' recorded as saved.
        Dim savedLine As String = "«مذكرة تصنيع» رقم " & documentNo & " — حُفظت معلّقة (الخامات من القوالب)."
        row("state") = "saved"
        row("result") = savedLine
        If Not approve Then Return savedLine
        ' الاعتماد مع بصمة التعديل الحالية
        Dim sheetId As Long = row.Value(Of Long)("sheet_id")
        ' Approval sends the saved invoice's current edit stamp. A confirmed run adds confirm=true
        ' and uses an effect id separate from the first attempt.
        Dim editStamp As String = SilaAiWebDocumentRunner.EditStamp(cs, "invoice", sheetId, documentId)
        Dim approvePayload As New JObject From {{"version", "1"}, {"sheet_id", sheetId}, {"document_id", documentId}, {"edit_stamp", editStamp}}
        If confirmed Then approvePayload("confirm") = True
        Dim approveResult As SilaAiWebDocumentRunner.Result = SilaAiWebDocumentRunner.Execute(cs, userNo,
            webSession, "invoice.approve", approvePayload, True, RowEffect(row, If(confirmed, "manufacturing-confirm", "manufacturing-post")))
        ' confirm_pending is cleared before the result is judged and set again only if
        ' confirmation is needed again, so a confirmed rerun no longer makes the batch partial.
        row.Remove("confirm_pending")
        If approveResult.Succeeded AndAlso approveResult.Posted Then
            Dim postedLine As String = "«مذكرة تصنيع» رقم " & documentNo & " — حُفظت واعتُمدت (صُرفت الخامات ودخلت المنتجات بتكلفتها)."
            row("state") = "approved"
            row("result") = postedLine
            Return postedLine
        End If
        ' Success without posting leaves the memo saved and asks the user to review it on its own
        ' screen.
        If approveResult.Succeeded Then Return savedLine & " تحتاج مراجعة مصدر قبل الاعتماد؛ راجعها في «فاتورة تصنيع»."
        ' الاعتماد يعيد تقييم تكلفة مستندات لاحقة: يبقى المستند محفوظًا ويُطلب تأكيد المستخدم.
        If approveResult.Code = "WEB_MANUFACTURING_CONFIRM" AndAlso Not confirmed Then
            ' WEB_MANUFACTURING_CONFIRM on a first attempt marks the row, which leads Execute to
            ' set the batch to partial and show the confirm button.
            row("confirm_pending") = True
            Return savedLine & " ⚠ اعتمادها يعيد تقييم تكلفة مستندات لاحقة لهذه الأصناف (كما تسألك الشاشة). اضغط «اعتماد مع إعادة تقييم التكلفة» إن كنت موافقًا."
        End If
        Return savedLine & " لم تُعتمد: " & If(approveResult.Message = "", approveResult.Code, approveResult.Message)
    End Function

    Private Shared Function Payload(cs As String, kind As VelratoAiDocKind, row As JObject, approve As Boolean) As JObject
        ' Every payload starts with version 1 and the sheet id; the rest depends on the document
        ' family.
        Dim result As New JObject From {{"version", "1"}, {"sheet_id", row.Value(Of Long)("sheet_id")}}
        ' البيان كما في المسودة
        Dim note As String = row.Value(Of String)("note")
        If kind.HasItems Then
            ' Item documents use the invoice.v2 contract, and intent tells the web path whether to
            ' approve.
            result("entry_contract") = "invoice.v2" : result("intent") = If(approve, "save_and_approve", "save")
            ' The header with document_date is sent only when Normalize accepted a paper date.
            If row("document_date") IsNot Nothing Then result("header") = New JObject From {{"schema", "invoice.header.v2"}, {"document_date", row.Value(Of String)("document_date")}}
            result("currency_id") = row.Value(Of Integer)("currency_id")
            If row("account_id") IsNot Nothing Then result("account_id") = row.Value(Of Long)("account_id")
            If row("store_id") IsNot Nothing Then result("store_id") = row.Value(Of Long)("store_id")
            If row("to_store_id") IsNot Nothing Then result("to_store_id") = row.Value(Of Long)("to_store_id")
            If row("discount") IsNot Nothing Then result("discount") = row.Value(Of Decimal)("discount")
            If note <> "" Then result("note") = note
            ' طريقة الدفع: للنوع 1 دائمًا، وللنوع 3 حين لا حساب
            If kind.DocumentType = 1 OrElse (kind.DocumentType = 3 AndAlso row("account_id") Is Nothing) Then
                result("payment") = New JObject From {{"mode", If(row("account_id") IsNot Nothing, "credit", "cash")}}
            End If
            Dim itemLines As New JArray()
            Dim lineNo As Integer = 0
            For Each item As JObject In CType(row("items"), JArray).OfType(Of JObject)()
                lineNo += 1
                ' Item lines are numbered i1, i2 and so on, and take the unit that PriceItems
                ' resolved.
                Dim line As New JObject From {{"line_id", "i" & lineNo.ToString(CultureInfo.InvariantCulture)}, {"item_id", item.Value(Of Integer)("item_id")}, {"unit_id", item.Value(Of Integer)("unit_id")}, {"quantity", item.Value(Of Decimal)("quantity")}}
                ' Cost-priced kinds send no price.
                If Not kind.CostPriced Then line("price") = item.Value(Of Decimal)("price")
                itemLines.Add(line)
            Next
            result("lines") = itemLines
            Return result
        End If
        Select Case kind.DocumentType
            Case 8, 9
                result("account_id") = row.Value(Of Long)("account_id") : result("amount") = row.Value(Of Decimal)("amount")
                result("currency_id") = row.Value(Of Integer)("currency_id")
                If row("cashbox_id") IsNot Nothing Then result("cashbox_id") = row.Value(Of Long)("cashbox_id")
                If note <> "" Then result("note") = note
            Case 12
                result("from_account_id") = row.Value(Of Long)("from_account_id") : result("amount") = row.Value(Of Decimal)("amount")
                result("currency_id") = row.Value(Of Integer)("currency_id")
                If row("to_account_id") IsNot Nothing Then result("to_account_id") = row.Value(Of Long)("to_account_id")
                If note <> "" Then result("note") = note
            Case 19, 20
                Dim currencyAccount As Long = row.Value(Of Long)("currency_account_id")
                result("currency_account_id") = currencyAccount : result("amount") = row.Value(Of Decimal)("amount")
                ' سعر الصرف المثبت على حساب العملة لا سعر اليوم الحر
                result("rate") = StoredRate(currencyAccount)
                If row("cashbox_id") IsNot Nothing Then result("cashbox_id") = row.Value(Of Long)("cashbox_id")
                If note <> "" Then result("note") = note
            Case 11
                ' قيد: سطور بالمعرّفات؛ العملة والبيان دائمًا
                result("currency_id") = row.Value(Of Integer)("currency_id")
                result("note") = note
                result("lines") = Lines(row, False)
            Case 25
                ' سند مالي: سطوره أطراف مقابلة لحساب رئيسي (الخزينة/المصرف)
                result("currency_id") = row.Value(Of Integer)("currency_id")
                result("header_account_id") = row.Value(Of Long)("header_account_id")
                If note <> "" Then result("note") = note
                ' Vouchers carry the approve flag inside the payload itself.
                result("approve") = approve
                result("lines") = Lines(row, True)
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Turns stored lines into runner lines numbered l1, l2 and so on, with the amount under a key
    ''' named after the side. For example, a debit line of 100 becomes line_id l1, the account_id
    ''' and debit 100.
    ''' </summary>
    Private Shared Function Lines(row As JObject, voucher As Boolean) As JArray
        Dim result As New JArray()
        Dim lineNo As Integer = 0
        For Each line As JObject In CType(row("lines"), JArray).OfType(Of JObject)()
            lineNo += 1
            ' مفتاح المبلغ هو جانب السطر (debit أو credit)
            Dim entry As New JObject From {{"line_id", "l" & lineNo.ToString(CultureInfo.InvariantCulture)}, {"account_id", line.Value(Of Long)("account_id")}}
            entry(If(line.Value(Of String)("side") = "debit", "debit", "credit")) = line.Value(Of Decimal)("amount")
            If Not String.IsNullOrWhiteSpace(line.Value(Of String)("note")) Then entry("note") = line.Value(Of String)("note")
            result.Add(entry)
        Next
        Return result
    End Function

    ''' <summary>سعر الصرف المثبت على حساب العملة في النظام.</summary>
    Private Shared Function StoredRate(currencyAccount As Long) As String
        ' Reads the rate from the currency linked to the account; a missing account or currency
        ' gives 0.
        Dim stored As DataTable = SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP(1) ISNULL(c.CurrSarf,0) R FROM dbo.TblTree t JOIN dbo.TblCurrency c ON c.CurrID=t.TreeCurrID WHERE t.TreeID=@a",
            New SqlParameter() {New SqlParameter("@a", SqlDbType.BigInt) With {.Value = currencyAccount}}, Nothing)
        Dim rate As Decimal = If(stored.Rows.Count = 1, Convert.ToDecimal(stored.Rows(0)("R"), CultureInfo.InvariantCulture), 0D)
        ' Rounded half away from zero to four places, so 0.12345 gives 0.1235, and formatted as
        ' 0.0000, so 3.75 is sent as 3.7500.
        Return Math.Round(rate, 4, MidpointRounding.AwayFromZero).ToString("0.0000", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>قسم دفعات المسودات المعلقة في سياق وقت التشغيل.</summary>
    Friend Shared Function PendingSection(chatId As Long, userNo As Long) As String
        ' Same listing as Pending but without expiry. It returns an empty string when there are no
        ' drafts, so the caller can leave the section out.
        Dim drafts = SilaAiPendingDraftStore.ListPending(chatId, userNo, "documents")
        If drafts.Count = 0 Then Return ""
        Return "## مسودات مستندات معلّقة (لم تُحفظ؛ المستخدم يكملها بالأزرار أو بـ confirm_documents)" & ControlChars.Lf &
            String.Join(ControlChars.Lf, drafts.Select(Function(e) "- draft_id=" & e.DraftId.ToString("N") & ": " & e.Summary))
    End Function

#End Region

End Class
