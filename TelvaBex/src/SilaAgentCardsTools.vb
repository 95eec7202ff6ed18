' Provides read-only agent tools that answer questions about the chart of accounts, customer
' groups, currencies, the user's document books and single documents, each returning Arabic text
' built from SQL lookups. Create registers every tool with its schema, permission list and
' handler, and each handler calls one private function here. Account questions go through
' ResolveAccountId, then VisibilityFilter, then a per-account balance read from
' SilaAiFinancialAccounts.ReadRoot. DocumentDetail applies the current user's book and owner
' permission conditions to headers before it reads any lines. Balance tables are registered with
' SilaAgentCommitments.Current when one exists.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports Newtonsoft.Json.Linq

''' <summary>
''' أدوات البطاقات والكتالوج: بطاقة حساب واحد، تصفح شجرة الحسابات المباشرة،
''' مجموعات العملاء، سعر الصرف، دفاتر المستخدم، وتفاصيل مستند (فاتورة/إيصال/قيد)
''' — الأرصدة شاملة الفروع (ReadRoot لكل حساب)، والتفاصيل تراعي صلاحيات المستخدم الحالي.
''' </summary>
Public NotInheritable Class SilaAgentCardsTools
    ''' <summary>
    ''' Shared with other code through Friend access, and reused as the account_card tool's
    ''' AnyPermission list, so both places use the same set of permission names.
    ''' </summary>
    Friend Shared ReadOnly AccountCardPermissions As String() = {
        "BarTree", "BarCustomer", "BarSupplier", "BarKhazena", "BarBank",
        "BarEmployee", "BarMasrof", "BarOtherMaden", "BarOtherDaen", "BarMandob",
        "BarTreeMelsavel", "BarTreeHaraka", "BarParty", "BarSubLedgerParties"}

    ''' <summary>
    ''' The constructor is private, so the class is never instantiated and all members are used
    ''' through the type.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Maps the friendly root keys in the chart_of_accounts schema to column names in
    ''' TblTreeStatic. Keys match without regard to case, so "Banks" and "banks" give the same
    ''' column. Each column name is later put directly into SQL text, so only these fixed values
    ''' ever reach that query.
    ''' </summary>
    Private Shared ReadOnly Roots As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"customers", "TreeID_Customer"},
        {"suppliers", "TreeID_Supplier"},
        {"employees", "TreeID_Employee"},
        {"cashboxes", "TreeID_Khazena"},
        {"banks", "TreeID_Bank"},
        {"expenses", "TreeID_Masrof"},
        {"other_debtors", "TreeID_OtherMaden"},
        {"other_creditors", "TreeID_OtherDaen"},
        {"salespeople", "TreeID_Mandob"},
        {"sales", "TreeID_TotalPay"},
        {"purchases", "TreeID_TotalShra"},
        {"inventory", "TreeID_Makhzon"}}

    ''' <summary>
    ''' Gives display names for document type numbers, used by BooksList and KindName. Numbers not
    ''' listed here fall back to a generic label in both callers.
    ''' </summary>
    Friend Shared ReadOnly DocumentKindNames As New Dictionary(Of Integer, String) From {
        {1, "فاتورة مبيعات"}, {2, "فاتورة مشتريات"}, {3, "مردود مبيعات"},
        {4, "مردود مشتريات"}, {5, "عرض سعر"}, {6, "مخزون أول المدة"},
        {7, "تسوية جردية"}, {8, "إيصال قبض"}, {9, "إيصال صرف"},
        {10, "مذكرة مخزون/تحويل"}, {11, "قيد يومية"}, {12, "إيصال تحويل/تسوية"},
        {13, "طلب شراء"}, {14, "فاتورة تصنيع"}, {15, "إذن صرف"},
        {16, "إذن استلام"}, {17, "أمر بيع"}, {18, "أمر شراء"}, {24, "مذكرة جرد"}}

    ''' <summary>
    ''' Builds a new tool list on each call, one entry for each handler below. Each handler wraps
    ''' its synchronous result in Task.FromResult, because the tool contract expects a task.
    ''' </summary>
    Public Shared Function Create() As List(Of SilaAgentTool)
        Dim tools As New List(Of SilaAgentTool)()
        ' In a web turn, the query first goes through SilaAgentCoreTools.AccountTextForLegacy
        ' before it is resolved. Otherwise the raw query text is resolved as it is.
        tools.Add(New SilaAgentTool With {
            .Name = "account_card",
            .Description =
                "بطاقة حساب واحد من دليل الحسابات (عميل، مورد، خزينة، مصرف، موظف، مصروف...): " &
                "الرقم والاسم والحساب الرئيسي والمجموعة والهاتف والعملة ومجموعة العملاء وسقف " &
                "التعامل وأيام الاستحقاق، ومجموع المدين والدائن والرصيد وآخر حركة. " &
                "أمثلة: account_card{query:'الخزينة الرئيسية'}، account_card{query:'1101'}. " &
                "للأرصدة التجميعية لحساب رئيسي استعمل chart_of_accounts.",
            .Schema = SilaAgentText.ObjectSchema(New JProperty() {
                SilaAgentText.Prop("query", "string", "اسم الحساب أو رقمه كما كتبه المستخدم.")
            }, "query"),
            .PermissionGroup = "account",
            .AnyPermission = AccountCardPermissions,
            .Handler = Function(context, args) _
                Task.FromResult(AccountCard(context,
                    If(SilaAssistantGateway.IsWebTurn,
                       SilaAgentCoreTools.AccountTextForLegacy(SilaAgentText.Str(args, "query"), context),
                       SilaAgentText.Str(args, "query"))))
        })
        ' The schema names no required property, so root, parent and top may all be absent.
        ' ChartOfAccounts then falls back to the top-level accounts with a limit of 60.
        tools.Add(New SilaAgentTool With {
            .Name = "chart_of_accounts",
            .Description =
                "تصفح دليل الحسابات: الحسابات المباشرة تحت حساب رئيسي مع رصيد كل منها شاملًا " &
                "فروعه، وعدد فروعه. اختر root لجذر معروف أو parent لاسم/رقم حساب رئيسي. أمثلة: " &
                "chart_of_accounts{root:'cashboxes'}، chart_of_accounts{parent:'المصروفات الإدارية'}، " &
                "chart_of_accounts{root:'top'}.",
            .Schema = SilaAgentText.ObjectSchema(New JProperty() {
                SilaAgentText.Prop("root", "string", "جذر معروف.",
                    New String() {"top", "customers", "suppliers", "employees", "cashboxes", "banks",
                                  "expenses", "other_debtors", "other_creditors", "salespeople",
                                  "sales", "purchases", "inventory"}),
                SilaAgentText.Prop("parent", "string", "اسم أو رقم الحساب الرئيسي (بدل root)."),
                SilaAgentText.Prop("top", "integer", "أقصى عدد للحسابات (افتراضي 60).")
            }),
            .PermissionGroup = "account",
            .AnyPermission = New String() {"BarTree", "BarTreeMelsavel", "BarMezanAlmoraja"},
            .Handler = Function(context, args) Task.FromResult(ChartOfAccounts(context, args))
        })
        ' IsAvailable hides this tool whenever TblCustomerGroup does not exist, so the handler's
        ' query never runs against a database that lacks the table.
        tools.Add(New SilaAgentTool With {
            .Name = "customer_groups",
            .Description =
                "مجموعات العملاء: نوع السعر لكل مجموعة، نسبة الزيادة، سقف التعامل، أيام " &
                "الاستحقاق، وعدد العملاء فيها. مثال: customer_groups{}.",
            .Schema = SilaAgentText.ObjectSchema(),
            .AnyPermission = New String() {"BarCustomerGroup", "BarCustomer"},
            .IsAvailable = Function(context) SilaAgentOperationsTools.TableExists("TblCustomerGroup"),
            .Handler = Function(context, args) Task.FromResult(CustomerGroups(context))
        })
        ' No AnyPermission or PermissionGroup is set here, so this registration places no
        ' permission list on currencies.
        tools.Add(New SilaAgentTool With {
            .Name = "currencies",
            .Description =
                "العملات المعرفة في سيلا وسعر صرف كل منها مقابل عملة الأساس. مثال: currencies{}.",
            .Schema = SilaAgentText.ObjectSchema(),
            .Handler = Function(context, args) Task.FromResult(Currencies(context))
        })
        ' The kind value is passed to KindFilter. Any value outside that filter's cases, including
        ' "all" or an empty string, lists every permitted book.
        tools.Add(New SilaAgentTool With {
            .Name = "books_list",
            .Description =
                "دفاتر المستندات التي يعمل بها هذا المستخدم (TblSheet): اسم الدفتر ونوع مستنداته. " &
                "استعملها لمعرفة اسم الدفتر قبل document_detail أو حين يسأل «ما دفاتري؟».",
            .Schema = SilaAgentText.ObjectSchema(New JProperty() {
                SilaAgentText.Prop("kind", "string", "تصفية بنوع المستندات (اختياري).",
                    New String() {"all", "sales", "purchases", "returns", "receipts",
                                  "journals", "inventory", "orders", "manufacturing"})
            }),
            .Handler = Function(context, args) Task.FromResult(BooksList(context, SilaAgentText.Str(args, "kind")))
        })
        ' The schema requires both kind and number, but book is optional. When book is absent, the
        ' header queries use only the sheet and owner permission filters.
        tools.Add(New SilaAgentTool With {
            .Name = "document_detail",
            .Description =
                "تفاصيل مستند واحد نصًا: فاتورة (أي نوع) أو إيصال أو قيد، برقم المستند واسم " &
                "الدفتر أو نوعه: الرأس (التاريخ، الحساب، الحالة) والسطور. أمثلة: " &
                "document_detail{kind:'invoice', number:'125', book:'مبيعات'}، " &
                "document_detail{kind:'receipt', number:'40'}، document_detail{kind:'journal', " &
                "number:'7'}. للطباعة PDF استعمل sila_command «اطبع فاتورة مبيعات رقم 125».",
            .Schema = SilaAgentText.ObjectSchema(New JProperty() {
                SilaAgentText.Prop("kind", "string", "نوع المستند.",
                    New String() {"invoice", "receipt", "journal"}),
                SilaAgentText.Prop("number", "string", "رقم المستند كما يظهر للمستخدم (DocumentNo)."),
                SilaAgentText.Prop("book", "string",
                    "اسم الدفتر أو جزء منه، أو نوعه بالعربية (مبيعات، مشتريات، قبض...). اختياري.")
            }, "kind", "number"),
            .AnyPermission = New String() {
                "BarFatoraHaraka", "BarFatoraPay", "BarFatoraShra", "BarFatoraReturnPay",
                "BarFatoraReturnShra", "BarFatoraStore",
                "BarEsalHaraka", "BarEsalQabd", "BarEsalSarf",
                "BarQaidMaly", "BarQaidHaraka"},
            .Handler = Function(context, args) Task.FromResult(DocumentDetail(context, args))
        })
        Return tools
    End Function

    ''' <summary>يحل اسم أو رقم حساب: يعيد معرّفه، أو 0 مع رسالة عربية (غموض/عدم وجود/تعذّر).</summary>
    Friend Shared Function ResolveAccountId(ctx As SilaAgentToolContext, query As String, ByRef message As String) As Long
        ' The message is cleared first, so on success callers always see an empty message
        ' alongside a positive id.
        message = ""
        Dim text As String = (If(query, "")).Trim()
        If text = "" Then
            message = "اكتب اسم الحساب أو رقمه."
            Return 0
        End If
        ' Resolution goes through SilaTreeResolver using an account entity reference. Only a
        ' resolved entity that has an id counts as success. A resolved result without an id falls
        ' through to the message branches below.
        Dim resolution As SilaEntityResolutionResult =
            SilaTreeResolver.Resolve(New VelratoEntityRef("account") With {.Text = text}, "account", ctx.LogContext)
        If resolution IsNot Nothing AndAlso resolution.IsResolved AndAlso resolution.ResolvedEntity.Id.HasValue Then
            Return resolution.ResolvedEntity.Id.Value
        End If
        ' Returns 0 in both failure cases. The message prefix, NOT_FOUND or AMBIGUOUS, tells the
        ' model whether to ask the user to choose among candidates.
        If resolution Is Nothing OrElse resolution.Suggestions Is Nothing OrElse resolution.Suggestions.Count = 0 Then
            message = "NOT_FOUND: لا يوجد حساب يطابق «" & text & "»."
        Else
            Dim helper As New StringBuilder("AMBIGUOUS: اسأل المستخدم أي حساب يقصد:" & vbLf)
            ' At most ten suggestions are listed. The secondary label is added in parentheses only
            ' when it has visible text.
            For Each suggestion As VelratoSuggestionOption In resolution.Suggestions.Take(10)
                helper.AppendLine("- " & suggestion.Label &
                    If(String.IsNullOrWhiteSpace(suggestion.SecondaryLabel), "", " (" & suggestion.SecondaryLabel & ")"))
            Next
            message = helper.ToString().Trim()
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Returns either an empty string or a condition that starts with " AND ", so callers can
    ''' append it straight after a WHERE clause. The condition comes from SilaPermissionService and
    ''' is built for the given table alias.
    ''' </summary>
    Private Shared Function VisibilityFilter(aliasName As String, ctx As SilaAgentToolContext) As String
        Dim condition As String =
            SilaPermissionService.BuildCurrentTreeVisibilityCondition(aliasName, ctx.LogContext)
        Return If(condition = "", "", " AND " & condition)
    End Function

    ''' <summary>
    ''' A non-positive id from ResolveAccountId means the message holds the reason, so it is
    ''' returned with a count of 0.
    ''' </summary>
    Private Shared Function AccountCard(ctx As SilaAgentToolContext, query As String) As SilaAgentToolResult
        Dim message As String = ""
        Dim accountId As Long = ResolveAccountId(ctx, query, message)
        If accountId <= 0 Then Return SilaAgentToolResult.Text(message, 0)

        ' The account row is read only if it passes the current user's visibility condition. A
        ' resolved account that the user cannot see therefore gives an empty table and the "not
        ' available" reply.
        Dim filter As String = VisibilityFilter("t", ctx)
        ' Customer group fields come from OUTER APPLY with TOP 1, so an account linked to several
        ' groups still gives one row, and an account with no group keeps its row with null group
        ' columns. The branch count ignores deleted children.
        Dim dt As DataTable = SilaSqlExecutor.ExecuteLookup(
"SELECT t.TreeNum AS [رقم الحساب], t.TreeName AS [اسم الحساب], p.TreeName AS [الحساب الرئيسي], t.TreeGroup AS [المجموعة], t.MobileNo AS [الهاتف],
 t.TreeAddress AS [العنوان], t.TreeNote AS [ملاحظات], c.CurrName AS [العملة], g.CustomerGroupName AS [مجموعة العملاء],
 g.CustomerMaxMelsavel AS [سقف التعامل], g.CustomerEstehqaqDay AS [أيام الاستحقاق],
 (SELECT COUNT(*) FROM TblTree k WHERE k.TreeParentID = t.TreeID AND ISNULL(k.Del,0) <> 1) AS [عدد الفروع]
FROM TblTree t
LEFT JOIN TblTree p ON p.TreeID = t.TreeParentID
LEFT JOIN TblCurrency c ON c.CurrID = t.TreeCurrID
OUTER APPLY (SELECT TOP 1 gg.CustomerGroupName, gg.CustomerMaxMelsavel, gg.CustomerEstehqaqDay FROM TblCustomerGroupTree gt
             JOIN TblCustomerGroup gg ON gg.CustomerGroupID = gt.CustomerGroupID WHERE gt.TreeID = t.TreeID) g
WHERE t.TreeID = @id AND ISNULL(t.Del,0) <> 1" & filter,
            New List(Of SqlParameter)() From {New SqlParameter("@id", SqlDbType.BigInt) With {.Value = accountId}},
            ctx.LogContext)
        If dt.Rows.Count = 0 Then Return SilaAgentToolResult.Text("الحساب غير متاح لهذا المستخدم.", 0)

        Dim balance As SilaAccountBalanceReportResult =
            SilaAiFinancialAccounts.ReadRoot(ctx, accountId)
        Dim text As String = "بطاقة الحساب:" & vbLf & SilaAgentText.TableForModel(dt, 1, 2500)
        ' The balance is used only when the report returns exactly one row. With zero or several
        ' rows, the card is still returned with count 1, plus a note that the balance is
        ' unavailable.
        If balance Is Nothing OrElse balance.Rows.Rows.Count <> 1 Then
            Return SilaAgentToolResult.Text(text &
                vbLf & "الرصيد غير متاح: لم يكتمل التحقق من نطاق تقرير الأرصدة الأصلي؛ " &
                "لا يُستنتج من بيانات البطاقة.", 1)
        End If
        ' The balance rows are registered with the current commitments object, if one exists,
        ' before the text is returned.
        If SilaAgentCommitments.Current IsNot Nothing Then
            SilaAgentCommitments.Current.RegisterReportData(balance.Rows)
        End If
        Return SilaAgentToolResult.Text(text & vbLf &
            balance.ScopeLabel & "، بالعملة الأساسية، الرصيد شامل فروع الحساب:" & vbLf &
            SilaAgentText.TableForModel(balance.Rows, 1, 2500), 1)
    End Function

    ''' <summary>
    ''' Clamps the requested count to the range 1–200. For example, top=500 gives 200, top=0 gives
    ''' 1, and an absent value gives 60.
    ''' </summary>
    Private Shared Function ChartOfAccounts(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        Dim limit As Integer = CInt(Math.Max(1, Math.Min(200, SilaAgentText.Int(args, "top", 60))))
        Dim parentId As Long = 0
        Dim scopeLabel As String = ""
        Dim parentText As String = SilaAgentText.Str(args, "parent")
        Dim rootKey As String = SilaAgentText.Str(args, "root")
        ' parent takes priority over root. When both are given, root is ignored.
        If parentText <> "" Then
            Dim message As String = ""
            parentId = ResolveAccountId(ctx, parentText, message)
            If parentId <= 0 Then Return SilaAgentToolResult.Text(message, 0)
            scopeLabel = "الحسابات تحت «" & parentText & "»"
        ElseIf rootKey = "" OrElse String.Equals(rootKey, "top", StringComparison.OrdinalIgnoreCase) Then
            ' الافتراضي وroot=top: الحسابات الرئيسية (جذور الدليل).
            parentId = 0 : scopeLabel = "الحسابات الرئيسية في الدليل"
        Else
            Dim column As String = Nothing
            If Not Roots.TryGetValue(rootKey, column) Then
                Return SilaAgentToolResult.Fail("جذر غير معروف: " & rootKey)
            End If
            ' The column's existence is checked before its name is put into the SQL text, so a
            ' company schema without that root column gets a plain reply instead of a query error.
            If Not SilaRuntimeSchemaInspector.HasDatabaseColumn("TblTreeStatic", column) Then
                Return SilaAgentToolResult.Text("هذا الجذر غير معرف في إعدادات دليل الحسابات لهذه الشركة.", 0)
            End If
            Dim rootDt As DataTable = SilaSqlExecutor.ExecuteLookup(
                "SELECT TOP 1 ISNULL(" & column & ",0) AS RootID FROM TblTreeStatic",
                New List(Of SqlParameter)(), ctx.LogContext)
            ' A missing settings row, or a root id of zero or less, both mean the root is not set
            ' up for this company.
            If rootDt.Rows.Count = 0 OrElse Convert.ToInt64(rootDt.Rows(0)(0)) <= 0 Then
                Return SilaAgentToolResult.Text("هذا الجذر غير معرف في إعدادات دليل الحسابات لهذه الشركة.", 0)
            End If
            parentId = Convert.ToInt64(rootDt.Rows(0)(0))
            scopeLabel = "الحسابات تحت جذر " & rootKey
        End If
        Dim filter As String = VisibilityFilter("c", ctx)
        ' @top limits the rows, and ordering by TreeNum makes the returned subset follow
        ' account-number order. TreeID is selected only so each row's balance can be read, and it
        ' is removed before output.
        Dim dt As DataTable = SilaSqlExecutor.ExecuteLookup(
"SELECT TOP (@top) c.TreeID, c.TreeNum AS [رقم الحساب], c.TreeName AS [اسم الحساب],
 (SELECT COUNT(*) FROM TblTree k WHERE k.TreeParentID = c.TreeID AND ISNULL(k.Del,0) <> 1) AS [عدد الفروع]
FROM TblTree c WHERE ISNULL(c.TreeParentID,0)=@parent AND ISNULL(c.Del,0)<>1" & filter & " ORDER BY c.TreeNum",
            New List(Of SqlParameter)() From {
                New SqlParameter("@parent", SqlDbType.BigInt) With {.Value = parentId},
                New SqlParameter("@top", SqlDbType.Int) With {.Value = limit}},
            ctx.LogContext)
        If dt.Rows.Count = 0 Then Return SilaAgentToolResult.Text(scopeLabel & ": لا توجد حسابات فرعية.", 0)
        ' These balance columns are added after the query. Rows whose balance read fails keep a
        ' null balance, and their scope column is set to the unavailable label.
        dt.Columns.Add("الرصيد", GetType(Decimal))
        dt.Columns.Add("نطاق الرصيد", GetType(String))
        ' لكل حساب قراءة أصلية مستقلة شاملة فروعه. لا يوجد هنا مصدر واحد يجمع أزمنة مختلفة؛
        ' لذلك لا توجد بطاقة إجمالي مصطنعة: التصنيف الجذر لا يتطابق مع الرصيد التجميعي العام.
        Dim balances As New List(Of SilaAccountBalanceReportResult)()
        ' Each child account gets its own ReadRoot call, so N rows cost N balance reads. Only
        ' results with exactly one row are kept in the balances list.
        For Each r As DataRow In dt.Rows
            Dim balance As SilaAccountBalanceReportResult =
                SilaAiFinancialAccounts.ReadRoot(ctx,
                    Convert.ToInt64(r("TreeID"), CultureInfo.InvariantCulture))
            If balance Is Nothing OrElse balance.Rows.Rows.Count <> 1 Then
                r("نطاق الرصيد") = "غير متاح"
                Continue For
            End If
            balances.Add(balance)
            r("الرصيد") = balance.Rows.Rows(0)("TreeMelsavel")
            r("نطاق الرصيد") = balance.ScopeLabel
        Next
        ' If any collected balance is no longer current by IsAccountReportCurrent, the whole
        ' listing is replaced by an unverified result instead of returning mixed readings.
        If balances.Any(Function(proof) Not SilaScopedAccountBalance.IsAccountReportCurrent(proof)) Then
            Return SilaAiFinancialReadPolicy.Unverified("تغيرت صلاحيات الحسابات أثناء قراءة الدليل.")
        End If
        ' The internal id column is removed before the table is registered and formatted, so
        ' neither the commitments data nor the model text contains it.
        dt.Columns.Remove("TreeID")
        If SilaAgentCommitments.Current IsNot Nothing Then
            SilaAgentCommitments.Current.RegisterReportData(dt)
        End If
        Return SilaAgentToolResult.Text(scopeLabel &
            " (أرصدة أصلية بالعملة الأساسية تشمل فروع كل حساب؛ لكل حساب قراءة مستقلة، " &
            "لا يُعرض إجمالي يجمع أزمنة مختلفة):" & vbLf &
            SilaAgentText.TableForModel(dt, limit, 6000), dt.Rows.Count)
    End Function

    ''' <summary>
    ''' FatoraSarType values 1, 2 and 3 map to the first, second and third price labels. Zero, null
    ''' or any other value shows the "by book" label. The customer count is the number of link rows
    ''' in TblCustomerGroupTree for each group.
    ''' </summary>
    Private Shared Function CustomerGroups(ctx As SilaAgentToolContext) As SilaAgentToolResult
        Dim dt As DataTable = SilaSqlExecutor.ExecuteLookup(
"SELECT g.CustomerGroupName AS [المجموعة],
 CASE ISNULL(g.FatoraSarType,0) WHEN 1 THEN N'السعر الأول' WHEN 2 THEN N'السعر الثاني' WHEN 3 THEN N'السعر الثالث' ELSE N'حسب الدفتر' END AS [نوع السعر],
 g.FatoraAddSarNisba AS [نسبة الزيادة], g.CustomerMaxMelsavel AS [سقف التعامل], g.CustomerEstehqaqDay AS [أيام الاستحقاق],
 (SELECT COUNT(*) FROM TblCustomerGroupTree gt WHERE gt.CustomerGroupID = g.CustomerGroupID) AS [عدد العملاء]
FROM TblCustomerGroup g WHERE ISNULL(g.Del,0) <> 1 ORDER BY g.CustomerGroupName",
            New List(Of SqlParameter)(), ctx.LogContext)
        ' Groups marked deleted are left out, so an empty result can mean either no groups were
        ' defined or all of them are deleted.
        If dt.Rows.Count = 0 Then Return SilaAgentToolResult.Text("لا توجد مجموعات عملاء معرفة.", 0)
        Return SilaAgentToolResult.Text("مجموعات العملاء:" & vbLf & SilaAgentText.TableForModel(dt, 60, 3500), dt.Rows.Count)
    End Function

    Private Shared Function Currencies(ctx As SilaAgentToolContext) As SilaAgentToolResult
        ' Deleted currencies are left out and the rest are ordered by CurrID. The header tells the
        ' model that the rate is the value of one unit in the base currency.
        Dim dt As DataTable = SilaSqlExecutor.ExecuteLookup(
"SELECT CurrNo AS [الرمز], CurrName AS [العملة], CurrSarf AS [سعر الصرف] FROM TblCurrency WHERE ISNULL(Del,0) <> 1 ORDER BY CurrID",
            New List(Of SqlParameter)(), ctx.LogContext)
        If dt.Rows.Count = 0 Then Return SilaAgentToolResult.Text("لا توجد عملات معرفة.", 0)
        Return SilaAgentToolResult.Text(
            "العملات وأسعار الصرف (سعر الصرف = قيمة الوحدة بعملة الأساس):" & vbLf & SilaAgentText.TableForModel(dt, 40, 2500), dt.Rows.Count)
    End Function

    ''' <summary>
    ''' Returns the document type numbers for a books_list kind. Matching ignores case. Null, "all"
    ''' and any unknown value return Nothing, which callers treat as no filter. Some numbers appear
    ''' under more than one kind, such as 15 and 16 under both inventory and manufacturing.
    ''' </summary>
    Private Shared Function KindFilter(kind As String) As Integer()
        Select Case (If(kind, "")).ToLowerInvariant()
            Case "sales" : Return New Integer() {1, 5, 18}
            Case "purchases" : Return New Integer() {2, 13, 17}
            Case "returns" : Return New Integer() {3, 4}
            Case "receipts" : Return New Integer() {8, 9, 12}
            Case "journals" : Return New Integer() {11}
            Case "inventory" : Return New Integer() {6, 7, 10, 15, 16, 24}
            Case "orders" : Return New Integer() {17, 18}
            Case "manufacturing" : Return New Integer() {14, 15, 16}
            Case Else : Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' The sheet permission condition limits rows to the user's books. The type list is inserted as
    ''' literal integers from KindFilter, so no parameter is needed.
    ''' </summary>
    Private Shared Function BooksList(ctx As SilaAgentToolContext, kind As String) As SilaAgentToolResult
        Dim condition As String = SilaPermissionService.BuildCurrentSheetPermissionCondition("s.SheetID", ctx.LogContext, "")
        Dim kinds As Integer() = KindFilter(kind)
        Dim dt As DataTable = SilaSqlExecutor.ExecuteLookup(
"SELECT s.SheetID, s.SheetName, s.DocumentType FROM TblSheet s WHERE ISNULL(s.Del,0) <> 1" &
            If(condition = "", "", " AND " & condition) &
            If(kinds Is Nothing, "", " AND s.DocumentType IN (" & String.Join(",", kinds) & ")") &
            " ORDER BY " & SilaDocumentTypeNames.DisplayOrderSql("s.DocumentType") & ", s.SheetID",
            New List(Of SqlParameter)(), ctx.LogContext)
        If dt.Rows.Count = 0 Then Return SilaAgentToolResult.Text("لا توجد دفاتر متاحة لهذا المستخدم.", 0)
        Dim builder As New StringBuilder("دفاتر المستخدم:" & vbLf)
        For Each r As DataRow In dt.Rows
            ' A null DocumentType is treated as 0. Numbers missing from DocumentKindNames are
            ' shown as a generic label with the number, for example "نوع 30".
            Dim kindValue As Integer = If(IsDBNull(r("DocumentType")), 0, Convert.ToInt32(r("DocumentType")))
            Dim kindName As String = Nothing
            If Not DocumentKindNames.TryGetValue(kindValue, kindName) Then
                kindName = "نوع " & kindValue.ToString(CultureInfo.InvariantCulture)
            End If
            builder.AppendLine("- " & Convert.ToString(r("SheetName")) & " — " & kindName)
        Next
        Return SilaAgentToolResult.Text(builder.ToString().Trim(), dt.Rows.Count)
    End Function

    ''' <summary>
    ''' The checks run in order, and the more specific combinations come first. For example, "مردود
    ''' مبيعات" contains "مبيع" and would otherwise return {1}, but it hits the return-of-sales
    ''' check first and gives {3}. Text that matches no check returns Nothing, so the caller
    ''' searches by book name instead.
    ''' </summary>
    Private Shared Function BookKindsFromText(book As String) As Integer()
        Dim t As String = (If(book, ""))
        If t.Contains("مردود") AndAlso t.Contains("مبيع") Then Return New Integer() {3}
        If t.Contains("مردود") AndAlso t.Contains("مشتري") Then Return New Integer() {4}
        If t.Contains("مبدئ") AndAlso t.Contains("مبيع") Then Return New Integer() {5}
        If t.Contains("مبدئ") AndAlso t.Contains("مشتري") Then Return New Integer() {13}
        If t.Contains("مبيع") Then Return New Integer() {1}
        If t.Contains("مشتري") Then Return New Integer() {2}
        If t.Contains("قبض") Then Return New Integer() {8}
        If t.Contains("صرف") OrElse t.Contains("دفع") Then Return New Integer() {9}
        Return Nothing
    End Function

    Private Shared Function DocumentDetail(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        ' The restriction check from SilaAgentFinancialReadBridge runs before any argument is
        ' read. When it returns a refusal, that refusal is returned unchanged.
        Dim refusal As SilaAgentToolResult = SilaAgentFinancialReadBridge.RestrictedDocumentRefusal(ctx)
        If refusal IsNot Nothing Then Return refusal
        Dim kind As String = SilaAgentText.Str(args, "kind").ToLowerInvariant()
        Dim number As String = SilaAgentText.Str(args, "number")
        Dim book As String = SilaAgentText.Str(args, "book")
        If number = "" Then Return SilaAgentToolResult.Fail("حدد رقم المستند.")

        Dim session = ctx.Session
        ' This flag controls whether invoice amounts, line prices and invoice PDF offers are
        ' included. Receipts and journals do not depend on it.
        Dim accrualBasis As Boolean = SilaPermissionService.CanViewCostAndProfit(ctx.LogContext)
        Dim sheetCondition As String =
            SilaPermissionService.BuildCurrentSheetPermissionCondition("s.SheetID", ctx.LogContext, "")
        ' args2 is shared by all three header queries, so @no, and @book when it is added, are
        ' available whichever kind is asked for.
        Dim args2 As New List(Of SqlParameter)() From {New SqlParameter("@no", SqlDbType.NVarChar, 100) With {.Value = number}}
        Dim bookCondition As String = ""
        Dim directKinds As Integer() = BookKindsFromText(book)
        ' A book text that names a kind filters by document type. Any other non-empty text is
        ' matched as a substring of the sheet name through the @book parameter, for example
        ' "%فرع%".
        If directKinds IsNot Nothing Then
            bookCondition = " AND s.DocumentType IN (" & String.Join(",", directKinds) & ")"
        ElseIf book <> "" Then
            bookCondition = " AND s.SheetName LIKE @book"
            args2.Add(New SqlParameter("@book", SqlDbType.NVarChar, 200) With {.Value = "%" & book & "%"})
        End If
        Dim sheetFilter As String = If(sheetCondition = "", "", " AND " & sheetCondition)

        Select Case kind
            Case "invoice"
                ' Each kind checks its own permissions again against the session, on top of the
                ' tool-level list. A user who holds only receipt permissions is therefore refused
                ' invoices here.
                If Not {"BarFatoraHaraka", "BarFatoraPay", "BarFatoraShra", "BarFatoraReturnPay",
                        "BarFatoraReturnShra", "BarFatoraStore"}.Any(Function(p) SilaPermissionService.HasPermission(session, p)) Then
                    Return SilaAgentToolResult.Fail("المستخدم لا يملك صلاحية الفواتير.")
                End If
                Dim invoiceOwner As String =
                    SilaPermissionService.BuildCurrentInvoiceOwnerCondition("f.SaveUser", "f.FatoraType", ctx.LogContext)
                ' Up to five matching headers are read, newest first. One row is the answer,
                ' several rows produce the ambiguity prompt, and five is the most that prompt can
                ' ever list.
                Dim hdr As DataTable = SilaSqlExecutor.ExecuteLookup(
"SELECT TOP 5 f.FatoraID, f.DocumentType AS SheetID, s.SheetName, s.DocumentType AS Kind, f.DocumentNo, f.DocumentDate, t.TreeName AS AccountName,
 f.CurrFatoraTotal, f.CurrFatoraAlkhasm, f.CurrFatoraAlsafy, f.CurrFatoraAlmadfo, f.CurrFatoraAlbaqy, c.CurrName, f.EstehqaqDate,
 ISNULL(f.DocumentWait,0) AS DocumentWait, f.FatoraNote
FROM TblFatora f JOIN TblSheet s ON s.SheetID = f.DocumentType
LEFT JOIN TblTree t ON t.TreeID = f.TreeID LEFT JOIN TblCurrency c ON c.CurrID = f.CurrID
WHERE f.DocumentNo = @no AND ISNULL(f.Del,0) <> 1" & bookCondition & sheetFilter &
                    If(invoiceOwner = "", "", " AND " & invoiceOwner) &
                    " ORDER BY f.DocumentDate DESC", args2, ctx.LogContext)
                If hdr.Rows.Count = 0 Then
                    Return SilaAgentToolResult.Text("لا توجد فاتورة متاحة بهذا الرقم" & If(book = "", "", " في دفتر «" & book & "»") & ".", 0)
                End If
                ' The same document number can exist in different books, so more than one match is
                ' returned as an AMBIGUOUS list instead of guessing.
                If hdr.Rows.Count > 1 Then Return SilaAgentToolResult.Text(Ambiguous(hdr), 0)
                Dim h As DataRow = hdr.Rows(0)
                Dim b As New StringBuilder()
                b.AppendLine(KindName(h("Kind")) & " رقم " & Convert.ToString(h("DocumentNo")) &
                    " — دفتر " & Convert.ToString(h("SheetName")) & " — " & SilaAgentText.FormatCell(h("DocumentDate")) &
                    If(Convert.ToInt32(h("DocumentWait")) <> 0, " — معلّقة (غير معتمدة)", ""))
                b.AppendLine("الحساب: " & SilaAgentText.FormatCell(h("AccountName")))
                ' Without the cost-and-profit permission, the header shows only the kind, book,
                ' date, status and account, with no amounts.
                If accrualBasis Then
                    b.AppendLine("الإجمالي " & SilaAgentText.FormatCell(h("CurrFatoraTotal")) &
                        "، الخصم " & SilaAgentText.FormatCell(h("CurrFatoraAlkhasm")) &
                        "، الصافي " & SilaAgentText.FormatCell(h("CurrFatoraAlsafy")) &
                        "، المدفوع " & SilaAgentText.FormatCell(h("CurrFatoraAlmadfo")) &
                        "، الباقي " & SilaAgentText.FormatCell(h("CurrFatoraAlbaqy")) & " " & SilaAgentText.FormatCell(h("CurrName")) &
                        If(IsDBNull(h("EstehqaqDate")), "", "، الاستحقاق " & SilaAgentText.FormatCell(h("EstehqaqDate"))))
                End If
                If Not IsDBNull(h("FatoraNote")) AndAlso Convert.ToString(h("FatoraNote")).Trim() <> "" Then b.AppendLine("ملاحظة: " & Convert.ToString(h("FatoraNote")).Trim())
                ' The line query adds the price, discount and value columns only when accrualBasis
                ' is true. An empty or null line item name falls back to the item table's name.
                ' Lines are matched on both invoice id and sheet, and hidden rows are skipped.
                Dim lines As DataTable = SilaSqlExecutor.ExecuteLookup(
"SELECT ISNULL(NULLIF(l.ItemName,N''), i.ItemName) AS [الصنف], l.FatoraKmia AS [الكمية], u.UnitName AS [الوحدة]" &
                    If(accrualBasis, ", l.CurrSar AS [السعر], l.ItemAlKhasm AS [الخصم], l.Sum AS [القيمة]", "") & "
FROM TblFatoraHaraka l LEFT JOIN TblItem i ON i.ItemID = l.ItemID LEFT JOIN TblUnity u ON u.UnitID = l.UnitID
WHERE l.FatoraID = @id AND l.DocumentType = @sheet AND ISNULL(l.HideRow,0) = 0 ORDER BY l.IDNumber",
                    New List(Of SqlParameter)() From {
                    New SqlParameter("@id", SqlDbType.BigInt) With {.Value = h("FatoraID")},
                    New SqlParameter("@sheet", SqlDbType.BigInt) With {.Value = h("SheetID")}}, ctx.LogContext)
                b.AppendLine("البنود (" & lines.Rows.Count.ToString(CultureInfo.InvariantCulture) & "):")
                b.Append(SilaAgentText.TableForModel(lines, 60, 3500))
                ' A PDF is offered only for approved invoices, and only to users who may see
                ' amounts.
                If accrualBasis AndAlso Convert.ToInt32(h("DocumentWait")) = 0 Then
                    SilaAgentCommitments.OfferDocumentPdf("invoice",
                        Convert.ToInt64(h("SheetID")), Convert.ToInt64(h("FatoraID")), "")
                End If
                Return SilaAgentToolResult.Text(b.ToString().Trim(), lines.Rows.Count)

            Case "receipt"
                If Not {"BarEsalHaraka", "BarEsalQabd", "BarEsalSarf"}.Any(Function(p) SilaPermissionService.HasPermission(session, p)) Then
                    Return SilaAgentToolResult.Fail("المستخدم لا يملك صلاحية الإيصالات.")
                End If
                ' The receipt owner condition is built from the save-user column, in the same way
                ' as the invoice owner condition but without a type column.
                Dim receiptOwner As String = SilaPermissionService.BuildCurrentReceiptOwnerCondition("e.SaveUser", ctx.LogContext)
                Dim recs As DataTable = SilaSqlExecutor.ExecuteLookup(
"SELECT TOP 5 e.EsalID, e.DocumentType AS SheetID, s.SheetName, s.DocumentType AS Kind, e.DocumentNo, e.DocumentDate, ma.TreeName AS DebitAccount, da.TreeName AS CreditAccount,
 e.CurrEsalAlQema, e.CurrEsalAlkhasm, c.CurrName, ISNULL(e.DocumentWait,0) AS DocumentWait, e.EsalNote
FROM TblEsal e JOIN TblSheet s ON s.SheetID = e.DocumentType
LEFT JOIN TblTree ma ON ma.TreeID = e.TreeID_ma LEFT JOIN TblTree da ON da.TreeID = e.TreeID_da LEFT JOIN TblCurrency c ON c.CurrID = e.CurrID
WHERE e.DocumentNo = @no AND ISNULL(e.Del,0) <> 1" & bookCondition & sheetFilter &
                    If(receiptOwner = "", "", " AND " & receiptOwner) &
                    " ORDER BY e.DocumentDate DESC", args2, ctx.LogContext)
                If recs.Rows.Count = 0 Then
                    Return SilaAgentToolResult.Text("لا يوجد إيصال متاح بهذا الرقم" & If(book = "", "", " في دفتر «" & book & "»") & ".", 0)
                End If
                If recs.Rows.Count > 1 Then Return SilaAgentToolResult.Text(Ambiguous(recs), 0)
                Dim r0 As DataRow = recs.Rows(0)
                ' Receipts offer a PDF whenever the document is not pending, with no accrualBasis
                ' check.
                If Convert.ToInt32(r0("DocumentWait")) = 0 Then
                    SilaAgentCommitments.OfferDocumentPdf("receipt",
                        Convert.ToInt64(r0("SheetID")), Convert.ToInt64(r0("EsalID")), "")
                End If
                Return SilaAgentToolResult.Text(KindName(r0("Kind")) & " رقم " & Convert.ToString(r0("DocumentNo")) &
                    " — دفتر " & Convert.ToString(r0("SheetName")) & " — " & SilaAgentText.FormatCell(r0("DocumentDate")) &
                    If(Convert.ToInt32(r0("DocumentWait")) <> 0, " — معلّق (غير معتمد)", "") &
                    vbLf & "المدين: " & SilaAgentText.FormatCell(r0("DebitAccount")) &
                    vbLf & "الدائن: " & SilaAgentText.FormatCell(r0("CreditAccount")) &
                    vbLf & "القيمة: " & SilaAgentText.FormatCell(r0("CurrEsalAlQema")) & " " & SilaAgentText.FormatCell(r0("CurrName")) &
                    If(IsDBNull(r0("CurrEsalAlkhasm")) OrElse Convert.ToDecimal(r0("CurrEsalAlkhasm")) = 0, "",
                        "، الخصم " & SilaAgentText.FormatCell(r0("CurrEsalAlkhasm"))) &
                    If(IsDBNull(r0("EsalNote")) OrElse Convert.ToString(r0("EsalNote")).Trim() = "", "",
                        vbLf & "البيان: " & Convert.ToString(r0("EsalNote")).Trim()), 1)

            Case "journal"
                If Not {"BarQaidMaly", "BarQaidHaraka"}.Any(Function(p) SilaPermissionService.HasPermission(session, p)) Then
                    Return SilaAgentToolResult.Fail("المستخدم لا يملك صلاحية القيود.")
                End If
                ' Journals are always limited to document type 11. When the book text already
                ' resolved to a kind list, that list is dropped, since it would conflict with type
                ' 11. A sheet-name LIKE filter is still applied.
                Dim qs As DataTable = SilaSqlExecutor.ExecuteLookup(
"SELECT TOP 5 n.QaidID, s.SheetName, s.DocumentType AS Kind, n.DocumentNo, n.DocumentDate, ISNULL(n.DocumentWait,0) AS DocumentWait, n.QaidNote
FROM TblQaidNo n JOIN TblSheet s ON s.SheetID = n.DocumentType
WHERE n.DocumentNo = @no AND ISNULL(n.Del,0) <> 1 AND s.DocumentType = 11" &
                    If(directKinds Is Nothing, bookCondition, "") & sheetFilter & " ORDER BY n.DocumentDate DESC", args2, ctx.LogContext)
                If qs.Rows.Count = 0 Then Return SilaAgentToolResult.Text("لا يوجد قيد يومية متاح بهذا الرقم.", 0)
                If qs.Rows.Count > 1 Then Return SilaAgentToolResult.Text(Ambiguous(qs), 0)
                Dim qn As DataRow = qs.Rows(0)
                ' Lines are read by QaidID alone, with deleted lines excluded, in IDNumber order.
                ' The result ends with NumericTotals of this table, so the debit and credit sums
                ' appear under the lines.
                Dim lines2 As DataTable = SilaSqlExecutor.ExecuteLookup(
"SELECT t.TreeNum AS [رقم الحساب], t.TreeName AS [الحساب], q.ma AS [مدين], q.da AS [دائن], q.Note AS [البيان]
FROM TblQaid q LEFT JOIN TblTree t ON t.TreeID = q.TreeID WHERE q.QaidID = @id AND ISNULL(q.Del,0) <> 1 ORDER BY q.IDNumber",
                    New List(Of SqlParameter)() From {New SqlParameter("@id", SqlDbType.BigInt) With {.Value = qn("QaidID")}},
                    ctx.LogContext)
                Return SilaAgentToolResult.Text("قيد يومية رقم " & Convert.ToString(qn("DocumentNo")) &
                    " — دفتر " & Convert.ToString(qn("SheetName")) & " — " & SilaAgentText.FormatCell(qn("DocumentDate")) &
                    If(Convert.ToInt32(qn("DocumentWait")) <> 0, " — معلّق (غير معتمد)", "") &
                    If(IsDBNull(qn("QaidNote")) OrElse Convert.ToString(qn("QaidNote")).Trim() = "", "", vbLf & "البيان: " & Convert.ToString(qn("QaidNote")).Trim()) &
                    vbLf & SilaAgentText.TableForModel(lines2, 60, 3500) & vbLf & SilaAgentText.NumericTotals(lines2), lines2.Rows.Count)

            ' Any kind outside invoice, receipt and journal fails, even though the schema enum
            ' names only those three.
            Case Else
                Return SilaAgentToolResult.Fail("نوع المستند غير معروف: " & kind)
        End Select
    End Function

    ''' <summary>
    ''' Null and DBNull become 0, which has no entry in the dictionary, so they give the generic
    ''' document label, as does any unlisted number.
    ''' </summary>
    Private Shared Function KindName(value As Object) As String
        Dim k As Integer = If(value Is Nothing OrElse IsDBNull(value), 0, Convert.ToInt32(value))
        Dim name As String = Nothing
        Return If(DocumentKindNames.TryGetValue(k, name), name, "مستند")
    End Function

    ''' <summary>
    ''' Lists every header row with its book and date. Callers pass the TOP 5 result, so at most
    ''' five options appear.
    ''' </summary>
    Private Shared Function Ambiguous(headers As DataTable) As String
        Dim b As New StringBuilder("AMBIGUOUS: يوجد أكثر من مستند بهذا الرقم في دفاتر مختلفة؛ اسأل المستخدم أي دفتر يقصد:" & vbLf)
        For Each r As DataRow In headers.Rows
            b.AppendLine("- دفتر " & Convert.ToString(r("SheetName")) & " بتاريخ " & SilaAgentText.FormatCell(r("DocumentDate")))
        Next
        Return b.ToString().Trim()
    End Function
End Class
