' Handlers that turn a JSON request body into writes on item categories, cost centers, projects
' and a user's allowed branches, plus a branch-setup proposal that writes nothing, all inside the
' caller's SQL connection and transaction. Each handler first limits the body's fields with Allow,
' then checks permissions, feature switches or tables, reads and validates values, and hands the
' write to a shared service. Any refusal is thrown as a SilaWebRejection carrying a code and the
' field to blame. Success returns an Outcome with an ids JSON and Arabic history text.
' UPDLOCK,HOLDLOCK reads keep their locks until the caller's transaction ends.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Creates an item category, or reports an existing active one with the same name and parent as
    ''' "existing". When a stored request row is passed, the call counts as an offline replay, which
    ''' allows the offline and parent_category_ref fields.
    ''' </summary>
    Private Shared Function SaveCategoryCard(ByVal c As SqlClient.SqlConnection, ByVal tx As SqlClient.SqlTransaction, ByVal user As WebUser,
                                             ByVal body As JObject, Optional ByVal request As DataRow = Nothing) As Outcome
        ' Idempotency = name uniqueness: an existing active category with the same
        ' name and parent is reused instead of creating a second one.
        Allow(body, "", If(request Is Nothing, {"version", "client_time", "name", "parent_category_id"},
                           {"version", "client_time", "name", "parent_category_id", "offline", "parent_category_ref"}))
        Demand(user, "inventory.item.access", "kind")
        ' Offline handling applies only to replays; a direct call leaves oc as Nothing and skips
        ' stamping and duplicate detection.
        Dim oc As OfflineCapture = If(request Is Nothing, Nothing, OfflineOf(body))
        If oc IsNot Nothing Then
            StampOffline(c, tx, request, oc)
            ' A non-Nothing result ends the save with that earlier outcome, before the table check
            ' or any name validation.
            Dim dup As Outcome = OfflineDuplicate(c, tx, request, oc, "category", 0)
            If dup IsNot Nothing Then Return dup
        End If
        If Not ObjectExists(c, tx, "dbo.TblItemCategory") Then _
            Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "kind")
        ' This must stay before parent_category_id is read below, so that the parent id read
        ' afterwards includes anything it puts into the body.
        ResolveHeaderRef(c, tx, request, body, oc, "parent_category_ref")
        Dim name As String = Text(body, "name", ImportMaxDocumentRows, "name")
        If name = "" Then Throw New SilaWebRejection("WEB_CATEGORY_NAME_REQUIRED", "name")
        Dim parent As Integer = Id(body, "parent_category_id", "parent_category_id", False)
        ' Zero or a negative parent becomes Nothing, a root category, which the duplicate query
        ' matches through its IS NULL branch.
        Dim parentId As Long? = If(parent > 0, CType(parent, Long?), Nothing)
        ' The shared category service owns name uniqueness and parent validation; its
        ' typed results are mapped to web rejections below. A duplicate name is reused
        ' only when the matching row is active and not deleted.
        Dim r As VelratoItemMasterSaveResult =
            VelratoItemMasterDataService.SaveCategoryWithinTransaction(New VelratoItemCategoryLookup With {
                .CategoryID = 0L, .CategoryCode = "", .CategoryName = name, .ParentCategoryID = parentId,
                .SortOrder = 0, .IsActive = True, .TalabyaPrinter = "", .BarPrinter = ""},
                c, tx, user.UserNo)
        Dim catId As Long
        Dim catNo As String
        Dim resultCode As String
        If r.IsSuccess AndAlso r.EntityID > 0 Then
            catId = r.EntityID
            ' The service returns only the id, so the category code is read back in the same
            ' transaction to fill DocumentNo and the history text.
            catNo = Convert.ToString(VelratoStoreRepository.Scalar(c, tx,
                "SELECT ISNULL(CategoryCode,N'') FROM dbo.TblItemCategory WHERE CategoryID=@i",
                "@i", catId), System.Globalization.CultureInfo.InvariantCulture)
            resultCode = "created"
        ElseIf r.Status = SilaItemMasterSaveStatus.DuplicateName Then
            ' The name is taken. Reuse a straight active match; report a deleted or
            ' inactive match as taken.
            Dim dt As DataTable = VelratoStoreRepository.Table(c, tx,
                "SELECT TOP(1) CategoryID,ISNULL(CategoryCode,N'') CategoryCode," &
                "CONVERT(int,ISNULL(Del,0)) Del,CONVERT(int,ISNULL(IsActive,0)) IsActive" &
                " FROM dbo.TblItemCategory WITH(UPDLOCK,HOLDLOCK) WHERE CategoryName=@n" &
                " AND ((ParentCategoryID=@p) OR (ParentCategoryID IS NULL AND @p IS NULL))" &
                " ORDER BY Del,CategoryID",
                "@n", SilaItemMasterCore.NormalizeLegacyDisplayName(name), "@p", If(parentId.HasValue, CType(parentId.Value, Object), CType(DBNull.Value, Object)))
            ' ORDER BY Del,CategoryID puts live rows first and the lowest id first. With rows (7,
            ' Del 1) and (9, Del 0, IsActive 1), row 9 is reused. If only an inactive or deleted
            ' row exists, the name counts as taken.
            If dt.Rows.Count = 0 OrElse CInt(dt.Rows(0)("Del")) <> 0 OrElse CInt(dt.Rows(0)("IsActive")) <> 1 Then
                Throw New SilaWebRejection("WEB_CATEGORY_NAME_TAKEN", "name")
            End If
            ' The found row stays locked by UPDLOCK,HOLDLOCK until commit, so the reused id cannot
            ' be deleted or renamed in the meantime.
            catId = Convert.ToInt64(dt.Rows(0)("CategoryID"), System.Globalization.CultureInfo.InvariantCulture)
            catNo = Convert.ToString(dt.Rows(0)("CategoryCode"), System.Globalization.CultureInfo.InvariantCulture)
            resultCode = "existing"
        Else
            ' Service messages that are not listed here, including a Nothing message, all end up
            ' as WEB_CATEGORY_SAVE_FAILED.
            Select Case If(r.Message, "")
                Case "ITEM_CATEGORY_PARENT_INVALID"
                    Throw New SilaWebRejection("WEB_CATEGORY_PARENT_UNAVAILABLE", "parent_category_id")
                Case "ITEM_CATEGORY_NAME_REQUIRED"
                    Throw New SilaWebRejection("WEB_CATEGORY_NAME_REQUIRED", "name")
                Case "ITEM_CATEGORY_NAME_TOO_LONG"
                    Throw New SilaWebRejection("WEB_TEXT_INVALID", "name")
                Case Else
                    Throw New SilaWebRejection("WEB_CATEGORY_SAVE_FAILED", "name")
            End Select
        End If
        ' Offline replays also get the offline echo and an empty review array; direct calls get
        ' only the ids object.
        Dim result As JObject = If(oc IsNot Nothing, OfflineJson(oc), New JObject())
        If oc IsNot Nothing Then result.Add("review", New JArray())
        result.Add("ids", New JObject(New JProperty("category_id", catId)))
        ' The history texts use different wording for "created" and "existing", and both show the
        ' code and the name.
        Dim ar As String = "[ " & catNo & " - " & name & " ]"
        Return New Outcome With {.SheetID = 0L, .DocumentID = catId, .DocumentNo = catNo,
            .Posted = True, .ResultCode = resultCode, .ResultJson = result.ToString(Formatting.None),
            .HistoryText = If(resultCode = "created", "إضافة فئة أصناف", "طلب فئة أصناف موجودة"),
            .HistoryWasf = If(resultCode = "created",
                "إضافة فئة الأصناف " & ar & " من سيلا ويب",
                "فئة الأصناف " & ar & " موجودة مسبقًا؛ لم تُنشأ من سيلا ويب")}
    End Function

    ' ـــــ cost-center create section -------------------------------------------------
    ' Create only. Uniqueness and numbering live in
    ' SilaCostCenterEntryService.SaveWebCostCenter, inside the caller's open transaction.
    Private Shared Function SaveCostCenterCard(ByVal c As SqlClient.SqlConnection, ByVal tx As SqlClient.SqlTransaction, ByVal user As WebUser,
                                               ByVal body As JObject) As Outcome
        ' No id or edit fields are allowed, so this handler can only create.
        Allow(body, "", {"version", "client_time", "name", "number"})
        Dim licensed As Boolean
        ' If the licence lookup throws, the form counts as unlicensed rather than failing the
        ' request.
        Try
            licensed = GlobalVariables.FormAccess("مراكز التكلفة", False)
        Catch
            licensed = False
        End Try
        ' The licence is checked before the user's permission, so an unlicensed install returns
        ' the licence code even to users who lack the permission.
        If Not licensed Then Throw New SilaWebRejection("WEB_COST_CENTERS_NOT_LICENSED", "kind")
        Demand(user, "accounting.costcenters.access", "kind")
        Dim name As String = Text(body, "name", ImportMaxDocumentRows, "name")
        If name = "" Then Throw New SilaWebRejection("WEB_COST_CENTER_NAME_REQUIRED", "name")
        ' The number may be empty and is still passed on; the service decides how it is numbered.
        Dim number As String = Text(body, "number", 50, "number")
        Dim r As SilaCostCenterEntryResult = SilaCostCenterEntryService.SaveWebCostCenter(c, tx, name, number, user.UserNo)
        Dim idsJson As New JObject(New JProperty("ids",
            New JObject(New JProperty("cost_center_id", r.TreeCostID))))
        ' The history line shows the tree id, not the number, and is stamped with the server's
        ' local time in the current culture.
        Return New Outcome With {.SheetID = 0L, .DocumentID = r.TreeCostID, .DocumentNo = r.TreeCostNo,
            .Posted = True, .ResultCode = "created", .ResultJson = idsJson.ToString(Formatting.None),
            .HistoryDocumentID = 0L, .HistoryText = "إضافة مركز تكلفة",
            .HistoryWasf = ("إضافة مركز التكلفة [ " & r.TreeCostID.ToString(System.Globalization.CultureInfo.InvariantCulture) & " - " & r.TreeCostName & " ]  عند الساعة: " & Date.Now.ToString(Globalization.CultureInfo.CurrentCulture) & " من سيلا ويب")}
    End Function

    ' ــــ projects card section -------------------------------------------------------
    ' Full-field save of the projects card through the shared project service: positive
    ' project ids update (checked against the row stamp), otherwise a new project is
    ' created. Unsupplied fields keep their current values on update.

    Private Shared Function Supplied(ByVal j As JObject, ByVal name As String) As Boolean
        ' True for any property with the given name, including an explicit null, so sending null
        ' counts as supplied and can clear a value.
        Return j.Property(name) IsNot Nothing
    End Function

    ' Like Amount() but absent/null => Nothing instead of 0: "not supplied" is
    ' distinguished from zero for the cost planning columns.
    Private Shared Function NullableAmount(ByVal j As JObject, ByVal name As String, ByVal [field] As String) As Decimal?
        ' An absent field yields Nothing, so a supplied null clears the column instead of storing
        ' zero.
        If Not Present(j, name) Then Return Nothing
        Return Amount(j, name, [field], True)
    End Function

    ' Existing project cells -> the service's nullable vocabulary.
    Private Shared Function CellDate(ByVal row As DataRow, ByVal column As String) As Date?
        ' A missing column or a DBNull gives Nothing; the time part is dropped so only the
        ' calendar day is kept.
        If row.Table.Columns.Contains(column) AndAlso Not IsDBNull(row(column)) Then
            Return Convert.ToDateTime(row(column), System.Globalization.CultureInfo.InvariantCulture).Date
        End If
        Return Nothing
    End Function

    Private Shared Function CellAmount(ByVal row As DataRow, ByVal column As String) As Decimal?
        ' A missing column or a DBNull gives Nothing, which keeps an empty stored amount apart
        ' from zero.
        If row.Table.Columns.Contains(column) AndAlso Not IsDBNull(row(column)) Then
            Return Convert.ToDecimal(row(column), System.Globalization.CultureInfo.InvariantCulture)
        End If
        Return Nothing
    End Function

    ' An account is selectable as a customer only when no other live account names it
    ' as parent, and it is neither hidden nor deleted. Revalidated per save against the
    ' current state.
    Private Shared Sub RequireLeafAccount(ByVal c As SqlClient.SqlConnection, ByVal tx As SqlClient.SqlTransaction, ByVal account As Integer, ByVal [field] As String)
        ' The count must be exactly 1. A non-deleted child, even a hidden one, makes the account a
        ' parent and rejects it.
        If CountOf(c, tx,
            "SELECT COUNT(*) FROM dbo.TblTree t WHERE t.TreeID=@a AND ISNULL(t.Del,0)=0 AND ISNULL(t.HideTree,0)=0" &
            " AND NOT EXISTS(SELECT 1 FROM dbo.TblTree k WHERE k.TreeParentID=t.TreeID AND ISNULL(k.Del,0)=0)",
            "@a", account) <> 1 Then
            Throw New SilaWebRejection("WEB_ACCOUNT_UNAVAILABLE", [field])
        End If
    End Sub

    Private Shared Sub RequireCostCenterCard(ByVal c As SqlClient.SqlConnection, ByVal tx As SqlClient.SqlTransaction, ByVal costCenter As Integer, ByVal [field] As String)
        ' Any Del value other than 1, including NULL, counts as live. Unlike accounts, there is no
        ' hidden flag or leaf check.
        If CountOf(c, tx,
            "SELECT COUNT(*) FROM dbo.TblTreeCost WHERE TreeCostID=@t AND ISNULL(Del,0)<>1",
            "@t", costCenter) <> 1 Then
            Throw New SilaWebRejection("WEB_COST_CENTER_UNAVAILABLE", [field])
        End If
    End Sub

    ''' <summary>
    ''' With update False a new project is built from the body alone. With update True the locked
    ''' row is loaded first and only the supplied fields overwrite it.
    ''' </summary>
    Private Shared Function SaveProjectCard(ByVal c As SqlClient.SqlConnection, ByVal tx As SqlClient.SqlTransaction, ByVal user As WebUser,
                                            ByVal body As JObject, ByVal update As Boolean) As Outcome
        ' project_id and edit_stamp are accepted only on update; a create that sends them fails at
        ' Allow.
        Allow(body, "", If(update, ProjectCardFields.Concat({"project_id", "edit_stamp"}).ToArray(), ProjectCardFields))
        Demand(user, "projects.card.access", "kind")
        ' The projects feature switch is checked after the permission, so a user who lacks the
        ' permission gets the permission refusal first.
        If Not user.Dims.ProjectsOn Then Throw New SilaWebRejection("WEB_PROJECTS_OFF", "kind")
        If Not ObjectExists(c, tx, "dbo.TblProject") Then _
            Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "kind")
        Dim pr As New SilaProjectRecord
        If update Then
            ' Edit permission gate, stamp drift check, and the row lock held through commit.
            RequireRecordEdit(c, tx, user, "project_id")
            pr.ProjectID = Id(body, "project_id", "project_id", True)
            ' The lock is taken before the stamp check, so no other writer can change the row
            ' between the check and the save.
            Dim exist As DataTable = VelratoStoreRepository.Table(c, tx,
                "SELECT p.* FROM dbo.TblProject p WITH(UPDLOCK,HOLDLOCK) WHERE p.ProjectID=@p AND p.Del=0",
                "@p", pr.ProjectID)
            If exist.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_PROJECT_UNAVAILABLE", "project_id")
            Dim row As DataRow = exist.Rows(0)
            ' A hidden project is reported as unavailable, with the same code as a missing one,
            ' unless the user may see hidden projects.
            If NumberOf(row, "HideProject") <> 0D AndAlso Not user.Can("projects.showhidden.access") Then _
                Throw New SilaWebRejection("WEB_PROJECT_UNAVAILABLE", "project_id")
            ' An empty stamp is always refused. Otherwise the comparison ignores case, so a stamp
            ' that differs only in letter case still matches.
            Dim stamp As String = Text(body, "edit_stamp", 80, "edit_stamp")
            If stamp = "" OrElse Not String.Equals(stamp, Convert.ToString(
                VelratoStoreRepository.Scalar(c, tx, "SELECT Stamp FROM sila_web.v1_core_project_stamp(@p)", "@p", pr.ProjectID),
                System.Globalization.CultureInfo.InvariantCulture), StringComparison.OrdinalIgnoreCase) Then
                Throw New SilaWebRejection("WEB_RECORD_CHANGED", "edit_stamp")
            End If
            ' Unsupplied fields keep their current values.
            pr.ProjectNo = TextOf(row, "ProjectNo")
            pr.ProjectName = TextOf(row, "ProjectName")
            ' NumberOf returns a Decimal, and these conversions turn it back into the record's
            ' integer types.
            pr.ProjectType = Convert.ToInt32(NumberOf(row, "ProjectType"))
            pr.ProjectState = Convert.ToInt32(NumberOf(row, "ProjectState"))
            pr.CustomerTreeID = Convert.ToInt64(NumberOf(row, "CustomerTreeID"))
            pr.DefaultTreeCostID = Convert.ToInt64(NumberOf(row, "DefaultTreeCostID"))
            pr.DateStart = CellDate(row, "DateStart")
            pr.DateFinish = CellDate(row, "DateFinish")
            pr.ContractValue = CellAmount(row, "ContractValue")
            pr.EstimatedCost = CellAmount(row, "EstimatedCost")
            pr.ProjectDetails = TextOf(row, "ProjectDetails")
            pr.HideProject = NumberOf(row, "HideProject") <> 0D
        End If
        ' On create the name is always read; on update it is read only when sent, and the check
        ' below covers both cases.
        If Not update OrElse Supplied(body, "name") Then pr.ProjectName = Text(body, "name", ImportMaxDocumentRows, "name")
        If pr.ProjectName = "" Then Throw New SilaWebRejection("WEB_PROJECT_NAME_REQUIRED", "name")
        If Supplied(body, "number") Then pr.ProjectNo = Text(body, "number", 50, "number")
        If Supplied(body, "project_type") Then
            pr.ProjectType = Id(body, "project_type", "project_type", True)
            ' Only values up to 1 pass, so project_type 2 is refused while 1 is kept.
            If pr.ProjectType > 1 Then Throw New SilaWebRejection("WEB_PROJECT_TYPE_INVALID", "project_type")
        End If
        If Supplied(body, "project_state") Then
            pr.ProjectState = Id(body, "project_state", "project_state", True)
            ' States above 4 are refused; 4 passes and 5 fails.
            If pr.ProjectState > 4 Then Throw New SilaWebRejection("WEB_PROJECT_STATE_INVALID", "project_state")
        End If
        If Supplied(body, "customer_id") Then
            pr.CustomerTreeID = Id(body, "customer_id", "customer_id", False)
            ' Zero clears the customer without any check; a positive id must be a live, visible
            ' leaf account.
            If pr.CustomerTreeID > 0L Then RequireLeafAccount(c, tx, CInt(pr.CustomerTreeID), "customer_id")
        End If
        If Supplied(body, "cost_center_id") Then
            pr.DefaultTreeCostID = Id(body, "cost_center_id", "cost_center_id", False)
            If pr.DefaultTreeCostID > 0L Then RequireCostCenterCard(c, tx, CInt(pr.DefaultTreeCostID), "cost_center_id")
        End If
        If Supplied(body, "date_start") Then
            Dim d1 As Date = DateOf(body, "date_start", "date_start", False)
            ' DateOf's MinValue result becomes Nothing, which clears the date.
            pr.DateStart = If(d1 <> Date.MinValue, CType(d1, Date?), Nothing)
        End If
        If Supplied(body, "date_finish") Then
            Dim d2 As Date = DateOf(body, "date_finish", "date_finish", False)
            pr.DateFinish = If(d2 <> Date.MinValue, CType(d2, Date?), Nothing)
        End If
        ' The order check uses the merged values, so on update a new finish date is compared with
        ' the stored start. Equal dates pass because the test is strict.
        If pr.DateStart.HasValue AndAlso pr.DateFinish.HasValue AndAlso pr.DateFinish.Value < pr.DateStart.Value Then
            Throw New SilaWebRejection("WEB_PROJECT_DATES_INVALID", "date_finish")
        End If
        If Supplied(body, "contract_value") Then pr.ContractValue = NullableAmount(body, "contract_value", "contract_value")
        If Supplied(body, "estimated_cost") Then pr.EstimatedCost = NullableAmount(body, "estimated_cost", "estimated_cost")
        ' Details use the cell-size limit, not the name limit.
        If Supplied(body, "details") Then pr.ProjectDetails = Text(body, "details", ImportMaxCellChars, "details")
        If Supplied(body, "hidden") Then pr.HideProject = Bool(body, "hidden", "hidden")
        If Supplied(body, "branch_id") Then
            ' Sending branch_id while branches are off is refused instead of ignored.
            If Not user.Dims.BranchesOn Then Throw New SilaWebRejection("WEB_BRANCHES_OFF", "branch_id")
            pr.BranchID = Id(body, "branch_id", "branch_id", False)
        End If
        If Supplied(body, "budget_alert_mode") Then
            pr.SaveBudgetAlertMode = True
            ' A supplied null clears the mode (Nothing) but still sets SaveBudgetAlertMode; if the
            ' field is omitted the service is not asked to save it.
            pr.BudgetAlertMode = If(Present(body, "budget_alert_mode"), CType(Id(body, "budget_alert_mode", "budget_alert_mode", True), Integer?), Nothing)
        End If
        ' Race-safe preflights under UPDLOCK,HOLDLOCK: name and number stay unique.
        If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblProject WITH(UPDLOCK,HOLDLOCK) WHERE Del=0 AND ProjectName=@n AND ProjectID<>@i",
            "@n", pr.ProjectName, "@i", pr.ProjectID) > 0 Then
            ' ProjectID<>@i leaves the project itself out on update. The range locks keep a
            ' concurrent save from taking the same name before commit.
            Throw New SilaWebRejection("WEB_PROJECT_NAME_TAKEN", "name")
        End If
        ' An empty number skips the uniqueness check, so several projects may have no number.
        If pr.ProjectNo <> "" AndAlso CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblProject WITH(UPDLOCK,HOLDLOCK) WHERE Del=0 AND ProjectNo=@n AND ProjectID<>@i",
            "@n", pr.ProjectNo, "@i", pr.ProjectID) > 0 Then
            Throw New SilaWebRejection("WEB_PROJECT_NUMBER_TAKEN", "number")
        End If
        Dim saved As SilaProjectSaveResult
        Try
            ' Service exceptions are turned into web rejections below; any other exception passes
            ' through to the caller.
            saved = SilaProjectService.SaveProjectWithin(c, tx, pr, user.UserNo, False)
        Catch ex As ArgumentException
            Throw New SilaWebRejection("WEB_PROJECT_INVALID", "name")
        Catch ex As DBConcurrencyException
            Throw New SilaWebRejection("WEB_RECORD_CHANGED", "project_id")
        End Try
        ' The returned id and number come from the service's result, which on create are the
        ' values it assigned.
        Dim result As New JObject(New JProperty("ids",
            New JObject(New JProperty("project_id", saved.ProjectID))))
        Dim ar As String = "[ " & saved.ProjectID.ToString(System.Globalization.CultureInfo.InvariantCulture) & " - " & pr.ProjectName & " ]"
        ' ResultCode and both history texts depend only on the update flag.
        Return New Outcome With {.SheetID = 0L, .DocumentID = saved.ProjectID, .DocumentNo = saved.ProjectNo,
            .Posted = True, .ResultCode = If(update, "updated", "created"), .ResultJson = result.ToString(Formatting.None),
            .HistoryText = If(update, "تعديل مشروع", "إضافة مشروع"),
            .HistoryWasf = If(update, "تعديل بيانات المشروع ", "إضافة المشروع ") & ar & "  عند الساعة: " & Date.Now.ToString(Globalization.CultureInfo.CurrentCulture) & " من سيلا ويب"}
    End Function

    ' --- user branch whitelist ---------------------------------------------------------
    ' branch_ids replaces the user's allowed-branch set. The user's own branch is never
    ' part of the delta; the remaining positive selections are passed to the branch
    ' service.
    Private Shared Function SetUserBranches(ByVal c As SqlClient.SqlConnection, ByVal tx As SqlClient.SqlTransaction,
                                            ByVal user As WebUser, ByVal body As JObject) As Outcome
        Allow(body, "", {"version", "client_time", "user_no", "branch_ids"})
        Demand(user, "branches.card.access", "kind")
        ' Both permissions are required; either one missing stops the request.
        Demand(user, "settings.security.access", "kind")
        If Not user.Dims.BranchesOn Then Throw New SilaWebRejection("WEB_BRANCHES_OFF", "kind")
        Dim uno As Integer = Id(body, "user_no", "user_no", True)
        ' The lock on the user row keeps it stable until commit. An unknown user_no, or more than
        ' one matching row, is refused.
        Dim dt As DataTable = VelratoStoreRepository.Table(c, tx,
            "SELECT ISNULL(BranchID,0) BranchID,UserName FROM dbo.TblUser WITH(UPDLOCK,HOLDLOCK) WHERE UserNo=@u", "@u", uno)
        If dt.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_ID_INVALID", "user_no")
        ' The user's own branch is excluded from the selections.
        Dim own As Long = Convert.ToInt64(NumberOf(dt.Rows(0), "BranchID"))
        Dim bIds As JArray = TryCast(body("branch_ids"), JArray)
        ' A missing or non-array branch_ids, or more than 500 entries, is refused; an empty array
        ' passes an empty set.
        If bIds Is Nothing OrElse bIds.Count > 500 Then
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "branch_ids")
        End If
        Dim picks As New HashSet(Of Long)
        Dim idv As Long
        For Each tok As JToken In bIds
            ' One non-integer entry, even a numeric string, rejects the whole request.
            If tok.Type <> JTokenType.Integer Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "branch_ids")
            idv = tok.Value(Of Long)()
            ' Example: own branch 3 and branch_ids [3,5,5,0] give picks {5}; the HashSet removes
            ' duplicates and zero and negative ids are dropped.
            If idv > 0 AndAlso idv <> own Then picks.Add(idv)
        Next
        ' The returned number decides between "unchanged" (0) and "updated".
        Dim ub As Integer = VelratoBranchService.SaveUserBranchesWithin(c, tx, uno, picks, user.UserNo)
        Dim uName As String = TextOf(dt.Rows(0), "UserName")
        ' The history counts the picks after filtering, so in the example above it reports one
        ' branch, not four.
        Return New Outcome With {.State = "done", .SheetID = 0L, .DocumentID = uno, .DocumentNo = uno.ToString(System.Globalization.CultureInfo.InvariantCulture),
            .Posted = True, .ResultCode = If(ub = 0, "unchanged", "updated"),
            .HistoryText = "الفروع المسموحة",
            .HistoryWasf = "تعديل الفروع المسموحة للمستخدم [ " & uno.ToString(System.Globalization.CultureInfo.InvariantCulture) & " - " & uName & " ] (" & picks.Count.ToString(System.Globalization.CultureInfo.InvariantCulture) & " فرع) من سيلا ويب"}
    End Function

    ' --- branch-setup propose ----------------------------------------------------------
    ' Pure plan: visibility checks plus the setup service's proposal, no write.
    Private Shared Sub DemandBranchSetup(ByVal c As SqlClient.SqlConnection, ByVal tx As SqlClient.SqlTransaction, ByVal user As WebUser)
        ' Shared gate for the branch-setup calls: both permissions, the branches switch, and the
        ' branch table's presence.
        Demand(user, "branches.card.access", "kind")
        ' Branch setup needs the same permission as the branch whitelist.
        Demand(user, "settings.security.access", "kind")
        If Not user.Dims.BranchesOn Then Throw New SilaWebRejection("WEB_BRANCHES_OFF", "kind")
        If Not ObjectExists(c, tx, "dbo.TblBranch") Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "kind")
    End Sub

    ''' <summary>
    ''' Maps the plan to snake_case JSON, with one object per book and per group in the plan's
    ''' order.
    ''' </summary>
    Private Shared Function BranchSetupPlanJson(ByVal plan As SilaBranchSetupService.SetupPlan) As JObject
        Dim books As New JArray()
        For Each b As SilaBranchSetupService.BookPlan In plan.Books
            books.Add(New JObject() From {{"document_type", b.DocumentType}, {"type_name", b.TypeName},
                {"source_sheet_id", b.SourceSheetID}, {"source_name", b.SourceName}, {"name", b.Name},
                {"prefix", b.Prefix}, {"include", b.Include}, {"exists", b.Exists}, {"state", b.State}})
        Next
        Dim groups As New JArray()
        For Each g As SilaBranchSetupService.GroupPlan In plan.Groups
            groups.Add(New JObject() From {{"source_group_no", g.SourceGroupNo}, {"source_name", g.SourceName},
                {"new_name", g.NewName}, {"include", g.Include}})
        Next
        Return New JObject() From {{"branch_id", plan.BranchID}, {"branch_name", plan.BranchName},
            {"branch_no", plan.BranchNo}, {"cost_center_id", plan.CostCenterID}, {"cost_center_name", plan.CostCenterName},
            {"store_id", plan.StoreID}, {"store_name", plan.StoreName},
            {"books", books}, {"groups", groups}}
    End Function

    Private Shared Function ProposeBranchSetup(ByVal c As SqlClient.SqlConnection, ByVal tx As SqlClient.SqlTransaction,
                                               ByVal user As WebUser, ByVal body As JObject) As Outcome
        Allow(body, "", {"version", "client_time", "branch_id"})
        DemandBranchSetup(c, tx, user)
        ' Read after the gate, so a user without permission is refused before the id is checked.
        Dim branchId As Integer = Id(body, "branch_id", "branch_id", True)
        Dim plan As SilaBranchSetupService.SetupPlan
        Try
            ' The service gets the user's connection string rather than c and tx.
            plan = SilaBranchSetupService.Propose(user.ConnectionString, branchId)
        Catch ex As InvalidOperationException
            ' Only InvalidOperationException is turned into a refusal; other exceptions pass
            ' through.
            Throw New SilaWebRejection("WEB_BRANCH_SETUP_REFUSED", "branch_id")
        End Try
        ' NoSideEffects marks this reply as a plan only; no id or history text is set.
        Return New Outcome With {.State = "done", .NoSideEffects = True,
            .ResultCode = "branch.setup.plan", .ResultJson = BranchSetupPlanJson(plan).ToString(Formatting.None)}
    End Function

End Class
