' Builds and serves the account-balance and customer-debt reports for the report studio, and
' renders invoice or receipt templates for desktop sessions. LoadStudioNativeReport first sends
' comparison, financial and statement keys to their own loaders, then takes the report's parameter
' list from NativeBalanceEntry and rejects any argument not on it. Arguments are parsed by
' NativeReportId, NativeReportDate and NativeReportBoolean. The company, currency and account
' checks run in one serializable transaction before the balance read, which must report complete
' rows. RenderStudioNativeTemplate builds a print user and hooks ApplyStudioCapturedHeader into
' rendering, and ProcessNext runs queued work inside a company service scope.
Imports System.Data.SqlClient
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebPrints

    ''' <summary>
    ''' Returns the catalog entry for the balance report, or for the customer-debt report when
    ''' customers is True. LoadStudioNativeReport uses the entry both as the allow-list for argument
    ''' keys and as the source of the result's columns and catalog row.
    ''' </summary>
    Private Shared Function NativeBalanceEntry(customers As Boolean) As JObject
        Dim columns = New JArray()
        Dim columnDefs = {
            "TreeID|معرف الحساب|int",
            "TreeNum|رقم الحساب|text",
            "TreeName|اسم الحساب|text",
            "TreeParentName|الحساب الرئيسي|text",
            "CurrName|العملة|text",
            "TreeMelsavel|الرصيد ضمن النطاق|money",
            "HarakaMa|الحركة المدينة ضمن النطاق|money",
            "HarakaDa|الحركة الدائنة ضمن النطاق|money",
            "MobileNo|الهاتف|text",
            "TreeNote|ملاحظة الحساب|text",
            "BalanceStatus|حالة اكتمال الرصيد|text"}
        ' Each definition is split on '|' into key, caption and type, so "TreeID|...|int" becomes
        ' a column keyed TreeID of type int. None of the columns is marked for totals.
        For Each description In columnDefs
            Dim parts = description.Split("|"c)
            columns.Add(New JObject() From {
                {"key", parts(0)}, {"caption", parts(1)}, {"type", parts(2)},
                {"total", False}})
        Next

        Dim params = New JArray()
        Dim paramDefs = {
            "tree_id|الحساب الرئيسي|account",
            "from|من تاريخ|date",
            "to|إلى تاريخ|date",
            "curr_id|عملة العرض؛ صفر للعملة الأساسية مجمعة، وغير الأساسية لحركاتها فقط|currency",
            "tree_cost_id|مركز التكلفة|cost",
            "project_id|المشروع|project",
            "branch_id|الفرع؛ صفر لكل الفروع المصرح بها|branch",
            "hide_zero|إخفاء الأرصدة الصفرية|bool"}
        ' Every parameter is written under both naming pairs, key/name and caption/label, plus
        ' kind/type with the same value, and none is required, so an empty argument object is
        ' valid.
        For Each description In paramDefs
            Dim parts = description.Split("|"c)
            params.Add(New JObject() From {
                {"key", parts(0)}, {"name", parts(0)}, {"caption", parts(1)}, {"label", parts(1)},
                {"kind", parts(2)}, {"type", parts(2)}, {"required", False}})
        Next

        Return New JObject() From {
            {"key", If(customers, "customer_debts", "account_balances")},
            {"title", If(customers, "مديونية العملاء — المصدر الأصيل", "أرصدة الحسابات — المصدر الأصيل")},
            {"group", "accounting"},
            {"source", "native"},
            {"desktop_form", "FrmTreeMelsavel"},
            {"orientation", "landscape"},
            {"columns", columns},
            {"params", params},
            {"coverage", "SilaScopedAccountBalance.ReadNativeAccountReport; exact native rows; incomplete balances are unavailable"},
            {"notes", New JArray(
                "الرصيد وحركة الفترة يحتفظان بمعنى شاشة أرصدة الحسابات؛ لا يُعاد تصنيفهما كميزان مراجعة.",
                "التجميع المخصص للأرصدة غير مفعل دون تعريف دلالته.")}}
    End Function

    Friend Shared Function LoadStudioNativeReport(
        context As VelratoReportStudioContext,
        key As String,
        args As JObject) As ReportResult
        SilaReportStudioService.Demand(context)
        ' These three key families return before the balance-specific permission and argument
        ' checks below, so those checks never apply to them.
        If IsStudioComparisonKey(key) Then Return LoadStudioComparison(context, key, args)
        If IsStudioNativeFinancialKey(key) Then Return LoadStudioNativeFinancialReport(context, key, args)
        If IsStudioNativeStatementKey(key) Then Return LoadStudioNativeStatement(context, key, args)
        Dim customer = String.Equals(key, "customer_debts", StringComparison.Ordinal)
        If Not customer AndAlso key <> "account_balances" Then _
            Throw New InvalidOperationException("لم يربط هذا التقرير بمصدره الأصيل بعد.")
        ' Each of the two report keys is gated by its own report permission name.
        If Not context.ReportAllowed(If(customer, "BarTreeMelsavel_Madenon", "BarTreeMelsavel")) Then _
            Throw New UnauthorizedAccessException("لا توجد صلاحية التقرير.")
        ' A null args becomes an empty object, so the argument parsers below always have an object
        ' to index into.
        args = If(args, New JObject())
        Dim meta = NativeBalanceEntry(customer)
        Dim known As String() = DirectCast(meta("params"), JArray) _
            .OfType(Of JObject)().Select(Function(p) CStr(p("key"))).ToArray()
        ' Rejects any argument whose name is not one of the declared parameter keys. For example,
        ' {"foo":1} throws even though nothing would read it.
        If args.Properties().Any(Function(p) Array.IndexOf(known, p.Name) < 0) Then _
            Throw New ArgumentException("مرشح غير معرّف للتقرير الأصيل.")
        Dim balance As SilaAccountBalanceReportResult
        Dim scopeLabel As String
        Dim data, cat As DataTable
        Dim entry As DataRow
        ' The amounts permission check and all database work below run while this actor scope is
        ' open; it is disposed before the result table is built.
        Using Activator = SilaReportStudioService.EnterActor(context)
        If Not VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts() Then _
            Throw New UnauthorizedAccessException("لا توجد صلاحية عرض المبالغ.")
        Dim treeId = NativeReportId(args, "tree_id"), level As Integer = 0, rootId As Long = 0
        Dim filterCurrency = NativeReportId(args, "curr_id"), baseCurr As Long, currentName As String
        ' One serializable transaction covers the company read lock, the generation and
        ' source-binding comparison, and the currency and account lookups. Any later change to
        ' permissions or source therefore shows up as the mismatch checked here and not as a
        ' partial read. The transaction is only read from and then committed.
        Using verify As New SqlConnection(context.Source)
            verify.Open()
            Using tx = verify.BeginTransaction(IsolationLevel.Serializable)
                SilaPermissionPriorPolicyStore.LockCompanyForRead(verify, tx)
                If SilaPermissionPriorPolicyStore.CurrentNativeGenerationWithin(
                    verify, tx, context.Actor) <> context.Generation OrElse
                   SilaPermissionPriorPolicyStore.ReadSourceBinding(verify, tx) <>
                       context.SourceBinding Then _
                    Throw New UnauthorizedAccessException("تغيرت صلاحيات الشركة.")
                Dim base = VelratoStoreRepository.Table(verify, tx,
                    "SELECT TOP(1) CurrID FROM dbo.TblProgSetting " &
                    "WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber")
                If base.Rows.Count <> 1 OrElse base.Rows(0).IsNull("CurrID") Then _
                    Throw New InvalidOperationException("عملة الشركة الأساسية غير محددة.")
                baseCurr = Convert.ToInt64(base.Rows(0)("CurrID"),
                    System.Globalization.CultureInfo.InvariantCulture)
                ' A curr_id of 0 or missing means the base currency. Any other currency requires
                ' currency access on the context.
                If filterCurrency = 0 Then filterCurrency = baseCurr
                If filterCurrency <> baseCurr AndAlso Not context.CurrencyAccess Then _
                    Throw New UnauthorizedAccessException("لا توجد صلاحية العملات.")
                Dim cur = VelratoStoreRepository.Table(verify, tx,
                    "SELECT CurrName FROM dbo.TblCurrency WHERE CurrID=@id",
                    "@id", filterCurrency)
                If cur.Rows.Count <> 1 Then Throw New ArgumentException("العملة غير موجودة.")
                currentName = Convert.ToString(cur.Rows(0)("CurrName"),
                    System.Globalization.CultureInfo.InvariantCulture)
                ' For customer debts the account must lie under the configured customer root
                ' account, and a missing tree_id defaults to that root.
                If customer Then
                    Dim rb = VelratoStoreRepository.Table(verify, tx,
                        "SELECT TreeID_Customer FROM dbo.TblTreeStatic")
                    If rb.Rows.Count <> 1 OrElse rb.Rows(0).IsNull("TreeID_Customer") Then _
                        Throw New InvalidOperationException("حساب العملاء غير محدد.")
                    rootId = Convert.ToInt64(rb.Rows(0)("TreeID_Customer"),
                        System.Globalization.CultureInfo.InvariantCulture)
                    If rootId <= 0 Then Throw New InvalidOperationException("حساب العملاء غير محدد.")
                    If treeId = 0 Then treeId = rootId
                    ' The recursive query walks down from the root through TreeParentID and counts
                    ' how often the chosen account appears, the root itself included. Any count
                    ' other than 1 is rejected. A chain deeper than 100 levels makes SQL Server
                    ' fail the statement because of MAXRECURSION.
                    If Convert.ToInt32(VelratoStoreRepository.Scalar(verify, tx,
                           ";WITH roots AS(SELECT TreeID FROM dbo.TblTree WHERE TreeID=@root " &
                           "UNION ALL SELECT t.TreeID FROM dbo.TblTree t JOIN roots r " &
                           "ON t.TreeParentID=r.TreeID) SELECT COUNT(*) FROM roots WHERE TreeID=@id " &
                           "OPTION(MAXRECURSION 100)", "@root", rootId, "@id", treeId),
                           System.Globalization.CultureInfo.InvariantCulture) <> 1 Then _
                        Throw New ArgumentException("الحساب المختار ليس ضمن حساب العملاء.")
                End If
                ' A tree_id of 0 is only possible here for account_balances, and then the level
                ' stays 0.
                If treeId > 0 Then
                    Dim tr = VelratoStoreRepository.Table(verify, tx,
                        "SELECT TreeLevel FROM dbo.TblTree WHERE TreeID=@id AND ISNULL(Del,0)<>1",
                        "@id", treeId)
                    If tr.Rows.Count <> 1 Then Throw New ArgumentException("الحساب غير موجود.")
                    ' The level passed on is TreeLevel plus one, and it must fall in 1..10. A
                    ' TreeLevel of 3 gives 4, and a TreeLevel of -1 gives 0, which is rejected.
                    level = Convert.ToInt32(tr.Rows(0)("TreeLevel"),
                        System.Globalization.CultureInfo.InvariantCulture) + 1
                    If level < 1 OrElse level > 10 Then _
                        Throw New InvalidOperationException("مستوى الحساب غير صالح.")
                End If
                tx.Commit()
            End Using
        End Using
        Dim fromDate = NativeReportDate(args, "from"), toDate = NativeReportDate(args, "to")
        If fromDate.HasValue AndAlso toDate.HasValue AndAlso fromDate.Value > toDate.Value _
            Then Throw New ArgumentException("تاريخ البداية بعد النهاية.")
        ' The end date is later moved forward one day, and Date.MaxValue.Date.AddDays(1) would
        ' throw, so that value is rejected here with a clearer message.
        If toDate.HasValue AndAlso toDate.Value = Date.MaxValue.Date _
            Then Throw New ArgumentException("تاريخ النهاية خارج المدى.")
        Dim costId = NativeReportId(args, "tree_cost_id"), projectId = NativeReportId(args, "project_id")
        ' ResolveCost gets the parsed id only when tree_cost_id was present and non-blank, and
        ' Nothing otherwise. An explicit "0" and an absent key therefore reach it differently. A
        ' null result becomes cost 0.
        Dim rawCost = SilaReportStudioDimensionValidation.ResolveCost(
            context, If(args("tree_cost_id") IsNot Nothing AndAlso
                        args("tree_cost_id").Type <> JTokenType.Null AndAlso
                        CStr(args("tree_cost_id")).Trim() <> "", CType(costId, Long?), CType(Nothing, Long?)))
        costId = If(rawCost, 0)
        If projectId > 0 AndAlso Not SilaReportDimensions.ProjectsVisible() _
            Then Throw New UnauthorizedAccessException("المشاريع غير متاحة.")
        ' An id of 0 means no filter and is passed on as Nothing.
        Dim costFilter As Long? = If(costId <> 0, CType(costId, Long?), CType(Nothing, Long?))
        Dim projectFilter As Long? = If(projectId <> 0, CType(projectId, Long?), CType(Nothing, Long?))
        SilaReportStudioDimensionValidation.Demand(context, costFilter, projectFilter)
        Dim hideZero = NativeReportBoolean(args, "hide_zero")
        ' Hidden accounts are shown only when the user row has a non-null, non-zero ShowHideTree
        ' column. A missing column, a null value or zero all give False.
        Dim showHide As Boolean = context.UserRow IsNot Nothing AndAlso
            context.UserRow.Table.Columns.Contains("ShowHideTree") AndAlso
            Not context.UserRow.IsNull("ShowHideTree") AndAlso
            Convert.ToDecimal(context.UserRow("ShowHideTree"),
                System.Globalization.CultureInfo.InvariantCulture) <> 0
        ' The period arguments here are only today's date. The real from/to range is passed
        ' separately to the read calls below. The last argument keeps zero balances unless
        ' hide_zero was set.
        Dim requestedSelection = New SilaAccountBalanceReportSelection(treeId, level,
            If(treeId = 0, 0, level), True, showHide,
            "", currentName, False,
            Date.Today, Date.Today, If(customer, 1, 0),
            Not hideZero)
        ' A "to" of day D is passed on as D plus one day.
        Dim reportTo As Date? = If(toDate Is Nothing, CType(Nothing, Date?), toDate.Value.AddDays(1))
        ' The web path adds the session, the actor and a scope key. It passes the customer root
        ' for customer debts and the chosen account for balances, and it takes rawCost. The
        ' desktop path instead takes the normalized costFilter and the base currency.
        If context.IsWeb Then
            balance = SilaScopedAccountBalance.ReadWebAccountReportScoped(
                context.Source, context.WebSessionID, context.Actor, requestedSelection,
                If(customer, "accounting.customerdebts", "accounting.balances"),
                If(customer, rootId, treeId),
                fromDate, reportTo, NativeReportId(args, "branch_id"), filterCurrency,
                rawCost, projectFilter)
        Else
            balance = SilaScopedAccountBalance.ReadNativeAccountReport(
                context.Source, requestedSelection, filterCurrency, baseCurr,
                NativeReportId(args, "branch_id"), fromDate, reportTo, costFilter, projectFilter)
        End If
        ' The report is returned only when the read is ready and every account is complete.
        ' Otherwise the whole request fails and no partial rows are returned.
        If balance Is Nothing OrElse Not balance.Ready OrElse Not balance.AllComplete _
            Then Throw New InvalidOperationException("الرصيد غير متاح: لم يثبت اكتمال الحسابات ضمن صلاحيات الجلسة.")
        If Not If(context.IsWeb, SilaScopedAccountBalance.IsAccountReportCurrent(balance),
                  SilaScopedAccountBalance.IsAccountReportLocallyCurrent(balance)) _
            Then Throw New UnauthorizedAccessException("تغير نطاق الحسابات؛ أعد المعاينة.")
        ' The label joins the balance scope, the currency and how it is valued, and the cost and
        ' project ids. For example, costId 7 adds " | مركز التكلفة: 7", and 0 adds the text for
        ' all permitted.
        scopeLabel = balance.ScopeLabel & " | " & currentName & ": " &
            If(filterCurrency = baseCurr, "كل العملات بقيم القيود الأساسية",
               "حركات العملة المحددة بقيمتها الأصلية فقط") &
            " | مركز التكلفة: " & If(costId > 0, costId.ToString(
                System.Globalization.CultureInfo.InvariantCulture), "كل المسموح") &
            " | المشروع: " & If(projectId > 0, projectId.ToString(
                System.Globalization.CultureInfo.InvariantCulture), "كل المسموح")
        End Using
        ' The same Demand call runs again after the read, so a result is returned only if it still
        ' passes once the actor scope has closed.
        SilaReportStudioService.Demand(context)
        ' Works on a copy of the balance rows, dropping MelsavelMa and MelsavelDa when present, as
        ' these are not among the declared columns.
        data = balance.Rows.Copy()
        For Each col In {"MelsavelMa", "MelsavelDa"}
            If data.Columns.Contains(col) Then data.Columns.Remove(col)
        Next
        ' A one-row catalog table describes the report with the title, columns and parameters from
        ' the same metadata used above.
        cat = New DataTable()
        For Each col In {"ReportKey", "Title", "Orientation", "Columns", "Params",
                         "DesktopForm", "Source"}
            cat.Columns.Add(col, GetType(String))
        Next
        entry = cat.Rows.Add(key, CStr(meta("title")), "landscape",
            meta("columns").ToString(), meta("params").ToString(),
            "FrmTreeMelsavel", "native")
        ' Raw and Data are separate copies, so changes to one do not reach the other. The balance
        ' object is attached only for web sessions.
        Return New ReportResult With {.Entry = entry,
            .Columns = DirectCast(meta("columns"), JArray) _
                .OfType(Of JObject)().ToList(),
            .Shown = args.Properties().ToDictionary(Function(p) p.Name, Function(p) CObj(p.Value)),
            .Raw = data, .Data = data.Copy(), .Truncated = False,
            .FinancialScope = scopeLabel,
            .NativeCatalogContext = context,
            .NativeAccount = If(context.IsWeb, balance, Nothing)}
    End Function

    ''' <summary>
    ''' Returns 0 for a missing, null or blank argument. Otherwise it accepts only integer or string
    ''' tokens made of plain digits, because NumberStyles.None allows no sign, spaces or decimals.
    ''' "12" gives 12, while " 12", "-5" and values too large for a Long throw.
    ''' </summary>
    Private Shared Function NativeReportId(args As JObject, key As String) As Long
        Dim value = args(key)
        If value Is Nothing OrElse value.Type = JTokenType.Null OrElse
           CStr(value).Trim() = "" Then Return 0
        If value.Type <> JTokenType.Integer AndAlso value.Type <> JTokenType.String _
            Then Throw New ArgumentException("معرف غير صحيح: " & key)
        Dim result As Long
        If Not Long.TryParse(CStr(value), Globalization.NumberStyles.None,
               Globalization.CultureInfo.InvariantCulture, result) OrElse result < 0 _
            Then Throw New ArgumentException("معرف غير صحيح: " & key)
        Return result
    End Function

    ''' <summary>
    ''' Accepts only string tokens in exact yyyy-MM-dd form and returns the date part. Missing or
    ''' blank returns Nothing, and anything else throws.
    ''' </summary>
    Private Shared Function NativeReportDate(args As JObject, key As String) As Date?
        Dim value = args(key)
        If value Is Nothing OrElse value.Type = JTokenType.Null OrElse
           CStr(value).Trim() = "" Then Return Nothing
        Dim result As Date
        If value.Type <> JTokenType.String OrElse
           Not Date.TryParseExact(CStr(value), "yyyy-MM-dd",
               Globalization.CultureInfo.InvariantCulture,
               Globalization.DateTimeStyles.None, result) _
            Then Throw New ArgumentException("تاريخ غير صحيح: " & key)
        Return result.Date
    End Function

    ''' <summary>
    ''' A missing or null value is False. Booleans are used as they are, and "0" or "1", or integer
    ''' 0 or 1, map to False or True. Anything else throws, including an empty string.
    ''' </summary>
    Private Shared Function NativeReportBoolean(args As JObject, key As String) As Boolean
        Dim value = args(key)
        If value Is Nothing OrElse value.Type = JTokenType.Null Then Return False
        If value.Type = JTokenType.Boolean Then Return CBool(value)
        If CStr(value) = "0" Then Return False
        If CStr(value) = "1" Then Return True
        Throw New ArgumentException("قيمة منطقية غير صحيحة: " & key)
    End Function

    ''' <summary>
    ''' Renders an invoice or receipt template for desktop sessions only. Any family other than
    ''' "invoice" takes the receipt path.
    ''' </summary>
    Friend Shared Function RenderStudioNativeTemplate(
        context As VelratoReportStudioContext,
        family As String,
        sheet As Long,
        document As Long,
        beforeExport As Action(Of DevExpress.XtraReports.UI.XtraReport)) As Byte()
        If context.IsWeb Then Throw New InvalidOperationException( _
            "استخدم مسار الويب الموثق لهذه الجلسة.")
        SilaReportStudioService.Demand(context)
        ' The print user has an empty session id and takes its security row and the first program
        ' snapshot row from the context.
        Dim user As New PrintUser() With {
            .SessionID = Guid.Empty, .Security = context.UserRow,
            .Prog = context.ProgramSnapshot.Rows(0)}
        user.Web = New SilaWebRequests.WebUser() With {
            .UserNo = context.Actor, .Subject = context.Subject,
            .ConnectionString = context.Source}
        Using connection As New SqlConnection(context.Source)
            connection.Open()
            Dim actor = VelratoStoreRepository.Table(connection, Nothing,
                "SELECT UserName,UserSingPath FROM dbo.TblUser WHERE UserNo=@actor",
                "@actor", context.Actor)
            ' Name and signature path come from the user's row. Actor 0 with no row gets the fixed
            ' administrator name and an empty signature path, and any other unmatched actor is
            ' refused.
            If actor.Rows.Count = 1 Then
                user.Name = Txt(actor.Rows(0), "UserName")
                user.SignPath = Txt(actor.Rows(0), "UserSingPath")
            ElseIf context.Actor = 0 Then
                user.Name = "مدير النظام"
                user.SignPath = ""
            Else
                Throw New UnauthorizedAccessException()
            End If
            ' The company currency is read from the first program setting row. The left join means
            ' a missing currency row still gives one row, with a null name.
            Dim x = VelratoStoreRepository.Table(connection, Nothing,
                "SELECT TOP(1) p.CurrID,c.CurrName " &
                "FROM dbo.TblProgSetting p LEFT JOIN dbo.TblCurrency c " &
                "ON c.CurrID=p.CurrID WHERE ISNULL(p.ProgGroupNo,0)=0 " &
                "ORDER BY p.IDNumber")
            If x.Rows.Count <> 1 Then _
                Throw New InvalidOperationException("عملة الشركة غير متاحة.")
            user.SysCurrID = Convert.ToInt64(Num(x.Rows(0), "CurrID"))
            user.SysCurrName = Txt(x.Rows(0), "CurrName")
        End Using
        ' Each rendered report gets the captured company header first, and the caller's hook runs
        ' after that.
        Dim prepare As Action(Of DevExpress.XtraReports.UI.XtraReport) =
            Sub(report)
                ApplyStudioCapturedHeader(report, context.Source, sheet, family)
                If beforeExport IsNot Nothing Then beforeExport(report)
            End Sub
        Dim paper = "A4"
        Dim result = If(family = "invoice",
            RenderInvoice(context.Source, user, sheet, document, paper, False, prepare),
            RenderReceipt(context.Source, user, sheet, document, paper, prepare))
        ' Demand runs again after rendering, before the bytes are returned.
        SilaReportStudioService.Demand(context)
        Return result
    End Function

    ''' <summary>
    ''' Fills the report's company header from the branch of the first row in the report's DataTable
    ''' source, using no branch when the table has no BranchID column. The source must have rows,
    ''' and branch info must resolve to exactly one row. Only invoices receive the sheet's
    ''' FatoraBottomNote.
    ''' </summary>
    Friend Shared Sub ApplyStudioCapturedHeader(
        report As DevExpress.XtraReports.UI.XtraReport,
        source As String,
        sheet As Long,
        family As String)
        Dim sample = TryCast(report.DataSource, DataTable)
        If sample Is Nothing OrElse sample.Rows.Count = 0 Then _
            Throw New InvalidOperationException("مصدر معاينة القالب فارغ.")
        Dim infoTable = VelratoBranchInfoProvider.ReadInfoCaptured(
            If(sample.Columns.Contains("BranchID"), sample.Rows(0)("BranchID"), Nothing), source)
        If infoTable.Rows.Count <> 1 Then _
            Throw New InvalidOperationException("رأس المنشأة غير متاح من الشركة الملتقطة.")
        Dim sheetRow = FirstRow(source,
            "SELECT * FROM dbo.TblSheet WHERE SheetID=@sheet", "@sheet", sheet)
        ApplyInfo(report, infoTable.Rows(0),
            If(family = "invoice", Txt(sheetRow, "FatoraBottomNote"), ""), True)
    End Sub

    ''' <summary>
    ''' The class has only shared members and cannot be instantiated from outside.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Captures the current execution context before opening a company service scope, then copies
    ''' its ProgDr and ProgDt into the new scope's context. The queued item is processed inside that
    ''' scope, and the scope is disposed when ProcessNextInScope returns.
    ''' </summary>
    Public Shared Function ProcessNext(connectionString As String) As Boolean
        Dim previous = SilaExecutionUserContext.Current
        Using SilaExecutionUserContext.BeginCompanyServiceScope()
            SilaExecutionUserContext.Current.ProgDr = previous.ProgDr
            SilaExecutionUserContext.Current.ProgDt = previous.ProgDt
            Return ProcessNextInScope(connectionString)
        End Using
    End Function

End Class
