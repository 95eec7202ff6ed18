' Turns identifier-like filter parameters of a report definition into concrete ids. It either
' reuses the ids from the current definition of the same source or searches lookup rows using a
' text query that must appear in the user's prompt. Resolve writes into the definition in place.
' It handles period_id first and issue_id last, so the chosen period can narrow issue lookups. Any
' parameter it cannot settle becomes null and adds an entry to the entity_choices that are
' returned with a clarification. MaskCurrent produces the "$selected:<key>" placeholders that
' Resolve accepts as "keep the known id". Choices, ResolveChoice and Resolve all read rows through
' Lookup, which rechecks permissions and reads at most 12 rows inside a serializable transaction.
Imports Newtonsoft.Json.Linq

Friend NotInheritable Class VelratoReportStudioEntityResolution
    Private Sub New()
    End Sub
    ''' <summary>
    ''' Works on a deep clone, so the caller's object is unchanged. Every non-null identifier
    ''' parameter becomes "$selected:&lt;key&gt;"; null identifiers and non-identifier keys are left
    ''' as they are. A null input yields a JSON null token.
    ''' </summary>
    Friend Shared Function MaskCurrent(current As JObject) As JToken
        If current Is Nothing Then Return JValue.CreateNull()
        Dim masked = DirectCast(current.DeepClone(), JObject)
        Dim source = TryCast(masked("source"), JObject), parameters = If(source Is Nothing, Nothing, TryCast(source("params"), JObject))
        If parameters IsNot Nothing Then
            ' ToList takes a snapshot of the properties before their values are replaced.
            For Each item In parameters.Properties().OrderBy(Function(prop) If(prop.Name = "period_id", 0, If(prop.Name = "issue_id", 2, 1))).ToList()
                If IsIdentifier(item.Name) AndAlso item.Value.Type <> JTokenType.Null Then item.Value = New JValue("$selected:" & item.Name)
            Next
        End If
        Return masked
    End Function
    ''' <summary>
    ''' Returns Nothing when every identifier was resolved, and the resolved ids are then already
    ''' written into definition. Otherwise it returns a clarification object holding a cloned draft
    ''' and the pending choices.
    ''' </summary>
    Friend Shared Function Resolve(context As VelratoReportStudioContext, prompt As String, current As JObject, definition As JObject) As JObject
        SilaReportStudioService.Demand(context) : CanonicalDefaults(definition)
        ' parameters is a live reference, so every assignment below changes the caller's
        ' definition. original is a separate copy whose identifiers are nulled next, so the source
        ' can be validated without depending on any id.
        Dim parameters = DirectCast(definition("source")("params"), JObject), original = DirectCast(definition.DeepClone(), JObject)
        For Each item In DirectCast(original("source")("params"), JObject).Properties().ToList() : If IsIdentifier(item.Name) Then item.Value = JValue.CreateNull()
        Next
        ' Only SourceKind and SourceKey of this validation result are used, to decide whether the
        ' ids in current may be reused.
        Dim definitionData = SilaReportStudioService.Validate(context, original), data As JObject = Nothing
        If current IsNot Nothing Then
            Dim parsed = VelratoReportDefinition.Parse(current)
            ' Ids from current are reused only when it parses and points at the same source kind
            ' and key; otherwise data stays Nothing and nothing is reused.
            If parsed.Ok AndAlso parsed.Definition.SourceKind = definitionData.SourceKind AndAlso parsed.Definition.SourceKey = definitionData.SourceKey Then data = parsed.Definition.Params
        End If
        If data IsNot Nothing Then
            For Each item In data.Properties()
                ' Fills in only keys that are entirely absent, not keys present with null.
                ' Example: current has account_id "15" and the new definition has no account_id,
                ' so "15" is copied in.
                If IsIdentifier(item.Name) AndAlso parameters(item.Name) Is Nothing Then parameters(item.Name) = item.Value.DeepClone()
            Next
        End If
        Dim pendingChoices As New JArray
        ' OrderBy is stable, so period_id comes first, issue_id comes last, and all other keys
        ' keep their order. By the time issue_id is handled, ReadSelectedPeriod sees the
        ' already-resolved period.
        For Each item In parameters.Properties().OrderBy(Function(prop) If(prop.Name = "period_id", 0, If(prop.Name = "issue_id", 2, 1))).ToList()
            If Not IsIdentifier(item.Name) Then Continue For
            Dim kind = KindFor(item.Name), knownId As Long, currentId As Long
            ' The known id is kept when the new value is null, the matching placeholder, or the
            ' same id. Example: data has account_id "15" and the new value is
            ' "$selected:account_id", so 15 is kept. A new value of "22" falls through to the
            ' search path instead.
            If TryId(data?(item.Name), knownId) AndAlso (item.Value.Type = JTokenType.Null OrElse (item.Value.Type = JTokenType.String AndAlso CStr(item.Value) = "$selected:" & item.Name) OrElse (TryId(item.Value, currentId) AndAlso currentId = knownId)) Then
                ' Zero is accepted only for keys that AllowsZero permits. A non-zero id is looked
                ' up again and must match exactly one visible row, otherwise the call throws. Keys
                ' with no kind skip that check.
                If knownId = 0L Then
                    If Not AllowsZero(context, item.Name) Then Throw New ArgumentException("اختر حسابًا محددًا قبل إنشاء التقرير.")
                ElseIf kind <> "" AndAlso Lookup(context, kind, "", knownId, ReadSelectedPeriod(parameters)).Count <> 1 Then
                    Throw New UnauthorizedAccessException("هذا الاختيار لم يعد متاحًا؛ اختره مجددًا.")
                End If
                ' The id is stored as an invariant-culture string, whatever token type it arrived
                ' as.
                item.Value = New JValue(knownId.ToString(Globalization.CultureInfo.InvariantCulture))
                Continue For
            End If
            ' A query must be an object whose only property is a string "text". After trimming,
            ' the text must be 2 to 120 characters long and occur in the prompt, compared
            ' case-insensitively. Example: with the prompt "sales for Cairo branch", "cairo"
            ' passes and "Giza" throws.
            Dim query As JObject = TryCast(item.Value, JObject), term = ""
            If query IsNot Nothing Then
                If query.Properties().Any(Function(prop) prop.Name <> "text") OrElse query("text") Is Nothing OrElse query("text").Type <> JTokenType.String Then Throw New ArgumentException("صيغة طلب البحث غير صالحة.")
                term = CStr(query("text")).Trim()
                If term.Length < 2 OrElse term.Length > 120 OrElse prompt.IndexOf(term, StringComparison.OrdinalIgnoreCase) < 0 Then Throw New ArgumentException("اسم البحث يجب أن يأتي من طلبك نفسه، لا من تخمين النموذج.")
            End If
            ' When the value is not a query object, term stays empty and Lookup returns the first
            ' 12 rows. candidates holds the rows flagged exact, and only a query with exactly one
            ' exact candidate is resolved automatically.
            Dim items = If(kind = "", New JArray, Lookup(context, kind, term, Nothing, ReadSelectedPeriod(parameters))), candidates = items.OfType(Of JObject)().Where(Function(item2 As JObject) item2.Value(Of Boolean)("exact")).ToList()
            If query IsNot Nothing AndAlso candidates.Count = 1 Then
                item.Value = New JValue(CStr(candidates(0)("id")))
                Continue For
            End If
            ' Anything not resolved above, including a literal id that differs from the reused
            ' one, is set to null and offered as a choice.
            item.Value = JValue.CreateNull()
            For Each row In items : DirectCast(row, JObject).Remove("exact") : Next
            ' When zero is allowed, a synthetic "0" row goes first, with a label chosen by kind;
            ' ResolveChoice builds the same labels.
            If AllowsZero(context, item.Name) Then items.Insert(0, New JObject From {{"id", "0"}, {"code", ""}, {"label", If(kind = "period", "أحدث فترة مالية أصلية", If(kind = "issue", "المسودة الحالية — دون إصدار محفوظ", If(kind = "currency", "العملة الأساسية — جميع العملات بقيم القيود الأساسية", "دون تحديد إضافي")))}})
            pendingChoices.Add(New JObject From {{"param_key", item.Name}, {"caption", Caption(kind)}, {"query", term}, {"items", items}})
        Next
        ' Validation runs on the final definition, with its resolved ids and nulls, and Demand
        ' runs again before anything is returned.
        SilaReportStudioService.Validate(context, definition) : SilaReportStudioService.Demand(context)
        If pendingChoices.Count = 0 Then Return Nothing
        Return New JObject From {{"clarification", "حدد الاسم المطلوب لإكمال التقرير. إن لم يظهر، اكتب اسمه كاملًا أو رقم الحساب."}, {"draft_definition", definition.DeepClone()}, {"entity_choices", pendingChoices}}
    End Function
    ''' <summary>
    ''' Normalizes the definition in place. It throws when source or layout is not an object, when
    ''' params is not an object, or when columns is not an array, so columns is required. Missing or
    ''' null metrics, group_by and sort become empty arrays. Layout defaults to portrait, A4 and
    ''' show_totals true.
    ''' </summary>
    Friend Shared Sub CanonicalDefaults(definition As JObject)
        If definition Is Nothing OrElse TypeOf definition("source") IsNot JObject Then Throw New ArgumentException("مصدر التقرير غير صالح.")
        If definition("source")("params") Is Nothing Then definition("source")("params") = New JObject
        If TypeOf definition("source")("params") IsNot JObject Then Throw New ArgumentException("مرشحات التقرير غير صالحة.")
        For Each key In {"metrics", "group_by", "sort"} : If definition(key) Is Nothing OrElse definition(key).Type = JTokenType.Null Then definition(key) = New JArray
        Next
        If definition("layout") Is Nothing OrElse definition("layout").Type = JTokenType.Null Then definition("layout") = New JObject
        Dim layout = TryCast(definition("layout"), JObject) : If layout Is Nothing Then Throw New ArgumentException("تصميم التقرير غير صالح.")
        If layout("orientation") Is Nothing OrElse layout("orientation").Type = JTokenType.Null Then layout("orientation") = "portrait"
        If layout("paper") Is Nothing OrElse layout("paper").Type = JTokenType.Null Then layout("paper") = "A4"
        If layout("show_totals") Is Nothing OrElse layout("show_totals").Type = JTokenType.Null Then layout("show_totals") = True
        If TypeOf definition("columns") IsNot JArray Then Throw New ArgumentException("أعمدة التقرير غير صالحة.")
        ' Entries of columns that are not objects are skipped. A missing caption falls back to the
        ' text of key, and visible defaults to true.
        For Each column In definition("columns").OfType(Of JObject)()
            If column("caption") Is Nothing OrElse column("caption").Type = JTokenType.Null Then column("caption") = CStr(column("key"))
            If column("visible") Is Nothing OrElse column("visible").Type = JTokenType.Null Then column("visible") = True
        Next
    End Sub
    ''' <summary>
    ''' The "_id" suffix check is ordinal and case-sensitive, so "Account_ID" is not an identifier.
    ''' Names such as "sheet" count as identifiers even though KindFor gives them no lookup kind.
    ''' </summary>
    Friend Shared Function IsIdentifier(key As String) As Boolean
        Return key.EndsWith("_id", StringComparison.Ordinal) OrElse key = "sheet" OrElse key = "account" OrElse key = "currency" OrElse key = "branch"
    End Function
    ''' <summary>
    ''' An empty result means there is no lookup table for the key. Resolve then offers an empty
    ''' list, and Choices and ResolveChoice reject the key.
    ''' </summary>
    Friend Shared Function KindFor(key As String) As String
        Select Case key
            Case "account_id", "tree_id", "customer_id", "supplier_id", "account" : Return "account"
            Case "currency_id", "curr_id", "currency" : Return "currency"
            Case "branch_id", "branch" : Return "branch"
            Case "tree_cost_id", "cost_center_id", "cost_id" : Return "cost"
            Case "project_id" : Return "project"
            Case "period_id" : Return "period"
            Case "issue_id" : Return "issue"
            Case "item_id" : Return "item"
            Case "store_id" : Return "store"
            Case Else : Return ""
        End Select
    End Function
    ''' <summary>
    ''' For cost keys, a zero probe through ResolveCost that throws UnauthorizedAccessException
    ''' disallows zero. Otherwise only the listed keys allow zero, so account_id, customer_id,
    ''' supplier_id, account, item_id and store_id never do.
    ''' </summary>
    Private Shared Function AllowsZero(context As VelratoReportStudioContext, key As String) As Boolean
        If KindFor(key) = "cost" Then
            Try : SilaReportStudioDimensionValidation.ResolveCost(context, 0L)
            Catch ex As UnauthorizedAccessException : Return False
            End Try
        End If
        Return {"tree_id", "curr_id", "currency_id", "currency", "branch_id", "branch", "tree_cost_id", "cost_center_id", "cost_id", "project_id", "period_id", "issue_id"}.Contains(key)
    End Function
    Private Shared Function Caption(kind As String) As String
        Select Case kind
            Case "account" : Return "الحساب"
            Case "currency" : Return "عملة العرض"
            Case "branch" : Return "الفرع"
            Case "cost" : Return "مركز التكلفة"
            Case "project" : Return "المشروع"
            Case "period" : Return "الفترة المالية"
            Case "issue" : Return "الإصدار المالي ضمن الفترة المختارة"
            Case "item" : Return "الصنف"
            Case "store" : Return "المخزن"
            Case Else : Return "اختيار المصدر"
        End Select
    End Function
    ''' <summary>
    ''' Only integer tokens or digit-only strings pass, because NumberStyles.None rejects signs,
    ''' spaces and separators. "5" passes; " 5", "-1", "5.0" and "$selected:x" fail.
    ''' </summary>
    Private Shared Function TryId(value As JToken, ByRef id As Long) As Boolean
        Return value IsNot Nothing AndAlso (value.Type = JTokenType.Integer OrElse value.Type = JTokenType.String) AndAlso Long.TryParse(CStr(value), Globalization.NumberStyles.None, Globalization.CultureInfo.InvariantCulture, id) AndAlso id >= 0
    End Function
    ''' <summary>
    ''' A missing column, a null value or zero all count as false. In Lookup, false keeps hidden
    ''' accounts and cost centers filtered out.
    ''' </summary>
    Private Shared Function UserFlag(context As VelratoReportStudioContext, key As String) As Boolean
        Return context.UserRow IsNot Nothing AndAlso context.UserRow.Table.Columns.Contains(key) AndAlso Not context.UserRow.IsNull(key) AndAlso Convert.ToDecimal(context.UserRow(key), Globalization.CultureInfo.InvariantCulture) <> 0D
    End Function
    ''' <summary>
    ''' An absent period_id yields 0, which the issue query turns into the latest period. A value
    ''' that is present but not an id, such as null, a placeholder or a query, yields Nothing, and
    ''' Lookup then returns no issue rows.
    ''' </summary>
    Private Shared Function ReadSelectedPeriod(parameters As JObject) As Long?
        If parameters("period_id") Is Nothing Then Return 0L
        Dim value As Long : If TryId(parameters("period_id"), value) Then Return value
        Return Nothing
    End Function
    ''' <summary>
    ''' Serves free-text searches for a single parameter. The length limit is checked before
    ''' trimming, a Nothing term means list all, and the exact flag is stripped from the rows
    ''' returned.
    ''' </summary>
    Friend Shared Function Choices(context As VelratoReportStudioContext, paramKey As String, term As String, selectedPeriod As Long?) As JArray
        If KindFor(paramKey) = "" Then Throw New ArgumentException("نوع الاختيار غير مدعوم.")
        If term IsNot Nothing AndAlso term.Length > 120 Then Throw New ArgumentException("نص البحث طويل.")
        If selectedPeriod.HasValue AndAlso selectedPeriod.Value < 0L Then Throw New ArgumentException("الفترة غير صالحة.")
        Dim rows = Lookup(context, KindFor(paramKey), If(term, "").Trim(), Nothing, selectedPeriod)
        For Each row In rows : DirectCast(row, JObject).Remove("exact") : Next
        Return rows
    End Function
    ''' <summary>
    ''' Confirms one picked id. It returns Nothing rather than throwing when zero is not allowed or
    ''' the id does not match exactly one visible row. Zero returns the same synthetic row that
    ''' Resolve inserts.
    ''' </summary>
    Friend Shared Function ResolveChoice(context As VelratoReportStudioContext, paramKey As String, id As Long, selectedPeriod As Long?) As JObject
        SilaReportStudioService.Demand(context)
        Dim kind = KindFor(paramKey)
        If kind = "" OrElse id < 0L OrElse (selectedPeriod.HasValue AndAlso selectedPeriod.Value < 0L) Then Throw New ArgumentException("اختيار المصدر غير صالح.")
        If id = 0L Then
            If Not AllowsZero(context, paramKey) Then Return Nothing
            Dim label = If(kind = "period", "أحدث فترة مالية أصلية", If(kind = "issue", "المسودة الحالية — دون إصدار محفوظ", If(kind = "currency", "العملة الأساسية — جميع العملات بقيم القيود الأساسية", "دون تحديد إضافي")))
            Return New JObject From {{"id", "0"}, {"label", label}, {"code", ""}}
        End If
        Dim rows = Lookup(context, kind, "", id, selectedPeriod)
        If rows.Count <> 1 Then Return Nothing
        Dim item = DirectCast(rows(0), JObject) : item.Remove("exact") : Return item
    End Function

    ''' <summary>
    ''' Demand runs both before and after the read, and everything runs inside the EnterActor scope.
    ''' Disabled features, hidden dimensions and unknown kinds yield an empty array; missing
    ''' financial-statement rights throw.
    ''' </summary>
    Friend Shared Function Lookup(context As VelratoReportStudioContext, kind As String, term As String, knownId As Long?, Optional selectedPeriod As Long? = Nothing) As JArray
        SilaReportStudioService.Demand(context)
        Using SilaReportStudioService.EnterActor(context)
            If kind = "branch" AndAlso Not SilaBranchSession.FeatureEnabledStrict() Then Return New JArray
            If kind = "project" AndAlso Not SilaReportDimensions.ProjectsVisible() Then Return New JArray
            Dim lockedCost As Long? = Nothing
            If kind = "cost" Then
                lockedCost = SilaReportStudioDimensionValidation.ResolveCost(context, Nothing)
                If Not context.ReportAllowed("ChangeTreeCost") AndAlso Not lockedCost.HasValue Then Return New JArray
                If Not lockedCost.HasValue AndAlso Not SilaReportDimensions.CostCentersVisible() Then Return New JArray
            End If
            Dim source As String, extraFilter = ""
            ' Branch rows always come from TblBranch, excluding deleted and hidden branches,
            ' whether or not the context is web.
            If kind = "branch" Then
                source = "SELECT BranchID Id,BranchName Name,BranchNo Number,N'' ParentName FROM dbo.TblBranch WHERE ISNULL(Del,0)<>1 AND ISNULL(HideBranch,0)=0"
            ElseIf kind = "period" OrElse kind = "issue" Then
                If Not context.ReportAllowed("BarFinancialStatements") OrElse Not VelratoModuleAccessService.ScopeAvailable("FinancialSheets") OrElse Not VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts() Then Throw New UnauthorizedAccessException("لا توجد صلاحية القوائم المالية.")
                ' Issues need a selected period. With @period 0, NULLIF turns it into NULL and
                ' COALESCE picks the latest non-deleted period, ordered by ToDate and then
                ' PeriodID.
                If kind = "issue" AndAlso Not selectedPeriod.HasValue Then Return New JArray
                If kind = "period" Then
                    source = "SELECT PeriodID Id,PeriodName Name,CONVERT(nvarchar(10),FromDate,23)+N' / '+CONVERT(nvarchar(10),ToDate,23) Number,N'' ParentName FROM dbo.TblFinancialStatementPeriod WHERE ISNULL(Del,0)<>1"
                Else
                    source = "SELECT i.IssueID Id,N'الإصدار '+CONVERT(nvarchar(20),i.VersionNo)+CASE i.StatusCode WHEN 1 THEN N' — معد' WHEN 2 THEN N' — معتمد' WHEN 3 THEN N' — مستبدل' WHEN 4 THEN N' — مستورد' ELSE N'' END Name,CONVERT(nvarchar(20),i.VersionNo) Number,p.PeriodName ParentName FROM dbo.TblFinancialStatementIssue i JOIN dbo.TblFinancialStatementPeriod p ON p.PeriodID=i.PeriodID WHERE ISNULL(p.Del,0)<>1 AND i.PeriodID=COALESCE(NULLIF(@period,0),(SELECT TOP(1) PeriodID FROM dbo.TblFinancialStatementPeriod WHERE ISNULL(Del,0)<>1 ORDER BY ToDate DESC,PeriodID DESC))"
                End If
            ElseIf context.IsWeb Then
                Select Case kind
                    Case "account" : source = "SELECT TreeID Id,TreeName Name,TreeNum Number,N'' ParentName FROM sila_web.v1_report_accounts"
                    Case "currency" : source = "SELECT CurrID Id,CurrName Name,N'' Number,N'' ParentName FROM sila_web.v1_currencies"
                    Case "branch" : source = "SELECT Id,Name,Number,N'' ParentName FROM sila_web.v1_report_branches"
                    Case "cost" : source = "SELECT Id,Name,Number,N'' ParentName FROM sila_web.v1_report_costcenters"
                    Case "project" : source = "SELECT Id,Name,Number,N'' ParentName FROM sila_web.v1_report_projects"
                    Case Else : Return New JArray
                End Select
            Else
                Select Case kind
                    Case "account" : source = "SELECT t.TreeID Id,t.TreeName Name,t.TreeNum Number,ISNULL(p.TreeName,N'') ParentName FROM dbo.TblTree t LEFT JOIN dbo.TblTree p ON p.TreeID=t.TreeParentID WHERE ISNULL(t.Del,0)<>1" & If(UserFlag(context, "ShowHideTree"), "", " AND ISNULL(t.HideTree,0)=0")
                    Case "currency" : source = "SELECT CurrID Id,CurrName Name,N'' Number,N'' ParentName FROM dbo.TblCurrency WHERE ISNULL(Del,0)<>1"
                    Case "branch" : source = "SELECT BranchID Id,BranchName Name,BranchNo Number,N'' ParentName FROM dbo.TblBranch WHERE ISNULL(Del,0)<>1"
                    Case "cost" : source = "SELECT TreeCostID Id,TreeCostName Name,TreeCostNo Number,N'' ParentName FROM dbo.TblTreeCost WHERE ISNULL(Del,0)<>1" & If(UserFlag(context, "ShowHideTreeCost"), "", " AND ISNULL(HideTreeCost,0)=0")
                    Case "project" : source = "SELECT ProjectID Id,ProjectName Name,ProjectNo Number,N'' ParentName FROM dbo.TblProject WHERE ISNULL(Del,0)<>1"
                    Case "item" : source = "SELECT a.ItemID Id,a.ItemName Name,ISNULL(a.ItemCode,N'') Number,N'' ParentName FROM dbo.TblItem a WHERE ISNULL(a.Del,0)<>1" & SilaItemMasterQueryHelper.StandardItemFilter(context.Source, "a")
                    Case "store" : source = "SELECT StoreID Id,StoreName Name,N'' Number,N'' ParentName FROM dbo.TblStore"
                    Case Else : Return New JArray
                End Select
            End If
            ' Without currency access, only the first currency found in TblProgSetting is listed.
            If kind = "currency" AndAlso Not context.CurrencyAccess Then extraFilter &= " AND e.Id=(SELECT TOP(1) CurrID FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber)"
            If kind = "cost" AndAlso Not context.ReportAllowed("ChangeTreeCost") AndAlso lockedCost.HasValue Then extraFilter &= " AND e.Id=@lockedCost"
            Dim storeLock As Long = 0
            ' Store rows are limited to the user's StoreID when it is positive and ChangeStore is
            ' zero; users without both columns are not limited.
            If kind = "store" Then
                Dim userRow = context.UserRow
                If userRow IsNot Nothing AndAlso userRow.Table.Columns.Contains("StoreID") AndAlso userRow.Table.Columns.Contains("ChangeStore") Then
                    storeLock = CLng(TelvaBexModule.OBJ.ToDec(userRow("StoreID"), Nothing))
                    If storeLock > 0 AndAlso CDec(TelvaBexModule.OBJ.ToDec(userRow("ChangeStore"), Nothing)) = 0D Then extraFilter &= " AND e.Id=@lockedStore"
                End If
            End If
            ' Pooling is turned off, so each lookup opens its own physical connection.
            Dim builder As New SqlClient.SqlConnectionStringBuilder(context.Source) With {.Pooling = False}, result As New JArray
            Using conn As New SqlClient.SqlConnection(builder.ConnectionString)
                conn.Open()
                If context.IsWeb Then
                    ' Web calls set the session key and then require the view's user number to
                    ' equal Actor. When the view has no row, -1 is returned and the call is
                    ' rejected.
                    VelratoStoreRepository.Exec(conn, Nothing, "EXEC sys.sp_set_session_context @key=N'sila_web_session',@value=@session", "@session", context.WebSessionID)
                    If Convert.ToInt64(VelratoStoreRepository.Scalar(conn, Nothing, "SELECT ISNULL((SELECT UserNo FROM sila_web.v1_ctx()),-1)"), Globalization.CultureInfo.InvariantCulture) <> context.Actor Then Throw New UnauthorizedAccessException()
                End If
                ' The company lock, the generation check and the source-binding check all run
                ' inside the serializable transaction; any mismatch with the context throws before
                ' data is read.
                Using tx = conn.BeginTransaction(IsolationLevel.Serializable)
                    SilaPermissionPriorPolicyStore.LockCompanyForRead(conn, tx)
                    If SilaPermissionPriorPolicyStore.CurrentNativeGenerationWithin(conn, tx, context.Actor) <> context.Generation OrElse SilaPermissionPriorPolicyStore.ReadSourceBinding(conn, tx) <> context.SourceBinding Then Throw New UnauthorizedAccessException()
                    If kind = "branch" AndAlso Not context.SeeAllBranches Then
                        ' Exactly one main branch must exist. Allowed id 0 is mapped to it and
                        ' non-positive ids are dropped. Example: allowed {0,4,4} with main branch
                        ' 1 gives " AND e.Id IN (1,4)".
                        Dim allowed = VelratoBranchService.AllowedBranchIds(conn, tx, context.Actor), main = VelratoStoreRepository.Table(conn, tx, "SELECT BranchID FROM dbo.TblBranch WITH(HOLDLOCK) WHERE ISNULL(Del,0)<>1 AND ISNULL(IsMainBranch,0)=1 AND ISNULL(HideBranch,0)=0")
                        If main.Rows.Count <> 1 Then Throw New InvalidOperationException("الفرع الرئيسي غير محدد بشكل وحيد.")
                        Dim mainBranch = Convert.ToInt64(main.Rows(0)("BranchID"), Globalization.CultureInfo.InvariantCulture)
                        Dim ids = allowed.Select(Function(id) If(id = 0L, mainBranch, id)).Where(Function(id) id > 0L).Distinct().ToList()
                        If ids.Count = 0 Then Return New JArray
                        extraFilter &= " AND e.Id IN (" & String.Join(",", ids.Select(Function(id) id.ToString(Globalization.CultureInfo.InvariantCulture))) & ")"
                    End If
                    ' Rows match when the term is empty, the term occurs in the name, the name
                    ' occurs in the term, or the number equals the term. Exact means the name or
                    ' number equals a non-empty term. Example: the term "Cairo Main" matches the
                    ' name "Cairo" without being exact.
                    Dim readSql = "SELECT TOP(12) e.Id,e.Name,e.Number,e.ParentName,CASE WHEN @term<>N'' AND (e.Name=@term OR e.Number=@term) THEN 1 ELSE 0 END Exact FROM (" & source & ") e WHERE (@id IS NULL OR e.Id=@id) AND (@term=N'' OR CHARINDEX(@term,e.Name)>0 OR CHARINDEX(e.Name,@term)>0 OR e.Number=@term)" & extraFilter & " ORDER BY Exact DESC,e.Name,e.Id"
                    Using cmd As New SqlClient.SqlCommand(readSql, conn, tx) With {.CommandTimeout = 30}
                        cmd.Parameters.Add("@term", SqlDbType.NVarChar, 120).Value = If(term, "")
                        cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = If(knownId.HasValue, CObj(knownId.Value), DBNull.Value)
                        cmd.Parameters.Add("@actor", SqlDbType.BigInt).Value = context.Actor
                        cmd.Parameters.Add("@period", SqlDbType.BigInt).Value = If(selectedPeriod.HasValue, CObj(selectedPeriod.Value), DBNull.Value)
                        ' All parameters are always supplied; lockedCost and lockedStore are 0
                        ' when unused, and only the added filters refer to them.
                        cmd.Parameters.Add("@lockedCost", SqlDbType.BigInt).Value = lockedCost.GetValueOrDefault()
                        cmd.Parameters.Add("@lockedStore", SqlDbType.BigInt).Value = storeLock
                        Using rd = cmd.ExecuteReader()
                            Do While rd.Read()
                                Dim name = Convert.ToString(rd("Name"), Globalization.CultureInfo.InvariantCulture), number = Convert.ToString(rd("Number"), Globalization.CultureInfo.InvariantCulture), parentName = Convert.ToString(rd("ParentName"), Globalization.CultureInfo.InvariantCulture)
                                ' The label is "Parent / Number - Name", with empty parts left
                                ' out. Example: "Assets", "1101" and "Cash" give "Assets / 1101 -
                                ' Cash". code is the number, or the name when there is no number.
                                Dim prefix = If(parentName = "", "", parentName & " / ") & If(number = "", "", number & " - ") & name

                                result.Add(New JObject From {{"id", Convert.ToInt64(rd("Id"), Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture)}, {"label", prefix}, {"code", If(number = "", name, number)}, {"exact", Convert.ToInt32(rd("Exact"), Globalization.CultureInfo.InvariantCulture) = 1}})
                            Loop
                        End Using
                    End Using
                    tx.Commit()
                End Using
            End Using
            ' The rows are returned only if Demand still succeeds after the read.
            SilaReportStudioService.Demand(context)
            Return result
        End Using
    End Function
End Class
