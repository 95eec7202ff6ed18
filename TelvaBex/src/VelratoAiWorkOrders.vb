' Provides an AI-agent tool that prepares a pending work order, either industrial (product, unit
' and quantity) or service (name, optional customer), and shows a card with open and cancel
' buttons. Prepare validates the arguments against the database, snapshots the resolved values
' into an "order" JSON object and stores it as a pending draft. When the card's button data, built
' from ActionPrefix, reaches HandleAction, it re-checks the license, the permission and the
' cost-center rules, then calls Create. Create reserves an id and a document number under an
' exclusive application lock inside a serializable transaction, and inserts the row through a
' non-public method found by reflection. The draft's "order" object is the only state passed from
' Prepare to Create, so any key one writes and the other reads must stay in sync.
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Text
Imports Newtonsoft.Json.Linq
Imports Telegram.Bot.Types.ReplyMarkups

''' <summary>
''' أداة فتح أمر عمل من سيلا AI — معلّقًا، كما في شاشة «أوامر العمل» (TblGarmetraAmal، DocumentType=7777):
''' صناعي (منتج مصنّع + كمية) أو خدمي (اسم/وصف وعميل اختياري). لا تُسجّل مواد ولا تكاليف.
''' يعرض بطاقة بزر «فتح أمر العمل» (يُكتب الأمر عبر HandleAction عند الضغط).
''' </summary>
Public NotInheritable Class VelratoAiWorkOrders

    ''' <summary>
    ''' Button data takes the form prefix + "open:" or "cancel:" + the draft id in "N" format.
    ''' IsAction and HandleAction parse exactly this shape. The longest value is 10 + 7 + 32 = 49
    ''' characters, which stays under Telegram's 64-byte callback-data limit.
    ''' </summary>
    Friend Const ActionPrefix As String = "silaai_wo:"

    ' إدراج الصف عبر الدالة الداخلية InsertValues في VelratoManufacturingDemandService (بالانعكاس).
    Private Shared ReadOnly InsertValuesMethod As MethodInfo =
        GetType(VelratoManufacturingDemandService).GetMethod(
            "InsertValues", BindingFlags.Static Or BindingFlags.NonPublic)

    ''' <summary>
    ''' The class has only shared members, so it is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The schema requires only "type". The per-type requirements (product and quantity for
    ''' industrial, name handling for service) are enforced in Prepare, not by the schema. Because
    ''' the tool is ConfirmRequired, the handler only builds a draft card.
    ''' </summary>
    Public Shared Function Tool() As SilaAgentTool
        Return New SilaAgentTool() With {
            .Name = "open_work_order",
            .Description = "يفتح أمر عمل «معلّقًا» كما في شاشة «أوامر العمل»: صناعي (منتج وكمية) أو خدمي " &
                "(اسم ووصف العمل، والعميل اختياري). يعرض بطاقة بزر «فتح أمر العمل»؛ لا يُحفظ شيء قبل الضغط. " &
                "للتعديل قبل الحفظ أعد النداء بـ replace_draft_id. الصرف على الأمر والإنجاز والإقفال من الشاشة.",
            .Schema = SilaAgentText.ObjectSchema(New JProperty() {
                SilaAgentText.Prop("type", "string", "industrial = أمر عمل صناعي، service = أمر عمل خدمي.",
                                   {"industrial", "service"}),
                SilaAgentText.Prop("item_id", "integer", "الصناعي: المنتج (find_item).", Nothing),
                SilaAgentText.Prop("quantity", "number", "الصناعي: الكمية المطلوب إنتاجها.", Nothing),
                SilaAgentText.Prop("unit_id", "integer", "الصناعي: الوحدة (اختياري؛ فارغ = الافتراضية).", Nothing),
                SilaAgentText.Prop("customer_id", "integer", "الخدمي: حساب العميل (find_account) — اختياري كما في الشاشة؛ لا تسأل عنه إن لم يذكره المستخدم.", Nothing),
                SilaAgentText.Prop("name", "string", "اسم أمر العمل (الخدمي يلزمه؛ الصناعي يُولَّد كما في الشاشة إن تُرك).", Nothing),
                SilaAgentText.Prop("description", "string", "وصف العمل (اختياري).", Nothing),
                SilaAgentText.Prop("cost_center_id", "integer", "مركز التكلفة (find_cost_center) إن طلبه المستخدم أو ألزمته الإعدادات.", Nothing),
                SilaAgentText.Prop("replace_draft_id", "string", "لتعديل بطاقة معروضة: معرّفها.", Nothing)},
                New String() {"type"}),
            .Kind = SilaAgentToolKind.ConfirmRequired,
            .IsAvailable = Function(ctx) Licensed() AndAlso SilaAiAccess.CanListed(ctx.Session, "workorders.order.create"),
            .Handler = Function(ctx, args) Task.FromResult(Prepare(ctx, args))
        }
    End Function

    ' الترخيص وتصنيف النشاط — نفس بوابة الشاشة.
    Private Shared Function Licensed() As Boolean
        ' Any exception from the scope check is treated as unlicensed, which hides the tool or
        ' refuses the click instead of failing.
        Try
            Return VelratoModuleAccessService.ScopeAvailable("WorkOrders")
        Catch
            Return False
        End Try
    End Function

    Private Shared Function Prepare(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        ' Lowercasing accepts any casing, such as "Service". Every later comparison uses the
        ' lowercase form.
        Dim type = SilaAgentText.Str(args, "type").ToLowerInvariant()
        If type <> "industrial" AndAlso type <> "service" Then
            Return SilaAgentToolResult.Fail("type يجب أن يكون industrial أو service.")
        End If
        ' This object is saved inside the draft and later read by Create. It carries all values
        ' Create needs, so Create does not re-query items or accounts.
        Dim order As New JObject() From {{"kind", "work_order"}, {"type", type}}
        ' Name and description are trimmed and capped at 200 and 500 characters before they are
        ' stored or shown.
        Dim name = SilaAgentText.Truncate(SilaAgentText.Str(args, "name").Trim(), 200)
        Dim desc = SilaAgentText.Truncate(SilaAgentText.Str(args, "description").Trim(), 500)
        Dim cn = ctx.ConnectionString

        If type = "industrial" Then
            ' صناعي: المنتج المصنّع بوحدته + الكمية.
            Dim itemId = SilaAgentText.Int(args, "item_id", 0L)
            Dim quantity = SilaAiTools.DecimalArg(args, "quantity")
            ' A missing or non-positive item id or quantity fails here, before any database call.
            If itemId <= 0 OrElse quantity <= 0D Then
                Return SilaAgentToolResult.Fail("الأمر الصناعي يحتاج المنتج (item_id) والكمية.")
            End If
            Dim unitId = SilaAgentText.Int(args, "unit_id", 0L)
            ' The query returns at most one unit: positive factor, non-deleted item, ItemType not
            ' '1'. It is limited to unit_id when one is given. Rows are ordered default unit
            ' first, then smallest factor, then lowest id. For units with factors 1 (default) and
            ' 12, the factor-1 unit is chosen.
            Dim iRows = SilaSqlExecutor.ExecuteLookup(
                "SELECT TOP(1) u.UnitID,u.UnitName,u.UnitKmia,i.ItemName " &
                "FROM dbo.TblUnity u JOIN dbo.TblItem i ON i.ItemID=u.ItemID " &
                "WHERE u.ItemID=@i AND u.UnitKmia>0 AND ISNULL(i.Del,0)=0 AND ISNULL(i.ItemType,N'')<>N'1'" &
                If(unitId > 0L, " AND u.UnitID=@u", "") &
                " ORDER BY CASE WHEN ISNULL(u.UnitDefult,0)<>0 THEN 0 ELSE 1 END,u.UnitKmia,u.UnitID",
                New SqlParameter() {
                    New SqlParameter("@i", SqlDbType.BigInt) With {.Value = itemId},
                    New SqlParameter("@u", SqlDbType.BigInt) With {.Value = unitId}},
                Nothing)
            ' Because of TOP(1) the count is 0 or 1. Zero covers an unknown item, a deleted item,
            ' an excluded item type, or a unit_id that does not belong to the item.
            If iRows.Rows.Count <> 1 Then
                Return SilaAgentToolResult.Fail("المنتج أو وحدته غير صالحة (صنف غير خدمة، find_item).")
            End If
            order("item_id") = itemId
            order("quantity") = quantity
            ' These snapshots feed the card and Create. For example, unit_factor 12 with quantity
            ' 5 later becomes Kmia 60.
            order("unit_id") = Convert.ToInt64(iRows.Rows(0)("UnitID"), Globalization.CultureInfo.InvariantCulture)
            order("unit_name") = Convert.ToString(iRows.Rows(0)("UnitName"), Globalization.CultureInfo.InvariantCulture).Trim()
            order("unit_factor") = Convert.ToDecimal(iRows.Rows(0)("UnitKmia"), Globalization.CultureInfo.InvariantCulture)
            order("item_name") = Convert.ToString(iRows.Rows(0)("ItemName"), Globalization.CultureInfo.InvariantCulture).Trim()
        Else
            ' خدمي: حساب عميل اختياري كما في الشاشة — لا نشترطه هنا ولا نسأل عنه إن لم يذكره المستخدم.
            Dim cust = SilaAgentText.Int(args, "customer_id", 0L)
            ' The customer is optional and is checked only when a positive id is given. An account
            ' whose Del is 1 is rejected.
            If cust > 0L Then
                Dim cRows = SilaSqlExecutor.ExecuteLookup(
                    "SELECT TOP(1) ISNULL(TreeName,N'') N FROM dbo.TblTree WHERE TreeID=@a AND ISNULL(Del,0)<>1",
                    New SqlParameter() {New SqlParameter("@a", SqlDbType.BigInt) With {.Value = cust}}, Nothing)
                If cRows.Rows.Count <> 1 Then
                    Return SilaAgentToolResult.Fail("حساب العميل غير موجود (find_account).")
                End If
                order("customer_id") = cust
                order("customer_name") = Convert.ToString(cRows.Rows(0)("N"), Globalization.CultureInfo.InvariantCulture).Trim()
            End If
            ' A service order with no name gets a generated one, with the customer name appended
            ' when a customer was resolved. This means Create always receives a name for service
            ' orders.
            If name = "" Then
                name = "أمر عمل خدمي" & If(cust > 0L, " — " & order.Value(Of String)("customer_name"), "")
            End If
        End If

        ' الاسم الصناعي يُولَّد في Create كما في الشاشة إن تُرك (أمر العمل: <الرقم>-<المنتج>).
        If name <> "" Then order("name") = name
        ' An empty description is left out of the order. Create then stores an empty string for
        ' it.
        If desc <> "" Then order("description") = desc

        ' مركز التكلفة: يلزم فقط إن طلبته إعدادات الشركة (ألزمته الشاشة تحت أمن ChangeTreeCost).
        Dim costCenter = SilaAgentText.Int(args, "cost_center_id", 0L)
        ' An empty string means no problem. The same check runs again in HandleAction, because
        ' settings or permissions can change between the preview and the click.
        Dim probCc = CostCenterProblem(ctx.Session, costCenter)
        If probCc <> "" Then Return SilaAgentToolResult.Fail(probCc)
        If costCenter > 0L Then order("cost_center_id") = costCenter

        Dim replaceId As Guid
        ' A missing or unparsable id leaves replaceId as Guid.Empty when it is passed to Save.
        Guid.TryParse(SilaAgentText.Str(args, "replace_draft_id"), replaceId)
        ' The draft is tied to the chat, the user and the web session. Batch wraps the order with
        ' version 1 and kind "work_order", and HandleAction checks that kind before acting.
        Dim entry As New SilaAiPendingDraftStore.Entry() With {
            .DraftId = Guid.NewGuid(),
            .ChatId = ctx.ChatId,
            .UserNo = ctx.Session.UserNo,
            .WebSessionId = VelratoAiEngine.TurnWebSession,
            .Batch = New JObject() From {{"v", 1}, {"kind", "work_order"}, {"order", order}},
            .Summary = If(type = "industrial", "أمر عمل صناعي: " & order.Value(Of String)("item_name"), "أمر عمل خدمي")
        }
        SilaAiPendingDraftStore.Save(entry, replaceId)

        Dim sb As New StringBuilder()
        sb.AppendLine("**فتح " & If(type = "industrial", "أمر عمل صناعي", "أمر عمل خدمي") & "** (يُحفظ «معلّقًا»)")
        If type = "industrial" Then
            sb.AppendLine("- المنتج: «" & order.Value(Of String)("item_name") & "» — الكمية: " &
                          order.Value(Of Decimal)("quantity").ToString("#,##0.###", Globalization.CultureInfo.InvariantCulture) & " " & order.Value(Of String)("unit_name"))
            ' When the name is left blank, only the generation pattern is shown, because the
            ' number (newId) exists only once Create runs.
            sb.AppendLine("- الاسم: " & If(name = "", "يُولَّد كما في الشاشة «أمر العمل: <الرقم>-" & order.Value(Of String)("item_name") & "»", name))
        Else
            sb.AppendLine("- الاسم: " & name)
            If order("customer_name") IsNot Nothing Then sb.AppendLine("- العميل: «" & order.Value(Of String)("customer_name") & "»")
        End If
        If desc <> "" Then sb.AppendLine("- الوصف: " & desc)
        sb.AppendLine()
        sb.AppendLine("بعد الفتح: الصرف عليه والإنجاز والإقفال من شاشة «أوامر العمل».")

        ' The "N" format gives 32 hex digits with no hyphens, keeping the callback data short.
        ' Guid.TryParse in HandleAction accepts this format.
        Dim idStr = entry.DraftId.ToString("N")
        Dim card = SilaProcessResult.CreateSuccess(sb.ToString().Trim(), "", 1, "silaai_work_order_draft", "", "", "", "application/pdf")
        card.ReplyMarkup = New InlineKeyboardMarkup(New InlineKeyboardButton()() {
            New InlineKeyboardButton() {
                InlineKeyboardButton.WithCallbackData("فتح أمر العمل", ActionPrefix & "open:" & idStr),
                InlineKeyboardButton.WithCallbackData("إلغاء", ActionPrefix & "cancel:" & idStr)}})
        ' StopLoop ends the agent turn on the card. TextForModel hands the model the draft id so
        ' that a follow-up call can pass replace_draft_id.
        Return New SilaAgentToolResult() With {
            .Succeeded = True,
            .StopLoop = True,
            .UserFacing = card,
            .RowCount = 1,
            .TextForModel = "draft_id=" & idStr & vbLf & "[عُرضت بطاقة أمر العمل بزر «فتح أمر العمل»؛ لم يُحفظ شيء. " &
                            "للتعديل أعد النداء بـ replace_draft_id.]"
        }
    End Function

    ' يطابق GarmetraAmalFatrach: مركز التكلفة يلزم فقط إذا ألزمته الإعدادات.
    Private Shared Function CostCenterProblem(session As SilaTelegramAuthSession, costCenter As Long) As String
        ' When a center is given, the only check is that exactly one non-deleted TreeCost row
        ' exists. The company requirement below is then irrelevant.
        If costCenter > 0L Then
            Return If(Convert.ToInt32(SilaSqlExecutor.ExecuteLookup(
                "SELECT COUNT(*) N FROM dbo.TblTreeCost WHERE TreeCostID=@t AND ISNULL(Del,0)<>1",
                New SqlParameter() {New SqlParameter("@t", SqlDbType.BigInt) With {.Value = costCenter}},
                Nothing).Rows(0)("N"),
                Globalization.CultureInfo.InvariantCulture) = 1, "", "مركز التكلفة غير موجود (find_cost_center).")
        End If
        ' A settings row for the user's group is preferred over the group-0 row. When GroupNo is
        ' 0, only group-0 rows match.
        Dim [set] = SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP(1) ISNULL(EnterTreeCost,0) E FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0) IN (@g,0) " &
            "ORDER BY CASE WHEN ISNULL(ProgGroupNo,0)=@g AND @g<>0 THEN 0 ELSE 1 END",
            New SqlParameter() {New SqlParameter("@g", SqlDbType.Int) With {.Value = session.GroupNo}},
            Nothing)
        ' With no settings row, or EnterTreeCost other than 1, a cost center is not required.
        If [set].Rows.Count = 0 OrElse Convert.ToInt32([set].Rows(0)("E"), Globalization.CultureInfo.InvariantCulture) <> 1 Then Return ""
        Dim centersLicensed = False
        Try : centersLicensed = VelratoModuleAccessService.ScopeAvailable("CostCenters") : Catch : centersLicensed = False : End Try
        ' When a center is required but none was given, the result is empty only if the
        ' CostCenters scope is licensed and the user's ChangeTreeCost value is non-zero. Otherwise
        ' the returned message tells the model how to supply one.
        Return If(centersLicensed AndAlso SilaTelegramAuthService.GetSecurityValue(session, "ChangeTreeCost", 0) <> 0, "",
                  "إعدادات الشركة تلزم مركز التكلفة لأمر العمل؛ اختره (cost_center_id بـ find_cost_center) أو افتح الأمر من الشاشة.")
    End Function

    ''' <summary>هل البيانات من أزرار بطاقة «فتح أمر العمل».</summary>
    Friend Shared Function IsAction(data As String) As Boolean
        ' A null input is treated as an empty string, so it returns False. The comparison is
        ' ordinal, with no culture effects.
        Return If(data, "").StartsWith(ActionPrefix, StringComparison.Ordinal)
    End Function

    Friend Shared Function HandleAction(chatId As Long, session As SilaTelegramAuthSession, data As String) As SilaProcessResult
        ' Splitting the text after the prefix must give exactly the action and the id. Any extra
        ' colon changes the count and the button is rejected.
        Dim parts = data.Substring(ActionPrefix.Length).Split(":"c)
        Dim draftId As Guid
        If parts.Length <> 2 OrElse Not Guid.TryParse(parts(1), draftId) Then
            Return SilaProcessResult.CreateFailure("زر غير صالح.", "")
        End If
        ' The lookup is scoped to this chat and this user, so another user's button data does not
        ' resolve a draft.
        Dim entry = SilaAiPendingDraftStore.TryGet(draftId, chatId, session.UserNo, False)
        ' The kind check stops drafts created by other tools from being opened as work orders.
        If entry Is Nothing OrElse entry.Batch.Value(Of String)("kind") <> "work_order" Then
            Return SilaProcessResult.CreateFailure("انتهت هذه البطاقة أو نُفذت. اطلبها من جديد إن لزم.", "")
        End If

        ' Cancel is handled before the license and permission checks, so a card can always be
        ' dismissed.
        If parts(0) = "cancel" Then
            SilaAiPendingDraftStore.Update(entry, "cancelled", Nothing)
            Return SilaProcessResult.CreateSuccess("ألغيتُ؛ لم يُفتح أمر عمل.", "", 0,
                "silaai_work_order_cancelled", "", "", "", "application/pdf")
        End If
        If parts(0) <> "open" Then Return SilaProcessResult.CreateFailure("إجراء غير معروف.", "")

        ' The license and the create permission are checked again at click time. Here Can is used,
        ' whereas the tool's availability uses CanListed.
        If Not Licensed() Then Return SilaProcessResult.CreateFailure("ترخيص الشركة لا يشمل «أوامر العمل» أو نشاطها ليس صناعيًا.", "")
        If Not SilaAiAccess.Can(session, "workorders.order.create") Then
            Return SilaProcessResult.CreateFailure("ليس لديك صلاحية حفظ أمر العمل.", "")
        End If
        Dim order = DirectCast(entry.Batch("order"), JObject)
        ' The cost center stored in the draft (0 when absent) is re-validated against the current
        ' settings.
        Dim probCc = CostCenterProblem(session, If(order("cost_center_id") Is Nothing, 0L, order.Value(Of Long)("cost_center_id")))
        If probCc <> "" Then Return SilaProcessResult.CreateFailure(probCc, "")
        Try
            ' Create takes the executor's connection string rather than the tool context's. It
            ' returns the id, the document number and the final name.
            Dim created = Create(SilaSqlExecutor.GetConnectionString(), session, order)
            SilaAiPendingDraftStore.Update(entry, "saved", New JObject() From {{"work_order_id", created.Item1}})
            ' سجل عمليات سيلا AI.
            SilaAiWebDocumentRunner.WriteAssistantHistory(SilaSqlExecutor.GetConnectionString(), session.UserNo, 7777L, created.Item1, "حفظ معلّق من سيلا AI", "فتح أمر العمل رقم [" & created.Item2 & "]")
            Return SilaProcessResult.CreateSuccess(
                "فُتح «" & created.Item3 & "» رقم " & created.Item2 & " — «معلّق». تجده في شاشة «أوامر العمل».",
                "", 1, "silaai_work_order_opened", "", "", "", "application/pdf")
        Catch ex As Exception
            ' Errors thrown inside the reflected InsertValues arrive wrapped in
            ' TargetInvocationException. Unwrapping shows the real message, capped at 200
            ' characters.
            Dim fail = If(TypeOf ex Is System.Reflection.TargetInvocationException AndAlso ex.InnerException IsNot Nothing, ex.InnerException, ex)
            Return SilaProcessResult.CreateFailure("لم يُفتح أمر العمل: " & SilaAgentText.Truncate(fail.Message, 200), "")
        End Try
    End Function

    ' يطابق GarmetraAmalFatrach.Save: عدّاد عمومي + تسلسل عائلة WO + إدراج الصف.
    Private Shared Function Create(cs As String, session As SilaTelegramAuthSession, order As JObject) As Tuple(Of Long, String, String)
        ' If the reflection lookup found no method, the click fails with this message, which
        ' HandleAction catches and reports.
        If InsertValuesMethod Is Nothing Then
            Throw New InvalidOperationException("فتح أمر العمل من المساعد غير متاح في هذه النسخة.")
        End If
        Dim industrial = order.Value(Of String)("type") = "industrial"
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' The serializable isolation and the application lock below together serialize
            ' concurrent creations, so two clicks cannot take the same number.
            Using tx = cn.BeginTransaction(IsolationLevel.Serializable)
                Try
                    ' The lock is owned by the transaction, so it is released on commit or
                    ' rollback. After a 15-second timeout sp_getapplock returns a negative value,
                    ' and THROW aborts into the Catch below.
                    VelratoStoreRepository.Exec(cn, tx, "DECLARE @result int; EXEC @result=sys.sp_getapplock @Resource=N'Velrato.WorkOrder.Create',@LockMode=N'Exclusive',@LockOwner=N'Transaction',@LockTimeout=15000; IF @result<0 THROW 51000,N'تعذر حجز رقم أمر العمل. أعد المحاولة بعد انتهاء الحفظ الآخر.',1;")
                    ' The new GarmetraAmalID comes from inserting a row into TblGarmetraAmalNo and
                    ' reading it back through OUTPUT INTO a table variable. That same id
                    ' becomes the TblGarmetraAmal key.
                    Dim newId = Convert.ToInt64(VelratoStoreRepository.Scalar(cn, tx, "DECLARE @ids TABLE(ID bigint); INSERT dbo.TblGarmetraAmalNo(SaveUser) OUTPUT INSERTED.GarmetraAmalID INTO @ids VALUES(@user); SELECT ID FROM @ids;", "@user", CLng(session.UserNo)), Globalization.CultureInfo.InvariantCulture)
                    ' A non-positive id aborts before any numbering or insert.
                    If newId <= 0 Then Throw New InvalidOperationException("لم يتم الحصول على رقم أمر العمل.")
                    ' The number comes from the "WO" family numbering. The fallback function takes
                    ' the next serial after the latest 7777 document number, read with UPDLOCK and
                    ' HOLDLOCK. The 300-row query of recent numbers is passed in as well.
                    Dim documentNo = SilaBranchNumbering.FamilyNumber(cn, tx, "WO",
                        Function() TelvaBexModule.GetNextSerial(Convert.ToString(VelratoStoreRepository.Scalar(cn, tx, "SELECT TOP(1) DocumentNo FROM dbo.TblGarmetraAmal WITH(UPDLOCK,HOLDLOCK) WHERE DocumentType=7777 ORDER BY GarmetraAmalID DESC"), Globalization.CultureInfo.InvariantCulture)),
                        "SELECT TOP(300) DocumentNo FROM dbo.TblGarmetraAmal WHERE DocumentType=7777 ORDER BY GarmetraAmalID DESC", 0L)
                    ' An empty family number falls back to the id as text.
                    If String.IsNullOrWhiteSpace(documentNo) Then documentNo = newId.ToString(Globalization.CultureInfo.InvariantCulture)
                    Dim name = If(order.Value(Of String)("name"), "")
                    ' The industrial default name uses newId, not documentNo. Here the quantity is
                    ' formatted with the current culture, unlike the card's invariant format. For
                    ' example, id 42, item "X", quantity 5 and unit "box" give "أمر العمل: 42-X
                    ' الكمية: 5 box".
                    If industrial AndAlso name = "" Then
                        ' نفس اشتقاق الشاشة عند ترك الاسم فارغًا.
                        name = "أمر العمل: " & newId.ToString(Globalization.CultureInfo.InvariantCulture) & "-" & order.Value(Of String)("item_name") & "  الكمية: " & order.Value(Of Decimal)("quantity").ToString("0.###", Globalization.CultureInfo.CurrentCulture) & " " & order.Value(Of String)("unit_name")
                    End If
                    ' Service names are always filled in by Prepare, so this mainly catches a name
                    ' that is only whitespace.
                    If name.Trim() = "" Then Throw New InvalidOperationException("الرجاء إدخال اسم أمر العمل.")
                    ' AsasAltahmel follows the same group-over-default preference as
                    ' CostCenterProblem. With no row it becomes 0.
                    Dim layer = VelratoStoreRepository.Table(cn, tx, "SELECT TOP(1) ISNULL(AsasAltahmel,0) A FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0) IN (@g,0) ORDER BY CASE WHEN ISNULL(ProgGroupNo,0)=@g AND @g<>0 THEN 0 ELSE 1 END", "@g", session.GroupNo)
                    Dim now = Date.Now
                    ' Keys are case-insensitive. The row starts with state 0, type 0 for
                    ' industrial or 1 for service, and zero links to invoices and journal entries.
                    ' SaveDate and SaveTime split a single timestamp.
                    Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                        {"GarmetraAmalID", newId}, {"DocumentType", 7777L}, {"DocumentNo", documentNo},
                        {"DocumentDate", now}, {"GarmetraAmalState", 0}, {"GarmetraAmalType", If(industrial, 0, 1)},
                        {"GarmetraAmalName", name}, {"AmarAmalWasf", If(order.Value(Of String)("description"), "")},
                        {"AsasAltahmel", If(layer.Rows.Count = 1, CType(layer.Rows(0)("A"), Object), 0)},
                        {"GarmetraAmalTahmelValue", 0D}, {"QaidID_GarmetraAmalCost", 0}, {"QaidID_GarmetraAmalClose", 0},
                        {"FatoraID", 0}, {"FatoraType", 0},
                        {"TreeCostID", If(order("cost_center_id") Is Nothing, 0L, order.Value(Of Long)("cost_center_id"))},
                        {"SaveUser", CLng(session.UserNo)}, {"SaveDate", now.Date}, {"SaveTime", now.TimeOfDay},
                        {"Del", 0}
                    }
                    If industrial Then
                        Dim unitFactor = order.Value(Of Decimal)("unit_factor")
                        Dim quantity = order.Value(Of Decimal)("quantity")
                        values("ItemID") = order.Value(Of Long)("item_id")
                        values("UnitID") = order.Value(Of Long)("unit_id")
                        values("UnitKmia") = unitFactor
                        values("FatoraKmia") = quantity
                        ' The base quantity is quantity × factor, rounded to three decimals with
                        ' Decimal.Round's default to-even midpoint rule. For example, 5 × 12 = 60
                        ' and 2.5 × 0.3333 = 0.833.
                        values("Kmia") = Decimal.Round(quantity * unitFactor, 3)
                    ElseIf order("customer_id") IsNot Nothing Then
                        ' TreeID is set only for service orders that have a resolved customer.
                        values("TreeID") = order.Value(Of Long)("customer_id")
                    End If
                    ' The target is Nothing because the method is shared. Its arguments are the
                    ' open connection, the transaction, the table name and the values.
                    InsertValuesMethod.Invoke(Nothing, New Object() {cn, tx, "TblGarmetraAmal", values})
                    tx.Commit()
                    ' HandleAction uses the id for the draft update and the history entry, and the
                    ' number and name for the user message.
                    Return Tuple.Create(newId, documentNo, name)
                Catch
                    ' A failing rollback is ignored so that the original exception is the one
                    ' rethrown.
                    Try : tx.Rollback() : Catch : End Try
                    Throw
                End Try
            End Using
        End Using
    End Function

End Class
