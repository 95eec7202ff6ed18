' Builds the agent's core tool catalog and the helpers behind it: session context, lookups for
' accounts, items, stores and cost centers, a passthrough to the legacy command pipeline,
' confirm-before-save drafts, choice buttons, resuming a pending operation, and saved preferences.
' Create registers each tool with a JSON schema and a handler, and the find_* handlers all go
' through FindEntity. CreateDraftAsync is the longest path. On web turns it reconciles invoice
' totals, resolves item names through FindEntity, and resolves receipt and journal accounts
' through LookupAccountByLabel, LookupAccountById and KnownAccountEntities. It then rewrites the
' request as template text and hands it to the entry service for that kind. Many steps branch on
' SilaAssistantGateway.IsWebTurn, so web and non-web turns can produce different drafts from the
' same arguments.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Telegram.Bot.Types.ReplyMarkups

''' <summary>
''' أدوات الوكيل الأساسية: السياق، البحث عن الكيانات، التنفيذ بلغة سيلا، المسودات المؤكدة.
''' </summary>
Public NotInheritable Class SilaAgentCoreTools

    ''' <summary>
    ''' Private constructor, because the class exposes only shared members and is never
    ''' instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Builds a new list on every call, so a caller can filter or reorder its copy without
    ''' affecting other callers. Tools appear in the order of the Add calls below.
    ''' </summary>
    Public Shared Function [Create]() As List(Of SilaAgentTool)
        Dim l As New List(Of SilaAgentTool)

        ' get_context takes no arguments (the required list is empty) and sets neither
        ' PermissionGroup nor IsAvailable.
        l.Add(New SilaAgentTool With {
            .Name = "get_context",
            .Description = "معلومات الجلسة: المستخدم، مجموعته، الأنظمة المفعلة في شركته (المشاريع، الفروع، الحساب التحليلي، مراكز التكلفة، المستشفى...)، وهل يرى التكلفة. استدعها حين تحتاج معرفة ما هو متاح.",
            .Schema = SilaAgentText.ObjectSchema(Nothing, New String() {}),
            .Handler = Function(ctx, args) Task.FromResult(GetContext(ctx))})

        ' Tagged with the "account" permission group. The query string is passed unchanged to
        ' FindEntity with kind "account", which also accepts an earlier choice-button label.
        l.Add(New SilaAgentTool With {
            .Name = "find_account",
            .Description = "ابحث عن حساب في دليل الحسابات (عميل، مورد، خزينة، مصرف، موظف، مصروف...) بالاسم أو الرقم. يرجع الحساب المطابق أو قائمة احتمالات بالأرقام لتسأل المستخدم أيها يقصد. مثال: find_account{query:'محمد علي'}",
            .Schema = SilaAgentText.ObjectSchema({SilaAgentText.Prop("query", "string", "اسم الحساب أو رقمه كما كتبه المستخدم.", Nothing)}, New String() {"query"}),
            .PermissionGroup = "account",
            .Handler = Function(ctx, args) Task.FromResult(FindEntity("account", SilaAgentText.Str(args, "query"), ctx))})

        ' Inside FindEntity, an all-digit query of at least four characters that matches nothing
        ' by name or number is retried as a barcode.
        l.Add(New SilaAgentTool With {
            .Name = "find_item",
            .Description = "ابحث عن صنف بالاسم أو الرقم أو الباركود. يرجع الصنف أو قائمة احتمالات.",
            .Schema = SilaAgentText.ObjectSchema({SilaAgentText.Prop("query", "string", "اسم الصنف أو رقمه أو الباركود.", Nothing)}, New String() {"query"}),
            .PermissionGroup = "inventory",
            .Handler = Function(ctx, args) Task.FromResult(FindEntity("item", SilaAgentText.Str(args, "query"), ctx))})

        ' Shares the "inventory" permission group with find_item. Stores are resolved by
        ' SilaStoreResolver inside FindEntity.
        l.Add(New SilaAgentTool With {
            .Name = "find_store",
            .Description = "ابحث عن مخزن بالاسم.",
            .Schema = SilaAgentText.ObjectSchema({SilaAgentText.Prop("query", "string", "اسم المخزن.", Nothing)}, New String() {"query"}),
            .PermissionGroup = "inventory",
            .Handler = Function(ctx, args) Task.FromResult(FindEntity("store", SilaAgentText.Str(args, "query"), ctx))})

        ' Unlike the other find tools, find_cost_center sets no PermissionGroup.
        l.Add(New SilaAgentTool With {
            .Name = "find_cost_center",
            .Description = "ابحث عن مركز تكلفة بالاسم.",
            .Schema = SilaAgentText.ObjectSchema({SilaAgentText.Prop("query", "string", "اسم مركز التكلفة.", Nothing)}, New String() {"query"}),
            .Handler = Function(ctx, args) Task.FromResult(FindEntity("cost_center", SilaAgentText.Str(args, "query"), ctx))})

        ' Forwards free Arabic text to the legacy orchestrator through RunSilaCommandAsync. Only
        ' "text" is required, and an empty value falls back to the user's own message.
        l.Add(New SilaAgentTool With {
            .Name = "sila_command",
            .Description = "مرّر طلبًا عربيًا قصيرًا وواضحًا إلى مسارات سيلا التقليدية المجربة. استعملها لما لا تغطيه أداة مخصصة، مثل: «كشف حساب محمد شهر 4»، «اطبع فاتورة مبيعات رقم 9»، «اطبع إيصالات محمد»، «حسابات بدون حركة»، «مطابقة المبيعات مع حساب المبيعات شهر 5»، «ربحية مراكز التكلفة»، «تسوية الخزينة الرئيسية رصيدها 1000»، «إعادة اعتماد فواتير المبيعات شهر 3»، «أرسل رسائل للمدينين». اكتب الطلب كما يكتبه موظف لسيلا، بالأسماء والأرقام والفترة. النتيجة قد تكون نصًا أو PDF أو أزرار اختيار للمستخدم.",
            .Schema = SilaAgentText.ObjectSchema({SilaAgentText.Prop("text", "string", "الطلب العربي الواضح.", Nothing)}, New String() {"text"}),
            .Handler = AddressOf RunSilaCommandAsync})

        ' Marked ConfirmRequired. Only kind and text are required. The other fields are read only
        ' for the kind they describe: items, total, book and store for invoices; party, amount,
        ' cashbox and the account ids for receipts; debit and credit ids for journals. The items
        ' array schema is built by hand as a JProperty because it nests an object schema with its
        ' own required list.
        l.Add(New SilaAgentTool With {
            .Name = "create_draft",
            .Description = "جهّز مسودة مستند للمستخدم ليؤكدها بزر: فاتورة، إيصال قبض/صرف، قيد يومية، أو جرد. لا تحفظ شيئًا؛ المستخدم يرى المعاينة ويضغط تأكيد أو إلغاء. اكتب في text الطلب كاملًا: النوع، الطرف، الأصناف والكميات والأسعار أو المدين والدائن والمبلغ. مثال: «قيد مصروف كهرباء 300 من الخزينة الرئيسية».",
            .Schema = SilaAgentText.ObjectSchema({
                SilaAgentText.Prop("kind", "string", "نوع المسودة.", {"invoice", "receipt", "journal", "inventory_count"}),
                SilaAgentText.Prop("text", "string", "طلب المستخدم بكلمات بسيطة كما يقولها المحاسب، مثل «قيد مصروف إيجار 1500 من الخزينة الرئيسية». للفاتورة املأ party وitems بدل وصف الأصناف هنا، واكتب في text «فاتورة مبيعات» أو «فاتورة مشتريات». لا تضف كلمتي مدين/دائن؛ الأرقام تُمرَّر في الحقول المخصصة (party_account_id وcashbox_account_id) لا داخل النص، والنظام يقترح الطرفين ويعرضهما للتأكيد.", Nothing),
                SilaAgentText.Prop("invoice_type", "string", "للفاتورة فقط: نوعها.", {"sales", "purchase"}),
                SilaAgentText.Prop("party", "string", "للفاتورة والإيصال: اسم العميل أو المورد أو الدافع/المستلم كما ورد، بلا رقم بين قوسين.", Nothing),
                SilaAgentText.Prop("party_account_id", "number", "للإيصال: رقم حساب الطرف (id من FOUND أو من قسم «كيانات محسومة» أو من زر «الاسم (الرقم)») إن كان محسومًا.", Nothing),
                SilaAgentText.Prop("cashbox_account_id", "number", "للإيصال: رقم حساب الخزينة أو المصرف (id) إن كان محسومًا.", Nothing),
                SilaAgentText.Prop("debit_account_id", "number", "للقيد: رقم (id) الحساب المدين إن كان محسومًا (FOUND أو زر).", Nothing),
                SilaAgentText.Prop("credit_account_id", "number", "للقيد: رقم (id) الحساب الدائن إن كان محسومًا.", Nothing),
                New JProperty("items", New JObject From {
                    {"type", "array"},
                    {"description", "للفاتورة فقط: الأصناف كما وردت. الكمية والسعر أرقام عادية بلا فواصل آلاف (2.5 لا 2.500)."},
                    {"items", New JObject From {
                        {"type", "object"},
                        {"properties", New JObject From {
                            {"name", New JObject From {
                                {"type", "string"},
                                {"description", "اسم الصنف كما ورد"}}},
                            {"quantity", New JObject From {
                                {"type", "number"}}},
                            {"price", New JObject From {
                                {"type", "number"},
                                {"description", "سعر الوحدة؛ اتركه إن لم يُذكر"}}}}},
                        {"required", New JArray("name", "quantity")}}}}),
                SilaAgentText.Prop("receipt_type", "string", "للإيصال فقط: قبض (receipt) أو صرف (payment).", {"receipt", "payment"}),
                SilaAgentText.Prop("amount", "number", "للإيصال فقط: المبلغ رقمًا عاديًا بلا فواصل.", Nothing),
                SilaAgentText.Prop("cashbox", "string", "للإيصال فقط: الخزينة أو المصرف إن ذُكر.", Nothing),
                SilaAgentText.Prop("note", "string", "للإيصال فقط: البيان إن ذُكر.", Nothing),
                SilaAgentText.Prop("book", "string", "للفاتورة: الدفتر إن ذُكر أو قُرئ.", Nothing),
                SilaAgentText.Prop("store", "string", "للفاتورة: المخزن إن ذُكر أو قُرئ.", Nothing),
                SilaAgentText.Prop("total", "number", "للفاتورة المقروءة من صورة: الإجمالي المكتوب فيها (للتحقق من الكميات والأسعار).", Nothing)}, New String() {"kind", "text"}),
            .Kind = SilaAgentToolKind.ConfirmRequired,
            .Handler = AddressOf CreateDraftAsync})

        ' Offered only on web turns. Its handler returns StopLoop, so the agent turn ends while
        ' the user picks a button.
        l.Add(New SilaAgentTool With {
            .Name = "ask_choice",
            .Description = "اعرض على المستخدم سؤالًا قصيرًا بأزرار اختيار (2 إلى 6 خيارات) حين يكون الاسم أو الفترة غامضًا (مثل نتيجة AMBIGUOUS). اكتب الخيارات بالأسماء الكاملة كما أعادتها الأدوات. تتوقف الدورة حتى يضغط المستخدم.",
            .Schema = SilaAgentText.ObjectSchema({SilaAgentText.Prop("question", "string", "السؤال القصير.", Nothing), New JProperty("options", New JObject From {{"type", "array"}, {"description", "الخيارات (2 إلى 6)."}, {"items", New JObject From {{"type", "string"}}}})}, New String() {"question", "options"}),
            .IsAvailable = Function(ctx) SilaAssistantGateway.IsWebTurn,
            .Handler = Function(ctx, args) Task.FromResult(AskChoice(args))})

        ' Offered only on web turns that have a non-empty pending description for this chat. The
        ' model cannot call it when nothing is pending.
        l.Add(New SilaAgentTool With {
            .Name = "resume_pending",
            .Description = "أكمل العملية المعلّقة الموصوفة في قسم «عملية معلّقة» بجواب المستخدم (مثل: القيمة 5000، البيان دفعة، اسم الحساب). لا تستعملها لطلب جديد.",
            .Schema = SilaAgentText.ObjectSchema({SilaAgentText.Prop("answer", "string", "جواب المستخدم كما كتبه.", Nothing)}, New String() {"answer"}),
            .IsAvailable = Function(ctx) SilaAssistantGateway.IsWebTurn AndAlso VelratoAgentCompanyContext.PendingDescription(ctx.ChatId) <> "",
            .Handler = AddressOf ResumePendingAsync})

        ' An empty value deletes the preference. Company scope is restricted inside
        ' RememberPreference to web turns and group 1.
        l.Add(New SilaAgentTool With {
            .Name = "remember_preference",
            .Description = "احفظ تفضيلًا دائمًا للمستخدم يطلبه صراحة، مثل: المخزن الافتراضي، شكل الرد المفضل، الحساب الذي يتابعه دائمًا.",
            .Schema = SilaAgentText.ObjectSchema({
                SilaAgentText.Prop("key", "string", "اسم قصير للتفضيل بالإنجليزية مثل default_store. التعليمات الدائمة لشكل الرد تبدأ بـ style_ مثل style_brief.", Nothing),
                SilaAgentText.Prop("value", "string", "القيمة (نص التعليمة كما يريدها المستخدم). فارغة = إلغاء التفضيل.", Nothing),
                SilaAgentText.Prop("scope", "string", "me للمستخدم (الافتراضي)، company لكل مستخدمي الشركة (المدير فقط، سيلا ويب).", {"me", "company"})}, New String() {"key", "value"}),
            .Handler = Function(ctx, args) Task.FromResult(RememberPreference(ctx, args))})

        Return l
    End Function

    ''' <summary>
    ''' Trace: key "brief", scope "company", a web turn and group 1 give key "style_brief" and owner
    ''' 0, then SaveCompanyPreference, then the style confirmation. With scope "me" the same key
    ''' stays "brief" and is saved under the user number with a plain confirmation.
    ''' </summary>
    Friend Shared Function RememberPreference(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        ' Needs a session because the user number and group decide who owns the preference.
        If ctx Is Nothing OrElse ctx.Session Is Nothing Then Return SilaAgentToolResult.Fail("لا جلسة مستخدم.")
        Dim key As String = SilaAgentText.Str(args, "key").Trim()
        Dim value As String = SilaAgentText.Str(args, "value").Trim()
        ' Any scope other than "company", compared case-insensitively, is treated as per-user.
        ' This includes a missing scope and "me".
        Dim [shared] As Boolean = String.Equals(SilaAgentText.Str(args, "scope"), "company", StringComparison.OrdinalIgnoreCase)
        If key = "" Then Return SilaAgentToolResult.Fail("اسم التفضيل مطلوب.")
        If [shared] Then
            ' Company instructions are accepted only on web turns. The check runs before the group
            ' check, so a non-web admin gets this message.
            If Not SilaAssistantGateway.IsWebTurn Then Return SilaAgentToolResult.Fail("تعليمات الشركة تُحفظ من سيلا ويب فقط.")
            ' الكتابة على الشركة مهمة مدير النظام (GroupNo=1): scope="company" لا يُحفظ
            ' لغير المدير حتى لو طلبه النموذج.
            If ctx.Session.GroupNo <> 1 Then
                Return SilaAgentToolResult.Fail("تعليمات «لكل المستخدمين» يحفظها مدير النظام فقط. حفظتُها لك أنت إن أردت: أعد الطلب بلا «لكل المستخدمين».")
            End If
            ' Company keys are forced into the style_ namespace, so "brief" becomes "style_brief".
            ' A key already starting with style_ in any case is left as is.
            If Not key.StartsWith("style_", StringComparison.OrdinalIgnoreCase) Then key = "style_" & key
        End If
        ' Owner 0 marks company-wide entries, and any other owner is a user number. The removal
        ' call receives both the owner and the acting user.
        Dim owner As Integer = If([shared], 0, ctx.Session.UserNo)
        ' An empty value (after trimming) deletes instead of saving. A False result is reported as
        ' the persistent memory not being installed.
        If value = "" Then
            Return If(SilaAgentConversationStore.RemovePreference(owner, ctx.Session.UserNo, key),
                SilaAgentToolResult.Text("أُلغيت التعليمة «" & key & "»" & If([shared], " لكل المستخدمين", "") & ".", 0),
                SilaAgentToolResult.Fail("تعذر الإلغاء (الذاكرة الدائمة غير مثبتة)."))
        End If
        ' Chooses the company or per-user save. A False from either becomes a failure, and nothing
        ' after this line runs.
        If Not If([shared],
                  SilaAgentConversationStore.SaveCompanyPreference(ctx.Session.UserNo, key, value),
                  SilaAgentConversationStore.SavePreference(ctx.Session.UserNo, key, value)) Then
            Return SilaAgentToolResult.Fail("تعذر الحفظ (الذاكرة الدائمة غير مثبتة).")
        End If
        ' Style keys echo the saved value, cut to 200 characters, and tell the model to apply it
        ' from this reply. A per-user key gets this echo only if the model sent a style_ prefix
        ' itself.
        If key.StartsWith("style_", StringComparison.OrdinalIgnoreCase) Then
            Return SilaAgentToolResult.Text("حُفظت التعليمة الدائمة" & If([shared], " لكل مستخدمي الشركة", "") & ": «" & SilaAgentText.Truncate(value, 200) & "». طبّقها من هذا الرد.", 0)
        End If
        Return SilaAgentToolResult.Text("تم حفظ التفضيل.", 0)
    End Function

    ''' <summary>
    ''' Emits one "key: value" line per fact for the model to read. Every module and settings check
    ''' goes through SafeBool, so a check that throws reports False instead of aborting the tool.
    ''' ctx.Session must be set before this runs.
    ''' </summary>
    Private Shared Function GetContext(ctx As SilaAgentToolContext) As SilaAgentToolResult
        Dim sb As New StringBuilder
        ' User number and group number use invariant formatting so the digits are Western
        ' regardless of the thread culture.
        sb.AppendLine("user_no: " & ctx.Session.UserNo.ToString(CultureInfo.InvariantCulture) &
                      ", name: " & ctx.Session.UserName &
                      ", group: " & ctx.Session.GroupName & " (" & ctx.Session.GroupNo.ToString(CultureInfo.InvariantCulture) & ")")
        sb.AppendLine("can_view_cost_and_profit: " & SilaPermissionService.CanViewCostAndProfit(ctx.LogContext).ToString())
        sb.AppendLine("projects_enabled: " & SafeBool(Function() VelratoProjectSettings.IsEnabled()).ToString())
        sb.AppendLine("branches_enabled: " & SafeBool(Function() VelratoBranchSettings.IsEnabled()).ToString())
        sb.AppendLine("subledger_enabled: " & SafeBool(Function() SilaSubLedgerSettings.IsEnabled()).ToString())
        sb.AppendLine("cost_centers_enabled: " & SafeBool(Function() SilaCostCenterSettings.IsEnabled()).ToString())
        sb.AppendLine("hospital_licensed: " & SafeBool(Function() VelratoModuleAccessService.ScopeAvailable("Hospital")).ToString())
        sb.AppendLine("shifts_licensed: " & SafeBool(Function() VelratoModuleAccessService.ScopeAvailable("Shifts")).ToString())
        sb.AppendLine("payroll_licensed: " & SafeBool(Function() VelratoModuleAccessService.ScopeAvailable("Payroll")).ToString())
        sb.AppendLine("fixed_assets_licensed: " & SafeBool(Function() VelratoModuleAccessService.ScopeAvailable("FixedAssets")).ToString())
        sb.AppendLine("work_orders_licensed: " & SafeBool(Function() VelratoModuleAccessService.ScopeAvailable("WorkOrders")).ToString())
        ' Today's date in invariant yyyy-MM-dd form, so the model can work out relative periods
        ' such as "this month".
        sb.AppendLine("today: " & DateTime.Today.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
        ' Trim removes the trailing newline left by the last AppendLine. The row count is 0
        ' because this is text, not data.
        Return SilaAgentToolResult.Text(sb.ToString().Trim(), 0)
    End Function

    ''' <summary>أي خطأ في الفحص (كغياب الجدول) يُحسب = غير مفعلة.</summary>
    Friend Shared Function SafeBool(check As Func(Of Boolean)) As Boolean
        ' The bare Catch swallows every exception type, so a missing table or settings row reads
        ' as "not enabled".
        Try
            Return check()
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' يبحث عن كيان بنوعه: FOUND للمطابق، AMBIGUOUS لقائمة احتمالات مرقّمة، NOT_FOUND إن لم يوجد.
    ''' في سيلا ويب يحسم SilaAgentEntityScoring النتيجة.
    ''' </summary>
    Private Shared Function FindEntity(kind As String, query As String, ctx As SilaAgentToolContext) As SilaAgentToolResult
        ' A Nothing query becomes empty. An empty or whitespace query fails before any resolver
        ' runs.
        Dim q As String = If(query, "").Trim()
        If q = "" Then Return SilaAgentToolResult.Fail("اكتب نص البحث.")

        ' نص زر اختيار سابق (الاسم مع الرقم): يُتحقق من الحساب برقمه واسمه معًا،
        ' وإلا يُبحث بالاسم وحده.
        Dim choice = SilaAgentCommitments.EntityFromChoiceLabel(q)
        ' An earlier button label carries a name and a number. For accounts, both are checked
        ' together by LookupAccountByLabel, and a verified hit returns FOUND with confidence=1 and
        ' row count 1, skipping all scoring.
        If choice IsNot Nothing Then
            If kind = "account" Then
                Dim picked = LookupAccountByLabel(choice.Name, choice.Id, ctx)
                If picked IsNot Nothing Then
                    Return SilaAgentToolResult.Text(
                        "FOUND id=" & picked.Id.Value.ToString(CultureInfo.InvariantCulture) &
                        " name=" & picked.Name &
                        If(String.IsNullOrWhiteSpace(picked.Code), "", " code=" & picked.Code) & " confidence=1",
                        1)
                End If
            End If
            ' For every kind, and for accounts whose label could not be verified, only the name
            ' part of the label is searched from here on, so the number does not skew the match.
            q = choice.Name
        End If

        Dim sample = New VelratoEntityRef(kind) With {.Text = q}
        Dim result As SilaEntityResolutionResult = Nothing
        ' A kind outside these four leaves result as Nothing, which returns "no results" below.
        Select Case kind
            Case "account"
                result = SilaTreeResolver.Resolve(sample, "account", ctx.LogContext)
            Case "item"
                result = SilaItemResolver.Resolve(sample, ctx.LogContext)
                ' نص من أرقام لم يطابق صنفًا بالاسم أو الرقم: يُجرَّب باركودًا.
                If q.Length >= 4 AndAlso q.All(Function(ch) Char.IsDigit(ch)) AndAlso
                   (result Is Nothing OrElse (Not result.IsResolved AndAlso (result.Suggestions Is Nothing OrElse result.Suggestions.Count = 0))) Then
                    ' The barcode result replaces the item result entirely. "12345" with no match
                    ' and no suggestions is retried here, while "123" is not because of the
                    ' four-character minimum, and "12a45" is not because it contains a non-digit.
                    result = SilaBarcodeResolver.Resolve(q)
                End If
            Case "store"
                result = SilaStoreResolver.Resolve(sample, ctx.LogContext)
            Case "cost_center"
                result = VelratoCostCenterResolver.Resolve(sample, ctx.LogContext)
        End Select

        ' A resolver that returned nothing yields a plain "no results" text with zero rows, not a
        ' failure.
        If result Is Nothing Then Return SilaAgentToolResult.Text("لا توجد نتائج.", 0)

        ' في سيلا ويب يحسم المقيّم النتيجة ويصوغ نصها.
        If SilaAssistantGateway.IsWebTurn Then
            ' On web turns the final wording comes from VelratoAgentEntityScoring. For accounts it
            ' also gets parent names keyed by account id, to tell apart accounts with the same
            ' name.
            Dim versions As Dictionary(Of Integer, String) = Nothing
            If kind = "account" Then
                ' أسماء الآباء لكل حساب محتمل، للتمييز بين الحسابات المتشابهة الأسماء.
                Dim accountIds As New List(Of Integer)
                ' The resolved entity is added only when it has an id. Suggestions are added by
                ' EntityId after Nothing entries are dropped.
                If result.IsResolved AndAlso result.ResolvedEntity.Id.HasValue Then accountIds.Add(result.ResolvedEntity.Id.Value)
                If result.Suggestions IsNot Nothing Then accountIds.AddRange(result.Suggestions.Where(Function(s) s IsNot Nothing).Select(Function(s) s.EntityId))
                versions = SilaTreeResolver.ParentNames(accountIds, ctx.LogContext)
            End If
            ' This text is what CreateDraftAsync later parses for "FOUND … name=…", so its format
            ' and the parser there must stay in step.
            Return VelratoAgentEntityScoring.Decide(kind, q, result, versions)
        End If

        ' Non-web format: FOUND with id, name and an optional code, without confidence, and row
        ' count 1.
        If result.IsResolved Then
            Dim e = result.ResolvedEntity
            Return SilaAgentToolResult.Text(
                "FOUND id=" & e.Id.Value.ToString(CultureInfo.InvariantCulture) &
                " name=" & e.Name &
                If(String.IsNullOrWhiteSpace(e.Code), "", " code=" & e.Code), 1)
        End If

        ' NOT_FOUND embeds the raw kind token ("account", "item"…) and the searched text, and
        ' suggests a shorter name to the model.
        If result.Suggestions Is Nothing OrElse result.Suggestions.Count = 0 Then
            Return SilaAgentToolResult.Text("NOT_FOUND: لا يوجد " & kind & " يطابق «" & q & "». جرّب جزءًا من الاسم أو اسأل المستخدم.", 0)
        End If

        Dim sb As New StringBuilder
        ' The header reports the full suggestion count, but at most ten lines are listed and
        ' RowCount is still the full count. With 14 suggestions the header says 14, ten ids are
        ' listed, and RowCount is 14.
        sb.AppendLine("AMBIGUOUS: " & result.Suggestions.Count.ToString(CultureInfo.InvariantCulture) & " احتمالات. اسأل المستخدم أيها يقصد، أو استعمل الاسم الكامل:")
        Dim shown As Integer = 0
        For Each opt In result.Suggestions
            If shown >= 10 Then Exit For
            sb.AppendLine("- id=" & opt.EntityId.ToString(CultureInfo.InvariantCulture) & " " &
                          opt.Label & If(String.IsNullOrWhiteSpace(opt.SecondaryLabel), "", " (" & opt.SecondaryLabel & ")"))
            shown += 1
        Next
        Return SilaAgentToolResult.Text(sb.ToString().Trim(), result.Suggestions.Count)
    End Function

    ''' <summary>
    ''' Ids of zero or below short-circuit. A thrown lookup, or a result without an id or a name,
    ''' returns Nothing, so callers can treat Nothing as "no usable account".
    ''' </summary>
    Private Shared Function LookupAccountById(id As Integer, ctx As SilaAgentToolContext) As VelratoEntityRef
        If id <= 0 Then Return Nothing
        Try
            ' ctx may be Nothing, in which case a Nothing log context is passed on.
            Dim found As VelratoEntityRef = SilaTreeResolver.LookupById(id, "account", If(ctx Is Nothing, Nothing, ctx.LogContext))
            If found Is Nothing OrElse Not found.Id.HasValue OrElse String.IsNullOrWhiteSpace(found.Name) Then Return Nothing
            Return found
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' حساب برقمه الداخلي إن وافق اسمُه الاسمَ المعطى، وإلا حساب كوده هذا الرقم بالاسم نفسه.
    ''' </summary>
    Private Shared Function LookupAccountByLabel(name As String, number As Integer, ctx As SilaAgentToolContext) As VelratoEntityRef
        ' The number is tried first as an internal id. If that fails, it is tried as an account
        ' code resolved through the tree resolver. Both paths need the names to agree, except that
        ' a blank name accepts an id hit as is.
        If number <= 0 Then Return Nothing
        Dim byId As VelratoEntityRef = LookupAccountById(number, ctx)
        If byId IsNot Nothing Then
            ' A blank name cannot contradict anything, so an id hit is returned unchecked. A name
            ' that disagrees falls through to the code path.
            If String.IsNullOrWhiteSpace(name) OrElse NamesAgree(name, byId.Name) Then Return byId
        End If
        ' Without a name a code match cannot be verified, so the code path is skipped.
        If String.IsNullOrWhiteSpace(name) Then Return Nothing
        Try
            Dim codeText As String = number.ToString(CultureInfo.InvariantCulture)
            Dim byCode As SilaEntityResolutionResult = SilaTreeResolver.Resolve(New VelratoEntityRef("account") With {.Text = codeText}, "account", If(ctx Is Nothing, Nothing, ctx.LogContext))
            Dim entity As VelratoEntityRef = If(byCode Is Nothing OrElse Not byCode.IsResolved, Nothing, byCode.ResolvedEntity)
            If entity IsNot Nothing AndAlso entity.Id.HasValue Then
                ' The trimmed code must equal the number's text exactly, so a resolver hit on a
                ' different account (for instance a name containing those digits) is rejected. The
                ' names must also agree.
                If String.Equals(If(entity.Code, "").Trim(), codeText, StringComparison.Ordinal) AndAlso NamesAgree(name, entity.Name) Then Return entity
            End If
        Catch
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Both names are normalized first. A blank result on either side never agrees, which stops an
    ''' empty string from being "contained" in every name.
    ''' </summary>
    Friend Shared Function NamesAgree(given As String, actual As String) As Boolean
        Dim g As String = VelratoAgentEntityScoring.Normalize(given)
        Dim a As String = VelratoAgentEntityScoring.Normalize(actual)
        If g = "" OrElse a = "" Then Return False
        ' Containment in either direction is enough, so a short given name inside the full account
        ' name agrees, and so does the reverse.
        If a.Contains(g) OrElse g.Contains(a) Then Return True
        ' Otherwise the fuzzy score must reach 0.6. The D suffix makes the literal Decimal to
        ' match the score's type.
        Return VelratoAgentEntityScoring.Score(given, actual) >= 0.6D
    End Function

    ''' <summary>
    ''' يحسم حسابي الطرف والخزينة للإيصال من أرقامهما أو أسمائهما، ويعيدهما [الطرف، الخزينة]؛
    ''' صفر لما لم يُحسم. يكتب الاسم المحسوم في الوسائط ويحذف حقل الرقم.
    ''' </summary>
    Friend Shared Function ResolveReceiptAccountIds(args As JObject, ctx As SilaAgentToolContext) As Integer()
        ' Slot 0 holds the party account and slot 1 the cashbox account. Both start at 0, which
        ' callers read as unresolved.
        Dim out(1) As Integer ' [الطرف، الخزينة]
        ' Nothing arguments return {0, 0} and leave everything else untouched.
        If args Is Nothing Then Return out
        Dim knownEntities As List(Of SilaAgentCommitments.Entity) = KnownAccountEntities(ctx)
        Dim ei As Integer = 0
        ' Party is processed first and cashbox second. ei follows the same order, so each result
        ' lands in its slot.
        For Each pair In {New String() {"party", "party_account_id"}, New String() {"cashbox", "cashbox_account_id"}}
            Dim resolvedName As String = SilaTreeResolver.OneLine(SilaAgentText.Str(args, pair(0)))
            Dim id As Integer = 0
            ' A missing, null or non-integer id field leaves id at 0. TryParse writes 0 on
            ' failure.
            Dim idToken = args(pair(1))
            If idToken IsNot Nothing AndAlso idToken.Type <> JTokenType.Null Then _
                Integer.TryParse(idToken.ToString().Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, id)
            ' If the name field is a button label, its name replaces the typed text, and its
            ' number is used only when no explicit id field was supplied.
            Dim namedChoice = SilaAgentCommitments.EntityFromChoiceLabel(resolvedName)
            If namedChoice IsNot Nothing Then
                resolvedName = namedChoice.Name
                If id <= 0 Then id = namedChoice.Id
            End If
            Dim picked As VelratoEntityRef = Nothing
            ' Id path, in order: verify the id against the typed name; otherwise find a known
            ' entity whose id or code equals the number and verify with that entity's own name;
            ' last, with no name at all, accept the bare id.
            If id > 0 Then
                picked = LookupAccountByLabel(resolvedName, id, ctx) ' اسم الزر لتمييز المتشابهين
                If picked Is Nothing Then
                    Dim named = knownEntities.FirstOrDefault(Function(e) e.Id = id OrElse String.Equals(e.Code, id.ToString(CultureInfo.InvariantCulture), StringComparison.Ordinal))
                    If named IsNot Nothing Then picked = LookupAccountByLabel(named.Name, named.Id, ctx)
                End If
                If picked Is Nothing AndAlso resolvedName = "" Then picked = LookupAccountById(id, ctx)
            End If
            ' Name-only path. It is accepted only when every known entity matching the name shares
            ' one normalized name, so two different names that both match leave the slot
            ' unresolved instead of guessing.
            If picked Is Nothing AndAlso resolvedName <> "" AndAlso knownEntities.Count > 0 Then
                Dim namedAccounts = knownEntities.Where(Function(e) EntityNameMatches(resolvedName, e.Name)).ToList()
                If namedAccounts.Select(Function(e) VelratoAgentEntityScoring.Normalize(e.Name)).Distinct().ToList().Count = 1 Then
                    picked = LookupAccountByLabel(namedAccounts(0).Name, namedAccounts(0).Id, ctx)
                End If
            End If
            If picked IsNot Nothing Then
                If picked.Id.HasValue Then
                    out(ei) = picked.Id.Value
                    ' The account's stored name, flattened to one line, replaces the typed one
                    ' when it is not empty.
                    Dim label As String = SilaTreeResolver.OneLine(picked.Name)
                    resolvedName = If(label <> "", label, resolvedName)
                End If
            End If
            ' The resolved name is written back so the template text built next uses it. The id
            ' field is always removed, so no raw number is left in the arguments.
            If resolvedName <> "" Then args(pair(0)) = resolvedName
            args.Remove(pair(1))
            ei += 1
        Next
        ' For example, a party resolved to 57 with an unresolved cashbox gives {57, 0}.
        Return out
    End Function

    ''' <summary>
    ''' المسارات القديمة تقرأ رقم الحساب الظاهر (الكود) لا رقمه الداخلي؛ فيُحوَّل الرقم
    ''' الداخلي المعروف إلى كوده.
    ''' </summary>
    Friend Shared Function AccountTextForLegacy(text As String, ctx As SilaAgentToolContext) As String
        ' The result is text for the legacy parsers. A button label becomes the verified account's
        ' code, or its name when it has no code, or the bare number when it cannot be verified.
        ' All-digit text is mapped from an internal id to a code when the conversation knows that
        ' id. Anything else is returned flattened to one line.
        Dim typed As String = SilaTreeResolver.OneLine(text)
        If typed = "" Then Return typed
        Dim named = SilaAgentCommitments.EntityFromChoiceLabel(typed)
        If named IsNot Nothing Then
            Dim picked = LookupAccountByLabel(named.Name, named.Id, ctx)
            ' A verified account without a code yields its one-line name instead, so the legacy
            ' path still has something to match.
            If picked IsNot Nothing Then Return If(String.IsNullOrWhiteSpace(picked.Code), SilaTreeResolver.OneLine(picked.Name), picked.Code.Trim())
            Return named.Id.ToString(CultureInfo.InvariantCulture)
        End If
        ' Digits are converted to Western form before the numeric checks, so Arabic-Indic digits
        ' take the same path.
        Dim codeText As String = VelratoCanonicalTerms.NormalizeDigitsToWestern(typed)
        Dim id As Integer
        If codeText.All(Function(ch) Char.IsDigit(ch)) AndAlso
           Integer.TryParse(codeText, NumberStyles.Integer, CultureInfo.InvariantCulture, id) AndAlso id > 0 Then
            ' Example: a known account with id 42 and code "1101". Typed "42" becomes "1101".
            ' Typed "1101" is left as is unless a known account has id 1101 with a different code.
            If KnownAccountEntities(ctx).FirstOrDefault(Function(e) e.Kind = "account" AndAlso e.Id = id AndAlso Not String.Equals(e.Code, codeText, StringComparison.Ordinal)) IsNot Nothing Then
                Dim picked = LookupAccountById(id, ctx)
                If picked IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(picked.Code) Then Return picked.Code.Trim()
            End If
            ' Numbers that are not known internal ids pass through unchanged, on the assumption
            ' that they are already codes.
            Return codeText
        End If
        Return typed
    End Function

    ''' <summary>
    ''' يقرأ رقم حساب من الوسيط ويحسمه إلى رقمه الداخلي، أو صفر إن لم يُحسم.
    ''' </summary>
    Friend Shared Function VisibleAccountId(args As JObject, key As String, ctx As SilaAgentToolContext) As Integer
        ' A missing, null, non-integer or non-positive value returns 0. Nothing arguments are read
        ' as an empty object.
        Dim token = If(args, New JObject())(key)
        Dim number As Integer
        If token Is Nothing OrElse token.Type = JTokenType.Null OrElse
           Not Integer.TryParse(token.ToString().Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, number) OrElse number <= 0 Then Return 0
        Dim knownEntities As List(Of SilaAgentCommitments.Entity) = KnownAccountEntities(ctx)
        Dim numberText As String = number.ToString(CultureInfo.InvariantCulture)
        Dim picked As VelratoEntityRef = Nothing
        ' رقم داخلي لحساب معروف في المحادثة يُؤخذ كما هو؛ وإلا فهو كود حساب أو رقم زر سابق
        ' فيُحسم مع اسمه.
        If knownEntities.Any(Function(e) e.Kind = "account" AndAlso e.Id = number) Then
            picked = LookupAccountById(number, ctx)
        Else
            Dim entity = knownEntities.FirstOrDefault(Function(e) String.Equals(e.Code, numberText, StringComparison.Ordinal) OrElse
                 (e.Kind = "choice" AndAlso e.Id = number))
            If entity IsNot Nothing Then picked = LookupAccountByLabel(entity.Name, entity.Id, ctx)
        End If
        ' If every informed path fails, the number is tried once more as a plain internal id.
        If picked Is Nothing Then picked = LookupAccountById(number, ctx)
        ' 0 means unresolved. CreateDraftAsync then skips the structured journal draft and parses
        ' text instead.
        Return If(picked IsNot Nothing AndAlso picked.Id.HasValue, picked.Id.Value, 0)
    End Function

    ' الحسابات والخيارات المحسومة في ذاكرة المحادثة وسجل الالتزامات.
    Friend Shared Function KnownAccountEntities(ctx As SilaAgentToolContext) As List(Of SilaAgentCommitments.Entity)
        ' Conversation memory entries come first and ledger entries after. Nothing entries and
        ' kinds other than account or choice are dropped before the merge. A Nothing ctx or memory
        ' contributes nothing, and the result is never Nothing.
        Dim known As New List(Of SilaAgentCommitments.Entity)
        If ctx IsNot Nothing AndAlso ctx.Memory IsNot Nothing AndAlso ctx.Memory.ResolvedEntities IsNot Nothing Then _
            known.AddRange(ctx.Memory.ResolvedEntities)
        Dim ledger = SilaAgentCommitments.Current
        If ledger IsNot Nothing Then known.AddRange(ledger.Entities)
        Return SilaAgentCommitments.MergeEntities(known.Where(Function(e) e IsNot Nothing AndAlso (e.Kind = "account" OrElse e.Kind = "choice")))
    End Function

    ' يطابق الاسم تامًا أو باحتواء فريد، لا بتشابه الألفاظ.
    Friend Shared Function EntityNameMatches(typed As String, entityName As String) As Boolean
        ' The typed text goes through CleanNameTerm and then normalization. The entity name is
        ' only normalized.
        Dim t As String = VelratoAgentEntityScoring.Normalize(SilaTreeResolver.CleanNameTerm(typed))
        Dim n As String = VelratoAgentEntityScoring.Normalize(entityName)
        ' Blank names never match, so an empty string cannot pass as contained in every name.
        If t = "" OrElse n = "" Then Return False
        If t = n Then Return True
        ' Only exact or unique containment counts, with no fuzzy score, so a misspelled name does
        ' not match here even where NamesAgree would accept it.
        Return VelratoAgentEntityScoring.IsUniqueContainment(t, n) OrElse VelratoAgentEntityScoring.IsUniqueContainment(n, t)
    End Function

    ''' <summary>
    ''' يعرض على المستخدم سؤالًا بأزرار اختيار (2 إلى 6)، وتتوقف الدورة حتى يختار؛
    ''' يحمل كل زر «agent_choice|النص».
    ''' </summary>
    Friend Shared Function AskChoice(args As JObject) As SilaAgentToolResult
        ' Options have control characters replaced with spaces, are trimmed and cut to 120
        ' characters, and are then de-duplicated. Collection stops at six. ["A","A","B"] gives two
        ' options and passes, while ["A","A"] gives one and fails.
        Dim question As String = SilaAgentText.Str(args, "question")
        Dim rawOptions = TryCast(If(args, New JObject())("options"), JArray)
        Dim options As New List(Of String)
        If rawOptions IsNot Nothing Then
            For Each o In rawOptions
                Dim text As String = Regex.Replace(o.ToString(), "[\u0000-\u001F]", " ").Trim()
                If text.Length > 120 Then text = text.Substring(0, 120)
                If text <> "" AndAlso Not options.Contains(text) Then options.Add(text)
                If options.Count >= 6 Then Exit For
            Next
        End If
        ' Checked after cleaning, so blank or duplicate options do not count toward the minimum of
        ' two.
        If question = "" OrElse options.Count < 2 Then Return SilaAgentToolResult.Fail("ask_choice يحتاج سؤالًا وخيارين على الأقل.")

        Dim rows As New List(Of Telegram.Bot.Types.ReplyMarkups.InlineKeyboardButton())
        ' One button per row. Each button's callback data is "agent_choice|" followed by the
        ' option text.
        For Each [option] In options
            rows.Add(New Telegram.Bot.Types.ReplyMarkups.InlineKeyboardButton() {
                Telegram.Bot.Types.ReplyMarkups.InlineKeyboardButton.WithCallbackData([option], "agent_choice|" & [option])})
        Next
        ' The question becomes the visible text, with the option count as its row count, under the
        ' "agent_choice" label.
        Dim choicePresent = SilaProcessResult.CreateSuccess(question, "", options.Count, "agent_choice", "", "", "", "application/pdf")
        choicePresent.ReplyMarkup = New Telegram.Bot.Types.ReplyMarkups.InlineKeyboardMarkup(rows)
        ' StopLoop ends the agent loop for this turn. The model sees only a bracketed note that it
        ' is waiting for the user's choice.
        Return New SilaAgentToolResult With {.Succeeded = True, .StopLoop = True,
            .UserFacing = choicePresent,
            .RowCount = options.Count,
            .TextForModel = "[عُرضت أزرار الاختيار على المستخدم؛ ينتظر اختياره.]"}
    End Function

    ' يبني نص إيصال بلغة سيلا من وسائط الإيصال، أو نصًا فارغًا إن غاب الطرف أو المبلغ.
    Friend Shared Function BuildReceiptTemplateText(args As JObject) As String
        ' Carriage returns and line feeds in party, cashbox and note are replaced with spaces so
        ' the request stays on one line.
        Dim party As String = SilaAgentText.Str(args, "party").Replace(ChrW(13), " ").Replace(ChrW(10), " ")
        Dim amount As String = PlainNumber(If(args, New JObject())("amount"))
        ' The amount goes through PlainNumber, so zero, negative or unparseable amounts become
        ' empty and the whole template is dropped.
        If party = "" OrElse amount = "" Then Return ""
        ' Any receipt_type other than "payment" (case-insensitive) is built as a collection
        ' receipt.
        Dim isPayment As Boolean = String.Equals(SilaAgentText.Str(args, "receipt_type"), "payment", StringComparison.OrdinalIgnoreCase)
        Dim cashbox As String = SilaAgentText.Str(args, "cashbox").Replace(ChrW(13), " ").Replace(ChrW(10), " ")
        Dim note As String = SilaAgentText.Str(args, "note").Replace(ChrW(13), " ").Replace(ChrW(10), " ")
        Dim sb As New StringBuilder
        ' A payment names the cashbox as the source and the party as the recipient. A collection
        ' names the party as the payer and the cashbox as the destination. When no cashbox is
        ' given, only the party clause is written.
        If isPayment Then
            sb.Append("سجل إيصال صرف")
            If cashbox <> "" Then sb.Append(" من " & cashbox & " إلى " & party) Else sb.Append(" إلى " & party)
        Else
            sb.Append("سجل إيصال قبض من " & party)
            If cashbox <> "" Then sb.Append(" في " & cashbox)
        End If
        ' The amount is followed by the dinar currency word, with an optional statement clause
        ' after it.
        sb.Append(" بقيمة " & amount & " دينار")
        If note <> "" Then sb.Append(" بيان " & note)
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' عند وجود الإجمالي: مجموع (السعر × الكمية) يجب أن يساوي الإجمالي ضمن هامش صغير.
    ''' وإلا تُجرَّب قسمة الأرقام من 1000 فأكثر على 1000 (الخانات العشرية الثلاث للدينار)
    ''' وتُبقى القسمة التي تقرّب المجموع من الإجمالي.
    ''' </summary>
    Friend Shared Function ReconcileInvoiceTotals(args As JObject, ByRef note As String) As Boolean
        ' Returns True (go on) when there is nothing to check: no items, no positive total, or any
        ' line without a usable price or quantity. False means the sum cannot be brought to the
        ' total, and note explains why.
        note = ""
        Dim arr = TryCast(If(args, New JObject())("items"), JArray)
        Dim total As Decimal
        If arr Is Nothing OrElse arr.Count = 0 OrElse
           Not Decimal.TryParse(PlainNumber(args("total")), NumberStyles.Number, CultureInfo.InvariantCulture, total) OrElse total <= 0 Then Return True
        Dim lines As New List(Of JObject)
        For Each token In arr
            Dim row = TryCast(token, JObject)
            If row Is Nothing Then Continue For
            ' A single line without a price or quantity makes the sum meaningless, so
            ' reconciliation is skipped entirely instead of failing.
            If PlainNumber(row("price")) = "" OrElse PlainNumber(row("quantity")) = "" Then Return True
            lines.Add(row)
        Next
        ' The tolerance is the larger of 0.01 and 0.5% of the total. A total of 200 allows a
        ' difference of 1.0, and a total of 1 allows 0.01.
        Dim tolerance As Decimal = Math.Max(0.01D, total * 0.005D)
        If Math.Abs(SumLines(lines) - total) <= tolerance Then Return True
        Dim fixes As New List(Of String)
        ' رقم من 1000 فأكثر قد تكون فيه الخانات العشرية للدينار قُرئت آلافًا (0.600 ← 600).
        For Each row In lines
            For Each field In {"price", "quantity"}
                ' Cannot throw, because every line's price and quantity were checked non-empty
                ' above.
                Dim numeric As Decimal = Decimal.Parse(PlainNumber(row(field)), CultureInfo.InvariantCulture)
                If numeric >= 1000 Then
                    Dim original = row(field)
                    ' The row is changed in place. It is the same JObject held in args("items"),
                    ' so kept divisions reach the invoice template later.
                    row(field) = numeric / 1000D
                    ' تُبقى القسمة إن أتمّت التناسق أو قلّصت الفارق:
                    If Math.Abs(SumLines(lines) - total) <= tolerance OrElse
                       Math.Abs(SumLines(lines) - total) < Math.Abs(SumLinesWith(lines, row, field, numeric) - total) Then
                        fixes.Add(SilaAgentText.Str(row, "name") & ": " & If(field = "price", "السعر ", "الكمية ") & PlainNumber(original) & " ← " & PlainNumber(row(field)))
                    Else
                        row(field) = original
                    End If
                End If
            Next
        Next
        ' Fixes are applied in turn, so a later field is judged with earlier fixes already in
        ' place. Success lists every change made.
        If Math.Abs(SumLines(lines) - total) <= tolerance Then
            note = "صُحح بالخانات العشرية الثلاث للدينار: " & String.Join("، ", fixes.ToArray())
            Return True
        End If
        ' Totals are formatted with thousands separators and up to three decimals. False makes
        ' CreateDraftAsync fail with this note so the model rechecks with the user.
        note = "مجموع الأصناف (" & SumLines(lines).ToString("#,##0.###", CultureInfo.InvariantCulture) & ") لا يساوي الإجمالي المقروء (" & total.ToString("#,##0.###", CultureInfo.InvariantCulture) & "). راجع الكميات والأسعار مع المستخدم قبل المسودة."
        Return False
    End Function

    ''' <summary>
    ''' Multiplies price by quantity for each line. Every line must have a parseable positive price
    ''' and quantity.
    ''' </summary>
    Private Shared Function SumLines(lines As List(Of JObject)) As Decimal
        Dim sum As Decimal
        For Each row In lines
            sum += Decimal.Parse(PlainNumber(row("price")), CultureInfo.InvariantCulture) * Decimal.Parse(PlainNumber(row("quantity")), CultureInfo.InvariantCulture)
        Next
        Return sum
    End Function

    ''' <summary>
    ''' Temporarily puts value into the field, sums, then restores the original token, so the row is
    ''' left as it was.
    ''' </summary>
    Private Shared Function SumLinesWith(lines As List(Of JObject), changed As JObject, field As String, value As Decimal) As Decimal
        Dim original = changed(field)
        changed(field) = value
        Dim sum As Decimal = SumLines(lines)
        changed(field) = original
        Return sum
    End Function

    ''' <summary>
    ''' يبني نص فاتورة لمحرِّك القوالب من وسائط الفاتورة المقروءة من صورة أو كلام: سطر لكل صنف
    ''' بكمية وسعر عاديين بلا فواصل آلاف، ودفتر ومخزن إن ذُكرا. النص العامي «مبيعات 1.5 كغ
    ''' البيضاء ب 16 و0.5 عنبر ب 0.6» يصعب تحليله، والنص المرتب يطابق القالب.
    ''' </summary>
    Friend Shared Function BuildInvoiceTemplateText(args As JObject) As String
        ' No items, or no item with a name, gives an empty string, and the caller keeps its
        ' original text.
        Dim arr = TryCast(If(args, New JObject())("items"), JArray)
        If arr Is Nothing OrElse arr.Count = 0 Then Return ""
        ' Any invoice_type other than "purchase" is written as a sales invoice.
        Dim isPurchase As Boolean = String.Equals(SilaAgentText.Str(args, "invoice_type"), "purchase", StringComparison.OrdinalIgnoreCase)
        Dim sb As New StringBuilder
        sb.AppendLine("سجل فاتورة " & If(isPurchase, "مشتريات", "مبيعات"))
        sb.AppendLine("نوع الفاتورة: " & If(isPurchase, "مشتريات", "مبيعات"))
        Dim book As String = SilaAgentText.Str(args, "book")
        If book <> "" Then sb.AppendLine("الدفتر: " & book.Replace(ChrW(13), " ").Replace(ChrW(10), " "))
        Dim party As String = SilaAgentText.Str(args, "party")
        If party <> "" Then sb.AppendLine("الحساب: " & party.Replace(ChrW(13), " ").Replace(ChrW(10), " "))
        Dim store As String = SilaAgentText.Str(args, "store")
        If store <> "" Then sb.AppendLine("المخزن: " & store.Replace(ChrW(13), " ").Replace(ChrW(10), " "))
        sb.AppendLine("الأصناف:")
        Dim idx As Integer = 0
        ' Lines without a name, or that are not objects, are skipped and do not use up a number.
        ' With the first item unnamed, the second is written as "1.".
        For Each token In arr
            Dim row = TryCast(token, JObject)
            If row Is Nothing Then Continue For
            Dim name As String = SilaAgentText.Str(row, "name").Replace(ChrW(13), " ").Replace(ChrW(10), " ")
            If name = "" Then Continue For
            idx += 1
            sb.AppendLine(idx.ToString(CultureInfo.InvariantCulture) & ". الصنف: " & name)
            Dim qty As String = PlainNumber(row("quantity"))
            ' Quantity and price lines are left out when PlainNumber returns empty, so a missing
            ' price is left for the template engine to fill.
            If qty <> "" Then sb.AppendLine("   الكمية: " & qty)
            Dim price As String = PlainNumber(row("price"))
            If price <> "" Then sb.AppendLine("   السعر: " & price)
        Next
        ' idx counts written items, so an items array made only of nameless rows yields empty
        ' text.
        Return If(idx = 0, "", sb.ToString().TrimEnd())
    End Function

    ''' <summary>
    ''' JSON numbers are read directly as Decimal. Strings have commas removed before an invariant
    ''' parse, so "2,500" reads as 2500.
    ''' </summary>
    Friend Shared Function PlainNumber(token As JToken) As String
        If token Is Nothing OrElse token.Type = JTokenType.Null Then Return ""
        Dim value As Decimal
        If token.Type = JTokenType.Float OrElse token.Type = JTokenType.Integer Then
            value = token.Value(Of Decimal)()
        ElseIf Not Decimal.TryParse(token.ToString().Replace(",", ""), NumberStyles.Number, CultureInfo.InvariantCulture, value) Then
            Return ""
        End If
        ' Zero and negatives are treated like a missing value, which lets callers test a single
        ' empty-string case.
        If value <= 0 Then Return "" ' صفر أو سالب يُعامل كأنه غائب
        ' "0.######" drops trailing zeros and keeps up to six decimals, so 2.500 becomes "2.5" and
        ' 1500 stays "1500".
        Return value.ToString("0.######", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' هل يحوي الطلب فعل إنشاء صريحًا (أنشئ، سجل، أضف...).
    ''' </summary>
    Friend Shared Function HasCreateVerb(text As String) As Boolean
        ' This is a plain substring match with no word boundaries, so the verb also counts when it
        ' appears inside a longer word.
        Return Regex.IsMatch(If(text, ""), "(أنشئ|انشئ|انشي|إنشاء|انشاء|سجّل|سجل|اعمل|إدخال|ادخال|أضف|اضف)")
    End Function

    Private Shared Function CreateDraftAsync(ctx As SilaAgentToolContext, args As JObject) As Task(Of SilaAgentToolResult)
        ' kind is lowercased, so "Invoice" and "invoice" take the same branch. An empty text falls
        ' back to the user's message.
        Dim kind As String = SilaAgentText.Str(args, "kind").ToLowerInvariant()
        Dim text As String = SilaAgentText.Str(args, "text")
        If text = "" Then text = ctx.UserText

        ' الفاتورة والإيصال يحتاجان فعل إنشاء لتلتقطهما خدماتهما.
        If (kind = "invoice" OrElse kind = "receipt") AndAlso Not HasCreateVerb(text) Then
            ' Invoices and receipts without a creation verb get one prepended. Journal and
            ' inventory requests are left as written.
            text = "سجل " & text
        End If

        Dim web = SilaAssistantGateway.IsWebTurn
        Dim reconcileNote As String = ""
        If web AndAlso kind = "invoice" Then
            ' On web, mismatched totals stop the draft before any lookup. A successful division is
            ' remembered in reconcileNote for the draft text.
            If Not ReconcileInvoiceTotals(args, reconcileNote) Then Return Task.FromResult(SilaAgentToolResult.Fail(reconcileNote))
            Dim invoiceItemsTyped = TryCast(args("items"), JArray)
            If invoiceItemsTyped IsNot Nothing Then
                For Each itemRow In invoiceItemsTyped
                    Dim lineRow = TryCast(itemRow, JObject)
                    Dim hintedName As String = SilaAgentText.Str(lineRow, "name")
                    If lineRow Is Nothing OrElse hintedName = "" Then Continue For
                    ' Each named item is looked up on this web turn, so the text comes from the
                    ' scoring path. NOT_FOUND and other outcomes keep the name as given.
                    Dim lookupText As String = If(FindEntity("item", hintedName, ctx).TextForModel, "")
                    If lookupText.StartsWith("FOUND", StringComparison.Ordinal) Then
                        ' This pattern depends on the exact "FOUND id=… name=… code=…
                        ' confidence=…" text that FindEntity and VelratoAgentEntityScoring produce.
                        ' Changing that format stops item names from being replaced here.
                        Dim resolved = Regex.Match(lookupText, " name=(.+?)(?: code=| confidence=|$)")
                        ' The canonical name replaces the hinted one only when the capture is
                        ' non-empty.
                        If resolved.Success AndAlso resolved.Groups(1).Value.Trim() <> "" Then lineRow("name") = resolved.Groups(1).Value.Trim()
                    ElseIf lookupText.StartsWith("AMBIGUOUS", StringComparison.Ordinal) Then
                        ' One ambiguous item fails the whole draft, with the candidate list, so
                        ' the model can ask the user before trying again.
                        Return Task.FromResult(SilaAgentToolResult.Fail("الصنف «" & hintedName & "» غير محسوم:" & vbLf & lookupText))
                    End If
                Next
            End If
        End If

        ' Both slots default to 0, so non-web receipts never take the structured path.
        Dim resolvedReceiptAccounts(1) As Integer
        If web AndAlso kind = "receipt" Then
            ' This call rewrites party and cashbox in args and removes their id fields, so the
            ' template built next uses resolved names.
            resolvedReceiptAccounts = ResolveReceiptAccountIds(args, ctx)
            Dim receiptText As String = BuildReceiptTemplateText(args)
            ' The template replaces the free text only when both party and amount were usable.
            If receiptText <> "" Then text = receiptText
        End If
        ' في سيلا ويب تُلغى الخطط المعلّقة السابقة لهذه المحادثة قبل مسودة جديدة.
        If web Then
            Try
                ' Errors while clearing earlier pending plans are ignored so the new draft still
                ' goes ahead.
                SilaAiSessionStore.RemovePendingPlansByChat(ctx.ChatId, ctx.LogContext)
            Catch
            End Try
        End If

        If kind = "invoice" Then
            ' Runs on web and non-web turns alike, after item names were replaced and prices
            ' possibly divided, so the template carries the corrected values.
            Dim projected As String = BuildInvoiceTemplateText(args)
            If projected <> "" Then text = projected
        End If

        Dim output As SilaProcessResult = Nothing
        Dim handled As Boolean = False
        ' Unknown kinds are checked against "inventory". Because the permission check comes first,
        ' an unknown kind from a user without that feature gets the permission message, not
        ' "unknown kind".
        Dim feature As String
        Select Case kind
            Case "invoice" : feature = "invoice"
            Case "receipt" : feature = "receipt"
            Case "journal" : feature = "journal"
            Case Else : feature = "inventory"
        End Select
        If Not SilaPermissionService.IsFeatureAllowedForSession(ctx.Session, feature) Then
            Return Task.FromResult(SilaAgentToolResult.Fail("المستخدم لا يملك صلاحية إنشاء هذا النوع من المستندات."))
        End If
        Select Case kind
            Case "invoice"
                handled = SilaInvoiceEntryService.TryProcessMessage(ctx.ChatId, text, ctx.LogContext, output)
            Case "receipt"
                ' The structured receipt path is tried when at least one account was resolved. The
                ' two ids are passed in swapped order for payments: cashbox first, then party.
                If resolvedReceiptAccounts(0) > 0 OrElse resolvedReceiptAccounts(1) > 0 Then
                    Dim paying As Boolean = String.Equals(SilaAgentText.Str(args, "receipt_type"), "payment", StringComparison.OrdinalIgnoreCase)
                    handled = SilaReceiptEntryService.TryProcessDraftWithAccounts(ctx.ChatId, text, If(paying, resolvedReceiptAccounts(1), resolvedReceiptAccounts(0)), If(paying, resolvedReceiptAccounts(0), resolvedReceiptAccounts(1)), ctx.LogContext, output)
                End If
                ' If the structured path is not taken or declines, the receipt service parses the
                ' text.
                If Not handled Then handled = SilaReceiptEntryService.TryProcessMessage(ctx.ChatId, text, ctx.LogContext, output)
            Case "journal"
                Dim journalStructured As Boolean = False
                If web Then
                    ' The structured journal draft needs both sides resolved to internal ids on a
                    ' web turn. Either being 0 goes to text parsing.
                    Dim debitId As Integer = VisibleAccountId(args, "debit_account_id", ctx)
                    Dim creditId As Integer = VisibleAccountId(args, "credit_account_id", ctx)
                    If debitId > 0 AndAlso creditId > 0 Then
                        handled = VelratoJournalEntryService.TryProcessDraftWithAccounts(ctx.ChatId, text, debitId, creditId, ctx.LogContext, output)
                    End If
                End If
                ' Records whether the structured path produced the draft, so the advisor's output
                ' is not compared against it below.
                journalStructured = handled
                ' The accounting advisor gets the text next.
                If Not handled Then handled = SilaAccountingAdvisorService.TryProcessMessage(ctx.ChatId, text, ctx.LogContext, output)
                ' في سيلا ويب: إن لم يُرجع المستشار أزرار تأكيد، تُجرَّب مسودة القيد المنظمة.
                If handled AndAlso Not journalStructured Then
                    ' Only a web advisor reply without buttons is replaced, and only by a
                    ' structured draft that does carry buttons. Otherwise the advisor's reply
                    ' stays.
                    If web AndAlso output IsNot Nothing AndAlso output.ReplyMarkup Is Nothing Then
                        Dim structuredDraft As SilaProcessResult = Nothing
                        If VelratoJournalEntryService.TryProcessMessage(ctx.ChatId, text, ctx.LogContext, structuredDraft) AndAlso
                           structuredDraft IsNot Nothing AndAlso structuredDraft.ReplyMarkup IsNot Nothing Then
                            output = structuredDraft
                        End If
                    End If
                End If
                ' Last resort when neither the structured path nor the advisor handled the
                ' request.
                If Not handled Then handled = VelratoJournalEntryService.TryProcessMessage(ctx.ChatId, text, ctx.LogContext, output)
            Case "inventory_count"
                handled = SilaInventoryCountService.TryProcessMessage(ctx.ChatId, text, ctx.LogContext, output)
            Case Else
                Return Task.FromResult(SilaAgentToolResult.Fail("نوع مسودة غير معروف."))
        End Select
        ' A service may return handled with a Nothing output. Both cases are reported as a request
        ' the service did not understand.
        If Not handled OrElse output Is Nothing Then
            Return Task.FromResult(SilaAgentToolResult.Fail("لم تفهم خدمة " & kind & " الطلب. أعد صياغته بوضوح: الطرف، القيمة، الحسابات أو الأصناف والكميات."))
        End If
        ' The draft text for the model starts with the kind, plus the reconcile note when a
        ' division was applied.
        Dim draft = SilaAgentToolResult.FromProcessResult(output, "مسودة " & kind & ":" & If(reconcileNote = "", "", vbLf & reconcileNote))
        ' مسودة بلا أزرار تأكيد: يوجَّه النموذج لسؤال المستخدم عما ينقص بدل طلب التأكيد.
        If Not draft.StopLoop Then draft.TextForModel = "[لم تكتمل المسودة ولم تُعرض أي أزرار. لا تعرض معاينة قيد أو فاتورة، ولا تطلب الضغط على تأكيد أو حفظ. انقل للمستخدم سؤال الخدمة أو المعلومة الناقصة بجملة قصيرة، ثم أعد create_draft بالطلب كاملًا بعد رده.]" & vbLf & draft.TextForModel
        Return Task.FromResult(draft)
    End Function

    ''' <summary>
    ''' Sends the user's answer through the same legacy orchestrator as sila_command for this chat.
    ''' An empty answer falls back to the user's message.
    ''' </summary>
    Private Shared Async Function ResumePendingAsync(ctx As SilaAgentToolContext, args As JObject) As Task(Of SilaAgentToolResult)
        Dim answer As String = SilaAgentText.Str(args, "answer")
        If answer = "" Then answer = ctx.UserText
        ' SilaAgentDataCapture collects the data tables produced during the legacy run so they
        ' reach the model along with the result.
        Dim output As Tuple(Of SilaProcessResult, List(Of DataTable)) = Await SilaAgentDataCapture.RunAsync(Function() VelratoAgentRuntime.RunLegacyAsync(Function() SilaAiOrchestrator.ProcessMessage(ctx.ChatId, answer, ctx.ResourceUse))).ConfigureAwait(False)
        ' The prefix tells the model this output continues the pending operation and is not a new
        ' request.
        Return SilaAgentToolResult.FromProcessResultWithData(output.Item1, output.Item2, "نتيجة متابعة العملية المعلّقة:", "")
    End Function

    ''' <summary>
    ''' Passes the text to the legacy orchestrator for this chat, with an empty text falling back to
    ''' the user's message.
    ''' </summary>
    Private Shared Async Function RunSilaCommandAsync(ctx As SilaAgentToolContext, args As JObject) As Task(Of SilaAgentToolResult)
        Dim text As String = SilaAgentText.Str(args, "text")
        If text = "" Then text = ctx.UserText
        ' Same capture pipeline as ResumePendingAsync. The difference is that no prefix is added
        ' to the result.
        Dim output As Tuple(Of SilaProcessResult, List(Of DataTable)) = Await SilaAgentDataCapture.RunAsync(Function() VelratoAgentRuntime.RunLegacyAsync(Function() SilaAiOrchestrator.ProcessMessage(ctx.ChatId, text, ctx.ResourceUse))).ConfigureAwait(False)
        Return SilaAgentToolResult.FromProcessResultWithData(output.Item1, output.Item2, "", "")
    End Function

End Class
