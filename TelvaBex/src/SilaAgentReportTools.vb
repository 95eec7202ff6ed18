' Registers three assistant tools (sila_report, list_reports and sila_metric) and runs their calls
' through the Sila report and metric pipeline. A catalog report call goes one of three ways: to
' the financial-accounts handlers for account statements and balances; on web turns for receipt
' reports, to a direct web catalog request; otherwise into a report-wizard draft and then a query
' plan. A metric call goes to the financial-accounts handler when it claims the measure, to the
' trial balance for a single account balance, or into a plan built from the metric catalog
' definition. Both plan paths end in ExecutePlanForAgent, which normalizes, enriches, authorizes
' and executes the plan, and on web turns records a pending web PDF request and the returned
' tables on the per-turn commitments ledger. Branch and currency filters are rejected with an
' explicit message outside the account handlers, not silently dropped.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Data
Imports System.Text
Imports Newtonsoft.Json.Linq

''' <summary>
''' طبقة تقارير سيلا: المقاييس (العدّ والترتيب) من <see cref="SilaBusinessMetricsCatalog"/>،
''' والتقارير (الجداول الكاملة) من الكتالوج المعروض للمساعد. كل شيء يمر عبر المسار القياسي:
''' SilaQueryPlanNormalizer ثم SilaPermissionService ثم SilaAiOrchestrator — فيأتي الناتج
''' بمنطق سيلا نفسه.
''' </summary>
Public NotInheritable Class SilaAgentReportTools

    ''' <summary>
    ''' كتالوج التقارير المعروضة للمساعد: {المفتاح، الفئة، اسم العرض}.
    ''' </summary>
    Private Shared ReadOnly ReportCatalog As New List(Of String())(New String()() {
        New String() {"smove", "sales_reports", "حركة فواتير المبيعات"},
        New String() {"stotal", "sales_reports", "إجمالي المبيعات"},
        New String() {"sbycust", "sales_reports", "المبيعات حسب العميل"},
        New String() {"sbyitem", "sales_reports", "المبيعات حسب الصنف (بنود)"},
        New String() {"sprofit", "sales_reports", "أرباح فواتير المبيعات (يحتاج صلاحية التكلفة)"},
        New String() {"smost", "sales_reports", "الأصناف الأكثر مبيعًا"},
        New String() {"sleast", "sales_reports", "الأصناف الأقل مبيعًا"},
        New String() {"swait", "sales_reports", "فواتير المبيعات المعلقة"},
        New String() {"sdel", "sales_reports", "فواتير المبيعات المحذوفة"},
        New String() {"pmove", "purchases_reports", "حركة فواتير المشتريات"},
        New String() {"ptotal", "purchases_reports", "إجمالي المشتريات"},
        New String() {"imove", "invoice_movement_types", "حركة كل الفواتير"},
        New String() {"imsalesreturn", "invoice_movement_types", "مردودات المبيعات"},
        New String() {"impurchasereturn", "invoice_movement_types", "مردودات المشتريات"},
        New String() {"imtempsales", "invoice_movement_types", "فواتير المبيعات المبدئية (عروض الأسعار)"},
        New String() {"imtemppurchases", "invoice_movement_types", "فواتير المشتريات المبدئية"},
        New String() {"imopening", "invoice_movement_types", "مخزون أول المدة"},
        New String() {"imtransfer", "invoice_movement_types", "مذكرات تحويل المخزون"},
        New String() {"immanufacturing", "invoice_movement_types", "فواتير التصنيع"},
        New String() {"immaterialissue", "invoice_movement_types", "أذونات صرف المواد"},
        New String() {"immaterialreceipt", "invoice_movement_types", "أذونات استلام المواد"},
        New String() {"imsupplyorder", "invoice_movement_types", "أوامر البيع"},
        New String() {"impurchaseorder", "invoice_movement_types", "أوامر الشراء"},
        New String() {"invmove", "inventory_reports", "حركة المخزون تفصيلي"},
        New String() {"invmovegrp", "inventory_reports", "حركة المخزون المجمعة"},
        New String() {"itemmove", "item_reports", "حركة صنف واحد (يحتاج item)"},
        New String() {"invvalue", "inventory_reports", "تقرير قيمة المخزون (يحتاج صلاحية التكلفة)"},
        New String() {"invbal", "inventory_reports", "إجمالي قيمة المخزون"},
        New String() {"negstock", "inventory_reports", "الأصناف بالسالب"},
        New String() {"stagnant", "inventory_reports", "الأصناف الراكدة"},
        New String() {"unsold", "item_reports", "أصناف لم تُبع في الفترة"},
        New String() {"itemlist", "item_reports", "قائمة الأصناف"},
        New String() {"itemdetail", "item_reports", "بيانات صنف واحد (يحتاج item)"},
        New String() {"itembal", "item_reports", "أرصدة الأصناف"},
        New String() {"rmove", "receipt_reports", "حركة كل الإيصالات"},
        New String() {"rqabd", "receipt_reports", "إيصالات القبض"},
        New String() {"rpay", "receipt_reports", "إيصالات الصرف/الدفع"},
        New String() {"racc", "receipt_reports", "إيصالات حساب معين (يحتاج account)"},
        New String() {"jmove", "journal_reports", "حركة القيود اليومية تفصيلي"},
        New String() {"jmovegrp", "journal_reports", "حركة القيود المجمعة حسب الحساب"},
        New String() {"accstmt", "account_reports", "كشف حساب (يحتاج account)"},
        New String() {"accstmtitems", "account_reports", "كشف حساب بالأصناف (يحتاج account)"},
        New String() {"accbal", "account_reports", "أرصدة الحسابات"}
    })

    ' المقاييس المعروضة للمساعد (المتاحة عبر sila_metric).
    Private Shared ReadOnly MetricKeys As String() = {
        "total_sales_value", "sales_invoice_count",
        "purchase_total", "item_balance",
        "item_price", "item_count", "account_balance",
        "debtor_customers", "debtor_customers_count",
        "debtor_customers_total_balance", "top_debtors",
        "customer_contacts", "account_group_balance_report",
        "inventory_value",
        "most_sold_items", "least_sold_items",
        "unsold_items", "slow_moving_items",
        "low_stock_items", "out_of_stock_items",
        "item_profitability", "overstock_slow_moving"
    }

    ''' <summary>
    ''' The private constructor blocks instantiation, since every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Builds the tool list on each call. The sila_report description lists every catalog key with
    ''' its label, so the model sees the full menu without calling list_reports.
    ''' </summary>
    Public Shared Function Create() As List(Of SilaAgentTool)
        Dim tools As New List(Of SilaAgentTool)()
        Dim catalogText As New StringBuilder()
        catalogText.AppendLine("تقارير سيلا الجاهزة (نفس أرقام شاشات النظام). اختر report:")
        ' Entry index 0 is the key the model must send, and index 2 is the label shown beside it;
        ' index 1 (category) is used only for grouping and for the draft.
        For Each r As String() In ReportCatalog
            catalogText.AppendLine(r(0) & " = " & r(2))
        Next
        catalogText.AppendLine("الأسماء (account/item/store/cost_center/salesperson) تُكتب كما قالها المستخدم؛ إن تعددت المطابقات تظهر للمستخدم أزرار اختيار.")
        catalogText.AppendLine("output: اتركه فارغًا عادةً فتصلك الأرقام والملخص والتوزيع الشهري بلا ملف. pdf فقط إن طلب المستخدم ملفًا أو القائمة كاملة.")

        Dim reportProps As New List(Of JProperty)()
        ' The report property is an enum of exactly the catalog keys, so the schema and
        ' RunCatalogReport's lookup stay in step with ReportCatalog.
        reportProps.Add(SilaAgentText.Prop("report", "string", "مفتاح التقرير.", CType(ReportCatalog.Select(Function(e) e(0)).ToArray(), String())))
        reportProps.Add(SilaAgentText.Prop("account", "string", "اسم أو رقم الحساب/العميل/المورد.", Nothing))
        reportProps.Add(SilaAgentText.Prop("item", "string", "اسم أو رقم أو باركود الصنف.", Nothing))
        reportProps.Add(SilaAgentText.Prop("store", "string", "اسم المخزن.", Nothing))
        reportProps.Add(SilaAgentText.Prop("cost_center", "string", "اسم مركز التكلفة.", Nothing))
        reportProps.Add(SilaAgentText.Prop("salesperson", "string", "اسم المندوب.", Nothing))
        reportProps.Add(SilaAgentText.Prop("output", "string", "pdf فقط إن طلب المستخدم ملفًا أو القائمة كاملة؛ غير ذلك اتركه فارغًا.",
                                           New String() {"auto", "text", "pdf"}))
        ' reportProperties refers to the same list object as reportProps, so the branch, currency
        ' and period properties added below also end up in the schema built from it.
        Dim reportProperties = reportProps
        AddAccountDimensionProps(reportProps)
        reportProps.AddRange(SilaAgentText.PeriodProps())

        ' The handler is synchronous and only wrapped in a completed Task. Only report is
        ' required; every other argument is optional and validated per key inside
        ' RunCatalogReport.
        tools.Add(New SilaAgentTool With {
            .Name = "sila_report",
            .Description = catalogText.ToString().Trim(),
            .WebDescription = "تقارير سيلا الجاهزة بأرقام شاشات النظام، في 8 فئات: المبيعات (s*)، المشتريات (p*)، حركة الفواتير (im*)، المخزون (inv*)، الأصناف (item*)، الإيصالات (r*)، القيود (j*)، الحسابات (accstmt كشف حساب، accbal أرصدة). لمعرفة المفتاح المناسب استدعِ list_reports. الأسماء تُكتب كما قالها المستخدم. output=pdf فقط إن طلب ملفًا أو القائمة كاملة.",
            .Schema = SilaAgentText.ObjectSchema(reportProperties, New String() {"report"}),
            .Handler = Function(ctx, args) Task.FromResult(RunCatalogReport(ctx, args))
        })

        ' This tool is offered only when the current turn is a web turn; its handler ignores the
        ' context and lists the catalog by category.
        tools.Add(New SilaAgentTool With {
            .Name = "list_reports",
            .Description = "قائمة مفاتيح تقارير sila_report بالعربية مجمعة حسب الفئة، مع ما يحتاجه كل تقرير (account/item).",
            .Schema = SilaAgentText.ObjectSchema(New List(Of JProperty) From {
                SilaAgentText.Prop("category", "string", "فئة اختيارية.",
                                   New String() {"sales", "purchases", "invoices", "inventory", "items", "receipts", "journals", "accounts"})
            }, New String() {}),
            .IsAvailable = Function(ctx) SilaAssistantGateway.IsWebTurn,
            .Handler = Function(ctx, args) Task.FromResult(ListReports(SilaAgentText.Str(args, "category")))
        })

        ' The measure enum comes from MetricKeys. RunMetric still checks the measure against the
        ' metrics catalog, so an enum value without a catalog definition fails there.
        Dim metricProps As New List(Of JProperty)()
        metricProps.Add(SilaAgentText.Prop("measure", "string", "المقياس: total_sales_value إجمالي المبيعات، sales_invoice_count عدد فواتير المبيعات، purchase_total إجمالي المشتريات، item_balance رصيد صنف، item_price سعر صنف، item_count عدد الأصناف، account_balance رصيد حساب، debtor_customers العملاء المدينون، debtor_customers_count عددهم، debtor_customers_total_balance إجمالي ديون العملاء، top_debtors أكبر المدينين، customer_contacts هواتف العملاء، account_group_balance_report أرصدة مجموعة (الخزائن/المصارف/الموظفين بالاسم في account)، inventory_value قيمة المخزون (تكلفة)، most_sold_items/least_sold_items/unsold_items/slow_moving_items/low_stock_items/out_of_stock_items/overstock_slow_moving تحليلات الأصناف، item_profitability ربحية الأصناف (تكلفة).", MetricKeys))
        metricProps.Add(SilaAgentText.Prop("account", "string", "حساب أو مجموعة حسابات (مثل الخزائن).", Nothing))
        metricProps.Add(SilaAgentText.Prop("item", "string", "صنف.", Nothing))
        metricProps.Add(SilaAgentText.Prop("store", "string", "مخزن.", Nothing))
        metricProps.Add(SilaAgentText.Prop("limit", "integer", "عدد النتائج للترتيب (مثل أكبر 10).", Nothing))
        metricProps.Add(SilaAgentText.Prop("output", "string", "pdf فقط إن طلب المستخدم ملفًا أو القائمة كاملة؛ غير ذلك اتركه فارغًا.",
                                           New String() {"auto", "text", "pdf"}))
        ' Same aliasing as reportProperties. cost_center is added after the dimension props so it
        ' appears in the metric schema as well.
        Dim metricProperties = metricProps
        AddAccountDimensionProps(metricProps)
        metricProps.Add(SilaAgentText.Prop("cost_center", "string", "لتقارير الحسابات: اسم مركز التكلفة كاملاً أو all للجميع إن كان مصرحاً.", Nothing))
        metricProps.AddRange(SilaAgentText.PeriodProps())

        ' Unlike sila_report, this handler returns RunMetricAsync's task directly.
        tools.Add(New SilaAgentTool With {
            .Name = "sila_metric",
            .Description = "أرقام ومؤشرات سريعة من سيلا (إجماليات، أرصدة، عدد، ترتيب). استعملها للأسئلة القصيرة مثل «كم مبيعات اليوم؟» أو «رصيد الخزينة» أو «أكبر 10 مدينين». الفترة تؤثر فقط على مقاييس المبيعات والمشتريات وحركة الأصناف؛ الأرصدة والمدينون وقيمة المخزون أرصدة حالية.",
            .Schema = SilaAgentText.ObjectSchema(metricProperties, New String() {"measure"}),
            .Handler = Function(ctx, args) RunMetricAsync(ctx, args)
        })

        Return tools
    End Function

    ''' <summary>
    ''' Adds branch and currency to both tool schemas. Non-account paths reject these filters
    ''' explicitly instead of ignoring them.
    ''' </summary>
    Private Shared Sub AddAccountDimensionProps(props As List(Of JProperty))
        props.Add(SilaAgentText.Prop("branch", "string",
            "لتقارير الحسابات: اسم الفرع كاملاً أو all لكل الفروع المصرح بها. الغياب يعني فرع الجلسة.", Nothing))
        props.Add(SilaAgentText.Prop("currency", "string",
            "لتقارير الحسابات: اسم العملة كاملاً أو base للرصيد المحول الأساسي. الغياب يعني العملة الأساسية.", Nothing))
    End Sub

    ''' <summary>
    ''' Lists catalog keys grouped by category, keyed by the short labels the list_reports enum
    ''' uses. For example, category " Sales" becomes "sales", matches the sales_reports group, and
    ''' lists its 9 keys with listed = 9. A blank category lists every group. An unrecognized
    ''' category produces no text, which is reported as a failure.
    ''' </summary>
    Friend Shared Function ListReports(category As String) As SilaAgentToolResult
        Dim categoryLabels As New Dictionary(Of String, String)(StringComparer.Ordinal) From {
            {"sales_reports", "sales"}, {"purchases_reports", "purchases"}, {"invoice_movement_types", "invoices"},
            {"inventory_reports", "inventory"}, {"item_reports", "items"}, {"receipt_reports", "receipts"},
            {"journal_reports", "journals"}, {"account_reports", "accounts"}
        }
        Dim cat As String = If(category, "").Trim().ToLowerInvariant()
        Dim sb As New StringBuilder()
        Dim listed As Integer = 0
        ' GroupBy keeps the order in which categories first appear in ReportCatalog, so output
        ' order follows the catalog.
        For Each grp In ReportCatalog.GroupBy(Function(e) e(1))
            ' A category without a short label falls back to its raw name, so it can still be
            ' matched and listed.
            Dim catKey As String = If(categoryLabels.ContainsKey(grp.Key), categoryLabels(grp.Key), grp.Key)
            If cat = "" OrElse cat = catKey Then
                sb.AppendLine(catKey & ":")
                listed += grp.Count()
                For Each r As String() In grp
                    sb.AppendLine("  " & r(0) & " = " & r(2))
                Next
            End If
        Next
        ' An empty builder can only mean no group matched, because each matched group appends at
        ' least its heading.
        If sb.Length = 0 Then Return SilaAgentToolResult.Fail("فئة غير معروفة.")
        Return SilaAgentToolResult.Text(sb.ToString().Trim(), listed)
    End Function

    ' ══ تقارير سيلا الجاهزة ════════════════════════════════════════════════

    Private Shared Function RunCatalogReport(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        ' The checks run in order: account reports first (these accept dimension filters), then
        ' the dimension-filter rejection, then web receipt routing, and last the generic wizard
        ' path. Moving the rejection loop above the accbal branch would block branch and currency
        ' on account balances.
        Dim key As String = SilaAgentText.Str(args, "report").ToLowerInvariant()
        ' On web turns the account statement bypasses the wizard entirely and is served by the
        ' financial-accounts statement reader with the raw arguments.
        If key = "accstmt" AndAlso SilaAssistantGateway.IsWebTurn Then
            Return SilaAiFinancialAccounts.Statement(ctx, args)
        End If
        ' On web turns the statement-with-items report is refused with an unverified result
        ' instead of running through the wizard.
        If key = "accstmtitems" AndAlso SilaAssistantGateway.IsWebTurn Then
            Return SilaAiFinancialReadPolicy.Unverified(
                "كشف الحساب مع تفاصيل الأصناف يحتاج ربط المستندات بالقراءة الأصلية نفسها؛ استخدم كشف الحساب المالي حالياً.")
        End If
        ' Account balances are served on every turn by the financial-accounts handler. The
        ' arguments are cloned before measure is set, so the caller's JObject is not mutated.
        If key = "accbal" Then
            Dim accountsArgs = DirectCast(args.DeepClone(), JObject)
            accountsArgs("measure") = "account_balances_all"
            Return SilaAiFinancialAccounts.Run(ctx, accountsArgs)
        End If
        ' cost_center is absent from this list because catalog reports accept it as a wizard slot;
        ' only its id form is rejected here.
        For Each unsupported In {"branch", "branch_id", "currency", "currency_id", "cost_center_id"}
            If SilaAgentText.Str(args, unsupported) <> "" Then
                Return SilaAiFinancialReadPolicy.Unverified(
                    "هذا الفلتر مدعوم في تقارير الحسابات فقط حالياً؛ لم يتم تجاهله: " & unsupported)
            End If
        Next
        ' On web turns a generic receipt request is narrowed using the user's own words.
        ' Normalized Arabic text containing a collection word selects rqabd, a payment word
        ' selects rpay, and otherwise a supplied account selects racc. With none of these, the key
        ' stays rmove.
        If key = "rmove" AndAlso SilaAssistantGateway.IsWebTurn Then
            Dim wants As String = VelratoCanonicalTerms.NormalizeArabic(If(ctx Is Nothing, "", ctx.UserText))
            If wants.Contains("قبض") OrElse wants.Contains("مقبوض") Then
                key = "rqabd"
            ElseIf wants.Contains("صرف") OrElse wants.Contains("دفع") OrElse wants.Contains("مدفوع") Then
                key = "rpay"
            ElseIf SilaAgentText.Str(args, "account") <> "" Then
                key = "racc"
            End If
        End If
        ' Receipt keys with only period and output arguments go straight to the catalog report
        ' executor in the web session, skipping the wizard plan.
        If SilaAssistantGateway.IsWebTurn Then
            Dim genericReceipt As JObject = GenericReceiptCatalogRequest(key, args)
            If genericReceipt IsNot Nothing Then
                Return SilaAiCatalogReports.Execute(ctx, VelratoAiEngine.TurnWebSession, genericReceipt)
            End If
        End If
        ' The catalog lookup is an exact, case-sensitive match on the lowercased key, so an
        ' unknown key fails here before any draft is built.
        Dim card As String() = ReportCatalog.FirstOrDefault(Function(e) e(0) = key)
        If card Is Nothing Then Return SilaAgentToolResult.Fail("مفتاح تقرير غير معروف: " & key)
        ' Reports that need an account or an item fail early with a specific message instead of
        ' running unfiltered.
        Dim needsAccount As Boolean = (key = "accstmt" OrElse key = "accstmtitems" OrElse key = "racc")
        Dim needsItem As Boolean = (key = "itemmove" OrElse key = "itemdetail")
        If needsAccount AndAlso SilaAgentText.Str(args, "account") = "" Then
            Return SilaAgentToolResult.Fail("هذا التقرير يحتاج account.")
        End If
        If needsItem AndAlso SilaAgentText.Str(args, "item") = "" Then
            Return SilaAgentToolResult.Fail("هذا التقرير يحتاج item.")
        End If

        ' The default period depends on the key. For example, accstmt defaults to this_year, smove
        ' to this_month, and itembal to all, unless the arguments give a period.
        Dim draft As New SilaReportWizardDraft() With {
            .CategoryKey = card(1), .OptionKey = key, .OptionLabel = card(2),
            .Stage = "run", .OriginalText = card(2), .DateRange = SilaAgentText.ResolvePeriod(args, DefaultPeriodFor(key, needsAccount))
        }
        ' The account is reduced to an exact account code when one resolves, so the wizard filters
        ' by number rather than by free text. The salesperson argument is stored under the
        ' wizard's mandob slot key.
        AddSlot(draft, "account", ExactAccountNumberOrText(SilaAgentText.Str(args, "account"), ctx))
        AddSlot(draft, "item", SilaAgentText.Str(args, "item"))
        AddSlot(draft, "store", SilaAgentText.Str(args, "store"))
        AddSlot(draft, "cost_center", SilaAgentText.Str(args, "cost_center"))
        AddSlot(draft, "mandob", SilaAgentText.Str(args, "salesperson"))

        ' A null plan from the wizard means the draft could not be turned into a query, and the
        ' call fails with a generic message.
        Dim plan As SilaQueryPlan = SilaReportWizardService.BuildDraftToQueryPlan(draft, ctx.LogContext)
        If plan Is Nothing Then Return SilaAgentToolResult.Fail("تعذر بناء التقرير.")
        Return ExecutePlanForAgent(ctx, plan, SilaAgentText.Str(args, "output"), card(2), key)
    End Function

    ''' <summary>
    ''' Returns a web catalog request only for rmove, rqabd and rpay, and only when every supplied
    ''' argument is one of report, period, from, to or output. Any other argument, such as account
    ''' or store, returns Nothing so the call falls back to the wizard path, which applies those
    ''' filters.
    ''' </summary>
    Friend Shared Function GenericReceiptCatalogRequest(key As String, args As JObject) As JObject
        If args Is Nothing OrElse Not (key = "rmove" OrElse key = "rqabd" OrElse key = "rpay") Then Return Nothing
        Dim catalogSlots = {"report", "period", "from", "to", "output"}
        If args.Properties().Any(Function(parameter) Not catalogSlots.Contains(parameter.Name)) Then Return Nothing
        Dim request = WebReportPdf(key, SilaAgentText.ResolvePeriod(args, DefaultPeriodFor(key, False)))
        If request Is Nothing Then Return Nothing
        ' Only an explicit output of "text" yields text; blank, auto and pdf all produce a pdf
        ' request.
        request("format") = If(SilaAgentText.Str(args, "output").Equals("text", StringComparison.OrdinalIgnoreCase),
                                "text", "pdf")
        Return request
    End Function

    '''<summary>يبني طلب تقرير PDF للويب من مفتاح التقرير والفترة.</summary>
    Friend Shared Function WebReportPdf(key As String, range As VelratoPlanDateRange) As JObject
        ' Maps an agent report key to a web report key plus its parameters. Keys without a web
        ' report return Nothing, which callers treat as "no web request". For example, rqabd for
        ' this month yields report_key receipt_movement with kind 8 and from/to dates.
        Dim reportKey As String = ""
        Dim parameters As New JObject()
        Dim periodSupported As Boolean = True
        Select Case If(key, "").ToLowerInvariant()
            Case "smove", "stotal", "sbycust"
                reportKey = "invoice_movement"
                parameters("kind") = "1"
            Case "pmove", "ptotal"
                reportKey = "invoice_movement"
                parameters("kind") = "2"
            Case "imove"
                reportKey = "invoice_movement"
                parameters("kind") = "0"
            Case "imsalesreturn"
                reportKey = "invoice_movement"
                parameters("kind") = "3"
            Case "impurchasereturn"
                reportKey = "invoice_movement"
                parameters("kind") = "4"
            Case "sprofit"
                reportKey = "invoice_profit"
            Case "invmove", "invmovegrp"
                reportKey = "stock_movement"
            Case "invvalue", "invbal"
                reportKey = "inventory_value"
                parameters("valuation") = "0"
                ' Inventory value and account balances are point-in-time reports, so no from/to
                ' dates are added to them.
                periodSupported = False
            Case "rmove"
                reportKey = "receipt_movement"
                parameters("kind") = "0"
            Case "rqabd"
                reportKey = "receipt_movement"
                parameters("kind") = "8"
            Case "rpay"
                reportKey = "receipt_movement"
                parameters("kind") = "9"
            Case "jmove", "jmovegrp"
                reportKey = "journal_movement"
            Case "accbal"
                reportKey = "account_balances"
                parameters("root") = "all"
                periodSupported = False
            Case Else
                Return Nothing
        End Select
        If periodSupported Then
            Dim selectedFrom As Date
            Dim selectedTo As Date
            ' The period is resolved to concrete dates, and both are formatted yyyy-MM-dd with the
            ' invariant culture so the string does not depend on the machine's locale.
            SilaAgentText.PeriodDates(range, selectedFrom, selectedTo, True)
            parameters("from") = selectedFrom.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
            parameters("to") = selectedTo.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        End If
        Return New JObject() From {{"report_key", reportKey}, {"params", parameters}}
    End Function

    ''' <summary>
    ''' Returns an account code when the text resolves exactly, otherwise the trimmed text. Blank or
    ''' null input returns an empty string without any lookup.
    ''' </summary>
    Friend Shared Function ExactAccountNumberOrText(accountText As String, ctx As SilaAgentToolContext) As String
        Dim accountText2 As String = If(accountText, "").Trim()
        If accountText2 = "" Then Return accountText2
        ' On web turns the text is first converted through the legacy account mapping. If that
        ' yields only digits, it is taken as a code and returned without a tree lookup.
        If SilaAssistantGateway.IsWebTurn Then
            accountText2 = SilaAgentCoreTools.AccountTextForLegacy(accountText2, ctx)
            If accountText2.All(AddressOf Char.IsDigit) Then
                Return accountText2
            End If
        End If
        ' A code is used only when resolution succeeded with an exact match mode and a non-blank
        ' code; partial or ambiguous matches keep the text, so the downstream resolver can offer
        ' choices.
        Dim resolved = SilaTreeResolver.Resolve(New VelratoEntityRef("account") With {.Text = accountText2},
                                                "account", If(ctx Is Nothing, Nothing, ctx.LogContext))
        If resolved IsNot Nothing AndAlso resolved.IsResolved AndAlso resolved.ResolvedEntity IsNot Nothing AndAlso
           String.Equals(resolved.ResolvedEntity.MatchMode, "exact", StringComparison.OrdinalIgnoreCase) AndAlso
           Not String.IsNullOrWhiteSpace(resolved.ResolvedEntity.Code) Then
            Return resolved.ResolvedEntity.Code
        End If
        Return accountText2
    End Function

    ''' <summary>
    ''' Measures the financial-accounts handler recognizes are served there first, with all
    ''' arguments including dimension filters. Everything else must come without dimension filters,
    ''' including cost_center.
    ''' </summary>
    Private Shared Function RunMetricAsync(ctx As SilaAgentToolContext, args As JObject) As Task(Of SilaAgentToolResult)
        Dim measure As String = SilaAgentText.Str(args, "measure").ToLowerInvariant()
        If SilaAiFinancialAccounts.HandlesMetric(measure) Then
            Return Task.FromResult(SilaAiFinancialAccounts.Run(ctx, args))
        End If
        For Each unsupported In {"branch", "branch_id", "currency", "currency_id", "cost_center", "cost_center_id"}
            If SilaAgentText.Str(args, unsupported) <> "" Then
                Return Task.FromResult(SilaAiFinancialReadPolicy.Unverified(
                    "فلتر البعد غير مدعوم لهذا المقياس؛ لم يتجاهله النظام: " & unsupported))
            End If
        Next
        Dim accountText As String = SilaAgentText.Str(args, "account")
        ' This converted account text is used only by the trial-balance branch below; RunMetric
        ' reads the raw account argument again itself.
        If accountText <> "" AndAlso SilaAssistantGateway.IsWebTurn Then
            accountText = SilaAgentCoreTools.AccountTextForLegacy(accountText, ctx)
        End If
        ' رصيد حساب واحد من ميزان المراجعة منذ بداية السنة المالية حتى اليوم.
        If measure = "account_balance" AndAlso accountText <> "" Then
            Dim tbArgs As New JObject(
                New JProperty("account", accountText), New JProperty("output", "text"))
            ' The trial balance is forced to text output. On success, a note is prepended telling
            ' the model which columns hold the closing balance.
            Dim tbResult = SilaAgentAccountingTools.TrialBalance(ctx, tbArgs)
            If tbResult.Succeeded Then
                tbResult.TextForModel =
                    "رصيد الحساب الحالي = الرصيد الختامي (ma2 مدين / da2 دائن) في الصف أدناه، " &
                    "من ميزان المراجعة من بداية السنة المالية حتى اليوم (يشمل رصيد أول المدة)." & vbLf &
                    tbResult.TextForModel
            End If
            Return Task.FromResult(tbResult)
        End If
        Return Task.FromResult(RunMetric(ctx, args))
    End Function

    ''' <summary>
    ''' Snapshot-style reports (item lists and balances, inventory value and balance, negative
    ''' stock, account balances) default to the whole period. Reports that need an account default
    ''' to this year, and all others to this month.
    ''' </summary>
    Private Shared Function DefaultPeriodFor(key As String, needsAccount As Boolean) As String
        Select Case key
            Case "itemlist", "itemdetail", "itembal", "invvalue", "invbal", "negstock", "accbal"
                Return "all"
            Case Else
                Return If(needsAccount, "this_year", "this_month")
        End Select
    End Function

    ''' <summary>
    ''' Builds a query plan from the metric definition instead of parsing user text. The synthesized
    ''' UserText is the definition's first synonym, or the measure name when there is none, followed
    ''' by any account, item and "مخزن" plus store.
    ''' </summary>
    Private Shared Function RunMetric(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        Dim measure As String = SilaAgentText.Str(args, "measure").ToLowerInvariant()
        Dim def As SilaMetricDefinition = VelratoBusinessMetricsCatalog.GetDefinition(measure)
        If def Is Nothing Then Return SilaAgentToolResult.Fail("مقياس غير معروف: " & measure)
        Dim accountText As String = SilaAgentText.Str(args, "account")
        Dim itemText As String = SilaAgentText.Str(args, "item")
        Dim storeText As String = SilaAgentText.Str(args, "store")
        Dim label As String = If(def.Synonyms IsNot Nothing AndAlso def.Synonyms.Length > 0, def.Synonyms(0), measure)
        Dim synthesizedText As String = label & If(accountText <> "", " " & accountText, "") &
            If(itemText <> "", " " & itemText, "") & If(storeText <> "", " مخزن " & storeText, "")

        Dim plan As New SilaQueryPlan() With {
            .UserText = synthesizedText, .IntentType = "query", .Domain = def.Domain, .Action = def.DefaultAction,
            .Measure = def.Name, .DetailLevel = def.DefaultDetailLevel, .Confidence = 0.97D
        }
        ' Only sales, sold, purchase and moving measures plus item_profitability get a period. For
        ' example, most_sold_items and overstock_slow_moving match here, while debtor_customers
        ' and inventory_value keep the plan's default range as current balances.
        If measure.Contains("sales") OrElse measure.Contains("sold") OrElse measure.Contains("purchase") OrElse
           measure.Contains("moving") OrElse measure = "item_profitability" Then
            plan.DateRange = SilaAgentText.ResolvePeriod(args, "this_month")
        End If
        If accountText <> "" Then plan.Entities.Account.Text = ExactAccountNumberOrText(accountText, ctx)
        If itemText <> "" Then plan.Entities.Item.Text = itemText
        If storeText <> "" Then plan.Entities.Store.Text = storeText
        ' A limit of zero or less leaves the plan's limit untouched; larger values are capped at
        ' 200, so a limit of 500 becomes 200.
        Dim limit As Long = SilaAgentText.Int(args, "limit", 0)
        If limit > 0 Then plan.Limit = CInt(Math.Min(limit, 200))

        ' An empty web report key is passed, so metric runs never queue a web PDF request on the
        ' ledger.
        Return ExecutePlanForAgent(ctx, plan, SilaAgentText.Str(args, "output"), label, "")
    End Function

    ''' <summary>
    ''' Wraps the core run so that, on web turns, the ledger's pending web PDF request is cleared in
    ''' Finally even when the core throws. Without this, a request built for one report could attach
    ''' to a later, unrelated call.
    ''' </summary>
    Friend Shared Function ExecutePlanForAgent(ctx As SilaAgentToolContext, plan As SilaQueryPlan,
                                               output As String, Optional title As String = "",
                                               Optional webReportKey As String = "") As SilaAgentToolResult
        Dim ledger As SilaAgentCommitments = If(SilaAssistantGateway.IsWebTurn, SilaAgentCommitments.Current, Nothing)
        Try
            Return ExecutePlanForAgentCore(ctx, plan, output, title, webReportKey, ledger)
        Finally
            If ledger IsNot Nothing Then ledger.NextReportPdf = Nothing
        End Try
    End Function

    Private Shared Function ExecutePlanForAgentCore(ctx As SilaAgentToolContext, plan As SilaQueryPlan,
                                                   output As String, title As String,
                                                   webReportKey As String, ledger As SilaAgentCommitments) As SilaAgentToolResult
        ' The caller's output choice becomes the plan preference (text, pdf, or auto for anything
        ' else), so the normalizer and enricher see it before it is overridden below.
        Dim resolvedOutput As String = If(output, "").Trim().ToLowerInvariant()
        plan.OutputPreference = If(resolvedOutput = "text" OrElse resolvedOutput = "pdf", resolvedOutput, "auto")
        Dim p As SilaQueryPlan = SilaQueryPlanNormalizer.Normalize(plan, ctx.LogContext)
        p = SilaBusinessRuleEnricher.Enrich(p, ctx.LogContext)
        ' The web PDF request is built from the enriched plan's date range, so it covers the same
        ' resolved period the report will actually use.
        If ledger IsNot Nothing AndAlso webReportKey <> "" Then
            ledger.NextReportPdf = WebReportPdf(webReportKey, p.DateRange)
        End If
        ' Authorization and execution always run with a pdf preference. Whether documents are kept
        ' depends on resolvedOutput and the capture method chosen below, not on this field.
        p.OutputPreference = "pdf"
        Dim reason As String = ""
        If Not SilaPermissionService.AuthorizePlan(ctx.ChatId, p, ctx.LogContext, reason) Then
            Return SilaAgentToolResult.Fail(If(String.IsNullOrWhiteSpace(reason), "لا يملك المستخدم صلاحية هذا التقرير.", reason))
        End If
        Dim data As List(Of DataTable) = Nothing
        ' Both capture paths fill data with the result tables; only an explicit pdf output keeps
        ' generated documents.
        Dim r As SilaProcessResult = If(resolvedOutput = "pdf",
            SilaAgentDataCapture.Run(Function() SilaAiOrchestrator.ExecutePlan(ctx.ChatId, p, ctx.LogContext), data),
            SilaAgentDataCapture.RunWithoutDocuments(Function() SilaAiOrchestrator.ExecutePlan(ctx.ChatId, p, ctx.LogContext), data))
        ' A successful result with no rows, no document path or documents and no message is turned
        ' into a plain "no data for this period or these conditions" text with a count of 0.
        If r IsNot Nothing AndAlso r.Succeeded AndAlso r.RowsCount = 0 AndAlso
           String.IsNullOrWhiteSpace(r.DocumentPath) AndAlso
           (r.Documents Is Nothing OrElse r.Documents.Count = 0) AndAlso String.IsNullOrWhiteSpace(r.MessageText) Then
            Return SilaAgentToolResult.Text("لا توجد بيانات لهذه الفترة أو الشروط.", 0)
        End If
        ' On web turns each returned table is registered on the ledger, but only for successful
        ' runs with captured data.
        If ledger IsNot Nothing AndAlso r IsNot Nothing AndAlso r.Succeeded AndAlso data IsNot Nothing Then
            For Each dataTable In data
                ledger.RegisterReportData(dataTable)
            Next
        End If
        Return SilaAgentToolResult.FromProcessResultWithData(r, data,
            If(String.IsNullOrWhiteSpace(title), "", "التقرير: " & title & vbLf) & "الفترة: " & DescribeRange(p.DateRange),
            resolvedOutput)
    End Function

    ''' <summary>
    ''' Returns "بدون فترة" when the range is null or both ends are blank. If only one end is set,
    ''' the other side is left empty in the "from إلى to" text.
    ''' </summary>
    Friend Shared Function DescribeRange(range As VelratoPlanDateRange) As String
        If range Is Nothing OrElse (String.IsNullOrWhiteSpace(range.From) AndAlso String.IsNullOrWhiteSpace(range.To)) Then Return "بدون فترة"
        Return range.From & " إلى " & range.To
    End Function

    ''' <summary>
    ''' Blank values add no slot. Filled values are trimmed and marked completed and not skipped, so
    ''' the wizard treats them as already answered and does not prompt for them.
    ''' </summary>
    Private Shared Sub AddSlot(draft As SilaReportWizardDraft, key As String, value As String)
        If String.IsNullOrWhiteSpace(value) Then Return
        draft.Slots.Add(New SilaReportWizardSlot() With {
            .SlotKey = key, .ValueText = value.Trim(), .Completed = True, .Skipped = False
        })
    End Sub
End Class
