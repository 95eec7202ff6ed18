' Reads receipt settings from shared data rows, checks the database schema at runtime, and builds
' SQL fragments that limit which chart-of-accounts entries each receipt side may use. LoadSideRule
' builds a per-side rule from the sheet's root columns, an override right and the user's cashbox
' columns. RuleClause turns that rule into a WHERE fragment for LoadRuleAccounts, RuleAllows
' checks a single account against it, and RuleRefusal explains a rejection in user-facing Arabic.
' Every HasRuntimeColumn call opens its own connection, so each optional column costs one query.
' Most lookups swallow errors and fall back to empty or default values. StartStructuredDraft
' validates its inputs, builds a draft and hands it to ContinueDraft.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Partial Public NotInheritable Class SilaReceiptEntryService
    ' ---------------- مساعدات ----------------
    Private Shared Function ContainsAny(ByVal value As String, ByVal ParamArray terms() As String) As Boolean
        ' Only each term goes through NormalizeForMatch; the value is matched as given. A null
        ' value is treated as an empty string.
        Dim safe As String = If(value, "")
        For Each term As String In terms
            ' Null terms are skipped. A term that normalizes to an empty string matches any value,
            ' because Contains("") is true.
            If term IsNot Nothing AndAlso safe.Contains(NormalizeForMatch(term)) Then Return True
        Next
        Return False
    End Function

    Private Shared Function IsDefaultCurrencyAlias(ByVal value As String) As Boolean
        Dim normalized As String = NormalizeForMatch(value)
        ' An empty normalized value counts as the default currency, so a missing currency text
        ' falls back to it. Any text containing the Arabic word for dinar also counts.
        Return normalized = "" OrElse normalized.Contains("دينار")
    End Function

    Private Shared Function IsCostCenterRequired() As Boolean
        Try
            ' A missing row or column returns False. An unconvertible value, such as DBNull,
            ' throws inside the Try and also ends in False.
            If ProgDr IsNot Nothing AndAlso ProgDr.Table IsNot Nothing AndAlso ProgDr.Table.Columns.Contains("EnterTreeCost") Then
                ' Only the value 1 turns the requirement on; 0, 2 or any other number returns
                ' False.
                Return Convert.ToInt32(ProgDr("EnterTreeCost"), CultureInfo.InvariantCulture) = 1
            End If
        Catch
        End Try

        Return False
    End Function

    Private Shared Function ShouldEnforceAccountNature() As Boolean
        Try
            If UserDr IsNot Nothing AndAlso UserDr.Table IsNot Nothing AndAlso UserDr.Table.Columns.Contains("AllowSkipTreeNature") Then
                ' Enforcement is on only when the flag is 0. Any other value, a missing column or
                ' an unreadable value leaves it off.
                Return Convert.ToInt32(UserDr("AllowSkipTreeNature"), CultureInfo.InvariantCulture) = 0
            End If
        Catch
        End Try

        Return False
    End Function

    Private Shared Function CanSaveDiscountForFormType(ByVal formTypeNumber As Integer) As Boolean
        ' Form types 8 and 12 read TreeID_AlKhasmAlMasmoh, and 9 reads TreeID_AlKhasmAlMoktasab.
        ' The discount can be saved only when that configured account id is positive; every other
        ' form type returns False.
        If formTypeNumber = 8 OrElse formTypeNumber = 12 Then
            Return GetRuntimeTreeDrValue("TreeID_AlKhasmAlMasmoh") > 0
        End If
        If formTypeNumber = 9 Then
            Return GetRuntimeTreeDrValue("TreeID_AlKhasmAlMoktasab") > 0
        End If
        Return False
    End Function

    Private Shared Function GetRuntimeTreeDrValue(ByVal columnName As String) As Integer
        Try
            ' A missing row, a missing column or an unconvertible value returns 0, which
            ' CanSaveDiscountForFormType treats as "not configured".
            If TreeDr IsNot Nothing AndAlso TreeDr.Table IsNot Nothing AndAlso TreeDr.Table.Columns.Contains(columnName) Then
                Return Convert.ToInt32(TreeDr(columnName), CultureInfo.InvariantCulture)
            End If
        Catch
        End Try

        Return 0
    End Function

    Private Shared Function SafeCurrentUserId() As Integer
        Try
            ' If the conversion fails the result is 0, which LoadSideRule reads as "no user" and
            ' so skips the cashbox lookup.
            Return Convert.ToInt32(User, CultureInfo.InvariantCulture)
        Catch
            Return 0
        End Try
    End Function

    Private Shared Function SafeSqlTableName(ByVal tableName As String) As String
        Dim normalized As String = If(tableName, "").Trim()
        ' A name passes only if it is made entirely of ASCII letters, digits and underscores. Null
        ' or blank input fails the pattern, because + needs at least one character, and throws.
        If Not Regex.IsMatch(normalized, "^[A-Za-z0-9_]+$") Then Throw New Exception("اسم الجدول غير آمن.")
        Return normalized
    End Function

    Private Shared Function IsSafeReceiptNoTable(ByVal tableName As String) As Boolean
        Try
            ' The name must also start with TblEsal, ignoring case. The exception from
            ' SafeSqlTableName is turned into False here, not passed on.
            Return SafeSqlTableName(tableName).StartsWith("TblEsal", StringComparison.OrdinalIgnoreCase)
        Catch
            Return False
        End Try
    End Function

    ' وجود عمود في INFORMATION_SCHEMA؛ يُعاد False عند أي تعذر.
    Private Shared Function HasRuntimeColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
        Try
            ' A blank connection string, or any connection or query error, yields False. Callers
            ' then treat the column as absent and use their literal fallbacks.
            Dim connectionText As String = Global.TelvaBex.SilaSqlExecutor.GetConnectionString()
            If String.IsNullOrWhiteSpace(connectionText) Then Return False
            Using connection As New SqlConnection(connectionText)
                connection.Open()
                ' The filter is on table name only, with no TABLE_SCHEMA condition, so a
                ' same-named table in any schema of the database counts.
                Using command As New SqlCommand("SELECT TOP 1 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME=@table_name AND COLUMN_NAME=@column_name", connection)
                    command.Parameters.Add(New SqlParameter("@table_name", SqlDbType.NVarChar, 128) With {.Value = If(tableName, "").Trim()})
                    command.Parameters.Add(New SqlParameter("@column_name", SqlDbType.NVarChar, 128) With {.Value = If(columnName, "").Trim()})
                    Dim value As Object = command.ExecuteScalar()
                    ' SELECT TOP 1 1 returns 1 when the column exists and no row otherwise, and
                    ' ExecuteScalar gives Nothing for no row.
                    Return value IsNot Nothing AndAlso value IsNot DBNull.Value
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    ' شرط «السجل سليم» المتبع في الموضع: الحذوف ملغاة في القراءة.
    Private Shared Function ActiveRowPredicate(ByVal tableName As String, ByVal aliasName As String) As String
        ' Alias "t" gives "ISNULL(t.Del, 0) <> 1", and a blank alias leaves the column
        ' unqualified. Without a Del column, "1=1" keeps the WHERE text valid while filtering
        ' nothing.
        Dim prefix As String = If(aliasName, "").Trim()
        If prefix <> "" Then prefix &= "."
        If HasRuntimeColumn(tableName, "Del") Then
            Return "ISNULL(" & prefix & "Del, 0) <> 1"
        End If
        Return "1=1"
    End Function

    ' قصر القراءة على حسابات الشجرة التي يحق للمستخدم رؤيتها.
    Private Shared Function TreePermissionClause(ByVal aliasName As String,
                                                 ByVal logContext As SilaAiLogContext) As String
        Dim clause As String = SilaPermissionService.BuildCurrentTreeVisibilityCondition(aliasName, logContext)
        ' A blank condition means no visibility limit. The "AND " prefix lets callers append the
        ' result directly after an existing predicate. DescribeMissingAccount treats a non-empty
        ' result as the sign that hidden accounts are out of view.
        If String.IsNullOrWhiteSpace(clause) Then Return ""
        Return "AND " & clause
    End Function

    ' ---------------- صلاحية قيد الشجرة لكل طرف ----------------
    ' قصر الطرف على الحسابات المباشرة تحت جذور الدفتر، وعلى طرف الخزينة
    ' تُضاف صناديق المستخدم الخاصة. لا تقييد إذا لم يكن للدفتر جذر لهذا الطرف.
    Private Shared Function LoadSideRule(ByVal draft As VelratoReceiptEntryDraft, ByVal side As String,
                                         ByVal logContext As SilaAiLogContext) As SilaReceiptSideRule
        Dim rule As New SilaReceiptSideRule()
        ' With no draft or no positive sheet id, the rule is returned without loading roots or
        ' cashboxes.
        If draft Is Nothing OrElse draft.SheetId <= 0 Then Return rule
        Dim isCredit As Boolean = String.Equals(side, "credit", StringComparison.OrdinalIgnoreCase)
        ' The cash side is the debit side for form types 8 and 12, and the credit side for form
        ' type 9. For example, form 9 credit is a cash side, but form 8 credit is not.
        rule.IsCashSide = ((Not isCredit) AndAlso (draft.FormTypeNumber = 8 OrElse draft.FormTypeNumber = 12)) _
                          OrElse (isCredit AndAlso draft.FormTypeNumber = 9)
        Try
            ' The credit side reads EsalTreeID_da and the debit side reads EsalTreeID_ma. The
            ' optional second root column has the same name plus "2".
            Dim columnName As String = If(isCredit, "EsalTreeID_da", "EsalTreeID_ma")
            Dim secondColumnName As String = columnName & "2"
            If HasRuntimeColumn("TblSheet", columnName) Then
                ' When the second column is absent, a literal 0 is emitted, so column B always
                ' exists in the result.
                Dim sheets As DataTable = Global.TelvaBex.SilaSqlExecutor.ExecuteLookup(
                    "SELECT TOP 1 CONVERT(int, ISNULL(" & columnName & ",0)) AS A, " &
                    $"{If(HasRuntimeColumn("TblSheet", secondColumnName), "CONVERT(int, ISNULL(" & secondColumnName & ",0))", "0")} AS B " &
                    "FROM TblSheet WHERE SheetID=@sheet_id",
                    New SqlParameter() {New SqlParameter("@sheet_id", SqlDbType.Int) With {.Value = draft.SheetId}},
                    logContext)
                If sheets.Rows.Count > 0 Then
                    Dim firstRoot As Integer = Convert.ToInt32(sheets.Rows(0)("A"), CultureInfo.InvariantCulture)
                    Dim secondRoot As Integer = Convert.ToInt32(sheets.Rows(0)("B"), CultureInfo.InvariantCulture)
                    ' The second root is added only when the first is non-zero and differs from
                    ' it. For example, A=0 and B=15 give no roots at all, while A=10 and B=10 give
                    ' just {10}.
                    If firstRoot <> 0 Then
                        rule.Roots.Add(firstRoot)
                        If secondRoot <> 0 AndAlso secondRoot <> firstRoot Then rule.Roots.Add(secondRoot)
                    End If
                End If
            End If
        Catch
        End Try
        ' يُفتح القيد لمن يحوز صلاحية تجاوز مجموعة العملية.
        If SilaFinancialTxnRights.CanOverrideBookGroup(Global.TelvaBex.SilaSqlExecutor.GetConnectionString(),
                                                       CurrentUserNo(logContext)) Then
            ' Roots are cleared after loading, so a user with the override skips the root limit.
            ' The cashbox loading below still runs on the cash side.
            rule.Roots.Clear()
        End If
        If rule.IsCashSide Then
            Dim userNo As Integer = CurrentUserNo(logContext)
            Try
                ' A user number of 0 means no session user and no convertible User value, so
                ' OwnBoxes stays empty and OwnOnly stays unset.
                If userNo > 0 Then
                    Dim boxColumns As New List(Of String)()
                    ' Missing user columns become literal 0, so the reader below can always read
                    ' Box1 and Box2.
                    If HasRuntimeColumn("TblUser", "KhazenaID") Then
                        boxColumns.Add("CONVERT(int, ISNULL(u.KhazenaID,0)) AS Box1")
                    Else
                        boxColumns.Add("0 AS Box1")
                    End If
                    If HasRuntimeColumn("TblUser", "CardKhazenaID") Then
                        boxColumns.Add("CONVERT(int, ISNULL(u.CardKhazenaID,0)) AS Box2")
                    Else
                        boxColumns.Add("0 AS Box2")
                    End If
                    ' عمود تغيير الخزينة في بطاقة المجموعة قد يكون غائباً؛ يُتجاوز
                    ' الشرط فيُعامَل المستخدم كمن يملك صلاحية التغيير.
                    boxColumns.Add($"{If(HasRuntimeColumn("TblSecurity", "AllowChangeEsalKhazena"), "CONVERT(int, ISNULL((SELECT TOP 1 s.AllowChangeEsalKhazena FROM TblSecurity s WHERE s.GroupNo=u.GroupNo),1))", "1")} AS AllowChange")
                    ' The SELECT list holds only the fixed expressions built above; only the user
                    ' number is a parameter.
                    Dim users As DataTable = Global.TelvaBex.SilaSqlExecutor.ExecuteLookup(
                        "SELECT TOP 1 " & String.Join(", ", boxColumns.ToArray()) & " " &
                        "FROM TblUser u WHERE u.UserNo=@user_no",
                        New SqlParameter() {New SqlParameter("@user_no", SqlDbType.Int) With {.Value = userNo}},
                        logContext)
                    If users.Rows.Count > 0 Then
                        For Each boxColumn As String In New String() {"Box1", "Box2"}
                            Dim boxId As Integer = Convert.ToInt32(users.Rows(0)(boxColumn), CultureInfo.InvariantCulture)
                            ' Only positive, distinct ids are kept. For example, Box1=40 and
                            ' Box2=40 add 40 once, and Box1=0 is ignored.
                            If boxId > 0 AndAlso Not rule.OwnBoxes.Contains(boxId) Then rule.OwnBoxes.Add(boxId)
                        Next
                        ' OwnOnly is set only when AllowChange is 0. A missing column, or no
                        ' security row for the group, yields 1 through the literal or ISNULL,
                        ' which leaves the user unrestricted to own boxes.
                        rule.OwnOnly = Convert.ToInt32(users.Rows(0)("AllowChange"), CultureInfo.InvariantCulture) = 0
                    End If
                End If
            Catch
            End Try
        End If
        Return rule
    End Function

    Private Shared Function CurrentUserNo(ByVal logContext As SilaAiLogContext) As Integer
        Try
            Dim session As SilaTelegramAuthSession = Nothing
            ' A session user number is used only when positive. Otherwise, including when the
            ' session lookup throws, the global User value is used.
            If SilaPermissionService.TryGetCurrentSession(session, logContext) AndAlso
               session IsNot Nothing AndAlso session.UserNo > 0 Then
                Return session.UserNo
            End If
        Catch
        End Try
        Return SafeCurrentUserId()
    End Function

    ' شرط القيد في الاستعلام: الحسابات المباشرة تحت جذور الدفتر
    ' + الصناديق الخاصة للمستخدم.
    Private Shared Function RuleClause(ByVal rule As SilaReceiptSideRule, ByVal aliasName As String) As String
        ' Returns an empty string when there is nothing to restrict. The leading " AND " lets
        ' callers append the result after their own predicates.
        If rule Is Nothing OrElse Not rule.Restricted Then Return ""
        Dim prefix As String = If(String.IsNullOrWhiteSpace(aliasName), "", aliasName.Trim() & ".")
        ' Box ids are integers formatted with the invariant culture, so the IN list holds only
        ' digits and commas.
        Dim boxesClause As String = If(rule.OwnBoxes.Count > 0,
            $"{prefix}TreeID IN ({String.Join(",", rule.OwnBoxes.ConvertAll(Of String)(Function(value As Integer) value.ToString(CultureInfo.InvariantCulture)).ToArray())})",
            "")
        If rule.OwnOnly Then
            ' When OwnOnly is set with no boxes, "1=0" makes the query match no rows, and an empty
            ' IN list is never emitted.
            Return " AND " & If(boxesClause = "", "1=0", boxesClause)
        End If
        ' For example, roots {10,11}, boxes {40} and alias t give " AND (t.TreeParentID IN (10,11)
        ' OR t.TreeID IN (40))".
        Dim rootsClause As String = $"{prefix}TreeParentID IN ({String.Join(",", rule.Roots.ConvertAll(Of String)(Function(value As Integer) value.ToString(CultureInfo.InvariantCulture)).ToArray())})"
        Return $" AND ({rootsClause}{If(boxesClause = "", "", " OR " & boxesClause)})"
    End Function

    Private Shared Function RuleAllows(ByVal account As SilaReceiptAccountInfo,
                                       ByVal rule As SilaReceiptSideRule,
                                       ByVal logContext As SilaAiLogContext) As Boolean
        ' A missing rule, a missing account, or an unrestricted rule always allows.
        If rule Is Nothing OrElse Not rule.Restricted OrElse account Is Nothing Then Return True
        ' The user's own boxes pass whatever their parent is, which mirrors the OR branch in
        ' RuleClause.
        If rule.OwnBoxes.Contains(account.TreeId) Then Return True
        If rule.OwnOnly Then Return False
        ' Only direct children of a root pass; a grandchild's ParentId is its own parent, not the
        ' root. An unknown account gets ParentId 0, and LoadSideRule never adds 0 as a root.
        Return rule.Roots.Contains(TreeFacts(account.TreeId, logContext).ParentId)
    End Function

    ' إن طلب المستخدم حسابًا مرفوضًا، يوضح له وضع الحساب ووضع الطرف الآخر
    ' في الدفتر، دون أي لغة مبرمج، تاركاً نيّته كما نطق بها.
    Private Shared Function RuleRefusal(ByVal account As SilaReceiptAccountInfo,
                                        ByVal rule As SilaReceiptSideRule,
                                        ByVal draft As VelratoReceiptEntryDraft, ByVal side As String,
                                        ByVal logContext As SilaAiLogContext) As String
        ' An empty string means the account is allowed, so callers can test the result for
        ' emptiness.
        If account Is Nothing OrElse RuleAllows(account, rule, logContext) Then Return ""
        Dim facts As SilaTreeFacts = TreeFacts(account.TreeId, logContext)
        Dim sb As New StringBuilder()
        sb.Append("«" & account.TreeName & "»" &
                  If(String.IsNullOrWhiteSpace(account.TreeNum), "", " (" & account.TreeNum & ")") & " موجود في دليل الحسابات")
        If facts.ParentName <> "" Then sb.Append(" تحت «" & facts.ParentName & "»")
        Dim sheetPhrase As String = If(draft Is Nothing OrElse String.IsNullOrWhiteSpace(draft.SheetName),
                                       "هذا الدفتر", "دفتر «" & draft.SheetName & "»")
        If rule.OwnOnly Then
            sb.Append("، لكن مجموعتك لا تملك صلاحية تغيير الخزينة في الإيصالات")
            ' Labels equal to «», an empty name between the quote marks, are dropped, so only
            ' named boxes are offered.
            Dim boxNames As List(Of String) = rule.OwnBoxes.ConvertAll(Function(boxId) SafeAccountLabel(boxId, logContext))
            Dim namedBoxes As List(Of String) = boxNames.FindAll(Function(n) n <> "«»")
            sb.Append(If(namedBoxes.Count = 0,
                         "، ولا توجد خزينة مسجلة لك في بطاقة المستخدم.",
                         "؛ المسموح لك هنا: " & String.Join(" أو ", namedBoxes.ToArray()) & "."))
        Else
            Dim rootNames As List(Of String) = rule.Roots.ConvertAll(Function(rootId) SafeAccountLabel(rootId, logContext))
            Dim namedRoots As List(Of String) = rootNames.FindAll(Function(n) n <> "«»")
            sb.Append("، لكن " & sheetPhrase & " لا يقبله في طرف " & SideLabel(draft, side) &
                      ": يقبل هنا الحسابات المباشرة تحت " & String.Join(" أو ", namedRoots.ToArray()) & " فقط.")
        End If
        Dim otherSide As String = If(String.Equals(side, "credit", StringComparison.OrdinalIgnoreCase), "debit", "credit")
        ' This loads the opposite side's rule, which costs another round of queries. If the
        ' account would be allowed there, the message suggests naming it on that side instead.
        If RuleAllows(account, LoadSideRule(draft, otherSide, logContext), logContext) Then
            sb.Append(" إن كان هو " & SideLabel(draft, otherSide) & " فاذكره كذلك، واذكر " & SideLabel(draft, side) & " من المسموح.")
        End If
        Return sb.ToString()
    End Function

    ' تسمية الطرف حسب نوع الإيصال: في القبض الدائن (الدافع) عميل عادي،
    ' وفي الصرف المدين (المستلم) عميل عادي.
    Private Shared Function SideLabel(ByVal draft As VelratoReceiptEntryDraft, ByVal side As String) As String
        Dim credit As Boolean = String.Equals(side, "credit", StringComparison.OrdinalIgnoreCase)
        ' Form type 12 uses neutral debit/credit labels. Payment receipts name the credit side as
        ' the cash source, and other receipts name the debit side as the receiving cash, matching
        ' IsCashSide.
        If draft IsNot Nothing AndAlso draft.FormTypeNumber = 12 Then
            Return If(credit, "الحساب الدائن", "الحساب المدين")
        End If
        If IsPaymentReceipt(draft) Then
            Return If(credit, "الخزينة أو المصرف الذي يُصرف منه (الدائن)", "المستلم (المدين)")
        End If
        Return If(credit, "الدافع (الدائن)", "الخزينة أو المصرف المستلم (المدين)")
    End Function

    ' استعلام الحسابات المسموحة تحت جذور المجموعة (حساب تحليلي مباشر: لا فرع).
    ' تُضخّ الجذور أرقاماً؛ لا إدخال مستخدم.
    Private Shared Function LoadRuleAccounts(ByVal rule As SilaReceiptSideRule,
                                             ByVal logContext As SilaAiLogContext) As DataTable
        ' An unrestricted rule returns an empty table, not every account.
        If rule Is Nothing OrElse Not rule.Restricted Then Return New DataTable()
        ' Two aliases are needed because the NOT EXISTS subquery refers to both the outer row and
        ' its children.
        Dim treePredicate As String = ActiveRowPredicate("TblTree", "t")
        Dim childPredicate As String = ActiveRowPredicate("TblTree", "child")
        ' NOT EXISTS keeps only leaf accounts that have no active child. Results are capped at 20,
        ' ordered by number then name, with a fixed MatchScore of 0.90. Only rule integers and
        ' fixed text are concatenated in, so no parameters are needed.
        Dim sql As String =
            "SELECT TOP 20 t.TreeID, t.TreeName, t.TreeNum, ISNULL(t.IsMa, 0) AS IsMa, ISNULL(t.IsDa, 0) AS IsDa, CAST(0.90 AS DECIMAL(10,4)) AS MatchScore" & vbCrLf &
            "FROM TblTree t" & vbCrLf &
            "WHERE " & treePredicate & vbCrLf &
            "  " & TreePermissionClause("t", logContext) & RuleClause(rule, "t") & vbCrLf &
            "  AND NOT EXISTS (SELECT 1 FROM TblTree child WHERE child.TreeParentID = t.TreeID AND " & childPredicate & ")" & vbCrLf &
            "ORDER BY t.TreeNum, t.TreeName"
        Try
            ' A query failure yields an empty table, the same result as "no allowed accounts".
            Return Global.TelvaBex.SilaSqlExecutor.ExecuteLookup(sql, New SqlParameter() {}, logContext)
        Catch
            Return New DataTable()
        End Try
    End Function

    ' الخزينة الافتراضية للقبض/الصرف: أول صندوق خاص بالمستخدم يكون حساباً
    ' تحليلياً مسموحاً في هذا الدفتر.
    Private Shared Function DefaultCashbox(ByVal rule As SilaReceiptSideRule, ByVal draft As VelratoReceiptEntryDraft,
                                           ByVal side As String, ByVal logContext As SilaAiLogContext) As SilaReceiptAccountInfo
        ' Only form types 8 and 9 get a default. Form 12 returns Nothing even though its debit
        ' side is a cash side.
        If rule Is Nothing OrElse Not rule.IsCashSide OrElse draft Is Nothing OrElse
           (draft.FormTypeNumber <> 8 AndAlso draft.FormTypeNumber <> 9) Then Return Nothing
        ' OwnBoxes keeps Box1 before Box2, so KhazenaID is preferred over CardKhazenaID when both
        ' qualify.
        For Each boxId As Integer In rule.OwnBoxes
            Dim account As SilaReceiptAccountInfo = LoadAccountById(boxId, logContext)
            ' The box must exist, be a leaf and pass the side rule; otherwise the next box is
            ' tried.
            If account IsNot Nothing AndAlso account.IsLeaf AndAlso RuleAllows(account, rule, logContext) Then Return account
        Next
        Return Nothing
    End Function

    ' وصف سبب تعذر استخدام حساب معروف الرقم.
    Private Shared Function DescribeUnavailableAccount(ByVal treeId As Integer,
                                                       ByVal logContext As SilaAiLogContext) As String
        Dim facts As SilaTreeFacts = TreeFacts(treeId, logContext)
        ' The checks run in order: exists, deleted, hidden. An account that is both deleted and
        ' hidden is reported as deleted.
        If Not facts.Exists Then Return "الحساب رقم " & treeId.ToString(CultureInfo.InvariantCulture) & " غير موجود في دليل الحسابات."
        If facts.Deleted Then Return "«" & facts.Name & "» محذوف من دليل الحسابات."
        If facts.Hidden Then Return "«" & facts.Name & "» حساب مخفي، ومجموعتك لا ترى الحسابات المخفية."
        ' This is reached when the account exists but is neither deleted nor hidden.
        Return "تعذر قراءة الحساب «" & facts.Name & "»."
    End Function

    ' وصف حقيقي عند تعذر حلّ حساب: الحلّ يتجاوز المحذوف والمخفي المحظور عمداً،
    ' فهذا الفحص يذكر للمستخدم سبب التعذر بدل الاكتفاء بـ«لم أجد حساباً».
    Private Shared Function DescribeMissingAccount(ByVal term As String,
                                                   ByVal logContext As SilaAiLogContext) As String
        ' The term is cleaned by SilaTreeResolver before it is used as the query parameter.
        Dim wanted As String = SilaTreeResolver.CleanNameTerm(term)
        Try
            Dim hasDel As Boolean = HasRuntimeColumn("TblTree", "Del")
            Dim hasHideTree As Boolean = HasRuntimeColumn("TblTree", "HideTree")
            ' Both sides of the LIKE and of the equality pass through SqlNameExpr, so they are
            ' compared in the same normalized form. Exact matches sort first, and the term stays a
            ' parameter.
            Dim rows As DataTable = Global.TelvaBex.SilaSqlExecutor.ExecuteLookup(
                "SELECT TOP 1 t.TreeName, " & If(hasDel, "ISNULL(t.Del,0)", "0") & " AS IsDeleted, " &
                $"{If(hasHideTree, "ISNULL(t.HideTree,0)", "0")} AS IsHidden " &
                "FROM TblTree t WHERE " & SilaTreeResolver.SqlNameExpr("t.TreeName") &
                " LIKE N'%' + " & SilaTreeResolver.SqlNameExpr("@term") & " + N'%' " &
                "ORDER BY CASE WHEN " & SilaTreeResolver.SqlNameExpr("t.TreeName") &
                " = " & SilaTreeResolver.SqlNameExpr("@term") & " THEN 0 ELSE 1 END",
                New SqlParameter() {New SqlParameter("@term", SqlDbType.NVarChar, 300) With {.Value = wanted}},
                logContext)
            If rows.Rows.Count > 0 Then
                Dim name As String = SilaTreeResolver.OneLine(Convert.ToString(rows.Rows(0)("TreeName"), CultureInfo.InvariantCulture))
                If Convert.ToInt32(rows.Rows(0)("IsDeleted"), CultureInfo.InvariantCulture) = 1 Then
                    Return "«" & name & "» محذوف من دليل الحسابات."
                End If
                ' The hidden message is given only when a visibility condition applies to the
                ' current user. Without one, hidden accounts are visible and the search would not
                ' have skipped them for that reason.
                If Convert.ToInt32(rows.Rows(0)("IsHidden"), CultureInfo.InvariantCulture) = 1 _
                   AndAlso TreePermissionClause("t", logContext) <> "" Then
                    Return "«" & name & "» حساب مخفي، ومجموعتك لا ترى الحسابات المخفية."
                End If
            End If
        Catch
        End Try
        ' This is the fallback when no name matches, when the query fails, or when the match is
        ' neither deleted nor reported as hidden.
        Return "لم أجد حساباً تحليلياً مطابقاً لـ """ & wanted & """."
    End Function

    ' UI-agnostic account facts: name, parent, state.
    Private Shared Function TreeFacts(ByVal treeId As Integer, ByVal logContext As SilaAiLogContext) As SilaTreeFacts
        Dim facts As New SilaTreeFacts()
        ' A non-positive id returns default facts without querying, so Exists stays False.
        If treeId <= 0 Then Return facts
        Try
            Dim hasDel As Boolean = HasRuntimeColumn("TblTree", "Del")
            Dim hasHideTree As Boolean = HasRuntimeColumn("TblTree", "HideTree")
            ' The LEFT JOIN keeps top-level accounts; for them ParentId is 0 and ParentName is
            ' empty.
            Dim table As DataTable = Global.TelvaBex.SilaSqlExecutor.ExecuteLookup(
                "SELECT TOP 1 t.TreeName, CONVERT(int, ISNULL(t.TreeParentID,0)) AS ParentId, ISNULL(p.TreeName, N'') AS ParentName, " &
                $"{If(hasDel, "ISNULL(t.Del,0)", "0")} AS IsDeleted, {If(hasHideTree, "ISNULL(t.HideTree,0)", "0")} AS IsHidden " &
                "FROM TblTree t LEFT JOIN TblTree p ON p.TreeID = t.TreeParentID WHERE t.TreeID=@tree_id",
                New SqlParameter() {New SqlParameter("@tree_id", SqlDbType.Int) With {.Value = treeId}},
                logContext)
            ' An unknown id leaves Exists False, which DescribeUnavailableAccount reports as "not
            ' found".
            If table.Rows.Count = 0 Then Return facts
            Dim row As DataRow = table.Rows(0)
            facts.Exists = True
            facts.Name = SilaTreeResolver.OneLine(Convert.ToString(row("TreeName"), CultureInfo.InvariantCulture))
            facts.ParentId = Convert.ToInt32(row("ParentId"), CultureInfo.InvariantCulture)
            facts.ParentName = SilaTreeResolver.OneLine(Convert.ToString(row("ParentName"), CultureInfo.InvariantCulture))
            ' Only the value 1 counts as deleted or hidden.
            facts.Deleted = Convert.ToInt32(row("IsDeleted"), CultureInfo.InvariantCulture) = 1
            facts.Hidden = Convert.ToInt32(row("IsHidden"), CultureInfo.InvariantCulture) = 1
        Catch
        End Try
        Return facts
    End Function


    ''' <summary>
    ''' Splits the text on spaces and tabs, parses each piece as hexadecimal, and appends the
    ''' character for that code point. For example, "41 42" yields "AB". Pieces that do not parse
    ''' are skipped, and a value outside the valid code points makes ConvertFromUtf32 throw.
    ''' </summary>
    Private Shared Function U(ByVal hexText As String) As String
        Dim normalized As String = If(hexText, "").Trim()
        If normalized = "" Then Return ""

        Dim units As String() = normalized.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
        Dim builder As New StringBuilder()
        For Each unit As String In units
            Dim codePoint As Integer = 0
            If Integer.TryParse(unit, NumberStyles.HexNumber, CultureInfo.InvariantCulture, codePoint) Then
                builder.Append(Char.ConvertFromUtf32(codePoint))
            End If
        Next
        Return builder.ToString()
    End Function


    Public Shared Function StartStructuredDraft(ByVal chatId As Long,
                                                ByVal kind As String,
                                                ByVal debitAccountId As Integer,
                                                ByVal creditAccountId As Integer,
                                                ByVal amount As Decimal,
                                                ByVal note As String,
                                                ByVal currencyText As String,
                                                ByVal logContext As SilaAiLogContext) As SilaProcessResult
        ' The kind is trimmed and lower-cased, so " Receipt " is accepted; only receipt and
        ' payment pass.
        Dim normalizedKind As String = If(kind, "").Trim().ToLowerInvariant()
        If normalizedKind <> "receipt" AndAlso normalizedKind <> "payment" Then
            Return SilaProcessResult.CreateFailure("نوع الإيصال يجب أن يكون قبضًا أو صرفًا.", "")
        End If
        ' A zero or negative amount is rejected before any draft is built.
        If amount <= 0D Then
            Return SilaProcessResult.CreateFailure("قيمة الإيصال يجب أن تكون أكبر من صفر.", "")
        End If
        ' Equal ids are rejected only when positive, so both being 0 (unset) passes.
        If debitAccountId > 0 AndAlso debitAccountId = creditAccountId Then
            Return SilaProcessResult.CreateFailure("لا يكون الحساب المدين هو نفسه الحساب الدائن.", "")
        End If

        Dim normalizedNote As String = If(note, "").Trim()
        ' The amount is rounded to three decimals. The original text is an Arabic receipt or
        ' payment prefix followed by the note. Negative account ids are clamped to 0, so they read
        ' as unset presets.
        Dim draft As New VelratoReceiptEntryDraft() With {
            .ChatId = chatId,
            .ReceiptKind = normalizedKind,
            .OriginalText = If(normalizedKind = "receipt", "إيصال قبض ", "إيصال صرف ") & normalizedNote,
            .Amount = Decimal.Round(amount, 3),
            .Note = normalizedNote,
            .CurrencyText = If(currencyText, "").Trim(),
            .PresetDebitAccountId = Math.Max(0, debitAccountId),
            .PresetCreditAccountId = Math.Max(0, creditAccountId)
        }

        ' Account resolution and the rest of the flow continue in ContinueDraft with this draft.
        Return ContinueDraft(chatId, draft, logContext)
    End Function
End Class
