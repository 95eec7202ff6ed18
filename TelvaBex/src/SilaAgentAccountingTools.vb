' Defines the accounting tools an agent can call: a trial balance, the financial statements, the
' final accounts, and a set of read-only analyses. Create builds each tool's descriptor with a
' JSON schema, permission or availability rules, and a handler. The handlers turn loosely typed
' JSON arguments into a date range and numeric ids for account, cost center, project, branch,
' item, store and currency. They read through report services and return text for the model,
' usually with a PDF for the user. Every handler other than TrialBalance first captures a report
' studio context and calls SilaAgentFinancialReadBridge.DemandSession after its read. A resolution
' failure returns a Fail result with an Arabic message before any report is read, while
' NativeAnalysisChoice throws instead.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' Holds only Shared members, so tools are built and run without any instance state; the
''' descriptors keep references to the handlers below.
''' </summary>
Public NotInheritable Class SilaAgentAccountingTools
    ''' <summary>
    ''' The private constructor stops callers from creating an instance of this static holder.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns a new list on each call with four descriptors in fixed order: trial_balance,
    ''' financial_statements, final_accounts, accounting_analysis. The property names declared in
    ''' each schema are the same keys the handlers read back with SilaAgentText.Str, Int and Bool,
    ''' so renaming one side alone leaves that argument unread.
    ''' </summary>
    Public Shared Function Create() As List(Of SilaAgentTool)
        Dim tools As New List(Of SilaAgentTool)()

        ' Filter properties of the trial balance; the last argument of Prop is an allowed-value
        ' list, Nothing meaning free text. Only output is restricted, to text or pdf.
        Dim tbProps = New List(Of JProperty) From {
            SilaAgentText.Prop("account", "string", "حساب رئيسي لعرض فرعه فقط (اختياري).", Nothing),
            SilaAgentText.Prop("cost_center", "string", "مركز تكلفة (اختياري).", Nothing),
            SilaAgentText.Prop("project", "string", "اسم المشروع (عند تفعيل المشاريع).", Nothing),
            SilaAgentText.Prop("branch", "string", "اسم الفرع (عند تفعيل الفروع).", Nothing),
            SilaAgentText.Prop("collapse_subledger", "boolean", "طيّ الحسابات التحليلية تحت الحساب الإجمالي (عند تفعيل الحساب التحليلي).", Nothing),
            SilaAgentText.Prop("output", "string", "text ملخص للنموذج، pdf ملف للمستخدم.", New String() {"text", "pdf"})
        }
        ' The shared period properties are appended after the filters; TrialBalance reads period,
        ' from, to and period_text from the same argument object.
        tbProps.AddRange(SilaAgentText.PeriodProps())
        ' The handler runs synchronously and is wrapped in Task.FromResult to match the
        ' asynchronous Handler signature used by the final_accounts and accounting_analysis
        ' descriptors.
        tools.Add(New SilaAgentTool With {
            .Name = "trial_balance",
            .Description = "ميزان المراجعة بنفس خدمة شاشة ميزان المراجعة: رصيد أول المدة، حركة الفترة مدين/دائن، الرصيد الختامي لكل حساب، مع مجاميع وفحص التوازن. يدعم مركز التكلفة والمشروع والفرع وطي الحسابات التحليلية. الفترة الافتراضية من بداية السنة المالية حتى اليوم.",
            .Schema = SilaAgentText.ObjectSchema(tbProps),
            .PermissionGroup = "trial_balance",
            .Handler = Function(ctx, args) Task.FromResult(TrialBalance(ctx, args))
        })

        ' Access here depends on AnyPermission and on IsAvailable, which wraps the FinancialSheets
        ' scope check in SafeBool. The statement value periods, or a missing period_id, makes the
        ' handler return the list of defined periods instead of a statement.
        tools.Add(New SilaAgentTool With {
            .Name = "financial_statements",
            .Description = "القوائم المالية حسب المعايير الدولية (قراءة فقط، بلا إعداد أو اعتماد): position المركز المالي، income الربح أو الخسارة والدخل الشامل، equity التغيرات في حقوق الملكية، cashflow التدفقات النقدية، notes الإيضاحات، diagnostics تشخيص ومطابقة. بدون period_id ترجع قائمة الفترات المالية المعرفة لتختار منها.",
            .Schema = SilaAgentText.ObjectSchema(New List(Of JProperty) From {
                SilaAgentText.Prop("statement", "string", "القائمة المطلوبة.", New String() {"position", "income", "equity", "cashflow", "notes", "diagnostics", "periods"}),
                SilaAgentText.Prop("period_id", "integer", "رقم الفترة المالية من قائمة الفترات.", Nothing),
                SilaAgentText.Prop("output", "string", "text أو pdf.", New String() {"text", "pdf"})
            }, "statement"),
            .AnyPermission = {"BarFinancialStatements"},
            .IsAvailable = Function(ctx) SilaAgentCoreTools.SafeBool(Function() VelratoModuleAccessService.ScopeAvailable("FinancialSheets")),
            .Handler = Function(ctx, args) Task.FromResult(FinancialStatements(ctx, args))
        })

        ' Each report value maps to a separate permission key in FinalAccountsAsync; a value
        ' outside the four listed is rejected there before any read.
        Dim finalProps = New List(Of JProperty) From {
            SilaAgentText.Prop("report", "string", "trading حساب المتاجرة، profit_loss الأرباح والخسائر، balance_sheet الميزانية العمومية، income_summary ملخص الدخل.", New String() {"trading", "profit_loss", "balance_sheet", "income_summary"}),
            SilaAgentText.Prop("cost_center", "string", "مركز تكلفة (اختياري).", Nothing),
            SilaAgentText.Prop("project", "string", "المشروع (اختياري).", Nothing),
            SilaAgentText.Prop("branch", "string", "الفرع ضمن صلاحيات المستخدم (اختياري).", Nothing)
        }
        finalProps.AddRange(SilaAgentText.PeriodProps())
        ' The handler is the async method itself, so no Task.FromResult wrapper is needed.
        tools.Add(New SilaAgentTool With {
            .Name = "final_accounts",
            .Description = "الحسابات الختامية التقليدية في سيلا (PDF): حساب المتاجرة، الأرباح والخسائر، الميزانية، ملخص الدخل.",
            .Schema = SilaAgentText.ObjectSchema(finalProps, "report"),
            .PermissionGroup = "final_report",
            .Handler = AddressOf FinalAccountsAsync
        })

        ' The analysis enum holds seven values that AnalysisAsync dispatches on. The item and
        ' store properties are accepted only by the two inventory analyses, and the currency
        ' property is rejected by cost_centers and both inventory analyses.
        Dim analysisProps = New List(Of JProperty) From {
            SilaAgentText.Prop("analysis", "string", "cost_centers ربحية ومقارنة مراكز التكلفة، sales_vs_revenue مقارنة إجمالي فواتير البيع والمرتجع مع حركة حساب يختاره المستخدم؛ الفرق ليس حكمًا بخطأ ترحيل، inventory_vs_account مطابقة تكلفة البيع والمرتجع المحفوظة مع طرف المخزون المثبت تاريخيًا في قيدهما، وليست مطابقة الرصيد الختامي، journal_review تحليل حركة القيود والمخاطر، inventory_review تحليل حركة المخزون، inactive_accounts حسابات بلا حركة، account_risk مراجعة الأرصدة والحركة الأصلية لحساب؛ لا يصدر تقييمًا ائتمانيًا.", New String() {"cost_centers", "sales_vs_revenue", "inventory_vs_account", "journal_review", "inventory_review", "inactive_accounts", "account_risk"}),
            SilaAgentText.Prop("item", "string", "الصنف لتحليل حركة المخزون (اختياري).", Nothing),
            SilaAgentText.Prop("store", "string", "المخزن لتحليل حركة المخزون (اختياري).", Nothing),
            SilaAgentText.Prop("account", "string", "حساب محدد إلزامي لمقارنة المبيعات؛ اختياري لتحليل القيود ومراجعة الحساب والحسابات بلا حركة. مطابقة تكلفة البيع لا تقبل اختيار حساب.", Nothing),
            SilaAgentText.Prop("cost_center", "string", "مركز تكلفة للتقرير المطلوب عند دعمه لهذا الاختيار (اختياري).", Nothing),
            SilaAgentText.Prop("second_cost_center", "string", "مركز ثانٍ للمقارنة مع المركز المحدد (اختياري).", Nothing),
            SilaAgentText.Prop("project", "string", "المشروع للتقرير المطلوب عند دعمه لهذا الاختيار (اختياري).", Nothing),
            SilaAgentText.Prop("branch", "string", "الفرع للتقرير المطلوب عند دعمه لهذا الاختيار (اختياري).", Nothing),
            SilaAgentText.Prop("currency", "string", "عملة القيود أو مراجعة الحسابات أو مقارنة المبيعات عند دعمها؛ في مقارنة المبيعات الفراغ يعني القيم المحفوظة بعملة الشركة الأساسية، والعملة المحددة تعني قيمها المحفوظة دون إعادة تحويل. مطابقة تكلفة البيع لا تقبل اختيار عملة.", Nothing)
        }
        analysisProps.AddRange(SilaAgentText.PeriodProps())
        ' Unlike the other three descriptors, this one sets no PermissionGroup, AnyPermission or
        ' IsAvailable.
        tools.Add(New SilaAgentTool With {
            .Name = "accounting_analysis",
            .Description = "تحليلات محاسبية للقراءة فقط من مصادر سيلا الأصلية؛ تعرض الحركة والمقارنات وأسباب عدم اكتمال التحقق ضمن النطاق المعلن لكل تحليل.",
            .Schema = SilaAgentText.ObjectSchema(analysisProps, "analysis"),
            .Handler = AddressOf AnalysisAsync
        })
        Return tools
    End Function

    ''' <summary>
    ''' Builds the trial balance in a fixed order: period, account, cost center, project, branch,
    ''' native read, optional subledger collapse, totals, header, then text or PDF. Each dimension
    ''' that is named but cannot be resolved ends the call with Fail before the read.
    ''' </summary>
    Friend Shared Function TrialBalance(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        Dim cn As String = ctx.ConnectionString
        Dim fromDate As Date, toDate As Date
        ' Resolves the requested period into fromDate and toDate, with this_year as the fallback
        ' keyword.
        SilaAgentText.PeriodDates(SilaAgentText.ResolvePeriod(args, "this_year"), fromDate, toDate, True)
        ' When none of period, from or period_text is given, the dates are computed again from the
        ' default span. This replaces the "this_year" result of the line above. A lone "to" then
        ' ends that span.
        If SilaAgentText.Str(args, "period") = "" AndAlso
           SilaAgentText.Str(args, "from") = "" AndAlso SilaAgentText.Str(args, "period_text") = "" Then
            SilaAgentText.PeriodDates(New VelratoPlanDateRange() With {.To = SilaAgentText.Str(args, "to")}, fromDate, toDate, True)
        End If

        ' Stays 0 when no account is named; the 0 is passed as the string "0" in tree_id to the
        ' read bridge.
        Dim treeId As Long = 0
        Dim accText = SilaAgentText.Str(args, "account")
        ' On web turns the account text is passed through AccountTextForLegacy before it is
        ' resolved, so the resolver sees the converted text rather than the user's text.
        If accText <> "" AndAlso SilaAssistantGateway.IsWebTurn Then accText = SilaAgentCoreTools.AccountTextForLegacy(accText, ctx)
        If accText <> "" Then
            Dim accRes = SilaTreeResolver.Resolve(New VelratoEntityRef("account") With {.Text = accText}, "account", ctx.LogContext)
            ' A null result and an unresolved result both fail with a hint to run find_account
            ' first and retry with the full name.
            If accRes Is Nothing OrElse Not accRes.IsResolved Then
                Return SilaAgentToolResult.Fail("الحساب غير محدد بدقة. استعمل find_account أولًا ثم أعد بالاسم الكامل.")
            End If
            ' Id is read through .Value, so a resolved entity is expected to carry an id.
            treeId = accRes.ResolvedEntity.Id.Value
        End If

        ' Stays 0 when no cost center is given, unless the session rule below replaces it.
        Dim treeCostId As Long = 0
        Dim costText = SilaAgentText.Str(args, "cost_center")
        If costText <> "" Then
            Dim costRes = VelratoCostCenterResolver.Resolve(New VelratoEntityRef("cost_center") With {.Text = costText}, ctx.LogContext)
            If costRes Is Nothing OrElse Not costRes.IsResolved Then
                Return SilaAgentToolResult.Fail("مركز التكلفة غير محدد بدقة.")
            End If
            treeCostId = costRes.ResolvedEntity.Id.Value
        End If
        ' This runs when the session's ChangeTreeCost security value is 0. The session's own cost
        ' center then scopes the balance. An explicit cost_center does not skip this step.
        If SilaTelegramAuthService.GetSecurityValue(ctx.Session, "ChangeTreeCost", 1) = 0 AndAlso ctx.Session.TreeCostID > 0 Then
            ' This assignment runs after the explicit cost center was resolved and overwrites it.
            ' GetSecurityValue falls back to 1 when the value is absent, so only an explicit 0
            ' forces the session cost center.
            treeCostId = ctx.Session.TreeCostID
        End If

        Dim projectId As Long = 0
        Dim projectText = SilaAgentText.Str(args, "project")
        ' A project name is checked in two steps: the projects feature must be enabled, then
        ' ResolveProjectId must return a positive id.
        If projectText <> "" Then
            If Not SilaAgentCoreTools.SafeBool(Function() VelratoProjectSettings.IsEnabled()) Then
                Return SilaAgentToolResult.Fail("نظام المشاريع غير مفعل في هذه الشركة.")
            End If
            projectId = VelratoAgentDimensionTools.ResolveProjectId(cn, projectText)
            If projectId <= 0 Then
                Return SilaAgentToolResult.Fail("لم أجد مشروعًا بهذا الاسم. استعمل list_projects.")
            End If
        End If

        Dim fromBranch As Long = 0, toBranch As Long = 0, branchError As String = ""
        ' ResolveBranchScope fills a from and to branch plus an error text, and returns False with
        ' branchError set when the branch cannot be used. Only fromBranch is passed on, as
        ' branch_id.
        If Not VelratoAgentDimensionTools.ResolveBranchScope(ctx, SilaAgentText.Str(args, "branch"), fromBranch, toBranch, branchError) Then
            Return SilaAgentToolResult.Fail(branchError)
        End If

        ' All parameters are strings formatted with the invariant culture, with dates as
        ' yyyy-MM-dd, so the values do not depend on the thread's culture. The returned table is
        ' expected to carry the TreeNum, TreeName, ma1, da1, ma, da, ma2 and da2 columns read
        ' below.
        Dim result = SilaAgentFinancialReadBridge.Read(ctx, "trial_balance", New JObject From {
            {"from", fromDate.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)},
            {"to", toDate.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)},
            {"tree_id", treeId.ToString(System.Globalization.CultureInfo.InvariantCulture)},
            {"tree_cost_id", treeCostId.ToString(System.Globalization.CultureInfo.InvariantCulture)},
            {"project_id", projectId.ToString(System.Globalization.CultureInfo.InvariantCulture)},
            {"branch_id", fromBranch.ToString(System.Globalization.CultureInfo.InvariantCulture)}
        })

        Dim collapsed As Boolean = False
        ' Collapsing needs both the collapse_subledger argument and the subledger feature to be
        ' enabled; otherwise the table stays as read.
        If SilaAgentText.Bool(args, "collapse_subledger", False) AndAlso SilaAgentCoreTools.SafeBool(Function() SilaSubLedgerSettings.IsEnabled()) Then
            ' If collapsing throws, result keeps the table returned by the read and collapsed
            ' stays False, so the header carries no collapsed note.
            Try
                result = SilaSubLedgerReportService.CollapseTrialBalance(result, cn, SilaSubLedgerControlService.LoadControls(cn),
                                                                         SilaSubLedgerControlService.ChartMode())
                collapsed = True
            Catch ex As Exception
            End Try
        End If

        ' The six sums pair up as debit and credit of the opening balance (ma1, da1), the period
        ' movement (ma, da) and the closing balance (ma2, da2).
        Dim t1 As Decimal
        Dim t2 As Decimal
        Dim t3 As Decimal
        Dim t4 As Decimal
        Dim t5 As Decimal
        Dim t6 As Decimal
        ' ToDec turns null, DBNull and text that cannot be parsed into 0, so a bad cell adds
        ' nothing to the sums.
        For Each row As DataRow In result.Rows
            t1 += ToDec(row("ma1"))
            t2 += ToDec(row("da1"))
            t3 += ToDec(row("ma"))
            t4 += ToDec(row("da"))
            t5 += ToDec(row("ma2"))
            t6 += ToDec(row("da2"))
        Next

        Dim header As New System.Text.StringBuilder()
        ' The collapsed note is appended only when the collapse step succeeded.
        header.AppendLine("ميزان المراجعة من " & fromDate.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture) & " إلى " & toDate.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture) & If(collapsed, " (الحسابات التحليلية مطوية)", ""))
        header.AppendLine("عدد الحسابات: " & result.Rows.Count.ToString(System.Globalization.CultureInfo.InvariantCulture))
        header.AppendLine("أول المدة: مدين " & Fmt(t1) & " / دائن " & Fmt(t2))
        ' The movement is shown as balanced when debit and credit differ by less than 0.01.
        ' Example: t3 = 1000.004 and t4 = 1000 give a difference of 0.004, so it is balanced; t3 =
        ' 1000.5 and t4 = 1000 append the difference 0.5.
        header.AppendLine("حركة الفترة: مدين " & Fmt(t3) & " / دائن " & Fmt(t4) & If(Math.Abs(t3 - t4) < 0.01D, " (متوازنة)", " — فرق " & Fmt(t3 - t4)))
        header.AppendLine("الرصيد الختامي: مدين " & Fmt(t5) & " / دائن " & Fmt(t6) & If(Math.Abs(t5 - t6) < 0.01D, " (متوازن)", " — فرق " & Fmt(t5 - t6)))

        ' The view copies only the eight shown columns and forces the amounts to Decimal through
        ' ToDec. The PDF and model text therefore do not depend on the column types of the read
        ' result.
        Dim view As New DataTable()
        view.Columns.Add("TreeNum", GetType(String))
        view.Columns.Add("TreeName", GetType(String))
        view.Columns.Add("ma1", GetType(Decimal))
        view.Columns.Add("da1", GetType(Decimal))
        view.Columns.Add("ma", GetType(Decimal))
        view.Columns.Add("da", GetType(Decimal))
        view.Columns.Add("ma2", GetType(Decimal))
        view.Columns.Add("da2", GetType(Decimal))
        For Each r As DataRow In result.Rows
            view.Rows.Add(Convert.ToString(r("TreeNum"), System.Globalization.CultureInfo.InvariantCulture),
                Convert.ToString(r("TreeName"), System.Globalization.CultureInfo.InvariantCulture),
                ToDec(r("ma1")), ToDec(r("da1")), ToDec(r("ma")), ToDec(r("da")), ToDec(r("ma2")), ToDec(r("da2")))
        Next

        Dim output = SilaAgentText.Str(args, "output").ToLowerInvariant()
        ' A PDF is produced when the caller asks for one, or on its own when the balance has more
        ' than 40 accounts. Example: 41 rows with output text still go out as a PDF.
        Dim usePdf = (output = "pdf") OrElse view.Rows.Count > 40
        Dim toolResult As New SilaAgentToolResult() With {.RowCount = view.Rows.Count}

        ' An empty view never produces a PDF, even when pdf was requested; it falls through to the
        ' text branch.
        If usePdf AndAlso view.Rows.Count > 0 Then
            ' The PDF subtitle is the first header line, which holds the title and dates, taken by
            ' splitting on the line feed. The dictionary supplies the Arabic column captions.
            Dim pdf = SilaAgentText.TableToPdf("ميزان المراجعة", header.ToString().Split(CChar(vbLf))(0), view, New Dictionary(Of String, String) From {
                {"TreeNum", "رقم الحساب"}, {"TreeName", "اسم الحساب"}, {"ma1", "أول المدة مدين"}, {"da1", "أول المدة دائن"},
                {"ma", "حركة مدين"}, {"da", "حركة دائن"}, {"ma2", "الرصيد مدين"}, {"da2", "الرصيد دائن"}
            }, 5000, ctx.LogContext)
            toolResult.UserFacing = SilaAgentText.PdfResult(pdf, "ميزان المراجعة", view.Rows.Count)
            ' The full balance goes to the user as a PDF. The model gets the totals header plus
            ' only the 15 accounts with the largest closing balances, chosen by TopByActivity.
            toolResult.TextForModel = header.ToString() & "[أُرسل الميزان كاملًا PDF للمستخدم]" & vbLf &
                SilaAgentText.TableForModel(TopByActivity(view, 15), 15, 2000)
        Else
            ' In the text path the model receives the header and the table with the limits 40 and
            ' 4000.
            toolResult.TextForModel = header.ToString() & SilaAgentText.TableForModel(view, 40, 4000)
        End If
        Return toolResult
    End Function

    ''' <summary>
    ''' Orders rows by the absolute difference between closing debit (ma2) and closing credit (da2),
    ''' largest first, and keeps the first count rows. Clone copies only the schema, so ImportRow
    ''' fills an empty table of the same shape. Example: closing balances of 500/0, 0/800 and
    ''' 100/100 score 500, 800 and 0, giving the order 800, 500, 0. Ties keep their original order,
    ''' because the query's ordering is stable.
    ''' </summary>
    Private Shared Function TopByActivity(view As DataTable, count As Integer) As DataTable
        Dim top As DataTable = view.Clone()
        For Each r As DataRow In (From row As DataRow In view.Rows Order By Math.Abs(ToDec(row("ma2")) - ToDec(row("da2"))) Descending).Take(count)
            top.ImportRow(r)
        Next
        Return top
    End Function

    ''' <summary>
    ''' Reads one statement from the financial statements package of a chosen period, or lists the
    ''' defined periods when no period is chosen.
    ''' </summary>
    Private Shared Function FinancialStatements(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        Dim studio = SilaAgentFinancialReadBridge.CaptureContext(ctx)
        Dim periodId As Long = SilaAgentText.Int(args, "period_id", 0L)
        Dim statement = SilaAgentText.Str(args, "statement").ToLowerInvariant()
        ' A missing or non-positive period_id has the same effect as asking for periods, whatever
        ' statement was requested.
        If statement = "periods" OrElse periodId <= 0 Then
            Dim periods = SilaNativeFinancialStatementsRead.Periods(studio)
            ' DemandSession is called once the periods are read and before either return.
            SilaAgentFinancialReadBridge.DemandSession(ctx, studio)
            If periods.Rows.Count = 0 Then
                Return SilaAgentToolResult.Text("لا توجد فترات مالية معرفة. تُعرّف من شاشة القوائم المالية.", 0)
            End If
            Return SilaAgentToolResult.Text("الفترات المالية المتاحة (اختر period_id):" & vbLf & SilaAgentText.TableForModel(periods, 20, 2500), periods.Rows.Count)
        End If

        ' Package returns a pair: Item1 is the request, with the period name and dates used in the
        ' header; Item2 holds the package and its scope label.
        Dim packageRead = SilaNativeFinancialStatementsRead.Package(studio, periodId, 0L)
        Dim packageRequest = packageRead.Item1
        Dim package = packageRead.Item2.Package
        Dim statementTable As DataTable = Nothing
        Dim statementTitle As String = ""
        ' Each known statement name picks one table from the package and a matching Arabic title.
        ' Any other name fails, after the package has already been read.
        Select Case statement
            Case "position"
                statementTable = package.FinancialPosition : statementTitle = "قائمة المركز المالي"
            Case "income"
                statementTable = package.ProfitLossAndOci : statementTitle = "قائمة الربح أو الخسارة والدخل الشامل"
            Case "equity"
                statementTable = package.ChangesInEquity : statementTitle = "قائمة التغيرات في حقوق الملكية"
            Case "cashflow"
                statementTable = package.CashFlows : statementTitle = "قائمة التدفقات النقدية"
            Case "notes"
                statementTable = package.Notes : statementTitle = "الإيضاحات"
            Case "diagnostics"
                statementTable = package.Diagnostics : statementTitle = "تشخيص ومطابقة القوائم"
            Case Else
                Return SilaAgentToolResult.Fail("قائمة غير معروفة.")
        End Select

        Dim header As String = statementTitle & " — " & packageRequest.PeriodName &
            " (" & packageRequest.FromDate.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture) &
            " إلى " & packageRequest.ToDate.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture) & ")"
        header &= " — " & packageRead.Item2.ScopeLabel
        ' A non-blank validation message from the package is added as a second header line. It
        ' reaches the model text but not the PDF subtitle, which uses only the first line.
        If Not String.IsNullOrWhiteSpace(package.ValidationMessage) Then
            header &= vbLf & "ملاحظة التحقق: " & package.ValidationMessage
        End If

        ' RowCount is 0 when the chosen statement table is Nothing.
        Dim result As New SilaAgentToolResult() With {.RowCount = If(statementTable Is Nothing, 0, statementTable.Rows.Count)}
        ' Unlike the trial balance, a PDF is made only on an explicit pdf request and only for a
        ' non-empty table; there is no row-count threshold.
        If SilaAgentText.Str(args, "output").ToLowerInvariant() = "pdf" AndAlso statementTable IsNot Nothing AndAlso statementTable.Rows.Count > 0 Then
            Dim pdf = SilaAgentText.TableToPdf(statementTitle, header.Split(CChar(vbLf))(0), statementTable, Nothing, 3000, ctx.LogContext)
            result.UserFacing = SilaAgentText.PdfResult(pdf, statementTitle, statementTable.Rows.Count)
            result.TextForModel = header & vbLf & "[أُرسلت القائمة PDF]" & vbLf & SilaAgentText.TableForModel(statementTable, 25, 2500)
        Else
            result.TextForModel = header & vbLf & SilaAgentText.TableForModel(statementTable, 60, 5000)
        End If
        ' DemandSession runs again after the result is built and before it is returned.
        SilaAgentFinancialReadBridge.DemandSession(ctx, studio)
        Return result
    End Function

    ''' <summary>
    ''' Reviews journal movements for a period and scope. The result always includes a PDF and a
    ''' text table, or a plain message when nothing matches.
    ''' </summary>
    Private Shared Function NativeJournalAnalysis(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        ' A second cost center is rejected before any context is captured or dimension resolved.
        If SilaAgentText.Str(args, "second_cost_center") <> "" Then
            Return SilaAgentToolResult.Fail("تحليل القيود يقبل مركز تكلفة واحدًا في كل تقرير.")
        End If

        Dim studio = SilaAgentFinancialReadBridge.CaptureContext(ctx)
        Dim fromDate As Date, toDate As Date
        ' The period defaults to this_year, as in every handler in this file.
        SilaAgentText.PeriodDates(SilaAgentText.ResolvePeriod(args, "this_year"), fromDate, toDate, True)
        ' Each NativeAnalysisChoice gives 0 for blank text and throws when the text matches
        ' anything other than exactly one choice; these exceptions are not caught here.
        Dim treeId = NativeAnalysisChoice(studio, "tree_id", SilaAgentText.Str(args, "account"))
        Dim treeCostId = NativeAnalysisChoice(studio, "tree_cost_id", SilaAgentText.Str(args, "cost_center"))
        Dim projectId = NativeAnalysisChoice(studio, "project_id", SilaAgentText.Str(args, "project"))
        Dim currencyId = NativeAnalysisChoice(studio, "currency_id", SilaAgentText.Str(args, "currency"))
        Dim fromBranch As Long = 0, toBranch As Long = 0, branchError As String = ""
        If Not VelratoAgentDimensionTools.ResolveBranchScope(ctx, SilaAgentText.Str(args, "branch"), fromBranch, toBranch, branchError) Then
            Return SilaAgentToolResult.Fail(branchError)
        End If

        ' Only fromBranch is passed to the read, together with the context's cancellation token.
        Dim result = SilaNativeJournalAnalysis.Read(studio, fromDate, toDate, treeId, treeCostId, projectId, fromBranch, currencyId, ctx.CancellationToken)
        SilaAgentFinancialReadBridge.DemandSession(ctx, studio)
        ' An empty table returns a plain message with no PDF.
        If result.Rows.Count = 0 Then
            Return SilaAgentToolResult.Text("لا توجد حركات قيود متاحة ضمن الاختيارات والفترة المحددة.", 0)
        End If

        Dim title = "تحليل حركة القيود"
        ' The scope label comes from the result's ExtendedProperties, as described by the read.
        Dim meta = fromDate.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture) & " إلى " & toDate.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture) &
            " — " & Convert.ToString(result.ExtendedProperties("ScopeLabel"), System.Globalization.CultureInfo.InvariantCulture)
        ' The same limitation text goes into both the PDF subtitle and the model text.
        Dim balanceLimitations = "المبالغ لحركات النطاق المحدد والمتاحة للعرض. فرق القيد يظهر فقط عند اكتمال جميع أطرافه بعملة الشركة الأساسية. فحص التوازن يستعمل حد 0.001 الأصلي؛ غياب البيان ملاحظة للمراجعة ولا يثبت وجود خطأ."
        Dim map As New Dictionary(Of String, String) From {
            {"DocumentNo", "رقم المستند"}, {"DocumentDate", "التاريخ"}, {"JournalNote", "البيان"},
            {"SelectedLineCount", "عدد الحركات المحددة"}, {"SelectedDebit", "مدين"}, {"SelectedCredit", "دائن"},
            {"CurrencyName", "العملة"}, {"JournalDifference", "فرق القيد الكامل"}, {"BalanceStatus", "فحص التوازن"}, {"MissingNote", "بيان فارغ"}
        }
        ' The PDF uses the table's own row count in the position where TrialBalance passes 5000.
        Dim pdf = SilaAgentText.TableToPdf(title, meta & vbCrLf & balanceLimitations, result, map, result.Rows.Count, ctx.LogContext)
        ' DemandSession is called again after the PDF is built.
        SilaAgentFinancialReadBridge.DemandSession(ctx, studio)
        Return New SilaAgentToolResult() With {
            .RowCount = result.Rows.Count,
            .UserFacing = SilaAgentText.PdfResult(pdf, title, result.Rows.Count),
            .TextForModel = title & vbLf & meta & vbLf & balanceLimitations & vbLf & SilaAgentText.TableForModel(result, 60, 9000)
        }
    End Function

    ''' <summary>
    ''' Lists the child accounts of a parent account that have no posted movement in the period and
    ''' scope.
    ''' </summary>
    Private Shared Function NativeInactiveAnalysis(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        ' Requires the parent account and allows only one cost center; both checks fail before any
        ' context is captured.
        If SilaAgentText.Str(args, "account") = "" Then
            Return SilaAgentToolResult.Fail("حدد الحساب الأب المطلوب، مثل حساب العملاء.")
        End If
        If SilaAgentText.Str(args, "second_cost_center") <> "" Then
            Return SilaAgentToolResult.Fail("اختر مركز تكلفة واحدًا لهذا التقرير.")
        End If

        Dim studio = SilaAgentFinancialReadBridge.CaptureContext(ctx)
        Dim fromDate As Date, toDate As Date
        SilaAgentText.PeriodDates(SilaAgentText.ResolvePeriod(args, "this_year"), fromDate, toDate, True)
        Dim parentId = NativeAnalysisChoice(studio, "tree_id", SilaAgentText.Str(args, "account"))
        ' The cost center is a nullable Long here: Nothing when none is named, instead of the 0
        ' that the other handlers pass.
        Dim treeCostId As Long? = Nothing
        If SilaAgentText.Str(args, "cost_center") <> "" Then treeCostId = NativeAnalysisChoice(studio, "tree_cost_id", SilaAgentText.Str(args, "cost_center"))
        Dim projectId = NativeAnalysisChoice(studio, "project_id", SilaAgentText.Str(args, "project"))
        Dim currencyId = NativeAnalysisChoice(studio, "currency_id", SilaAgentText.Str(args, "currency"))
        Dim fromBranch As Long = 0, toBranch As Long = 0, branchError As String = ""
        If Not VelratoAgentDimensionTools.ResolveBranchScope(ctx, SilaAgentText.Str(args, "branch"), fromBranch, toBranch, branchError) Then
            Return SilaAgentToolResult.Fail(branchError)
        End If

        ' The parent id from NativeAnalysisChoice is the first filter argument; a blank account
        ' cannot reach here because of the first check.
        Dim result = SilaNativeInactiveAccounts.Read(studio, parentId, fromDate, toDate, treeCostId, projectId, fromBranch, currencyId, ctx.CancellationToken)
        SilaAgentFinancialReadBridge.DemandSession(ctx, studio)

        Dim title = "الحسابات التابعة بلا حركة"
        ' The meta line reads ParentName, ScopeLabel and CurrencyName from the result's
        ' ExtendedProperties with CStr. It is built before the empty check, so these properties
        ' are read even when there are no rows.
        Dim meta = CStr(result.ExtendedProperties("ParentName")) & " — " & fromDate.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture) &
            " إلى " & toDate.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture) &
            " — " & CStr(result.ExtendedProperties("ScopeLabel")) &
            " — " & CStr(result.ExtendedProperties("CurrencyName"))
        Dim scopeLimitation = "الحسابات التحليلية التابعة التي لا توجد لها حركة مرحلة في النطاق المحدد. آخر حركة قبل الفترة تخص النطاق نفسه. الحساب ذو الحركات المتقابلة لا يُعد بلا حركة ولو كان رصيده صفرًا. لا يتضمن هذا التقرير أرصدة الحسابات."
        ' No rows covers two cases the message names: no inactive accounts in scope, or no child
        ' accounts visible at all.
        If result.Rows.Count = 0 Then
            Return SilaAgentToolResult.Text("لا توجد حسابات تحليلية بلا حركة ضمن الاختيارات المحددة، أو لا توجد حسابات تابعة متاحة للعرض.", 0)
        End If

        Dim map As New Dictionary(Of String, String) From {
            {"TreeNum", "رقم الحساب"}, {"TreeName", "الحساب"}, {"ParentName", "الحساب الأب"},
            {"LastMovementBeforePeriod", "آخر حركة قبل الفترة"}, {"PeriodMovementCount", "عدد الحركات في الفترة"}
        }
        Dim pdf = SilaAgentText.TableToPdf(title, meta & vbCrLf & scopeLimitation, result, map, result.Rows.Count, ctx.LogContext)
        SilaAgentFinancialReadBridge.DemandSession(ctx, studio)
        Return New SilaAgentToolResult() With {
            .RowCount = result.Rows.Count,
            .UserFacing = SilaAgentText.PdfResult(pdf, title, result.Rows.Count),
            .TextForModel = title & vbLf & meta & vbLf & scopeLimitation & vbLf & SilaAgentText.TableForModel(result, 60, 9000)
        }
    End Function

    ''' <summary>
    ''' Reviews balances and period movement for an account through the native account report,
    ''' passing its filters as a JObject of strings.
    ''' </summary>
    Private Shared Function NativeAccountReview(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        If SilaAgentText.Str(args, "account") = "" Then Return SilaAgentToolResult.Fail("حدد الحساب المطلوب مراجعته.")
        If SilaAgentText.Str(args, "second_cost_center") <> "" Then
            Return SilaAgentToolResult.Fail("اختر مركز تكلفة واحدًا لهذا التقرير.")
        End If
        Dim studio = SilaAgentFinancialReadBridge.CaptureContext(ctx)
        Dim fromDate As Date, toDate As Date
        SilaAgentText.PeriodDates(SilaAgentText.ResolvePeriod(args, "this_year"), fromDate, toDate, True)
        Dim treeId = NativeAnalysisChoice(studio, "tree_id", SilaAgentText.Str(args, "account"))
        Dim projectId = NativeAnalysisChoice(studio, "project_id", SilaAgentText.Str(args, "project"))
        ' This analysis looks up the currency under the key curr_id, where the journal and sales
        ' analyses use currency_id.
        Dim currencyId = NativeAnalysisChoice(studio, "curr_id", SilaAgentText.Str(args, "currency"))
        Dim fromBranch As Long = 0, toBranch As Long = 0, branchError As String = ""
        If Not VelratoAgentDimensionTools.ResolveBranchScope(ctx, SilaAgentText.Str(args, "branch"), fromBranch, toBranch, branchError) Then
            Return SilaAgentToolResult.Fail(branchError)
        End If
        ' Unset dimensions are sent as "0". hide_zero is fixed to False, so accounts with a zero
        ' balance stay in the review.
        Dim parameters As New JObject From {
            {"tree_id", treeId.ToString(System.Globalization.CultureInfo.InvariantCulture)}, {"from", fromDate.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)},
            {"to", toDate.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)}, {"curr_id", currencyId.ToString(System.Globalization.CultureInfo.InvariantCulture)},
            {"project_id", projectId.ToString(System.Globalization.CultureInfo.InvariantCulture)}, {"branch_id", fromBranch.ToString(System.Globalization.CultureInfo.InvariantCulture)}, {"hide_zero", False}
        }
        ' tree_cost_id is added only when a cost center is named; otherwise the key is absent
        ' rather than "0".
        If SilaAgentText.Str(args, "cost_center") <> "" Then
            parameters("tree_cost_id") = NativeAnalysisChoice(studio, "tree_cost_id", SilaAgentText.Str(args, "cost_center")).ToString(System.Globalization.CultureInfo.InvariantCulture)
        End If
        Dim result = SilaNativeAccountReview.Read(studio, parameters, ctx.CancellationToken)
        SilaAgentFinancialReadBridge.DemandSession(ctx, studio)
        Dim title = "مراجعة الحساب — التقرير الأصلي"
        Dim meta = fromDate.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture) & " إلى " & toDate.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture) &
            " — " & CStr(result.ExtendedProperties("ScopeLabel"))
        Dim introduction = "هذه مراجعة للأرصدة وحركة الفترة في تقرير الحسابات الأصلي. طبيعة الرصيد وحدها لا تثبت خطأ أو تعثرًا. لا تتضمن المراجعة تقييمًا ائتمانيًا أو أعمار ديون أو إثبات توازن القيود الكاملة."
        ' The empty check comes after the meta line, so ScopeLabel is read even when the table is
        ' empty.
        If result.Rows.Count = 0 Then Return SilaAgentToolResult.Text("لا توجد حسابات متاحة ضمن الاختيارات المحددة.", 0)
        Dim map As New Dictionary(Of String, String) From {
            {"TreeNum", "رقم الحساب"}, {"TreeName", "الحساب"}, {"TreeParentName", "الحساب الأب"}, {"CurrName", "العملة"},
            {"TreeMelsavel", "الرصيد ضمن النطاق"}, {"HarakaMa", "الحركة المدينة"}, {"HarakaDa", "الحركة الدائنة"},
            {"BalanceStatus", "اكتمال الرصيد"}, {"ReviewNote", "ملاحظة المراجعة"}
        }
        Dim pdf = SilaAgentText.TableToPdf(title, meta & vbCrLf & introduction, result, map, result.Rows.Count, ctx.LogContext)
        SilaAgentFinancialReadBridge.DemandSession(ctx, studio)
        Return New SilaAgentToolResult() With {
            .RowCount = result.Rows.Count,
            .UserFacing = SilaAgentText.PdfResult(pdf, title, result.Rows.Count),
            .TextForModel = title & vbLf & meta & vbLf & introduction & vbLf & SilaAgentText.TableForModel(result, 60, 9000)
        }
    End Function

    ''' <summary>
    ''' Summarizes item quantities per item and store for the period; the text and the PDF carry the
    ''' same table.
    ''' </summary>
    Private Shared Function NativeInventoryReview(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        ' Account, currency and a second cost center do not apply to a quantity review, so any of
        ' them fails the call at once.
        For Each permanentScope As String In {"account", "currency", "second_cost_center"}
            If SilaAgentText.Str(args, permanentScope) <> "" Then
                Return SilaAgentToolResult.Fail("تحليل حركة المخزون يعرض الكميات حسب الصنف والمخزن. اختر الصنف أو المخزن أو نطاق الحركة المطلوب.")
            End If
        Next
        Dim studio = SilaAgentFinancialReadBridge.CaptureContext(ctx)
        Dim fromDate As Date, toDate As Date
        SilaAgentText.PeriodDates(SilaAgentText.ResolvePeriod(args, "this_year"), fromDate, toDate, True)
        ' 0 means no item or store filter.
        Dim itemId As Long = 0, storeId As Long = 0
        ' Items and stores are resolved inside the actor scope and the captured report read of the
        ' studio context. A Return inside the Using blocks still disposes both scopes.
        Using SilaReportStudioService.EnterActor(studio)
            Using SilaSqlExecutor.BeginCapturedReportRead(studio.Source)
                Dim itemText = SilaAgentText.Str(args, "item")
                If itemText <> "" Then
                    Dim itemResolution = SilaItemResolver.Resolve(New VelratoEntityRef("item") With {.Text = itemText}, ctx.LogContext)
                    If itemResolution Is Nothing OrElse Not itemResolution.IsResolved Then Return SilaAgentToolResult.Fail("الصنف غير محدد بدقة. اكتب الاسم الكامل أو رقم الصنف.")
                    itemId = itemResolution.ResolvedEntity.Id.Value
                End If
                Dim storeText = SilaAgentText.Str(args, "store")
                If storeText <> "" Then
                    Dim storeResolution = SilaStoreResolver.Resolve(New VelratoEntityRef("store") With {.Text = storeText}, ctx.LogContext)
                    If storeResolution Is Nothing OrElse Not storeResolution.IsResolved Then Return SilaAgentToolResult.Fail("المخزن غير محدد بدقة. اكتب اسمه الكامل.")
                    storeId = storeResolution.ResolvedEntity.Id.Value
                End If
            End Using
        End Using
        ' Cost center and project are resolved through NativeAnalysisChoice after those scopes are
        ' closed.
        Dim treeCostId = NativeAnalysisChoice(studio, "tree_cost_id", SilaAgentText.Str(args, "cost_center"))
        Dim projectId = NativeAnalysisChoice(studio, "project_id", SilaAgentText.Str(args, "project"))
        Dim fromBranch As Long = 0, toBranch As Long = 0, branchError As String = ""
        If Not VelratoAgentDimensionTools.ResolveBranchScope(ctx, SilaAgentText.Str(args, "branch"), fromBranch, toBranch, branchError) Then
            Return SilaAgentToolResult.Fail(branchError)
        End If
        ' Only fromBranch is passed to the read, along with the item and store ids, where 0 means
        ' no filter.
        Dim result = SilaNativeInventoryReview.Read(studio, fromDate, toDate, itemId, storeId, treeCostId, projectId, fromBranch, ctx.CancellationToken)
        SilaAgentFinancialReadBridge.DemandSession(ctx, studio)
        If result.Rows.Count = 0 Then Return SilaAgentToolResult.Text("لا توجد حركات مخزون متاحة ضمن الاختيارات المحددة.", 0)
        Dim title = "تحليل حركة المخزون"
        Dim meta = fromDate.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture) & " إلى " & toDate.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture) &
            " — " & CStr(result.ExtendedProperties("ScopeLabel"))
        Dim limitations = "الكميات بالوحدة الأساسية لكل صنف، للحركات المتاحة ضمن النطاق المحدد. صافي الفترة هو الوارد ناقص الصادر؛ ليس رصيد المخزون الحالي. لا تُجمع كميات الأصناف المختلفة في إجمالي واحد، ولا تتضمن هذه القراءة تقييمًا ماليًا للمخزون."
        Dim map As New Dictionary(Of String, String) From {
            {"ItemCode", "رقم الصنف"}, {"ItemName", "الصنف"}, {"StoreName", "المخزن"}, {"QuantityBasis", "الوحدة"},
            {"MovementLineCount", "عدد الحركات"}, {"IncomingBaseQuantity", "الوارد"}, {"OutgoingBaseQuantity", "الصادر"}, {"NetPeriodBaseQuantity", "صافي حركة الفترة"}
        }
        Dim pdf = SilaAgentText.TableToPdf(title, meta & vbCrLf & limitations, result, map, result.Rows.Count, ctx.LogContext)
        SilaAgentFinancialReadBridge.DemandSession(ctx, studio)
        Return New SilaAgentToolResult() With {.RowCount = result.Rows.Count, .UserFacing = SilaAgentText.PdfResult(pdf, title, result.Rows.Count),
                                               .TextForModel = title & vbLf & meta & vbLf & limitations & vbLf & SilaAgentText.TableForModel(result, 60, 9000)}
    End Function

    ''' <summary>
    ''' Compares the profit of one or two cost centers, or of all available ones when none is named,
    ''' in the company's base currency.
    ''' </summary>
    Private Shared Function NativeCostCenterAnalysis(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        ' An account filter is refused because the report covers a cost center's whole result.
        If SilaAgentText.Str(args, "account") <> "" Then Return SilaAgentToolResult.Fail("هذا التقرير يقارن نتيجة مركز التكلفة كاملة. حدد مركز التكلفة المطلوب.")
        Dim studio = SilaAgentFinancialReadBridge.CaptureContext(ctx)
        Dim fromDate As Date, toDate As Date
        SilaAgentText.PeriodDates(SilaAgentText.ResolvePeriod(args, "this_year"), fromDate, toDate, True)
        Dim costCenters As New List(Of Long)
        ' cost_center and second_cost_center are resolved in that order and added to the list. An
        ' empty list is passed on as is when neither is given.
        For Each scope As String In {"cost_center", "second_cost_center"}
            Dim value = SilaAgentText.Str(args, scope)
            If value <> "" Then
                Dim resolved = VelratoCostCenterResolver.Resolve(New VelratoEntityRef("cost_center") With {.Text = value}, ctx.LogContext)
                If resolved Is Nothing OrElse Not resolved.IsResolved Then Return SilaAgentToolResult.Fail("مركز التكلفة غير محدد بدقة. اختر اسمه الكامل.")
                ' CLng converts the nullable id; an unresolved center never reaches this line
                ' because of the check above.
                costCenters.Add(CLng(resolved.ResolvedEntity.Id))
            End If
        Next
        Dim projectId As Long = 0
        Dim fromBranch As Long = 0, toBranch As Long = 0
        Dim projectName = SilaAgentText.Str(args, "project")
        If projectName <> "" Then
            ' The project is resolved by name with ResolveProjectId against the studio source, not
            ' through NativeAnalysisChoice; a non-positive id fails.
            projectId = VelratoAgentDimensionTools.ResolveProjectId(studio.Source, projectName)
            If projectId <= 0 Then Return SilaAgentToolResult.Fail("المشروع غير محدد بدقة.")
        End If
        Dim branchError As String = ""
        If Not VelratoAgentDimensionTools.ResolveBranchScope(ctx, SilaAgentText.Str(args, "branch"), fromBranch, toBranch, branchError) Then
            Return SilaAgentToolResult.Fail(branchError)
        End If
        ' The list, project and fromBranch go to one read that returns a row per cost center.
        Dim result = SilaNativeAccountingAnalysis.CostCenters(studio, fromDate, toDate, costCenters, projectId, fromBranch, ctx.CancellationToken, ctx.LogContext)
        SilaAgentFinancialReadBridge.DemandSession(ctx, studio)
        If result.Rows.Count = 0 Then Return SilaAgentToolResult.Text("لا توجد مراكز تكلفة متاحة لهذا التقرير.", 0)
        Dim title = "ربحية مراكز التكلفة"
        ' The currency is fixed to base currency in the text; AnalysisAsync already rejects a
        ' currency argument before this handler is called.
        Dim meta = fromDate.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture) & " إلى " & toDate.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture) & " — بعملة الشركة الأساسية. الربح موجب والخسارة سالبة؛ الحركات دون مركز تكلفة ليست ضمن هذه المقارنة."
        Dim map As New Dictionary(Of String, String) From {
            {"TreeCostName", "مركز التكلفة"}, {"CurrencyName", "العملة"}, {"GrossIncome", "مجمل الدخل"},
            {"NetProfit", "صافي الدخل"}, {"ReportScope", "نطاق التقرير"}
        }
        Dim pdf = SilaAgentText.TableToPdf(title, meta, result, map, result.Rows.Count, ctx.LogContext)
        SilaAgentFinancialReadBridge.DemandSession(ctx, studio)
        Return New SilaAgentToolResult() With {.RowCount = result.Rows.Count, .UserFacing = SilaAgentText.PdfResult(pdf, title, result.Rows.Count),
            .TextForModel = title & vbLf & meta & vbLf & "من الحسابات الختامية الأصلية لكل مركز، في قراءة واحدة." & vbLf & SilaAgentText.TableForModel(result, 60, 7000)}
    End Function

    ''' <summary>
    ''' Matches the stored cost of sales and sales returns against the inventory side of each
    ''' document's own journal entry, per document and store.
    ''' </summary>
    Private Shared Function NativeInventoryCostReconciliation(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        ' Account, currency and a second cost center are rejected because this report picks
        ' neither an account nor a currency.
        For Each permanentScope As String In {"account", "currency", "second_cost_center"}
            If SilaAgentText.Str(args, permanentScope) <> "" Then
                Return SilaAgentToolResult.Fail("هذا التقرير يقارن تكلفة البيع والمرتجع بطرف المخزون في قيد المستند نفسه؛ لا يختار حسابًا ولا عملة. اترك الحساب والعملة فارغين.")
            End If
        Next
        Dim studio = SilaAgentFinancialReadBridge.CaptureContext(ctx)
        Dim fromDate As Date, toDate As Date
        SilaAgentText.PeriodDates(SilaAgentText.ResolvePeriod(args, "this_year"), fromDate, toDate, True)
        ' Item and store resolution follows the same scoped pattern as NativeInventoryReview; 0
        ' means no filter.
        Dim itemId As Long = 0, storeId As Long = 0
        Using SilaReportStudioService.EnterActor(studio)
            Using SilaSqlExecutor.BeginCapturedReportRead(studio.Source)
                Dim itemText = SilaAgentText.Str(args, "item")
                If itemText <> "" Then
                    Dim itemResolution = SilaItemResolver.Resolve(New VelratoEntityRef("item") With {.Text = itemText}, ctx.LogContext)
                    If itemResolution Is Nothing OrElse Not itemResolution.IsResolved Then Return SilaAgentToolResult.Fail("الصنف غير محدد بدقة. اكتب الاسم الكامل أو رقم الصنف.")
                    itemId = itemResolution.ResolvedEntity.Id.Value
                End If
                Dim storeText = SilaAgentText.Str(args, "store")
                If storeText <> "" Then
                    Dim storeResolution = SilaStoreResolver.Resolve(New VelratoEntityRef("store") With {.Text = storeText}, ctx.LogContext)
                    If storeResolution Is Nothing OrElse Not storeResolution.IsResolved Then Return SilaAgentToolResult.Fail("المخزن غير محدد بدقة. اكتب اسمه الكامل.")
                    storeId = storeResolution.ResolvedEntity.Id.Value
                End If
            End Using
        End Using
        Dim treeCostId = NativeAnalysisChoice(studio, "tree_cost_id", SilaAgentText.Str(args, "cost_center"))
        Dim projectId = NativeAnalysisChoice(studio, "project_id", SilaAgentText.Str(args, "project"))
        Dim fromBranch As Long = 0, toBranch As Long = 0, branchError As String = ""
        If Not VelratoAgentDimensionTools.ResolveBranchScope(ctx, SilaAgentText.Str(args, "branch"), fromBranch, toBranch, branchError) Then
            Return SilaAgentToolResult.Fail(branchError)
        End If
        ' Only fromBranch is passed to the read, with item, store, cost center and project ids.
        Dim result = VelratoNativeInventoryCostReconciliation.Read(studio, fromDate, toDate, itemId, storeId, treeCostId, projectId, fromBranch, ctx.CancellationToken)
        SilaAgentFinancialReadBridge.DemandSession(ctx, studio)
        If result.Rows.Count = 0 Then Return SilaAgentToolResult.Text("لا توجد مستندات بيع أو مردود بيع ضمن الفترة والاختيارات المحددة.", 0)
        Dim title = "مطابقة تكلفة البيع مع القيد"
        Dim meta = fromDate.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture) & " إلى " & toDate.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture) &
            " — " & Convert.ToString(result.ExtendedProperties("ScopeLabel"), System.Globalization.CultureInfo.InvariantCulture)
        ' The three counts come from ExtendedProperties; Convert.ToInt32 of a missing value
        ' (Nothing) gives 0.
        Dim verified = Convert.ToInt32(result.ExtendedProperties("VerifiedCount"), System.Globalization.CultureInfo.InvariantCulture)
        Dim mismatched = Convert.ToInt32(result.ExtendedProperties("MismatchCount"), System.Globalization.CultureInfo.InvariantCulture)
        Dim unavailable = Convert.ToInt32(result.ExtendedProperties("UnavailableCount"), System.Globalization.CultureInfo.InvariantCulture)
        ' The counts are written into the limitation text, and the note on unavailable rows is
        ' added only when that count is above 0. Example: 12 matched, 2 with a difference and 0
        ' unavailable produce the counts line with no extra sentence.
        Dim limitations = "يطابق التقرير تكلفة حركات البيع والمرتجع المحفوظة مع طرف المخزون في قيد المستند الأصلي، لكل مستند ومخزن. الصادر سالب والوارد موجب، والمبالغ بعملة الشركة الأساسية." &
            vbLf & "مطابق: " & verified.ToString(System.Globalization.CultureInfo.InvariantCulture) & "، بفرق: " & mismatched.ToString(System.Globalization.CultureInfo.InvariantCulture) &
            "، غير متاح للتحقق: " & unavailable.ToString(System.Globalization.CultureInfo.InvariantCulture) & "." &
            If(unavailable > 0, " الصفوف غير المتاحة تظهر بسببها ولا تدخل أي إجمالي؛ وجودها لا يعني بالضرورة خطأً في القيد.", "") &
            vbLf & "هذه مطابقة تكلفة البيع مع قيده، وليست مطابقة رصيد المخزون الختامي مع حسابه ولا فحصًا شاملًا لكل قيود المخزون."
        Dim map As New Dictionary(Of String, String) From {
            {"BookName", "الدفتر"}, {"FormName", "نوع المستند"}, {"DocumentNumber", "رقم المستند"}, {"DocumentDate", "التاريخ"}, {"StoreName", "المخزن"},
            {"MovementAmount", "تكلفة الحركة"}, {"LedgerAmount", "طرف القيد"}, {"Difference", "الفرق"}, {"State", "الحالة"}, {"Reason", "السبب"}
        }
        Dim pdf = SilaAgentText.TableToPdf(title, meta & vbCrLf & limitations, result, map, result.Rows.Count, ctx.LogContext)
        SilaAgentFinancialReadBridge.DemandSession(ctx, studio)
        Return New SilaAgentToolResult() With {
            .RowCount = result.Rows.Count,
            .UserFacing = SilaAgentText.PdfResult(pdf, title, result.Rows.Count),
            .TextForModel = title & vbLf & meta & vbLf & limitations & vbLf & SilaAgentText.TableForModel(result, 60, 9000)
        }
    End Function

    ''' <summary>
    ''' Compares the signed total of sales invoices and returns with the movement of one chosen
    ''' account. It splits that movement into lines linked to those invoices and lines outside them.
    ''' </summary>
    Private Shared Function NativeSalesComparison(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        ' One cost center at most, and no item or store filter.
        If SilaAgentText.Str(args, "second_cost_center") <> "" Then
            Return SilaAgentToolResult.Fail("مقارنة المبيعات مع حساب تقبل مركز تكلفة واحدًا في كل تقرير.")
        End If
        If SilaAgentText.Str(args, "item") <> "" OrElse SilaAgentText.Str(args, "store") <> "" Then
            Return SilaAgentToolResult.Fail("اختيار الصنف والمخزن غير مدعوم في مقارنة المبيعات مع الحساب.")
        End If
        Dim studio = SilaAgentFinancialReadBridge.CaptureContext(ctx)
        Dim fromDate As Date, toDate As Date
        SilaAgentText.PeriodDates(SilaAgentText.ResolvePeriod(args, "this_year"), fromDate, toDate, True)
        ' The account is required and is checked after the context is captured and the period
        ' resolved.
        Dim accountText = SilaAgentText.Str(args, "account")
        If accountText = "" Then
            Return SilaAgentToolResult.Fail("مقارنة المبيعات مع حساب تتطلب حسابًا محددًا. اكتب اسم الحساب أو رقمه الظاهر كاملًا.")
        End If
        Dim treeId = NativeAnalysisChoice(studio, "tree_id", accountText)
        Dim treeCostId = NativeAnalysisChoice(studio, "tree_cost_id", SilaAgentText.Str(args, "cost_center"))
        Dim projectId = NativeAnalysisChoice(studio, "project_id", SilaAgentText.Str(args, "project"))
        Dim currencyId = NativeAnalysisChoice(studio, "currency_id", SilaAgentText.Str(args, "currency"))
        Dim fromBranch As Long = 0, toBranch As Long = 0, branchError As String = ""
        If Not VelratoAgentDimensionTools.ResolveBranchScope(ctx, SilaAgentText.Str(args, "branch"), fromBranch, toBranch, branchError) Then
            Return SilaAgentToolResult.Fail(branchError)
        End If

        ' The result is a DataSet holding a ComparisonSummary table and the detail tables
        ' SalesInvoices, LinkedAccountLedger and OtherAccountLedger, which are read by name below.
        Dim result = SilaNativeSalesAccountComparison.Read(studio, fromDate, toDate, treeId, treeCostId,
                                                           projectId, fromBranch, currencyId, ctx.CancellationToken)
        SilaAgentFinancialReadBridge.DemandSession(ctx, studio)

        ' The summary table is expected to hold a row; every count, total and label below is read
        ' from that first row.
        Dim summary = result.Tables("ComparisonSummary").Rows(0)
        Dim invoiceCount = CLng(summary("InvoiceCount"))
        Dim title = "مقارنة فواتير المبيعات مع حساب"
        Dim meta = Convert.ToString(summary("AccountLabel"), System.Globalization.CultureInfo.InvariantCulture) &
            " — " & Convert.ToString(summary("PeriodLabel"), System.Globalization.CultureInfo.InvariantCulture) &
            " — " & Convert.ToString(summary("BasisLabel"), System.Globalization.CultureInfo.InvariantCulture) &
            " — " & Convert.ToString(summary("ScopeLabel"), System.Globalization.CultureInfo.InvariantCulture)
        ' The limitation block joins the comparison, population and coverage notes from the
        ' result's ExtendedProperties with two counts of invoices whose linked movement is missing
        ' or falls outside the journal date window.
        Dim limitations = Convert.ToString(result.ExtendedProperties("ComparisonNote"), System.Globalization.CultureInfo.InvariantCulture) & vbLf &
            Convert.ToString(result.ExtendedProperties("PopulationNote"), System.Globalization.CultureInfo.InvariantCulture) & vbLf &
            Convert.ToString(result.ExtendedProperties("CoverageNote"), System.Globalization.CultureInfo.InvariantCulture) & vbLf &
            "فواتير بلا حركة مرتبطة للحساب المختار (أي تاريخ): " & CLng(summary("NoLinkedMovementInvoiceCount")).ToString(System.Globalization.CultureInfo.InvariantCulture) &
            "؛ فواتير حركة حسابها المرتبطة خارج نافذة تاريخ القيود: " & CLng(summary("LinkOutsideJournalWindowInvoiceCount")).ToString(System.Globalization.CultureInfo.InvariantCulture) &
            ". «خارج مجتمع الفواتير» لا تعني قيودًا يدوية بالضرورة؛ قد تكون مستندات أو فترات أو فواتير خارج النطاق المرئي."

        ' A five-row view restates the summary for the PDF: invoices, linked movement, other
        ' movement, total account movement and the difference.
        Dim view As New DataTable()
        view.Columns.Add("Population", GetType(String))
        view.Columns.Add("LineCount", GetType(Long))
        view.Columns.Add("Amount", GetType(Decimal))
        view.Rows.Add("فواتير البيع ومرتجع البيع المختارة (الإجمالي الموقع)", invoiceCount, CDec(summary("InvoiceSignedTotal")))
        view.Rows.Add("حركة الحساب المختار المرتبطة بهذه الفواتير", CLng(summary("LinkedLineCount")), CDec(summary("LinkedTotal")))
        view.Rows.Add("حركة الحساب المختار خارج مجتمع هذه الفواتير", CLng(summary("OtherLineCount")), CDec(summary("OtherTotal")))
        view.Rows.Add("إجمالي حركة الحساب المختار في فترة القيود", CLng(summary("SelectedLineCount")), CDec(summary("SelectedTotal")))
        ' The difference is taken as reported in the summary, not computed here. Its line count is
        ' shown as 0 because it is not a population of records.
        view.Rows.Add("فرق المقارنة (الفواتير - المرتبط)", 0L, CDec(summary("ComparisonDifference")))
        Dim map As New Dictionary(Of String, String) From {
            {"Population", "المجتمع"}, {"LineCount", "عدد السجلات"}, {"Amount", "القيمة"}
        }
        Dim pdf = SilaAgentText.TableToPdf(title, meta & vbCrLf & limitations, view, map, view.Rows.Count, ctx.LogContext)
        SilaAgentFinancialReadBridge.DemandSession(ctx, studio)

        Dim text As New System.Text.StringBuilder()
        text.AppendLine(title)
        text.AppendLine(meta)
        text.AppendLine(limitations)
        text.AppendLine("عدد الفواتير: " & invoiceCount.ToString(System.Globalization.CultureInfo.InvariantCulture) &
                        "؛ الإجمالي الموقع: " & Fmt(CDec(summary("InvoiceSignedTotal"))))
        text.AppendLine("المرتبط: " & Fmt(CDec(summary("LinkedTotal"))) &
                        "؛ خارج المجتمع: " & Fmt(CDec(summary("OtherTotal"))) &
                        "؛ إجمالي الحساب: " & Fmt(CDec(summary("SelectedTotal"))) &
                        "؛ فرق المقارنة: " & Fmt(CDec(summary("ComparisonDifference"))))
        ' Each detail table is added to the model text only when its count in the summary is above
        ' 0.
        If invoiceCount > 0 Then
            text.AppendLine(SilaAgentText.TableForModel(result.Tables("SalesInvoices"), 40, 4500))
        End If
        If CLng(summary("LinkedLineCount")) > 0 Then
            text.AppendLine(SilaAgentText.TableForModel(result.Tables("LinkedAccountLedger"), 20, 2500))
        End If
        If CLng(summary("OtherLineCount")) > 0 Then
            text.AppendLine(SilaAgentText.TableForModel(result.Tables("OtherAccountLedger"), 20, 2500))
        End If
        ' The no-data sentence appears only when there are no invoices and no movement on the
        ' chosen account.
        If invoiceCount = 0 AndAlso CLng(summary("SelectedLineCount")) = 0 Then
            text.AppendLine("لا توجد فواتير في مجتمع المقارنة ولا حركة للحساب المختار ضمن الفترة والاختيارات المحددة.")
        End If

        ' RowCount is the invoice count, while the PDF result is described with the five rows of
        ' the view.
        Return New SilaAgentToolResult() With {
            .RowCount = CInt(invoiceCount),
            .UserFacing = SilaAgentText.PdfResult(pdf, title, view.Rows.Count),
            .TextForModel = text.ToString()
        }
    End Function

    ''' <summary>
    ''' Turns the user's text into one positive id through the studio's choice lookup for the given
    ''' key. Blank text gives 0, meaning no filter. Zero or several matches throw ArgumentException.
    ''' A single match whose id is not a plain positive integer throws InvalidOperationException.
    ''' NumberStyles.None allows digits only: "42" gives 42, while " 42" and "-3" fail.
    ''' </summary>
    Private Shared Function NativeAnalysisChoice(context As VelratoReportStudioContext, key As String, text As String) As Long
        If String.IsNullOrWhiteSpace(text) Then Return 0
        Dim rows = VelratoReportStudioEntityResolution.Choices(context, key, text, Nothing)
        If rows.Count <> 1 Then Throw New ArgumentException("الاختيار غير محدد بدقة. اكتب الاسم الكامل أو الرقم الظاهر في المنظومة.")
        Dim id As Long
        If Not Long.TryParse(Convert.ToString(rows(0)("id"), System.Globalization.CultureInfo.InvariantCulture),
                             Globalization.NumberStyles.None, System.Globalization.CultureInfo.InvariantCulture, id) OrElse id <= 0 Then
            Throw New InvalidOperationException("تعذر تحديد الاختيار.")
        End If
        Return id
    End Function

    ''' <summary>
    ''' Builds the Arabic period phrase with a leading space. from takes precedence and ends at to,
    ''' or at today when to is blank; then period_text is used as given; then the period keyword;
    ''' otherwise the phrase is empty. Example: from given without to yields " من " plus the from
    ''' text, " إلى " and today's date as yyyy-MM-dd.
    ''' </summary>
    Friend Shared Function PeriodPhrase(args As JObject) As String
        Dim fromText = SilaAgentText.Str(args, "from")
        Dim toText = SilaAgentText.Str(args, "to")
        If fromText <> "" Then
            Return " من " & fromText & " إلى " & If(toText = "", Date.Today.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture), toText)
        End If
        Dim periodText = SilaAgentText.Str(args, "period_text")
        If periodText <> "" Then Return " " & periodText
        Select Case SilaAgentText.Str(args, "period").ToLowerInvariant()
            Case "today" : Return " اليوم"
            Case "yesterday" : Return " أمس"
            Case "this_week" : Return " هذا الأسبوع"
            Case "last_week" : Return " الأسبوع الماضي"
            Case "this_month" : Return " هذا الشهر"
            Case "last_month" : Return " الشهر الماضي"
            Case "this_year" : Return " هذه السنة"
            Case "last_year" : Return " السنة الماضية"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Converts any cell value to Decimal by formatting it with the invariant culture and parsing
    ''' with NumberStyles.Any. Null, DBNull and text that cannot be parsed give 0. Example:
    ''' "1,234.50" gives 1234.50 and "(5)" gives -5, since Any allows thousands separators and
    ''' parentheses.
    ''' </summary>
    Friend Shared Function ToDec(value As Object) As Decimal
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0D
        Dim result As Decimal
        If Decimal.TryParse(Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture), System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, result) Then Return result
        Return 0D
    End Function

    ''' <summary>
    ''' G29 prints up to 29 significant digits without trailing zeros or grouping, with a dot as
    ''' decimal point. Example: 1234.5000 becomes "1234.5" and 0.00 becomes "0".
    ''' </summary>
    Friend Shared Function Fmt(value As Decimal) As String
        Return value.ToString("G29", System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Produces one traditional final account as a PDF from the native final report service.
    ''' </summary>
    Private Shared Async Function FinalAccountsAsync(ctx As SilaAgentToolContext, args As JObject) As Task(Of SilaAgentToolResult)
        Dim reportType = SilaAgentText.Str(args, "report").ToLowerInvariant()
        Dim permission As String
        ' The report value chooses the permission key that ReadCaptured receives; an unknown value
        ' fails before any context is captured.
        Select Case reportType
            Case "trading"
                permission = "final_trading_account"
            Case "profit_loss"
                permission = "final_profit_loss"
            Case "balance_sheet"
                permission = "final_balance_sheet"
            Case "income_summary"
                permission = "final_income_summary"
            Case Else
                Return SilaAgentToolResult.Fail("نوع تقرير ختامي غير معروف.")
        End Select

        Dim studio = SilaAgentFinancialReadBridge.CaptureContext(ctx)
        Dim fromDate As Date, toDate As Date
        SilaAgentText.PeriodDates(SilaAgentText.ResolvePeriod(args, "this_year"), fromDate, toDate, True)

        ' Each dimension stays 0, meaning no filter, unless it is named and resolved below.
        Dim treeCostId As Long = 0, projectId As Long = 0, fromBranch As Long = 0, toBranch As Long = 0
        Dim costText = SilaAgentText.Str(args, "cost_center")
        If costText <> "" Then
            Dim costRes = VelratoCostCenterResolver.Resolve(New VelratoEntityRef("cost_center") With {.Text = costText}, ctx.LogContext)
            If costRes Is Nothing OrElse Not costRes.IsResolved Then Return SilaAgentToolResult.Fail("مركز التكلفة غير محدد بدقة.")
            ' The cost center comes from the cost center resolver and the project from
            ' ResolveProjectId against the studio source; either one unresolved ends the call with
            ' Fail.
            treeCostId = CLng(costRes.ResolvedEntity.Id)
        End If
        Dim projectText = SilaAgentText.Str(args, "project")
        If projectText <> "" Then
            projectId = VelratoAgentDimensionTools.ResolveProjectId(studio.Source, projectText)
            If projectId <= 0 Then Return SilaAgentToolResult.Fail("المشروع غير محدد بدقة.")
        End If
        Dim branchError As String = ""
        If Not VelratoAgentDimensionTools.ResolveBranchScope(ctx, SilaAgentText.Str(args, "branch"), fromBranch, toBranch, branchError) Then
            Return SilaAgentToolResult.Fail(branchError)
        End If

        ' The native read returns the report object, its table and a scope label; the table drives
        ' RowCount and the model text.
        Dim native = SilaFinalReportService.ReadCaptured(studio, permission, fromDate, toDate, treeCostId, projectId,
                                                         fromBranch, ctx.LogContext)
        SilaAgentFinancialReadBridge.DemandSession(ctx, studio)
        ' The PDF is exported from the native report object itself rather than built with
        ' TableToPdf, and DemandSession is called both before and after the export.
        Dim pdf = SilaPdfResultExporter.Export(native.Report, ctx.LogContext)
        SilaAgentFinancialReadBridge.DemandSession(ctx, studio)
        ' The awaited task has already completed, so the method runs to the end without yielding.
        Await Task.CompletedTask.ConfigureAwait(False)
        Return New SilaAgentToolResult() With {
            .RowCount = native.Table.Rows.Count,
            .UserFacing = SilaAgentText.PdfResult(pdf, native.Report.Caption, native.Table.Rows.Count),
            .TextForModel = native.Report.Caption & " — " & native.ScopeLabel & " — القيم بعملة الشركة الأساسية" & vbLf &
                            SilaAgentText.TableForModel(native.Table, 60, 5000)
        }
    End Function

    ''' <summary>
    ''' Dispatches on the analysis value, and the order of the checks matters. The two inventory
    ''' analyses come first because only they accept item and store. A later check rejects item or
    ''' store for every other analysis, so journal_review with an item fails there. cost_centers
    ''' also refuses a currency. An empty or unknown analysis value reaches the final Fail.
    ''' </summary>
    Private Shared Async Function AnalysisAsync(ctx As SilaAgentToolContext, args As JObject) As Task(Of SilaAgentToolResult)
        Dim analysis = SilaAgentText.Str(args, "analysis").ToLowerInvariant()
        If analysis = "inventory_review" Then
            Return NativeInventoryReview(ctx, args)
        ElseIf analysis = "inventory_vs_account" Then
            Return NativeInventoryCostReconciliation(ctx, args)
        ElseIf SilaAgentText.Str(args, "item") <> "" OrElse SilaAgentText.Str(args, "store") <> "" Then
            Return SilaAgentToolResult.Fail("اختيار الصنف والمخزن متاح لتحليل حركة المخزون.")
        ElseIf analysis = "journal_review" Then
            Return NativeJournalAnalysis(ctx, args)
        ElseIf analysis = "inactive_accounts" Then
            Return NativeInactiveAnalysis(ctx, args)
        ElseIf analysis = "account_risk" Then
            Return NativeAccountReview(ctx, args)
        ElseIf analysis = "cost_centers" Then
            If SilaAgentText.Str(args, "currency") <> "" Then Return SilaAgentToolResult.Fail("ربحية مراكز التكلفة تعرض بعملة الشركة الأساسية.")
            Return NativeCostCenterAnalysis(ctx, args)
        End If
        ' sales_vs_revenue is tested after the chain, so an item or store given with it has
        ' already been rejected above.
        If analysis = "sales_vs_revenue" Then
            Return NativeSalesComparison(ctx, args)
        End If
        ' The awaited task has already completed; control passes straight on to the final Fail for
        ' analysis values not handled above.
        Await Task.CompletedTask.ConfigureAwait(False)
        Return SilaAgentToolResult.Fail("لم يكتمل ربط هذا التحليل بالتقرير الأصلي؛ لا يمكن إصدار أرقام موثوقة منه حاليًا. استخدم التقرير الأصلي من قائمة التقارير.")
    End Function
End Class
