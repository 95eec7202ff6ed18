''' <summary>
''' Builds the agent tools for sub-ledger summaries, debt aging, party cards, projects and branch
''' reports, and runs every tool body through one wrapper that fixes the user's permission and data
''' context. Create registers each tool with a JSON schema, a list of legacy permission fields (any
''' one suffices), an availability predicate and a handler. Each handler calls ExecuteCaptured,
''' which checks those fields, loads the company settings row, opens a captured read and an isolated
''' user scope, runs the reader, and drops the result if the user's permission generation changed
''' meanwhile. The readers check scope again: DemandWholeLedgerScope aborts reports that cannot
''' honour branch, account-visibility or cost-center limits, CanReadCost hides cost and profit data,
''' and CaptureSubject builds the permission subject and throws on any inconsistency.
''' </summary>
Public NotInheritable Class VelratoAgentDimensionTools

    ''' <summary>
    ''' Private constructor: the class has only shared members and is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns a new list of six tools on each call. Each handler runs synchronously and wraps its
    ''' result in Task.FromResult, so all the work happens on the calling thread before the task is
    ''' returned.
    ''' </summary>
    Public Shared Function Create() As List(Of SilaAgentTool)
        Dim out As New List(Of SilaAgentTool)()
        ' These three availability predicates are shared by several tools and query the database
        ' each time they are evaluated. The project and branch predicates need both the feature
        ' flag and schema readiness, and AndAlso skips the schema check when the feature is off.
        Dim AvailSubLedger As Func(Of SilaAgentToolContext, Boolean) =
            Function(ctx) SilaAgentCoreTools.SafeBool(Function()
                                                          Return SilaSubLedgerSettings.Load(ctx.ConnectionString).Enabled
                                                      End Function)
        Dim AvailProjects As Func(Of SilaAgentToolContext, Boolean) =
            Function(ctx) SilaAgentCoreTools.SafeBool(Function()
                                                          Return ProjectsEnabled(ctx.ConnectionString) AndAlso SilaProjectService.SchemaReady(ctx.ConnectionString)
                                                      End Function)
        Dim AvailBranches As Func(Of SilaAgentToolContext, Boolean) =
            Function(ctx) SilaAgentCoreTools.SafeBool(Function()
                                                          Return BranchesEnabled(ctx.ConnectionString) AndAlso VelratoBranchService.SchemaReady(ctx.ConnectionString)
                                                      End Function)

        ' Summary tool gated by BarSubLedger. Its reader also calls DemandWholeLedgerScope, so
        ' users restricted by branch or account visibility get a failure even when they hold this
        ' permission.
        out.Add(New SilaAgentTool() With {
            .Name = "subledger_summary",
            .Description = "ملخص الحسابات التحليلية لكل حساب إجمالي (العملاء، الموردون، الموظفون...): عدد الحسابات التحليلية، رصيد الإجمالي، مجموعها، والفرق. مع checks=true يعرض أسباب عدم المطابقة (قيود مباشرة على الحساب الإجمالي، تكرار بالاسم أو الهاتف...).",
            .Schema = SilaAgentText.ObjectSchema(New Newtonsoft.Json.Linq.JProperty() {
                SilaAgentText.Prop("as_of", "string", "حتى تاريخ yyyy-MM-dd (افتراضي اليوم).", Nothing),
                SilaAgentText.Prop("checks", "boolean", "عرض تفاصيل فحوص المطابقة.", Nothing)}),
            .AnyPermission = New String() {"BarSubLedger"},
            .IsAvailable = AvailSubLedger,
            .Handler = Function(ctx, args) Task.FromResult(ExecuteCaptured(ctx, Function() SubLedgerSummary(ctx, args), "BarSubLedger"))})

        ' The schema offers a default of 15 for "top", but DebtAging clamps the value to the range
        ' 1 to 50. Any "basis" other than "due" falls back to document dates.
        out.Add(New SilaAgentTool() With {
            .Name = "debt_aging",
            .Description = "أعمار الديون للحسابات التحليلية (أقدم الفواتير أولًا): غير مستحق، حتى 30، 60، 90، 180، أكثر من 180 يومًا، مع الدفعات المقدمة وتجاوز سقف الائتمان. control = اسم الحساب الإجمالي أو نوعه (مثل العملاء أو الموردين) أو فارغ للكل. basis: document تاريخ المستند، due تاريخ الاستحقاق.",
            .Schema = SilaAgentText.ObjectSchema(New Newtonsoft.Json.Linq.JProperty() {
                SilaAgentText.Prop("control", "string", "جزء من اسم الحساب الإجمالي أو نوعه (اختياري).", Nothing),
                SilaAgentText.Prop("as_of", "string", "حتى تاريخ yyyy-MM-dd.", Nothing),
                SilaAgentText.Prop("basis", "string", "أساس العمر.", New String() {"document", "due"}),
                SilaAgentText.Prop("top", "integer", "أكبر N حساب بالرصيد (افتراضي 15).", Nothing),
                SilaAgentText.Prop("output", "string", "text أو pdf.", New String() {"text", "pdf"})}),
            .AnyPermission = New String() {"BarSubLedger"},
            .IsAvailable = AvailSubLedger,
            .Handler = Function(ctx, args) Task.FromResult(ExecuteCaptured(ctx, Function() DebtAging(ctx, args), "BarSubLedger"))})

        ' The trailing "account" argument makes that property required. Either of the two
        ' permission fields is enough, and availability depends only on the party schema being
        ' ready, not on a feature flag.
        out.Add(New SilaAgentTool() With {
            .Name = "party_card",
            .Description = "بطاقة الحساب التحليلي الموحدة لعميل/مورد: الحسابات المرتبطة، جهات الاتصال، سقف الائتمان، وكشف موحد للفترة.",
            .Schema = SilaAgentText.ObjectSchema(New Newtonsoft.Json.Linq.JProperty() {
                SilaAgentText.Prop("account", "string", "اسم أو رقم حساب العميل أو المورد.", Nothing),
                SilaAgentText.Prop("period", "string", "فترة الكشف.", New String() {"all", "this_month", "last_month", "this_year", "last_year"}),
                SilaAgentText.Prop("from", "string", "yyyy-MM-dd", Nothing),
                SilaAgentText.Prop("to", "string", "yyyy-MM-dd", Nothing)}, "account"),
            .AnyPermission = New String() {"BarParty", "BarSubLedgerParties"},
            .IsAvailable = Function(ctx) SilaAgentCoreTools.SafeBool(Function() SilaPartyService.SchemaReady(ctx.ConnectionString)),
            .Handler = Function(ctx, args) Task.FromResult(ExecuteCaptured(ctx, Function() PartyCard(ctx, args), "BarParty", "BarSubLedgerParties"))})

        ' Project listing. Branch filtering happens inside ListProjects, not through the
        ' permission list.
        out.Add(New SilaAgentTool() With {
            .Name = "list_projects",
            .Description = "قائمة المشاريع مع النوع والحالة والعميل وقيمة العقد والتكلفة التقديرية والفرع.",
            .Schema = SilaAgentText.ObjectSchema(New Newtonsoft.Json.Linq.JProperty() {
                SilaAgentText.Prop("search", "string", "جزء من اسم المشروع (اختياري).", Nothing)}),
            .AnyPermission = New String() {"BarProject", "BarProjectHaraka"},
            .IsAvailable = AvailProjects,
            .Handler = Function(ctx, args) Task.FromResult(ExecuteCaptured(ctx, Function() ListProjects(ctx, args), "BarProject", "BarProjectHaraka"))})

        ' The project statement combines its own two properties with the shared period properties.
        ' ProjectStatement treats "period", "from", "to" and "period_text" as signs that the
        ' caller asked for a period.
        Dim statementProps As New List(Of Newtonsoft.Json.Linq.JProperty) From {
            SilaAgentText.Prop("project", "string", "اسم المشروع أو رقمه.", Nothing),
            SilaAgentText.Prop("documents", "boolean", "أرفق قائمة مستندات المشروع PDF.", Nothing)}
        statementProps.AddRange(SilaAgentText.PeriodProps())
        out.Add(New SilaAgentTool() With {
            .Name = "project_statement",
            .Description = "كشف المشروع: الإيرادات، المردودات، التكلفة، المواد، المصروفات، المقبوضات والمدفوعات، الربح وهامشه، ونسبة الإنجاز الزمنية. الفترة الافتراضية كل عمر المشروع.",
            .Schema = SilaAgentText.ObjectSchema(statementProps, "project"),
            .AnyPermission = New String() {"BarProjectHaraka", "BarProject"},
            .IsAvailable = AvailProjects,
            .Handler = Function(ctx, args) Task.FromResult(ExecuteCaptured(ctx, Function() ProjectStatement(ctx, args), "BarProjectHaraka", "BarProject"))})

        ' The branch report schema requires "report". BranchReports treats any value other than
        ' "reconcile" as the comparison report.
        Dim branchProps As New List(Of Newtonsoft.Json.Linq.JProperty) From {
            SilaAgentText.Prop("report", "string", "compare مقارنة الفروع (مبيعات، مشتريات، مقبوضات، مصروفات، ربح)، reconcile مطابقة جاري الفروع.", New String() {"compare", "reconcile"}),
            SilaAgentText.Prop("exclude_interbranch", "boolean", "استبعاد الحركات بين الفروع من المقارنة.", Nothing)}
        branchProps.AddRange(SilaAgentText.PeriodProps())
        out.Add(New SilaAgentTool() With {
            .Name = "branch_reports",
            .Description = "تقارير الفروع: مقارنة أداء الفروع، ومطابقة الحسابات الجارية بين الفروع. تُعرض فقط الفروع المسموحة للمستخدم.",
            .Schema = SilaAgentText.ObjectSchema(branchProps, "report"),
            .AnyPermission = New String() {"BarBranchReports"},
            .IsAvailable = AvailBranches,
            .Handler = Function(ctx, args) Task.FromResult(ExecuteCaptured(ctx, Function() BranchReports(ctx, args), "BarBranchReports"))})

        Return out
    End Function

    ''' <summary>
    ''' Shared wrapper for every tool. It checks the listed permissions, pins the company settings
    ''' and user row into an isolated execution context, runs the reader inside a captured read, and
    ''' refuses results that were computed while the user's permissions changed. ArgumentException
    ''' messages reach the caller unchanged. Every other exception becomes one fixed failure, which
    ''' is why the readers throw InvalidOperationException when they want to abort without returning
    ''' any numbers.
    ''' </summary>
    Private Shared Function ExecuteCaptured(ctx As SilaAgentToolContext, read As Func(Of SilaAgentToolResult), ParamArray permissions() As String) As SilaAgentToolResult
        Try
            Dim source = ctx.ConnectionString
            Dim userNo = ctx.Session.UserNo
            ' The generation is read before the subject is captured and before any data is read,
            ' so the comparison after read() covers the whole operation.
            Dim generation = SilaPermissionEvaluator.GenerationForReader(source, userNo)
            Dim reportSubject = CaptureSubject(ctx)
            ' At least one listed field must allow execution. Each field is evaluated with a
            ' fallback of False against the same captured subject.
            If Not permissions.Any(Function(field) SilaPermissionEvaluator.EvaluateLegacyPermissionFor(reportSubject, field, False).ExecuteAllowed) Then
                Return SilaAgentToolResult.Fail("لا تملك صلاحية هذا التقرير في مصدر البيانات الحالي.")
            End If
            Dim settings As New DataTable()
            ' Loads the first company-level settings row: the one whose ProgGroupNo is null or 0,
            ' with the lowest IDNumber.
            Using cn As New System.Data.SqlClient.SqlConnection(source),
                  cmd As New System.Data.SqlClient.SqlCommand("SELECT TOP(1) * FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber", cn)
                cn.Open()
                Using rd = cmd.ExecuteReader()
                    settings.Load(rd)
                End Using
            End Using
            ' Exactly one row is required. Any other count throws, and the generic catch below
            ' turns it into the unverified-result failure.
            If settings.Rows.Count <> 1 Then Throw New InvalidOperationException("Company settings unavailable")
            ' The captured read is opened first and the isolated scope second. They are disposed
            ' in reverse order, including on the early Return at the generation check.
            Using capture = SilaSqlExecutor.BeginCapturedReportRead(source)
                Using scope = SilaExecutionUserContext.BeginIsolatedScope()
                    With SilaExecutionUserContext.Current
                        ' Uses the invariant culture so the user number always has the same text
                        ' form regardless of the thread's culture.
                        .User = userNo.ToString(System.Globalization.CultureInfo.InvariantCulture)
                        .ProgDt = settings
                        .ProgDr = settings.Rows(0)
                        If reportSubject.LegacyRow IsNot Nothing Then
                            ' Clones the table schema and imports only the subject's row, so the
                            ' context holds its own one-row table instead of sharing the subject's
                            ' table.
                            .UserDt = reportSubject.LegacyRow.Table.Clone()
                            .UserDt.ImportRow(reportSubject.LegacyRow)
                            .UserDr = .UserDt.Rows(0)
                            ' The permission projection is applied only when all four snapshot
                            ' flags are true. Otherwise the imported legacy row is used exactly as
                            ' loaded.
                            If reportSubject.Snapshot.SchemaReady AndAlso reportSubject.Snapshot.Migrated AndAlso
                               reportSubject.Snapshot.RoleConfigured AndAlso reportSubject.Snapshot.EnforcementEnabled Then
                                SilaLegacyPermissionProjection.ApplyWithSnapshot(.UserDr, userNo, reportSubject.Snapshot)
                            End If
                        End If
                    End With
                    ' The reader runs inside the scope. If the generation differs afterwards, its
                    ' result is discarded and a retry message is returned instead.
                    Dim result = read()
                    If generation <> SilaPermissionEvaluator.GenerationForReader(source, userNo) Then
                        Return SilaAgentToolResult.Fail("تغيرت صلاحيات التقرير أثناء القراءة؛ أعد الطلب للحصول على نتيجة جديدة.")
                    End If
                    Return result
                End Using
            End Using
        Catch ex As ArgumentException
            Return SilaAgentToolResult.Fail(ex.Message)
        Catch
            Return SilaAgentToolResult.Fail("FINANCIAL_UNVERIFIED: تعذر تثبيت بيانات التقرير ونطاق صلاحياته؛ لم تُحسب أرقام بديلة. أعد الطلب أو افتح التقرير الأصلي.")
        End Try
    End Function

    ''' <summary>
    ''' Captures a new subject on every call, so each check re-reads the generation, the snapshot
    ''' and the legacy row.
    ''' </summary>
    Private Shared Function FreshPermission(ctx As SilaAgentToolContext, field As String, Optional fallback As Boolean = False) As Boolean
        Return SilaPermissionEvaluator.EvaluateLegacyPermissionFor(CaptureSubject(ctx), field, fallback).ExecuteAllowed
    End Function

    ''' <summary>
    ''' User number 0 can always read costs. Every other user needs ShowSarPay and must not have
    ''' HideFatoraDetails, and that second field is evaluated with a fallback of True rather than
    ''' False.
    ''' </summary>
    Private Shared Function CanReadCost(ctx As SilaAgentToolContext) As Boolean
        If ctx.Session.UserNo = 0 Then Return True
        Return FreshPermission(ctx, "ShowSarPay") AndAlso
               Not FreshPermission(ctx, "HideFatoraDetails", True)
    End Function

    ''' <summary>
    ''' Returns 0 when the text is blank, when nothing matches, or when several projects match.
    ''' Exact matches win over substring matches. For example, "Tower" against the projects "Tower"
    ''' and "Tower B" gives one exact match and resolves, while "Tow" gives two substring matches
    ''' and returns 0.
    ''' </summary>
    Friend Shared Function ResolveProjectId(cs As String, text As String) As Long
        Dim t = (If(text, "")).Trim()
        If t = "" Then Return 0
        Dim table = SilaProjectService.ReadProjects(cs, False, False, 0)
        ' The search text is normalised and lower-cased for name matching. Project numbers are
        ' compared against the trimmed raw text, without normalisation.
        Dim needle = VelratoCanonicalTerms.NormalizeArabic(t).ToLowerInvariant()
        Dim matches As New List(Of DataRow)(),
            exactMatches As New List(Of DataRow)()
        For Each r As DataRow In table.Rows
            Dim rowName = VelratoCanonicalTerms.NormalizeArabic(Convert.ToString(r("ProjectName"), System.Globalization.CultureInfo.InvariantCulture)).ToLowerInvariant()
            Dim rowNumber = Convert.ToString(r("ProjectNo"), System.Globalization.CultureInfo.InvariantCulture).Trim()
            ' A row can land in both lists. The exact list replaces the substring list only when
            ' it is non-empty.
            If rowName = needle OrElse rowNumber = t Then exactMatches.Add(r)
            If rowName.Contains(needle) Then matches.Add(r)
        Next
        If exactMatches.Count > 0 Then matches = exactMatches
        Return If(matches.Count = 1, Convert.ToInt64(matches(0)("ProjectID"), System.Globalization.CultureInfo.InvariantCulture), 0)
    End Function

    ''' <summary>
    ''' Returns True with branchID 0 when no branch filter applies. It returns False with errorText
    ''' set when the scope cannot be decided or the request is not allowed. All three ByRef outputs
    ''' are reset first, so callers never see stale values.
    ''' </summary>
    Friend Shared Function ResolveBranchScope(ctx As SilaAgentToolContext, branchText As String, ByRef branchID As Long, ByRef mainBranchID As Long, ByRef errorText As String) As Boolean
        branchID = 0 : mainBranchID = 0 : errorText = ""
        Dim enabled = BranchesEnabled(ctx.ConnectionString)
        ' When branches are enabled but the branch schema is not ready, the scope cannot be
        ' verified, so the method fails instead of reporting unscoped numbers.
        If enabled AndAlso Not VelratoBranchService.SchemaReady(ctx.ConnectionString) Then errorText = "تعذر التحقق من نطاق الفروع؛ لم تُحسب أرقام التقرير." : Return False
        Dim t = (If(branchText, "")).Trim()
        If Not enabled Then
            ' With branches disabled, naming a branch is an error and an empty name means no
            ' filter.
            If t <> "" Then errorText = "نظام الفروع غير مفعل في هذه الشركة." : Return False
            Return True
        End If
        Dim source = ctx.ConnectionString
        mainBranchID = SilaBranchSession.MainBranchId(source)
        Dim allowed = AllowedBranches(ctx)
        ' Empty branch text: an unrestricted user gets no filter, a user with exactly one allowed
        ' branch gets that branch, and a user with several allowed branches (or none) must name
        ' one.
        If t = "" Then
            If allowed Is Nothing Then Return True
            If allowed.Count = 1 Then branchID = allowed.First() : Return True
            errorText = "المستخدم مقيد بفروع محددة؛ حدد الفرع المطلوب." : Return False
        End If
        ' Matching works as in ResolveProjectId, but here an ambiguous match produces an error
        ' message instead of a silent 0.
        Dim needle = VelratoCanonicalTerms.NormalizeArabic(t).ToLowerInvariant()
        Dim matches As New List(Of DataRow)(),
            exactMatches As New List(Of DataRow)()
        With VelratoBranchService.ReadBranches(source, False)
            For Each r As DataRow In .Rows
                Dim rowName = VelratoCanonicalTerms.NormalizeArabic(Convert.ToString(r("BranchName"), System.Globalization.CultureInfo.InvariantCulture)).ToLowerInvariant()
                Dim rowNumber = Convert.ToString(r("BranchNo"), System.Globalization.CultureInfo.InvariantCulture).Trim()
                If rowName = needle OrElse rowNumber = t Then exactMatches.Add(r)
                If rowName.Contains(needle) Then matches.Add(r)
            Next
        End With
        If exactMatches.Count > 0 Then matches = exactMatches
        If matches.Count > 1 Then errorText = "اسم الفرع يطابق أكثر من فرع؛ اكتب رقم الفرع أو اسمه الكامل." : Return False
        If matches.Count = 1 Then
            Dim id = Convert.ToInt64(matches(0)("BranchID"), System.Globalization.CultureInfo.InvariantCulture)
            ' A uniquely matched branch must also be in the user's allowed set, unless that set is
            ' Nothing (all branches).
            If allowed IsNot Nothing AndAlso Not allowed.Contains(id) Then errorText = "لا يملك المستخدم صلاحية هذا الفرع." : Return False
            branchID = id : Return True
        End If
        errorText = "لم أجد فرعًا بهذا الاسم."
        Return False
    End Function

    ''' <summary>
    ''' Returns Nothing when the user may see all branches. Otherwise returns the allowed branch
    ''' ids. An empty set means every Contains check fails, so all branch-scoped rows are rejected.
    ''' </summary>
    Friend Shared Function AllowedBranches(ctx As SilaAgentToolContext) As HashSet(Of Long)
        If SilaPermissionEvaluator.EvaluateLegacyPermissionFor(CaptureSubject(ctx), "ShowAllBranches", False).ExecuteAllowed Then Return Nothing
        Return New HashSet(Of Long)(VelratoBranchService.AllowedBranchIds(ctx.ConnectionString, ctx.Session.UserNo))
    End Function

    ''' <summary>
    ''' Builds the permission subject from the session user, the current generation and a matching
    ''' snapshot. It throws when the context or session is missing, the user number is negative, or
    ''' the snapshot failed, is unavailable, or belongs to another user.
    ''' </summary>
    Private Shared Function CaptureSubject(ctx As SilaAgentToolContext) As SilaPermissionSubject
        If ctx Is Nothing OrElse ctx.Session Is Nothing OrElse ctx.Session.UserNo < 0 Then
            Throw New InvalidOperationException("تعذر التحقق من هوية قارئ التقرير.")
        End If
        Dim userNo = ctx.Session.UserNo
        Dim source = ctx.ConnectionString
        Dim generation = SilaPermissionEvaluator.GenerationForReader(source, userNo)
        Dim snapshot = SilaPermissionEvaluator.SnapshotForSource(userNo, source, generation)
        If snapshot Is Nothing OrElse snapshot.LoadFailed OrElse snapshot.StoreUnavailable OrElse snapshot.UserNo <> userNo Then
            Throw New InvalidOperationException("تعذر تثبيت صلاحيات مصدر التقرير.")
        End If
        Dim data = SilaPermissionDiagnostics.LoadLegacyRow(userNo, source)
        ' A legacy user row is mandatory for everyone except user 0, who may have no row.
        If userNo <> 0 AndAlso data Is Nothing Then Throw New InvalidOperationException("تعذر تثبيت نطاق المستخدم.")
        Return SilaPermissionSubject.ForUser(userNo, data, snapshot)
    End Function

    ''' <summary>
    ''' Opens a separate connection on every call. Callers such as ListProjects and
    ''' DemandWholeLedgerScope therefore each query the flag again.
    ''' </summary>
    Private Shared Function BranchesEnabled(source As String) As Boolean
        Using cn As New Data.SqlClient.SqlConnection(source)
            cn.Open()
            Return SilaBranchSession.ReadFeatureEnabled(cn, Nothing)
        End Using
    End Function

    ''' <summary>
    ''' Reads UseProjects from the same company-level settings row as ExecuteCaptured. A missing row
    ''' or a NULL value counts as disabled.
    ''' </summary>
    Private Shared Function ProjectsEnabled(source As String) As Boolean
        Using cn As New Data.SqlClient.SqlConnection(source),
              cmd As New System.Data.SqlClient.SqlCommand("SELECT TOP(1) UseProjects FROM TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber", cn)
            cn.Open()
            Dim value = cmd.ExecuteScalar()
            Return (value IsNot Nothing) AndAlso Not IsDBNull(value) AndAlso Convert.ToBoolean(value, System.Globalization.CultureInfo.InvariantCulture)
        End Using
    End Function

    ''' <summary>
    ''' Accepts only yyyy-MM-dd in the invariant culture. Blank or null text returns the fallback.
    ''' Any other text, for example "31/12", throws ArgumentException, which ExecuteCaptured passes
    ''' to the user as the message.
    ''' </summary>
    Private Shared Function ParseDate(text As String, fallback As DateTime) As DateTime
        Dim d As DateTime
        If DateTime.TryParseExact((If(text, "")).Trim(), "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) Then Return d
        If String.IsNullOrWhiteSpace(text) Then Return fallback
        Throw New ArgumentException("التاريخ غير صالح؛ اكتب التاريخ بصيغة yyyy-MM-dd.")
    End Function

    Private Shared Function SubLedgerSummary(ctx As SilaAgentToolContext, args As Newtonsoft.Json.Linq.JObject) As SilaAgentToolResult
        Dim cs = ctx.ConnectionString
        ' The scope check runs before any data is read. If it throws, the whole tool aborts with
        ' no partial output.
        DemandWholeLedgerScope(ctx)
        Dim asOf = ParseDate(SilaAgentText.Str(args, "as_of"), DateTime.Today)
        Dim controls = SilaSubLedgerControlService.LoadControls(cs)
        ' With no control accounts defined, the tool returns informational text with a row count
        ' of 0 instead of an empty table.
        If controls.Count = 0 Then Return SilaAgentToolResult.Text("لا توجد حسابات إجمالية معرفة للحساب التحليلي.", 0)
        Dim table = SilaSubLedgerReportService.LoadSummary(cs, controls, SilaSubLedgerControlService.ChartMode(), asOf)
        Dim sb As New System.Text.StringBuilder("ملخص الحسابات التحليلية حتى " & asOf.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & vbLf)
        ' Passes 30 and 3000 to TableForModel, the same values used for the checks table below.
        sb.AppendLine(SilaAgentText.TableForModel(table, 30, 3000))
        If SilaAgentText.Bool(args, "checks", False) Then
            Dim checks = SilaSubLedgerReportService.LoadChecks(cs, controls, SilaSubLedgerControlService.ChartMode(), asOf)
            sb.AppendLine("فحوص المطابقة:")
            sb.AppendLine(SilaAgentText.TableForModel(checks, 30, 3000))
        End If
        ' The row count reported is that of the summary table only. Rows from the checks table are
        ' not added.
        Return SilaAgentToolResult.Text(sb.ToString(), table.Rows.Count)
    End Function

    Private Shared Function DebtAging(ctx As SilaAgentToolContext, args As Newtonsoft.Json.Linq.JObject) As SilaAgentToolResult
        Dim cs = ctx.ConnectionString
        ' Passes True because this report enforces the cost-center limit itself, through
        ' visibleOnly on LoadAging.
        DemandWholeLedgerScope(ctx, True)
        Dim asOf = ParseDate(SilaAgentText.Str(args, "as_of"), DateTime.Today)
        ' The basis comparison ignores case. A missing basis, or any value other than "due", means
        ' ageing by document date.
        Dim byDue = (SilaAgentText.Str(args, "basis").ToLowerInvariant() = "due")
        Dim controls = SilaSubLedgerControlService.LoadControls(cs)
        ' An empty filter keeps all controls. Otherwise a control is kept when its normalised tree
        ' name or party-type caption contains the normalised filter text.
        Dim ctrlFilter = VelratoCanonicalTerms.NormalizeArabic(SilaAgentText.Str(args, "control")).ToLowerInvariant()
        If ctrlFilter <> "" Then
            controls = controls.Where(Function(c) VelratoCanonicalTerms.NormalizeArabic(If(c.TreeName, "")).ToLowerInvariant().Contains(ctrlFilter) _
                                     OrElse VelratoCanonicalTerms.NormalizeArabic(SilaSubLedgerControlService.PartyTypeCaption(c.PartyType)).ToLowerInvariant().Contains(ctrlFilter)).ToList()
        End If
        If controls.Count = 0 Then Return SilaAgentToolResult.Text("لم أجد حسابًا إجماليًا مطابقًا.", 0)
        Dim visibleOnly As Long = 0
        Dim subject = CaptureSubject(ctx)
        ' visibleOnly stays 0 (no cost-center restriction) for users holding ChangeTreeCost. Other
        ' users get their TreeCostID from SecurityNumber, which is 0 for user 0 and throws when
        ' the value is missing.
        If Not SilaPermissionEvaluator.EvaluateLegacyPermissionFor(subject, "ChangeTreeCost", False).ExecuteAllowed Then visibleOnly = SecurityNumber(subject, "TreeCostID")
        Dim table = SilaSubLedgerReportService.LoadAging(cs, controls, SilaSubLedgerControlService.ChartMode(), asOf, byDue, visibleOnly)
        Dim totalSb As New System.Text.StringBuilder()
        ' Captions are keyed by the bucket column names. A key in AgingBuckets that is not listed
        ' here would raise KeyNotFoundException, which ends in the generic failure.
        Dim bucketCap As New Dictionary(Of String, String) From {
            {"NotDue", "غير مستحق"}, {"D30", "حتى 30 يومًا"}, {"D60", "31-60"}, {"D90", "61-90"}, {"D180", "91-180"}, {"Over180", "أكثر من 180"}}
        totalSb.AppendLine("أعمار الديون حتى " & asOf.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & " (" & If(byDue, "حسب الاستحقاق", "حسب تاريخ المستند") & ")، الحسابات: " & table.Rows.Count.ToString(Globalization.CultureInfo.InvariantCulture))
        ' Totals are summed over every row, not only the top N shown later. SumColumn throws
        ' rather than report a partial total.
        totalSb.Append("الإجماليات: الرصيد " & SilaAgentAccountingTools.Fmt(SumColumn(table, "Balance")))
        For Each bucketKey In SilaSubLedgerReportService.AgingBuckets
            totalSb.Append(" | " & bucketCap(bucketKey) & " " & SilaAgentAccountingTools.Fmt(SumColumn(table, bucketKey)))
        Next
        totalSb.AppendLine()
        totalSb.AppendLine("دفعات مقدمة: " & SilaAgentAccountingTools.Fmt(SumColumn(table, "Advance")) & " | تجاوز السقف: " & SilaAgentAccountingTools.Fmt(SumColumn(table, "OverLimit")))
        ' Clamps "top" to the range 1 to 50: a value of 0 becomes 1, 200 becomes 50, and a missing
        ' value gives 15.
        Dim topN = CInt(Math.Max(1, Math.Min(50, SilaAgentText.Int(args, "top", 15))))
        Dim topTable = table.Clone()
        ' Ranks by absolute balance, so large credit balances count too. For example, balances of
        ' -900, 500 and 100 with top 2 keep -900 and 500.
        For Each row As DataRow In table.Rows.Cast(Of DataRow).OrderByDescending(Function(r) Math.Abs(SilaAgentAccountingTools.ToDec(r("Balance")))).Take(topN)
            topTable.ImportRow(row)
        Next
        ' Internal id columns are removed only from the copy sent to the model. The PDF uses the
        ' full table, with its own caption map.
        For Each internalColumn In {"ControlID", "TreeID", "PartyType"}
            If topTable.Columns.Contains(internalColumn) Then topTable.Columns.Remove(internalColumn)
        Next
        Dim result As New SilaAgentToolResult() With {.RowCount = table.Rows.Count}
        ' A PDF is built only when requested and when rows exist. Its subtitle is the first line
        ' of the totals text.
        If SilaAgentText.Str(args, "output").ToLowerInvariant() = "pdf" AndAlso table.Rows.Count > 0 Then
            Dim pdf = SilaAgentText.TableToPdf("أعمار الديون", totalSb.ToString().Split(CChar(vbLf))(0), table, New Dictionary(Of String, String) From {
                {"ControlName", "الحساب الإجمالي"}, {"TreeNum", "الرقم"}, {"TreeName", "الحساب التحليلي"}, {"MobileNo", "الهاتف"}, {"Balance", "الرصيد"},
                {"NotDue", "غير مستحق"}, {"D30", "30"}, {"D60", "60"}, {"D90", "90"}, {"D180", "180"}, {"Over180", "+180"}, {"Advance", "مقدم"}, {"OverLimit", "تجاوز السقف"}}, 5000, ctx.LogContext)
            result.UserFacing = SilaAgentText.PdfResult(pdf, "أعمار الديون", table.Rows.Count)
        End If
        ' The model text is always produced, even when a PDF is attached, and it states that the
        ' totals cover the whole scope while the table shows only the top rows.
        result.TextForModel = totalSb.ToString() & "الإجماليات تشمل كامل النطاق؛ الجدول التالي يعرض أكبر " & topTable.Rows.Count.ToString(Globalization.CultureInfo.InvariantCulture) & " حسابًا فقط:" & vbLf & SilaAgentText.TableForModel(topTable, topN, 3500)
        Return result
    End Function

    ''' <summary>
    ''' Strict sum: a missing table or column throws, and any DBNull cell throws instead of counting
    ''' as zero. An empty table returns 0.
    ''' </summary>
    Private Shared Function SumColumn(table As DataTable, column As String) As Decimal
        If table Is Nothing OrElse Not table.Columns.Contains(column) Then Throw New InvalidOperationException("نتيجة التقرير الأصلي غير مكتملة؛ لم يُحسب إجمالي بديل.")
        Dim total As Decimal = 0
        For Each row As DataRow In table.Rows
            If IsDBNull(row(column)) Then Throw New InvalidOperationException("إحدى قيم التقرير غير متاحة؛ لا يمكن اعتبارها صفرًا.")
            total += Convert.ToDecimal(row(column), Globalization.CultureInfo.InvariantCulture)
        Next
        Return total
    End Function

    Private Shared Function PartyCard(ctx As SilaAgentToolContext, args As Newtonsoft.Json.Linq.JObject) As SilaAgentToolResult
        Dim cs = ctx.ConnectionString
        ' Uses the default of False for costFilterSupported, so a user limited to a cost center
        ' aborts this report.
        DemandWholeLedgerScope(ctx)
        ' On web turns the account text first goes through AccountTextForLegacy. Otherwise the raw
        ' argument is resolved directly.
        Dim resolved = SilaTreeResolver.Resolve(New VelratoEntityRef("account") With {.Text = If(SilaAssistantGateway.IsWebTurn, SilaAgentCoreTools.AccountTextForLegacy(SilaAgentText.Str(args, "account"), ctx), SilaAgentText.Str(args, "account"))}, "account", ctx.LogContext)
        If resolved Is Nothing OrElse Not resolved.IsResolved Then Return SilaAgentToolResult.Fail("الحساب غير محدد بدقة. استعمل find_account أولًا.")
        Dim TreeID = resolved.ResolvedEntity.Id.Value
        ' A positive partyID means the account belongs to a unified party card, whose linked
        ' accounts are merged into one statement.
        Dim partyID = SilaPartyService.FindByTreeID(cs, TreeID)
        Dim sb As New System.Text.StringBuilder()
        sb.AppendLine("الحساب: " & resolved.ResolvedEntity.Name & " (" & TreeID.ToString(Globalization.CultureInfo.InvariantCulture) & ")")
        ' The statement starts with the resolved account and adds the party's customer and
        ' supplier accounts when they are positive and not already listed. For example, resolved
        ' tree 120 with CustomerTreeID 120 and SupplierTreeID 340 gives {120, 340}.
        Dim trees As New List(Of Long) From {TreeID}
        If partyID > 0 Then
            Dim parties = SilaPartyService.ReadParties(cs)
            ' Scans every party row for the matching PartyID. The column check sits inside the
            ' loop, so a table without PartyID adds nothing.
            For Each r As DataRow In parties.Rows
                If parties.Columns.Contains("PartyID") AndAlso Convert.ToInt64(r("PartyID"), System.Globalization.CultureInfo.InvariantCulture) = partyID Then
                    sb.AppendLine("بطاقة الحساب التحليلي: " & SilaAgentText.TableForModel(SingleRow(parties, r), 1, 800))
                    For Each nv In {"CustomerTreeID", "SupplierTreeID"}
                        If parties.Columns.Contains(nv) AndAlso r(nv) IsNot DBNull.Value Then
                            Dim bt = Convert.ToInt64(r(nv), System.Globalization.CultureInfo.InvariantCulture)
                            If bt > 0 AndAlso Not trees.Contains(bt) Then trees.Add(bt)
                        End If
                    Next
                End If
            Next
            ' The contacts section is written only when at least one contact row exists.
            Dim contacts = SilaPartyService.LoadContacts(cs, partyID)
            If contacts.Rows.Count > 0 Then sb.AppendLine("جهات الاتصال:" & vbLf & SilaAgentText.TableForModel(contacts, 10, 800))
        Else
            sb.AppendLine("(لا توجد بطاقة موحدة مرتبطة؛ الكشف للحساب نفسه.)")
        End If
        ' The credit line is omitted when CreditInfo returns blank text.
        Dim credit = SilaPartyService.CreditInfo(cs, TreeID)
        If Not String.IsNullOrWhiteSpace(credit) Then sb.AppendLine("الائتمان: " & credit)
        Dim f As DateTime, t As DateTime
        ' The period defaults to this_year, and PeriodDates fills f and t by reference.
        SilaAgentText.PeriodDates(SilaAgentText.ResolvePeriod(args, "this_year"), f, t, True)
        Dim statement = SilaPartyService.LoadStatement(cs, trees, f, t)
        sb.AppendLine("الكشف الموحد من " & f.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & " إلى " & t.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & ":")
        sb.AppendLine(SilaAgentText.TableForModel(statement, 25, 3000))
        ' The reported row count is that of the merged statement.
        Return SilaAgentToolResult.Text(sb.ToString(), statement.Rows.Count)
    End Function

    ''' <summary>
    ''' Builds a one-row table with the same schema so TableForModel can render a single party.
    ''' </summary>
    Private Shared Function SingleRow(table As DataTable, row As DataRow) As DataTable
        Dim result = table.Clone() : result.ImportRow(row)
        Return result
    End Function

    Private Shared Function ListProjects(ctx As SilaAgentToolContext, args As Newtonsoft.Json.Linq.JObject) As SilaAgentToolResult
        Dim cs = ctx.ConnectionString
        ' allowed is Nothing when branches are disabled or when the user may see all branches. In
        ' both cases no branch filter is applied.
        Dim allowed = If(BranchesEnabled(ctx.ConnectionString), AllowedBranches(ctx), Nothing)
        Dim table = SilaProjectService.ReadProjects(cs, False, False, 0)
        Dim needle = VelratoCanonicalTerms.NormalizeArabic(SilaAgentText.Str(args, "search")).ToLowerInvariant()
        Dim out As New DataTable()
        ' The output has a fixed column list. A column missing from the source becomes a String
        ' column filled with DBNull.
        For Each columnName In {"ProjectNo", "ProjectName", "ProjectTypeName", "ProjectStateName", "CustomerName", "ContractValue", "EstimatedCost", "DateStart", "DateFinish", "BranchName"}
            out.Columns.Add(columnName, If(table.Columns.Contains(columnName), table.Columns(columnName).DataType, GetType(String)))
        Next
        Dim canReadCost = VelratoAgentDimensionTools.CanReadCost(ctx)
        ' A restricted user with no BranchID column aborts the listing instead of receiving an
        ' unscoped list.
        If allowed IsNot Nothing AndAlso Not table.Columns.Contains("BranchID") Then
            Throw New InvalidOperationException("Missing project branch scope")
        End If
        For Each r As DataRow In table.Rows
            If needle = "" OrElse VelratoCanonicalTerms.NormalizeArabic(Convert.ToString(r("ProjectName"), System.Globalization.CultureInfo.InvariantCulture)).ToLowerInvariant().Contains(needle) Then
                If allowed IsNot Nothing AndAlso table.Columns.Contains("BranchID") Then
                    ' A null or non-positive BranchID is treated as the main branch, and
                    ' MainBranchId is queried for each such row.
                    Dim branchID = If(IsDBNull(r("BranchID")), CLng(0), Convert.ToInt64(r("BranchID"), System.Globalization.CultureInfo.InvariantCulture))
                    If branchID <= 0 Then branchID = SilaBranchSession.MainBranchId(cs)
                    If Not allowed.Contains(branchID) Then Continue For
                End If
                Dim values As New List(Of Object)()
                For Each c As DataColumn In out.Columns
                    ' EstimatedCost is blanked rather than removed, so the column layout is the
                    ' same for every user.
                    If c.ColumnName = "EstimatedCost" AndAlso Not canReadCost Then
                        values.Add(DBNull.Value)
                    Else
                        values.Add(If(table.Columns.Contains(c.ColumnName), r(c.ColumnName), DBNull.Value))
                    End If
                Next
                out.Rows.Add(values.ToArray())
            End If
        Next
        Return SilaAgentToolResult.Text("المشاريع:" & vbLf & SilaAgentText.TableForModel(out, 40, 4000), out.Rows.Count)
    End Function

    Private Shared Function ProjectStatement(ctx As SilaAgentToolContext, args As Newtonsoft.Json.Linq.JObject) As SilaAgentToolResult
        Dim cs = ctx.ConnectionString
        ' An id of 0 covers a blank, unmatched or ambiguous project name or number alike.
        Dim projectID = ResolveProjectId(cs, SilaAgentText.Str(args, "project"))
        If projectID <= 0 Then Return SilaAgentToolResult.Fail("لم أحدد المشروع بدقة. استعمل list_projects.")
        ' Branch check as in ListProjects. SingleOrDefault throws if ProjectID is duplicated,
        ' which ends in the generic failure.
        If BranchesEnabled(cs) Then
            Dim allowed = AllowedBranches(ctx)
            If allowed IsNot Nothing Then
                Dim projects = SilaProjectService.ReadProjects(cs, False, False, 0)
                If Not projects.Columns.Contains("BranchID") Then Throw New InvalidOperationException("Missing project branch scope")
                Dim projectRow As DataRow = projects.AsEnumerable().SingleOrDefault(Function(row) Convert.ToInt64(row("ProjectID"), System.Globalization.CultureInfo.InvariantCulture) = projectID)
                If projectRow Is Nothing Then Throw New InvalidOperationException("Project not available")
                Dim issuerBranch = If(IsDBNull(projectRow("BranchID")), CLng(0), Convert.ToInt64(projectRow("BranchID"), System.Globalization.CultureInfo.InvariantCulture))
                If issuerBranch <= 0 Then issuerBranch = SilaBranchSession.MainBranchId(cs)
                If Not allowed.Contains(issuerBranch) Then Return SilaAgentToolResult.Fail("المشروع خارج نطاق الفروع المسموحة للمستخدم.")
            End If
        End If
        ' f and t stay Nothing, meaning the project's whole life, unless some period argument is
        ' given. Even then they stay Nothing when the resolved period has a blank From.
        Dim f As DateTime? = Nothing, t As DateTime? = Nothing
        If SilaAgentText.Str(args, "period") <> "" OrElse SilaAgentText.Str(args, "from") <> "" OrElse
           SilaAgentText.Str(args, "to") <> "" OrElse SilaAgentText.Str(args, "period_text") <> "" Then
            Dim df = SilaAgentText.ResolvePeriod(args, "this_year")
            If Not String.IsNullOrWhiteSpace(df.From) Then
                Dim dFrom As DateTime, dTo As DateTime
                SilaAgentText.PeriodDates(df, dFrom, dTo, True)
                f = dFrom : t = dTo
            End If
        End If
        Dim stmt = VelratoProjectStatementService.Build(cs, projectID, f, t)
        Dim canRead = CanReadCost(ctx)
        Dim sb As New Text.StringBuilder()
        sb.AppendLine("كشف المشروع: " & stmt.ProjectName & If(stmt.ProjectNo <> "", " (" & stmt.ProjectNo & ")", "") & " — " & stmt.StateName & " / " & stmt.TypeName)
        If stmt.CustomerName <> "" Then sb.AppendLine("العميل: " & stmt.CustomerName)
        ' The estimated cost is appended only when the user may read costs. The contract value is
        ' always shown.
        sb.AppendLine("قيمة العقد: " & SilaAgentAccountingTools.Fmt(stmt.ContractValue) & If(canRead, " | التكلفة التقديرية: " & SilaAgentAccountingTools.Fmt(stmt.EstimatedCost), ""))
        sb.AppendLine("الإيرادات: " & SilaAgentAccountingTools.Fmt(stmt.Sales) & " | المردودات: " & SilaAgentAccountingTools.Fmt(stmt.SalesReturns) & " | صافي الإيراد: " & SilaAgentAccountingTools.Fmt(stmt.NetRevenue))
        sb.AppendLine("المصروفات: " & SilaAgentAccountingTools.Fmt(stmt.Expenses) & " | المشتريات: " & SilaAgentAccountingTools.Fmt(stmt.Purchases))
        sb.AppendLine("المقبوضات: " & SilaAgentAccountingTools.Fmt(stmt.Receipts) & " | المدفوعات: " & SilaAgentAccountingTools.Fmt(stmt.Payments) & " | المستندات: " & stmt.DocumentCount.ToString(Globalization.CultureInfo.InvariantCulture))
        If canRead Then
            sb.AppendLine("تكلفة المبيعات: " & SilaAgentAccountingTools.Fmt(stmt.NetCostOfSales) & " | المواد: " & SilaAgentAccountingTools.Fmt(stmt.NetMaterials) & " | إجمالي التكلفة: " & SilaAgentAccountingTools.Fmt(stmt.TotalCost))
            sb.AppendLine("مجمل الربح: " & SilaAgentAccountingTools.Fmt(stmt.GrossProfit) & " | صافي الربح: " & SilaAgentAccountingTools.Fmt(stmt.NetProfit) & If(stmt.ProfitMargin.HasValue, " | الهامش: " & stmt.ProfitMargin.Value.ToString(Globalization.CultureInfo.InvariantCulture) & "%", ""))
        Else
            sb.AppendLine("(التكلفة والأرباح مخفية لهذا المستخدم)")
        End If
        ' Time progress is measured against today, independent of the statement period.
        Dim progress = stmt.TimeProgress(DateTime.Today)
        If progress.HasValue Then sb.AppendLine("الإنجاز الزمني: " & progress.Value.ToString(Globalization.CultureInfo.InvariantCulture) & "%")
        ' The row count is the document count of the statement, not the number of text lines.
        Dim result As New SilaAgentToolResult() With {.RowCount = stmt.DocumentCount}
        If SilaAgentText.Bool(args, "documents", False) Then
            ' Reads at most 5000 document rows for the same period as the statement.
            Dim docs = VelratoProjectStatementService.ReadMovement(cs, projectID, f, t, 0, 0, 5000, "", 0)
            If Not canRead Then
                ' Drops every column whose name contains Cost or Profit, ignoring case. ToList
                ' takes a copy first, because removing columns while enumerating the live
                ' collection would fail.
                For Each col As DataColumn In docs.Columns.Cast(Of DataColumn)().Where(Function(c) c.ColumnName.IndexOf("Cost", StringComparison.OrdinalIgnoreCase) >= 0 OrElse c.ColumnName.IndexOf("Profit", StringComparison.OrdinalIgnoreCase) >= 0).ToList()
                    docs.Columns.Remove(col)
                Next
            End If
            Dim pdf = SilaAgentText.TableToPdf("مستندات المشروع " & stmt.ProjectName, "", docs, Nothing, 5000, ctx.LogContext)
            result.UserFacing = SilaAgentText.PdfResult(pdf, "مستندات المشروع", docs.Rows.Count)
            ' A count of exactly 5000 may mean rows were cut off, so the caution is added to the
            ' model text.
            If docs.Rows.Count >= 5000 Then sb.AppendLine("قائمة المستندات بلغت حد العرض 5000 سطر؛ لا تمثل هذه القائمة بالضرورة جميع مستندات المشروع.")
        End If
        result.TextForModel = sb.ToString()
        Return result
    End Function

    Private Shared Function BranchReports(ctx As SilaAgentToolContext, args As Newtonsoft.Json.Linq.JObject) As SilaAgentToolResult
        Dim cs = ctx.ConnectionString
        ' The allowed set (Nothing for all branches) is passed to both report services, which do
        ' the filtering.
        Dim allowed = AllowedBranches(ctx)
        Dim f As DateTime, t As DateTime
        ' The period defaults to this_month. The reconcile report uses only the end date t.
        SilaAgentText.PeriodDates(SilaAgentText.ResolvePeriod(args, "this_month"), f, t, True)
        Dim table As DataTable, title As String
        If SilaAgentText.Str(args, "report").ToLowerInvariant() = "reconcile" Then
            table = SilaBranchReportsService.ReconcileInterBranch(cs, t, allowed)
            title = "مطابقة جاري الفروع حتى " & t.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        Else
            table = SilaBranchReportsService.CompareBranches(cs, f, t, SilaAgentText.Bool(args, "exclude_interbranch", False), allowed)
            title = "مقارنة الفروع من " & f.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & " إلى " & t.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        End If
        If Not CanReadCost(ctx) Then
            ' Without cost permission, any column containing Profit or Cost is removed. ToList
            ' copies the matches before removal.
            For Each col In table.Columns.Cast(Of DataColumn)().Where(Function(c) c.ColumnName.IndexOf("Profit", StringComparison.OrdinalIgnoreCase) >= 0 OrElse c.ColumnName.IndexOf("Cost", StringComparison.OrdinalIgnoreCase) >= 0).ToList()
                table.Columns.Remove(col)
            Next
        End If
        Return SilaAgentToolResult.Text(title & vbLf & SilaAgentText.TableForModel(table, 40, 4000), table.Rows.Count)
    End Function

    ''' <summary>
    ''' Throws when a ledger-wide report cannot honour the user's limits: restricted branches while
    ''' branches are enabled, missing ShowHideTree, or a positive cost-center limit when the caller
    ''' does not filter by cost center itself. Each throw ends in ExecuteCaptured's generic failure.
    ''' </summary>
    Private Shared Sub DemandWholeLedgerScope(ctx As SilaAgentToolContext, Optional costFilterSupported As Boolean = False)
        Dim subject = CaptureSubject(ctx)
        If BranchesEnabled(ctx.ConnectionString) AndAlso AllowedBranches(ctx) IsNot Nothing Then Throw New InvalidOperationException("Native provider requires branch adapter")
        If Not SilaPermissionEvaluator.EvaluateLegacyPermissionFor(subject, "ShowHideTree", False).ExecuteAllowed Then Throw New InvalidOperationException("Native provider requires account visibility adapter")
        If Not costFilterSupported AndAlso
           Not SilaPermissionEvaluator.EvaluateLegacyPermissionFor(subject, "ChangeTreeCost", False).ExecuteAllowed AndAlso
           SecurityNumber(subject, "TreeCostID") > 0 Then
            Throw New InvalidOperationException("Native provider requires cost center adapter")
        End If
    End Sub

    ''' <summary>
    ''' User 0 has no security limits and gets 0. Every other user must have the column with a
    ''' non-null value, or the scope is treated as incomplete and the method throws.
    ''' </summary>
    Private Shared Function SecurityNumber(subject As SilaPermissionSubject, field As String) As Long
        If subject.UserNo = 0 Then Return 0
        If subject.LegacyRow Is Nothing OrElse Not subject.HasLegacyColumn(field) OrElse
           IsDBNull(subject.LegacyRow(field)) Then Throw New InvalidOperationException("Incomplete security scope")
        Return Convert.ToInt64(subject.LegacyRow(field), System.Globalization.CultureInfo.InvariantCulture)
    End Function

End Class
