' Builds native final-account and financial-statement report data for Studio and web printing.
' ReadCapturedFinalCatalog turns a captured final-accounts selection into a DataTable whose
' columns come from the report's column definitions, and gives each row a kind.
' NativeStatementEntry builds a JSON catalog entry for each statement, deriving its columns from a
' newly constructed package. The Compat helpers read shown parameters from a string-keyed
' dictionary and fall back to 0, Nothing, "" or False. NativeStatementWorkerReport and
' StampNativeStatementJob check the session, actor and AI authority before a print job loads or
' records a native statement.
Imports Newtonsoft.Json.Linq
Partial Public NotInheritable Class SilaWebPrints

    Private Shared Function ReadCapturedFinalCatalog(
            context As VelratoReportStudioContext,
            key As String, result As ReportResult) As DataTable
        ' final_trading reads its data under the final_trading_account key, and every other key
        ' passes through unchanged; the row-kind rules below still test the original key.
        Dim sourceKey = If(key = "final_trading", "final_trading_account", key)
        ' Period, cost tree, project and branch come from result.Shown, so a missing from/to
        ' passes Nothing and a missing or blank id passes 0.
        Dim native = SilaFinalReportService.ReadCapturedSelection(
            context, sourceKey, CompatDate(result.Shown, "from"), CompatDate(result.Shown, "to"),
            CompatLong(result.Shown, "tree_cost_id"), CompatLong(result.Shown, "project_id"),
            CompatLong(result.Shown, "branch_id"), Nothing)
        ' Replaces any earlier scope text with the native scope label plus the fixed base-currency
        ' suffix.
        result.FinancialScope = native.ScopeLabel & " — عملة الشركة الأساسية"
        ' The output schema comes from the report's column definitions, so each defined column
        ' must have a case in the Select below.
        Dim catalog = CompatTable(result.Columns)
        Dim position As Long = 0
        For Each row As DataRow In native.Table.Rows
            position += 1
            Dim item = catalog.NewRow()
            Dim treeId As Long = 0
            ' Column 0 is parsed as an invariant integer; when parsing fails, for example on
            ' DBNull, which converts to "", treeId stays 0 and validTree is False. The TreeID cell
            ' is then left null, but the row is still classified as an id-0 row.
            Dim validTree = Long.TryParse(Convert.ToString(row(0), Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, treeId)
            Dim rowKind = "account"
            ' Order matters: the two fixed ids are checked first, then opening stock, which
            ' applies only to final_trading. Any remaining id of 0 is treated as a net-result row,
            ' and every other row stays "account".
            If treeId = 999999999 Then
                rowKind = "closing_stock"
            ElseIf treeId = 88888888 Then
                rowKind = "gross_income"
            ElseIf (key = "final_trading" AndAlso ((native.HasOpeningStockRow AndAlso treeId = native.OpeningStockAccountID) OrElse
                    (treeId = 0 AndAlso
                     Convert.ToString(row(2), Globalization.CultureInfo.InvariantCulture) = "مخزون أول المدة"))) Then
                ' Opening stock is matched by the package's opening stock account id when it
                ' reports one, or by a zero id whose column 2 caption equals the fixed text
                ' exactly.
                rowKind = "opening_stock"
            ElseIf treeId = 0 Then
                ' For id-0 rows, a null credit (column 3) decides the kind: in final_profit_loss,
                ' null credit gives net_income and otherwise net_loss; in other keys, null credit
                ' gives net_loss and otherwise net_profit. For example, a final_trading row with
                ' id 0 and credit 500 becomes net_profit.
                rowKind = If(key = "final_profit_loss",
                    If(row.IsNull(3), "net_income", "net_loss"),
                    If(row.IsNull(3), "net_loss", "net_profit"))
            End If
            For Each column As DataColumn In catalog.Columns
                Select Case column.ColumnName
                    ' RowNo is a 1-based count of source rows, incremented before each row is
                    ' built.
                    Case "RowNo" : item(column) = position
                    Case "TreeID" : If validTree Then item(column) = treeId
                    Case "Debit" : item(column) = row(1)
                    Case "DebitCaption" : item(column) = row(2)
                    Case "Credit" : item(column) = row(3)
                    Case "CreditCaption" : item(column) = row(4)
                    Case "RowKind" : item(column) = rowKind
                    ' An unmapped column name throws, so adding a column definition for these
                    ' reports needs a matching case here.
                    Case Else : Throw New InvalidOperationException("حقل الحسابات الختامية غير مسجل: " & column.ColumnName)
                End Select
            Next
            catalog.Rows.Add(item)
        Next
        Return catalog
    End Function

    ' تحويل معاملات Studio المحقونة إلى JSON يطابق ما يرسله عارض الويب فعلياً.
    Private Shared Function CompatNativeParameters(args As Dictionary(Of String, Object)) As JObject
        Dim out As New JObject()
        For Each kv In args
            ' Null and DBNull become JSON null, and dates become yyyy-MM-dd strings without a
            ' time. All other values go through JToken.FromObject.
            If kv.Value Is Nothing OrElse kv.Value Is DBNull.Value Then
                out(kv.Key) = JValue.CreateNull()
            ElseIf TypeOf kv.Value Is Date Then
                out(kv.Key) = DirectCast(kv.Value, Date).ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
            Else
                out(kv.Key) = JToken.FromObject(kv.Value)
            End If
        Next
        Return out
    End Function

    Private Shared Function CompatTable(columns As IEnumerable(Of JObject)) As DataTable
        Dim table As New DataTable()
        For Each c As JObject In columns
            Dim t As String = CStr(c("type"))
            ' Types listed in ReportNumericTypes map to Decimal, "int" to Long, "date" to Date and
            ' "bool" to Boolean; any other type string becomes a String column.
            table.Columns.Add(CStr(c("key")), If(ReportNumericTypes.Contains(t),
                GetType(Decimal),
                If(t = "int", GetType(Long),
                If(t = "date", GetType(Date),
                If(t = "bool", GetType(Boolean), GetType(String))))))
        Next
        Return table
    End Function

    Private Shared Function CompatLong(args As Dictionary(Of String, Object), key As String) As Long
        Dim raw As Object = Nothing
        ' Missing, null, DBNull and empty-text values all return 0, so callers cannot tell an
        ' absent value from an explicit 0.
        If Not args.TryGetValue(key, raw) OrElse raw Is Nothing OrElse raw Is DBNull.Value OrElse
           Convert.ToString(raw, Globalization.CultureInfo.InvariantCulture) = "" Then Return 0
        ' Text that is not a number fails inside Convert.ToDecimal before the range check runs.
        Dim value = Convert.ToDecimal(raw, Globalization.CultureInfo.InvariantCulture)
        ' Negative, fractional and oversized values are rejected as an invalid envelope. For
        ' example, "12.0" passes as 12, while "12.5" or "-1" throws.
        If value < 0 OrElse value <> Decimal.Truncate(value) OrElse value > Long.MaxValue Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "")
        Return CLng(value)
    End Function

    Private Shared Function CompatNullableId(args As Dictionary(Of String, Object), key As String, keepZero As Boolean) As Long?
        Dim raw As Object = Nothing
        ' Only a missing, null or DBNull value returns Nothing at this point; empty text falls
        ' through and reads as 0.
        If Not args.TryGetValue(key, raw) OrElse raw Is Nothing OrElse raw Is DBNull.Value Then Return Nothing
        Dim value = CompatLong(args, key)
        ' A value of 0 becomes Nothing unless keepZero is set. For example, a branch_id of 0 with
        ' keepZero False returns Nothing.
        Return If(value <> 0 OrElse keepZero, CType(value, Long?), Nothing)
    End Function

    Private Shared Function CompatText(args As Dictionary(Of String, Object), key As String) As String
        Dim raw As Object = Nothing
        If Not args.TryGetValue(key, raw) OrElse raw Is Nothing OrElse raw Is DBNull.Value Then Return ""
        Return Convert.ToString(raw, Globalization.CultureInfo.InvariantCulture).Trim()
    End Function

    Private Shared Function CompatBool(args As Dictionary(Of String, Object), key As String) As Boolean
        Dim text = CompatText(args, key)
        ' After trimming, only "1" or "true" in any letter case counts as true; a missing key
        ' gives "" and therefore False.
        Return text = "1" OrElse text.Equals("True", StringComparison.OrdinalIgnoreCase)
    End Function

    Private Shared Function CompatDate(args As Dictionary(Of String, Object), key As String) As Date?
        Dim raw As Object = Nothing
        If Not args.TryGetValue(key, raw) OrElse raw Is Nothing OrElse raw Is DBNull.Value Then Return Nothing
        ' The time part is dropped, and unparseable text throws from Convert.ToDateTime instead of
        ' returning Nothing.
        Return Convert.ToDateTime(raw, Globalization.CultureInfo.InvariantCulture).Date
    End Function

    Private Shared Function CompatCellText(row As DataRow, key As String) As String
        ' DBNull cells read as "", and other values are converted with invariant culture.
        Return If(row.IsNull(key), "", Convert.ToString(row(key), Globalization.CultureInfo.InvariantCulture))
    End Function


    Private Shared Sub StampNativeStatementJob(
            c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction,
            job As DataRow, stamp As SilaAiArtifactAuthority.Snapshot)
        ' A job without a snapshot is left unstamped.
        If stamp Is Nothing Then Return
        ' Only statement and report jobs may carry a native AI stamp; any other kind is rejected.
        If Txt(job, "Kind") <> "statement" AndAlso Txt(job, "Kind") <> "report" Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "")
        ' The snapshot is verified on the same connection and transaction that the update uses.
        SilaAiArtifactAuthority.VerifyWithin(stamp, c, tx)
        ' The update matches only a job that belongs to the snapshot's user and session and is
        ' still processing. Any row count other than one raises 51433. The source key is
        ' native.statement for statement jobs or statement report keys, and native.catalog_report
        ' otherwise.
        VelratoStoreRepository.Exec(c, tx, "UPDATE sila_web.PrintJob SET AiAuthorityGeneration=@g,AiPrivacyGeneration=@p,AiSessionID=@s,AiSourceKey=@source WHERE JobID=@id AND UserNo=@u AND SessionID=@s AND State='processing'; IF @@ROWCOUNT<>1 THROW 51433,'WEB_PERMISSION_DENIED',1;",
            "@g", stamp.Generation, "@p", stamp.PrivacyGeneration, "@s", stamp.SessionId, "@id", job("JobID"), "@u", stamp.UserNo, "@source", If(Txt(job, "Kind") = "statement" OrElse IsStatementReport(Txt(job, "ReportKey")), "native.statement", "native.catalog_report"))
    End Sub

    Friend Shared Function IsStudioNativeStatementKey(key As String) As Boolean
        Return key IsNot Nothing AndAlso NativeStatementTitles.ContainsKey(key)
    End Function

    Private Shared Function NativeStatementWorkerReport(
            cs As String, key As String, shown As Dictionary(Of String, Object), user As PrintUser) As ReportResult
        ' A missing user or an empty session id cannot capture a web context, so it is rejected
        ' first.
        If user Is Nothing OrElse user.SessionID = Guid.Empty Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "")
        Dim context = VelratoReportStudioContext.CaptureWeb(cs, user.SessionID)
        ' The actor of the captured context must be the same web user that owns the print request.
        If context.Actor <> user.Web.UserNo Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        Return LoadStudioNativeStatement(context, key, JObject.FromObject(shown))
    End Function

    Friend Shared Function StudioNativeStatementEntries(context As VelratoReportStudioContext) As JArray
        Dim entries As New JArray()
        ' Authority is demanded both before and after the entries are built, so a list is returned
        ' only if authority still holds once the actor scope has closed.
        SilaReportStudioService.DemandCurrentAuthority(context)
        Using SilaReportStudioService.EnterActor(context)
            ' تُمنح جميع قوائم M5 مورداً واحداً من كتالوج القوائم 1–6؛ لا تظهر صفاً لقائمة ممنوعة بوصفها لغزاً أو عدم توفر بيانات.
            If Not context.ReportAllowed("BarFinancialStatements") OrElse
                    Not VelratoModuleAccessService.ScopeAvailable("FinancialSheets") OrElse
                    Not VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts() Then Return entries
            ' When all three checks pass, each key in NativeStatementTitles yields exactly one
            ' entry.
            For Each key In NativeStatementTitles.Keys
                entries.Add(NativeStatementEntry(key))
            Next
        End Using
        SilaReportStudioService.DemandCurrentAuthority(context)
        Return entries
    End Function

    Private Shared Function StatementTable(package As SilaFinancialStatementPackageResult, key As String) As DataTable
        ' Maps a statement key to its table in the package; an unknown key throws.
        Select Case key
            Case "financial_position" : Return package.FinancialPosition
            Case "income_statement" : Return package.ProfitLossAndOci
            Case "cash_flow" : Return package.CashFlows
            Case "financial_equity" : Return package.ChangesInEquity
            Case "financial_notes" : Return package.Notes
            Case "financial_diagnostics" : Return package.Diagnostics
            Case Else : Throw New ArgumentException("القائمة المالية غير مسجلة.")
        End Select
    End Function

    Private Shared Function NativeStatementEntry(key As String) As JObject
        If Not IsStudioNativeStatementKey(key) Then Throw New ArgumentException("القائمة المالية غير مسجلة.")
        ' The headers must cover every column of every package table, otherwise the loop below
        ' throws for the unmapped column.
        Dim headers = New Dictionary(Of String, String)(StringComparer.Ordinal) From {
            {"RowNo", "م"}, {"RowKind", "نوع السطر"}, {"LineCode", "رمز البند"}, {"StatementLine", "البيان"},
            {"NoteCode", "رمز الإيضاح"}, {"CurrentAmount", "الفترة الحالية"}, {"ComparativeAmount", "فترة المقارنة"},
            {"SortOrder", "ترتيب السطر"}, {"LineKey", "مفتاح البند"}, {"MapTreeID", "معرف حساب الربط"},
            {"MovementCode", "رمز الحركة"}, {"Capital", "رأس المال"}, {"Reserves", "الاحتياطيات"},
            {"RetainedEarnings", "الأرباح المحتجزة"}, {"Partners", "الشركاء"}, {"OtherEquity", "حقوق ملكية أخرى"},
            {"Total", "إجمالي حقوق الملكية"}, {"ComparativeCapital", "رأس المال المقارن"},
            {"ComparativeReserves", "الاحتياطيات المقارنة"}, {"ComparativeRetainedEarnings", "الأرباح المحتجزة المقارنة"},
            {"ComparativePartners", "الشركاء المقارن"}, {"ComparativeOtherEquity", "حقوق الملكية الأخرى المقارنة"},
            {"ComparativeTotal", "إجمالي حقوق الملكية المقارن"}, {"NoteTitle", "عنوان الإيضاح"},
            {"NoteText", "نص الإيضاح"}, {"IsRequired", "إيضاح مطلوب"}, {"IsConditional", "إيضاح مشروط"},
            {"IsCompleted", "مكتمل"}, {"IsNotApplicable", "غير منطبق"}, {"NotApplicableReason", "سبب عدم الانطباق"},
            {"Severity", "درجة التشخيص"}, {"DiagnosticCode", "رمز التشخيص"}, {"StatementCode", "رمز القائمة"},
            {"Message", "رسالة التشخيص"}, {"TreeID", "معرف الحساب"}, {"TreeName", "اسم الحساب"},
            {"Amount", "قيمة التشخيص"}, {"QaidID", "معرف القيد"}, {"IDNumber", "معرف السطر"},
            {"DiagnosticKind", "نوع التشخيص"}, {"CanOverride", "يسمح بتجاوز محاسبي"}}
        ' RowNo always comes first as an int column, with no native_field.
        Dim columns As New JArray(New JObject() From {
            {"key", "RowNo"}, {"caption", headers("RowNo")}, {"type", "int"}, {"total", False}})
        ' The column layout is read from a newly constructed package, not from loaded data.
        For Each column As DataColumn In StatementTable(New SilaFinancialStatementPackageResult(), key).Columns
            If Not headers.ContainsKey(column.ColumnName) Then Throw New InvalidOperationException("حقل مالي أصيل لم تسجل دلالته: " & column.ColumnName)
            ' Decimal maps to money, Long or Integer to int, and Boolean to bool; every other
            ' type, dates included, becomes text. No column is totalled.
            Dim type = If(column.DataType Is GetType(Decimal), "money",
                If(column.DataType Is GetType(Long) OrElse column.DataType Is GetType(Integer), "int",
                    If(column.DataType Is GetType(Boolean), "bool", "text")))
            columns.Add(New JObject() From {{"key", column.ColumnName}, {"caption", headers(column.ColumnName)},
                {"native_field", column.ColumnName}, {"type", type}, {"total", False}})
        Next
        ' Every entry offers the same four parameters, each passed False for its last argument.
        Dim params = New JArray(
            NativeFinancialParameter("period_id", "الفترة المالية؛ صفر لأحدث فترة أصلية", "int", False),
            NativeFinancialParameter("issue_id", "الإصدار المحفوظ؛ صفر للمسودة الحالية", "int", False),
            NativeFinancialParameter("display_scale", "وحدة العرض: 1 أو 1000؛ الإصدار المحفوظ يحتفظ بوحدته", "int", False),
            NativeFinancialParameter("branch_id", "الفرع ضمن صلاحيات المستخدم", "branch", False))
        ' Each entry is marked as a native accounting source that opens the desktop
        ' FrmFinancialStatements form in landscape.
        Return New JObject() From {
            {"key", key}, {"title", NativeStatementTitles(key)}, {"group", "accounting"}, {"source", "native"},
            {"desktop_form", "FrmFinancialStatements"}, {"orientation", "landscape"}, {"columns", columns}, {"params", params},
            {"notes", New JArray("العملة الأساسية ووحدة العرض كما في الفترة الأصلية؛ صفوف الإجمالي والعناوين لا يعاد جمعها.", "القراءة الأصلية الملتقطة لا تعد أو تعتمد إصداراً ولا تصلح البيانات تلقائياً.")},
            {"coverage", "native financial package; single captured transaction; no inferred aggregates"}}
    End Function

End Class
