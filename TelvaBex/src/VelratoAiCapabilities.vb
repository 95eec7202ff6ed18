' Builds the answer to "what can you do?" from a fixed catalogue of feature areas, each holding
' example requests and a requirement on a tool or document type. Each reply is filtered by what
' the current user may run. AreaOf maps free text or a screen path to one area and Available
' decides per item. Two entry points consume them: AnswerQuestionMark for a bare question mark
' typed on a screen, and the my_capabilities agent tool, whose handler calls Describe. The tool
' set from ToolNames is built once per call and reused for every item check, so each answer
' reflects the same permissions.
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq

''' <summary>
''' يبني جواب «ماذا أستطيع؟» من هذا السجل نفسه، بعد صلاحيات المستخدم وترخيصه، فلا يَعِد بما لا يُنفَّذ.
''' </summary>
Public NotInheritable Class VelratoAiCapabilities

    ''' <summary>
    ''' The private constructor means the class is never instantiated; every member is Shared and
    ''' works on the static Areas list.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' One advertised capability. It is shown only when Available accepts its Needs value, so the
    ''' text never promises something the user cannot run.
    ''' </summary>
    Friend NotInheritable Class Item
        ''' <summary>ما أستطيعه.</summary>
        Public Property Text As String = ""
        ''' <summary>مثال تكتبه بكلامك.</summary>
        Public Property Example As String = ""
        ''' <summary>شرط: فارغ = متاح دائمًا، أو tool:الاسم، أو doc:النوع.</summary>
        Public Property Needs As String = ""
    End Class

    Friend NotInheritable Class Area
        ''' <summary>مفتاح فريد يطابقه النص حرفيًا بعد تصغير الأحرف.</summary>
        Public Property Key As String = ""
        ''' <summary>اسم الجزء المعروض للقارئ وللبحث النصي.</summary>
        Public Property Title As String = ""
        ''' <summary>
        ''' Matched as plain substrings of the raw, un-lowercased input, in the order of Areas, so
        ''' the first area with any matching word wins.
        ''' </summary>
        Public Property Words As String() = System.Array.Empty(Of String)()
        ''' <summary>مسارات الشاشات الفعلية حين يكتب الموظف «؟» في شاشة.</summary>
        Public Property Routes As String() = System.Array.Empty(Of String)()
        ''' <summary>
        ''' Item order is the display order. AnswerQuestionMark also takes its suggested examples
        ''' from the front of this list.
        ''' </summary>
        Public Property Items As List(Of Item) = New List(Of Item)()
    End Class

    ''' <summary>كل الأجزاء بالترتيب الذي تُعرض به.</summary>
    Friend Shared ReadOnly Areas As IList(Of Area) = New List(Of Area) From {
        New Area With {
            .Key = "numbers",
            .Title = "الأرقام والأسئلة اليومية",
            .Routes = {"/calendar"},
            .Words = {"الارقام", "الأرقام", "اليومية", "عام", "الرئيسية"},
            .Items = New List(Of Item) From {
                I("أجيب عن المبيعات والمشتريات والتحصيل لأي فترة وأقارنها بفترة أخرى", "كم مبيعات اليوم مقارنة بأمس؟", "tool:business_pulse"),
                I("أرتّب أعلى العملاء والموردين والأصناف", "من أكثر 10 عملاء شراء هذه السنة؟", "tool:top_ranking"),
                I("أعرض رصيد أي حساب أو صنف وكشف الحساب", "كشف حساب محمد هذا الشهر", "tool:velrato_report"),
                I("أفهم الكلام العامي والأرقام بالكلمات والأسماء الناقصة", "قبض ألف ونص من محمد"),
                I("أجيب عن أسئلة العمل العامة (محاسبة، ضرائب، صياغة رسالة) وأربطها بسيلا", "كيف أحسب إهلاك سيارة الشركة؟")
            }
        },
        New Area With {
            .Key = "sales",
            .Title = "المبيعات والعملاء",
            .Routes = {"/sales", "/invoices", "/customers", "/customer-groups", "/reports/sales"},
            .Words = {"المبيعات", "مبيعات", "البيع", "العملاء", "عملاء", "الفواتير", "فاتورة"},
            .Items = New List(Of Item) From {
                I("أنشئ فاتورة مبيعات وأعتمدها بسعر سيلا كما في الشاشة", "بع لمحمد 3 كراتين ماء واعتمدها", "doc:sales_invoice"),
                I("أنشئ مردود مبيعات وعرض سعر وأمر بيع", "اعمل عرض سعر لشركة النور بـ 10 طابعات", "doc:quotation"),
                I("أرسل الفاتورة أو كشف الحساب للعميل على واتساب بعد تأكيدك", "أرسل كشف حساب محمد على واتساب", "tool:send_document"),
                I("أجهز حملة تحصيل للعملاء المتأخرين برسائلهم وكشوفهم، تحررها بالكلام وترسلها بضغطة", "جهّز تذكير تحصيل للمتأخرين أكثر من 30 يومًا", "tool:collection_campaign"),
                I("أعمار الديون والعملاء المتأخرون", "من العملاء المتأخرين عن السداد؟", "tool:debt_aging"),
                I("تحليل ABC للعملاء والأصناف واتجاه المبيعات وأيام الأسبوع", "حلل عملائي بطريقة ABC", "tool:analyze")
            }
        },
        New Area With {
            .Key = "purchases",
            .Title = "المشتريات والموردون",
            .Routes = {"/purchases", "/suppliers"},
            .Words = {"المشتريات", "مشتريات", "الشراء", "الموردين", "الموردون", "مورد"},
            .Items = New List(Of Item) From {
                I("أنشئ فاتورة مشتريات ومردودها وطلب الشراء وأمر الشراء", "اشتريت من المورد كذا 5 قطع بسعر 20", "doc:purchase_invoice"),
                I("أقرأ صورة فاتورة المورد وأحوّلها لفاتورة مشتريات، وأنبهك إن تكرر رقمها أو اختلف السعر", "صوّر الفاتورة وأرسلها لي", "doc:purchase_invoice"),
                I("أقترح ما يجب طلبه من الموردين حسب سرعة البيع والرصيد، وأجهز أمر الشراء", "ماذا يجب أن أطلب من الموردين؟", "tool:reorder_suggestion")
            }
        },
        New Area With {
            .Key = "inventory",
            .Title = "المخزون والأصناف",
            .Routes = {"/stock", "/items"},
            .Words = {"المخزون", "مخزون", "المخزن", "المخازن", "الأصناف", "الاصناف", "صنف", "الجرد"},
            .Items = New List(Of Item) From {
                I("أنقل بين مخزنين، وأعمل إذن صرف وإذن استلام وبضاعة أول المدة", "انقل 5 كراتين من الرئيسي إلى الفرع", "doc:stock_transfer"),
                I("أسجل العد في مذكرة الجرد", "سجل الجرد: 4 قطع من كابل HDMI", "doc:count_memo"),
                I("الأصناف الراكدة ودوران المخزون وأيام التغطية", "ما الأصناف الراكدة منذ 90 يومًا؟", "tool:analyze"),
                I("الأصناف تحت حد الطلب واقتراح الشراء", "ما الأصناف التي قاربت النفاد؟", "tool:reorder_suggestion"),
                I("رصيد أي صنف في كل مخزن", "كم رصيد كابل HDMI؟")
            }
        },
        New Area With {
            .Key = "cash",
            .Title = "الخزينة والإيصالات",
            .Routes = {"/receipts", "/settlements", "/shift", "/currencies"},
            .Words = {"الخزينة", "خزينة", "الإيصالات", "ايصال", "إيصال", "القبض", "الدفع", "العملة", "التحويل"},
            .Items = New List(Of Item) From {
                I("أنشئ إيصال قبض أو دفع وأعتمده، وعدة إيصالات دفعة واحدة من قائمة أو صوت", "قبض 500 من محمد و300 من علي", "doc:receipt"),
                I("أقرأ صورة تحويل مصرفي وأحوّلها لقبض أو دفع أو تسوية", "هذه صورة تحويل من العميل", "doc:receipt"),
                I("تحويل بين خزينتين، وشراء وبيع عملة", "حوّل 1000 من الخزينة إلى المصرف", "doc:cash_transfer"),
                I("سند مالي لقائمة مصروفات من خزينة واحدة", "اصرف كهرباء 100 وإعاشة 200 من الخزينة", "doc:financial_voucher")
            }
        },
        New Area With {
            .Key = "accounting",
            .Title = "الحسابات والقيود",
            .Routes = {"/journals", "/journal", "/accounts", "/financial", "/cost-centers", "/projects", "/branches", "/branch", "/cards"},
            .Words = {"الحسابات", "حسابات", "القيود", "قيد", "المحاسبة", "الميزان", "الحساب"},
            .Items = New List(Of Item) From {
                I("أنشئ قيد يومية متوازنًا وأرحّله، أو من صورة قيد مكتوب يدويًا", "قيد إهلاك 500 من الإهلاك إلى مجمع الإهلاك", "doc:journal"),
                I("ميزان المراجعة والقوائم المالية", "أعطني ميزان المراجعة لهذا الشهر", "tool:trial_balance"),
                I("أدقق حسابات الفترة: قيود غير متوازنة، تكرار، حسابات عكس طبيعتها، فروق المخزون", "دقّق حسابات هذا الشهر", "tool:audit")
            }
        },
        New Area With {
            .Key = "manufacturing",
            .Title = "التصنيع وأوامر العمل",
            .Routes = {"/work-orders", "/garmetra"},
            .Words = {"التصنيع", "تصنيع", "الإنتاج", "أوامر العمل", "امر عمل", "أمر عمل"},
            .Items = New List(Of Item) From {
                I("أنشئ مذكرة تصنيع من قالب المنتج وأعتمدها", "صنّع 50 قطعة من المنتج كذا", "doc:manufacturing"),
                I("أفتح أمر عمل صناعي أو خدمي", "افتح أمر عمل خدمي لعميل كذا", "tool:open_work_order"),
                I("أعرض أوامر العمل وتكاليفها", "ما أوامر العمل المفتوحة؟", "tool:work_orders")
            }
        },
        New Area With {
            .Key = "reports",
            .Title = "التقارير والملفات والتحليلات",
            .Routes = {"/reports"},
            .Words = {"التقارير", "تقارير", "تقرير", "ملف", "اكسل", "excel", "pdf", "تحليل", "رسم"},
            .Items = New List(Of Item) From {
                I("كل تقارير سيلا الجاهزة بملف سيلا نفسه PDF أو Excel", "أعطني تقرير أرصدة الموردين PDF", "tool:catalog_report"),
                I("تقرير غير موجود في سيلا تطلبه بكلامك، PDF وExcel باسم شركتك", "ملف Excel بعملاء السنة وعدد فواتيرهم", "tool:build_report"),
                I("أحفظ التقرير باسم وأشغّله متى تريد", "احفظه باسم أرصدة الموردين", "tool:saved_reports"),
                I("أرسل لك تقريرًا كل يوم أو أسبوع أو شهر في وقت تحدده", "أرسل لي تقرير المبيعات كل يوم 10 مساءً", "tool:schedule_report"),
                I("رسوم بيانية وتحليلات: اتجاه، ABC، ربحية، راكد", "ارسم لي مبيعات الأشهر الماضية", "tool:analyze")
            }
        },
        New Area With {
            .Key = "support",
            .Title = "الدعم وشاشات سيلا",
            .Routes = {"/help", "/pages"},
            .Words = {"الدعم", "الشاشات", "شاشة", "زر", "اين", "أين", "كيف"},
            .Items = New List(Of Item) From {
                I("أدلك على أي شاشة أو زر في سيلا على الكمبيوتر أو على المتصفح", "وين ألقى زر إعادة طباعة الفاتورة؟", "tool:find_screen"),
                I("أشرح أي إعداد أو حقل أو طريقة عمل خطوة خطوة", "كيف أقفل الوردية؟", "tool:velrato_knowledge"),
                I("أفكر معك في دورة العمل: الشراء ثم التصنيع ثم البيع", "عندي خامات وأريد التصنيع، كيف أبدأ؟")
            }
        },
        New Area With {
            .Key = "alerts",
            .Title = "التنبيهات والتذكير",
            .Routes = {"/notifications", "/messages", "/requests"},
            .Words = {"التنبيهات", "تنبيه", "التذكير", "تذكير", "الموجز"},
            .Items = New List(Of Item) From {
                I("موجز صباحي: المتأخرون، ما قارب النفاد، المعلّق، وهبوط المبيعات", "فعّل الموجز اليومي الساعة 8", "tool:daily_briefing"),
                I("أنبهك إلى المستند المشابه الذي قد يكون مكررًا", "هل سجلت فاتورة محمد مرتين؟", "tool:similar_documents"),
                I("أتذكر معلومات شركتك وتفضيلاتك", "تذكّر أن الخزينة الرئيسية للمحل", "tool:remember_fact"),
                I("أعرض استهلاكك من سيلا AI", "كم استهلكت من سيلا AI؟", "tool:my_ai_usage")
            }
        }
    }

    ''' <summary>
    ''' Short factory used only inside the Areas initializer. Omitting the third argument leaves
    ''' Needs empty, which Available treats as always shown.
    ''' </summary>
    Private Shared Function I(text As String, example As String, Optional needs As String = "") As Item
        Return New Item With {.Text = text, .Example = example, .Needs = needs}
    End Function

    ''' <summary>«؟» وحدها في سطر.</summary>
    Private Shared ReadOnly QuestionMark As New Regex("^\s*[؟?]+\s*$", RegexOptions.CultureInvariant)

    ''' <summary>
    ''' A null input becomes empty and so does not match. For example " ؟؟ " or "?" match, while "؟
    ''' hello" does not because the pattern is anchored to the whole string.
    ''' </summary>
    Public Shared Function IsQuestionMark(text As String) As Boolean
        Return QuestionMark.IsMatch(If(text, ""))
    End Function

    ''' <summary>
    ''' يطابق النص الذي يكتبه الموظف أو مسار الشاشة إلى الجزء الأنسب: مسار الشاشة أولًا (أطول مسار
    ''' مطابق)، ثم المفتاح، ثم الكلمات المفتاحية أو العنوان.
    ''' </summary>
    Friend Shared Function AreaOf(screenOrWords As String) As Area
        ' A null input is treated as empty. That empty value then matches no route, no key and no
        ' word, so the function returns Nothing.
        Dim raw = If(screenOrWords, "")
        ' Takes the first slash-led run that starts with a lowercase Latin letter anywhere in the
        ' text, so a screen line can carry extra words around the path.
        Dim route = Regex.Match(raw, "(/[a-z][a-z0-9\-/\[\]]*)", RegexOptions.CultureInvariant)
        If route.Success Then
            ' Drops a leading "/ar" or "/en" language segment only when a slash or the end follows
            ' it. "/ar/sales" becomes "/sales", but "/area" stays unchanged.
            Dim path = Regex.Replace(route.Groups(1).Value, "^/(ar|en)(?=/|$)", "")
            Dim best As Area = Nothing
            Dim bestLen = 0
            For Each a In Areas
                For Each r In a.Routes
                    ' A route matches exactly or as a prefix followed by a slash, so "/journals"
                    ' matches only the "/journals" route and not "/journal". Example:
                    ' "/reports/sales/daily" matches both "/reports" (8 characters) and
                    ' "/reports/sales" (14 characters).
                    If path = r OrElse path.StartsWith(r & "/", StringComparison.Ordinal) Then
                        ' The strict comparison keeps the longest matching route, so the example
                        ' above resolves to the sales area rather than reports. On equal lengths,
                        ' the area earlier in Areas keeps the win.
                        If r.Length > bestLen Then
                            best = a
                            bestLen = r.Length
                        End If
                    End If
                Next
            Next
            ' When a path was found but no route fits, the function does not return here. It falls
            ' through to key and word matching on the full text.
            If best IsNot Nothing Then Return best
        End If
        ' Key matching is exact after trimming and lowercasing, so "Sales " selects the sales
        ' area. Word and title matching below uses the untouched raw text instead.
        Dim low = raw.Trim().ToLowerInvariant()
        Dim byKey = Areas.FirstOrDefault(Function(a) a.Key = low)
        If byKey IsNot Nothing Then Return byKey
        ' Returns Nothing when no word or title occurs in the text. Because the first matching
        ' area in list order is returned, a general word listed under numbers can shadow later
        ' areas.
        Return Areas.FirstOrDefault(Function(a) a.Words.Any(Function(w) raw.Contains(w)) OrElse raw.Contains(a.Title))
    End Function

    ''' <summary>
    ''' هل يظهر هذا البند للمستخدم؟ يظهر إن لم يحتج شيئًا، أو كانت أداته متاحة له، أو كان نوع المستند
    ''' مسجلًا ووضع المستندات مفعّلًا ولا يُمنع إنشاؤه.
    ''' </summary>
    Private Shared Function Available(item As Item, allowedTools As HashSet(Of String), ctx As SilaAgentToolContext) As Boolean
        ' An empty requirement means the item is always listed.
        If item.Needs = "" Then Return True
        ' "tool:debt_aging" becomes "debt_aging" after the five-character prefix is removed. The
        ' lookup ignores case because of the comparer set in ToolNames.
        If item.Needs.StartsWith("tool:", StringComparison.Ordinal) Then Return allowedTools.Contains(item.Needs.Substring(5))
        If item.Needs.StartsWith("doc:", StringComparison.Ordinal) Then
            ' The four-character "doc:" prefix is stripped before the registry lookup. All three
            ' conditions must hold: the type is registered, document mode is on, and the denial
            ' check returns an empty result for this session.
            Dim d = VelratoAiDocumentRegistry.Find(item.Needs.Substring(4))
            Return d IsNot Nothing AndAlso VelratoAiDocumentRegistry.DocumentModeOn() AndAlso VelratoAiDocumentRegistry.CreateDenialListed(ctx.Session, d) = ""
        End If
        ' Any requirement with an unrecognised prefix hides the item rather than showing it.
        Return False
    End Function

    Private Shared Function ToolNames(ctx As SilaAgentToolContext) As HashSet(Of String)
        ' Collects the names of the tools offered for this context into a set. It is built once
        ' per answer so each item check is a cheap lookup.
        Return New HashSet(Of String)(SilaAiTools.ForContext(ctx).Select(Function(t) t.Name), StringComparer.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' جواب «؟»: ما يُتاح في جزء الشاشة الحالية، وإلا ملخص كل الأجزاء، مع أمثلة مقترحة.
    ''' </summary>
    Public Shared Function AnswerQuestionMark(ctx As SilaAgentToolContext, screenLine As String) As SilaProcessResult
        ' Computed before any filtering so every Available call in this answer uses the same
        ' permission snapshot.
        Dim allowedTools = ToolNames(ctx)
        Dim current = AreaOf(screenLine)
        Dim sb As New StringBuilder()
        Dim examples As New List(Of String)()
        ' Reaching the detailed branch needs two things: the screen line resolves to an area, and
        ' at least one of that area's items is available. Otherwise sb stays empty and the summary
        ' below is used.
        If current IsNot Nothing Then
            Dim mine = current.Items.Where(Function(x) Available(x, allowedTools, ctx)).ToList()
            If mine.Count > 0 Then
                sb.AppendLine("**في «" & current.Title & "» أستطيع:**")
                For Each it In mine
                    sb.AppendLine("- " & it.Text & " — مثل: «" & it.Example & "»")
                Next
                ' Up to the first three available items of the current area become suggestion
                ' examples.
                examples.AddRange(mine.Select(Function(x) x.Example).Take(3))
                sb.AppendLine()
                sb.AppendLine("اكتب طلبك بكلامك كما تقوله لزميل. ولغير هذا الجزء اكتب مثلًا «ماذا تستطيع في المخزون؟».")
            End If
        End If
        ' An empty builder is the signal that no area-specific text was written. This covers an
        ' unknown screen as well as an area with nothing available.
        If sb.Length = 0 Then
            sb.AppendLine("**هذا ما أستطيعه لك في سيلا** (بصلاحياتك أنت):")
            For Each a In Areas
                Dim mine = a.Items.Where(Function(x) Available(x, allowedTools, ctx)).ToList()
                ' Areas with no available item are left out of the summary entirely.
                If mine.Count = 0 Then Continue For
                ' Each area line shows at most its first two available items, joined with the
                ' Arabic semicolon.
                sb.AppendLine("- **" & a.Title & ":** " & String.Join("؛ ", mine.Take(2).Select(Function(x) x.Text)) & ".")
                ' Collects the first available example of each area until three are gathered. For
                ' example, with numbers, sales and purchases all available, the first examples of
                ' those three areas are used.
                If examples.Count < 3 Then examples.Add(mine(0).Example)
            Next
            sb.AppendLine()
            sb.AppendLine("اسأل «ماذا تستطيع في المبيعات؟» لتفاصيل أي جزء. ومن داخل أي شاشة على سيلا ويب اكتب «؟» فأخبرك بما أستطيعه فيها.")
        End If
        Dim text = sb.ToString().Trim()
        ' The suggestion block is appended only when there are examples. Distinct removes repeated
        ' example texts before the cap of three is applied.
        If examples.Count > 0 Then text &= vbLf & "[[اقتراحات: " & String.Join(" | ", examples.Distinct().Take(3)) & "]]"
        Dim cm = SilaAgentCommitments.Current
        ' When a current commitments object exists, its TakeSuggestions result replaces the text.
        ' Otherwise the text is returned as built.
        If cm IsNot Nothing Then text = cm.TakeSuggestions(text)
        Return SilaProcessResult.CreateSuccess(text, "", 0, "silaai_capabilities", "", "", "", "application/pdf")
    End Function

    ''' <summary>ماذا أستطيع: أجزاء سيلا أو جزء واحد كما هو لهذا المستخدم الآن.</summary>
    Public Shared Function Tool() As SilaAgentTool
        ' The area property's description lists every key with its title, built from Areas at call
        ' time, so the schema stays in step with the catalogue. The empty array leaves the
        ' property optional.
        Return New SilaAgentTool With {
            .Name = "my_capabilities",
            .Description = "ما أستطيعه أنا (سيلا AI) لهذا المستخدم فعلًا، في جزء من النظام أو في كل الأجزاء، بعد صلاحياته وترخيصه. استعملها لكل سؤال «ماذا تستطيع؟ ماذا تفعل في المبيعات/المخزون/هذه الشاشة؟ ما مزاياك؟». أجب منها حرفيًا بالأمثلة، ولا تَعِد بشيء ليس فيها.",
            .Schema = SilaAgentText.ObjectSchema({
                SilaAgentText.Prop("area", "string", "الجزء: " & String.Join("، ", Areas.Select(Function(a) a.Key & " (" & a.Title & ")")) & "، أو فارغ للكل، أو مسار الشاشة.", Nothing)
            }, New String() {}),
            .Handler = Function(ctx, args) Task.FromResult(Describe(ctx, SilaAgentText.[Str](args, "area")))
        }
    End Function

    ''' <summary>
    ''' The tool body. It returns a report for one area, or for every area when the argument is
    ''' blank.
    ''' </summary>
    Private Shared Function Describe(ctx As SilaAgentToolContext, areaText As String) As SilaAgentToolResult
        Dim allowedTools = ToolNames(ctx)
        ' A blank argument describes every area. Text that AreaOf cannot resolve also yields
        ' Nothing, so it falls back to describing every area as well.
        Dim only = If(String.IsNullOrWhiteSpace(areaText), Nothing, AreaOf(areaText))
        Dim sb As New StringBuilder()
        For Each a In Areas
            ' Reference comparison works because AreaOf returns one of the same instances held in
            ' Areas.
            If only IsNot Nothing AndAlso a IsNot only Then Continue For
            Dim mine = a.Items.Where(Function(x) Available(x, allowedTools, ctx)).ToList()
            Dim notMine = a.Items.Where(Function(x) Not Available(x, allowedTools, ctx)).ToList()
            ' In the all-areas listing, areas with nothing available are skipped. A single
            ' requested area is always printed, even when empty.
            If mine.Count = 0 AndAlso only Is Nothing Then Continue For
            sb.AppendLine("## " & a.Title)
            For Each it In mine
                sb.AppendLine("- " & it.Text & " — مثال: «" & it.Example & "»")
            Next
            If mine.Count = 0 Then sb.AppendLine("- لا شيء متاح لهذا المستخدم في هذا الجزء (صلاحياته أو ترخيص الشركة).")
            ' Unavailable items are named only for a single requested area. This lets the model
            ' say what needs a permission or licence without listing the whole catalogue.
            If only IsNot Nothing AndAlso notMine.Count > 0 Then
                sb.AppendLine("(غير متاح له الآن: " & String.Join("؛ ", notMine.Select(Function(x) x.Text)) & " — يحتاج صلاحية أو ترخيصًا.)")
            End If
        Next
        ' The fixed header tells the model the list is already filtered for this user and that
        ' answers should use its examples.
        Return SilaAgentToolResult.Text("CAPABILITIES (لهذا المستخدم فعلًا؛ أجب منها بالأمثلة):" & vbLf & sb.ToString().Trim(), 0)
    End Function
End Class
