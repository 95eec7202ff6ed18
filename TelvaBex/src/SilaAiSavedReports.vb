' Stores, lists, replays and soft-deletes named report definitions in dbo.SilaAiSavedReport for
' the agent's saved_reports tool. Tool declares the argument schema and wraps Run as the handler.
' Run opens one connection, confirms the table exists, then branches on action. Save passes
' through BuildDefinition, which yields a JSON definition of type catalog or sql, and stores it
' under an owner number, where 0 means company-wide. Run loads the matching row, bumps its
' counters and hands the definition to Replay, which forwards it to SilaAiCatalogReports.Execute
' or SilaAiReports.Run; Describe renders each line of the list.
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' أداة saved_reports: حفظ تقارير المستخدم (مفضلته) وإعادة تشغيلها.
''' تُخزَّن كـ«تعريف» قابل للتشغيل: تقرير كتالوج (مفتاح+فلاتر) أو تقرير حر
''' (عنوان+استعلام نجح في build_report). التشغيل يمرّ بذات مسارات/صلاحيات
''' الأدوات المعتادة.
''' </summary>
Public NotInheritable Class SilaAiSavedReports
    ''' <summary>
    ''' Private constructor so the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function Tool() As SilaAgentTool
        ' Only action is required in the schema; name, report_key, title, sql and the other
        ' arguments are checked per action inside Run.
        Dim schema = SilaAgentText.ObjectSchema({
            SilaAgentText.Prop("action", "string", "save | list | run | delete.", {"save", "list", "run", "delete"}),
            SilaAgentText.Prop("name", "string", "اسم التقرير المحفوظ كما يقوله المستخدم.", Nothing),
            SilaAgentText.Prop("scope", "string", "save: me (الافتراضي) أو company (للمدير: يراه كل المستخدمين).", {"me", "company"}),
            SilaAgentText.Prop("report_key", "string", "save: تقرير كتالوج (من catalog_report).", Nothing),
            SilaAgentText.Prop("title", "string", "save: عنوان تقرير حر (build_report).", Nothing),
            SilaAgentText.Prop("sql", "string", "save: استعلام التقرير الحر كما نجح في build_report.", Nothing),
            SilaAgentText.Prop("format", "string", "الملفات عند التشغيل.", {"text", "pdf", "xlsx", "both"})
        }, {"action"})
        ' params is attached directly as an object with no listed properties, so the schema leaves
        ' its filter keys open.
        CType(schema("properties"), JObject).Add("params", New JObject(
            New JProperty("type", "object"),
            New JProperty("description", "save: فلاتر تقرير الكتالوج. run: فلاتر تتغير هذه المرة (مثل from/to).")))
        ' The handler runs Run synchronously and returns it as an already completed Task.
        Return New SilaAgentTool With {
            .Name = "saved_reports",
            .Description = "تقارير المستخدم المحفوظة: save بعد تقرير نجح (كتالوج بمفتاحه وفلاتره، أو حر بعنوانه واستعلامه)، list، run بالاسم (تُعاد صلاحيات المستخدم الحالي)، delete. استعملها حين يقول «احفظ هذا التقرير» أو «شغّل تقريري…».",
            .Schema = schema,
            .Handler = Function(ctx, args) Task.FromResult(Run(ctx, args))}
    End Function

    Private Shared Function Run(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        Dim action = SilaAgentText.Str(args, "action").ToLowerInvariant()
        ' The name is trimmed and cut to 120 characters on every action, so save, run and delete
        ' all look up the same shortened form.
        Dim name = SilaAgentText.Truncate(SilaAgentText.Str(args, "name").Trim(), 120)
        Dim userNo = ctx.Session.UserNo
        Using c As New SqlConnection(ctx.ConnectionString)
            c.Open()
            ' OBJECT_ID yields NULL when the table does not exist; this check runs before any
            ' action so an older database gets a clear message instead of a SQL error.
            If IsDBNull(VelratoStoreRepository.Scalar(c, Nothing, "SELECT OBJECT_ID(N'dbo.SilaAiSavedReport',N'U')")) Then
                Return SilaAgentToolResult.Fail("التقارير المحفوظة تحتاج تحديث قاعدة البيانات من البرنامج أولًا.")
            End If

            Select Case action
                Case "list"
                    ' Lists active rows that are company-wide (owner 0) or owned by the caller, so
                    ' a company report and a personal one with the same name both appear.
                    Dim dt = VelratoStoreRepository.Table(c, Nothing,
                        "SELECT ReportName,OwnerUserNo,Definition,RunCount FROM dbo.SilaAiSavedReport WHERE Del=0 AND OwnerUserNo IN(0,@u) ORDER BY ReportName",
                        "@u", userNo)
                    If dt.Rows.Count = 0 Then
                        Return SilaAgentToolResult.Text("لا توجد تقارير محفوظة لهذا المستخدم.", 0)
                    End If
                    Return SilaAgentToolResult.Text("التقارير المحفوظة:" & vbLf &
                        String.Join(vbLf, dt.Rows.Cast(Of DataRow)().Select(Function(r)
                                                                                Return "- «" & Convert.ToString(r("ReportName"), Globalization.CultureInfo.InvariantCulture) & "»" &
                                                                                       If(Convert.ToInt64(r("OwnerUserNo"), Globalization.CultureInfo.InvariantCulture) = 0, " (للشركة)", "") &
                                                                                       " — " & Describe(JObject.Parse(Convert.ToString(r("Definition"), Globalization.CultureInfo.InvariantCulture)))
                                                                            End Function)), 0)

                Case "save"
                    If name = "" Then Return SilaAgentToolResult.Fail("name مطلوب.")
                    ' Only the exact scope value company maps to owner 0; any other value,
                    ' including an empty one, saves under the caller's UserNo.
                    Dim scopeUser = If(SilaAgentText.Str(args, "scope").ToLowerInvariant() = "company", 0L, userNo)
                    ' Company-wide saving is limited to GroupNo 1; for example, GroupNo 3 with
                    ' scope=company fails here before any definition is built.
                    If scopeUser = 0 AndAlso ctx.Session.GroupNo <> 1 Then
                        Return SilaAgentToolResult.Fail("حفظ تقرير للشركة كلها لمدير النظام فقط؛ احفظه لنفسك.")
                    End If
                    Dim definition = BuildDefinition(ctx, args)
                    If definition Is Nothing Then
                        Return SilaAgentToolResult.Fail("حدد report_key (تقرير كتالوج) أو title وsql (تقرير حر نجح في build_report).")
                    End If
                    Dim now = Date.Now
                    ' Works as an upsert: the UPDATE overwrites an active row with the same owner
                    ' and name, and only when it touched no row does the INSERT add one. RunCount
                    ' is therefore kept on re-save, and a personal and a company report with one
                    ' name stay separate rows.
                    VelratoStoreRepository.Exec(c, Nothing,
                        "UPDATE dbo.SilaAiSavedReport SET Definition=@d,EditUser=@u,EditDate=@date,EditTime=@time " &
                        "WHERE Del=0 AND OwnerUserNo=@o AND ReportName=@n; " &
                        "IF @@ROWCOUNT=0 INSERT dbo.SilaAiSavedReport(ReportName,OwnerUserNo,Definition,SaveUser,SaveDate,SaveTime) VALUES(@n,@o,@d,@u,@date,@time)",
                        "@d", definition.ToString(Formatting.None), "@u", userNo, "@o", scopeUser,
                        "@n", name, "@date", now.Date, "@time", now.TimeOfDay)
                    Return SilaAgentToolResult.Text("SAVED_REPORT: حُفظ «" & name & "»" & If(scopeUser = 0, " للشركة", "") &
                                                    ". يكفي أن يقول المستخدم «شغّل " & name & "».", 0)

                Case "run", "delete"
                    If name = "" Then Return SilaAgentToolResult.Fail("name مطلوب (من action=list).")
                    ' TOP(1) with OwnerUserNo DESC prefers the caller's own row when both a
                    ' personal and a company report share the name; with rows for owners 0 and 42,
                    ' the row for 42 is chosen.
                    Dim dt = VelratoStoreRepository.Table(c, Nothing,
                        "SELECT TOP(1) SavedReportID,OwnerUserNo,Definition FROM dbo.SilaAiSavedReport " &
                        "WHERE Del=0 AND OwnerUserNo IN(0,@u) AND ReportName=@n ORDER BY OwnerUserNo DESC",
                        "@u", userNo, "@n", name)
                    If dt.Rows.Count = 0 Then
                        Return SilaAgentToolResult.Fail("لا يوجد تقرير محفوظ باسم «" & name & "». استعمل action=list.")
                    End If
                    ' The single id found here drives both the delete and the run counter update.
                    Dim id = Convert.ToInt32(dt.Rows(0)("SavedReportID"), Globalization.CultureInfo.InvariantCulture)
                    If action = "delete" Then
                        ' The query already limits rows to the caller or the company, so only
                        ' deleting a company row needs the extra GroupNo 1 check.
                        If Convert.ToInt64(dt.Rows(0)("OwnerUserNo"), Globalization.CultureInfo.InvariantCulture) = 0 _
                           AndAlso ctx.Session.GroupNo <> 1 Then
                            Return SilaAgentToolResult.Fail("حذف تقرير الشركة لمدير النظام فقط.")
                        End If
                        Dim del = Date.Now
                        ' A soft delete: the row stays with Del=1. List and run filter on Del=0,
                        ' and a later save under the same name inserts a new row because the
                        ' UPDATE matches only active rows.
                        VelratoStoreRepository.Exec(c, Nothing,
                            "UPDATE dbo.SilaAiSavedReport SET Del=1,DeleteUser=@u,DeleteDate=@date,DeleteTime=@time WHERE SavedReportID=@id",
                            "@u", userNo, "@date", del.Date, "@time", del.TimeOfDay, "@id", id)
                        Return SilaAgentToolResult.Text("حُذف التقرير المحفوظ «" & name & "» من قائمة التقارير (لا يمس أي بيانات).", 0)
                    End If
                    ' The counters are bumped before Replay, so a run that then fails is still
                    ' counted.
                    VelratoStoreRepository.Exec(c, Nothing,
                        "UPDATE dbo.SilaAiSavedReport SET RunCount=RunCount+1,LastRunAt=SYSDATETIME() WHERE SavedReportID=@id", "@id", id)
                    Return Replay(ctx, JObject.Parse(Convert.ToString(dt.Rows(0)("Definition"), Globalization.CultureInfo.InvariantCulture)), args)
            End Select

            Return SilaAgentToolResult.Fail("action يجب أن يكون save أو list أو run أو delete.")
        End Using
    End Function

    ''' <summary>تعريف إعادة التشغيل: تقرير كتالوج بمفتاحه وفلاتره، أو تقرير حر بعنوانه واستعلامه.
    ''' Nothing = لا تعريف صالح.</summary>
    Private Shared Function BuildDefinition(ctx As SilaAgentToolContext, args As JObject) As JObject
        ' A non-empty report_key makes a catalog definition and ignores title and sql. The default
        ' format is pdf for catalog reports and both for free reports.
        Dim format = SilaAgentText.Str(args, "format").ToLowerInvariant()
        Dim reportKey = SilaAgentText.Str(args, "report_key").Trim().ToLowerInvariant()
        If reportKey <> "" Then
            Return New JObject From {
                {"type", "catalog"}, {"report_key", reportKey},
                {"params", If(TryCast(args("params"), JObject), New JObject())},
                {"format", If(format = "", "pdf", format)}}
        End If
        Dim title = SilaAgentText.Str(args, "title").Trim()
        Dim sql = SilaAgentText.Str(args, "sql").Trim()
        ' Nothing is returned when title or sql is empty, or when free SQL is not available to
        ' this user; Run reports all these cases with one message.
        If title = "" OrElse sql = "" Then Return Nothing
        If Not SilaAiTools.SqlAvailable(ctx) Then Return Nothing
        ' يُمرَّر الاستعلام قبل الحفظ بذات مسار تجهيز build_report لصلاحيات المستخدم.
        Dim warnings As List(Of String) = Nothing
        ' The return value and the warnings are not used here; the stored sql is the trimmed text
        ' as given.
        SilaAgentReadonlySqlTool.PrepareForUser(ctx, sql, SilaPermissionService.CanViewCostAndProfit(ctx.LogContext), 5000, warnings)
        Return New JObject From {
            {"type", "sql"}, {"title", title}, {"sql", sql},
            {"format", If(format = "", "both", format)}}
    End Function

    ''' <summary>وصف سطر لتقرير محفوظ.</summary>
    Private Shared Function Describe(definition As JObject) As String
        ' A catalog definition is shown as its key plus its compact params JSON; any other type is
        ' shown as a free report by its title.
        If definition.Value(Of String)("type") = "catalog" Then
            Return "تقرير سيلا " & definition.Value(Of String)("report_key") & " " &
                   definition("params").ToString(Formatting.None)
        End If
        Return "تقرير حر «" & definition.Value(Of String)("title") & "»"
    End Function

    ''' <summary>إعادة تشغيل تعريف محفوظ بالمسارات المعتادة مع فلاتر الاستدعاء.</summary>
    Private Shared Function Replay(ctx As SilaAgentToolContext, definition As JObject, args As JObject) As SilaAgentToolResult
        ' A format passed in this call takes precedence over the one stored in the definition.
        Dim format = SilaAgentText.Str(args, "format").ToLowerInvariant()
        If format = "" Then format = definition.Value(Of String)("format")
        If definition.Value(Of String)("type") = "catalog" Then
            ' Catalog reports need an active web session; Guid.Empty means there is none for this
            ' turn.
            Dim webSession = VelratoAiEngine.TurnWebSession
            If webSession = Guid.Empty Then
                Return SilaAgentToolResult.Fail("تقارير الكتالوج تعمل من سيلا ويب (جلسة دخول فعّالة).")
            End If
            ' تقرير كتالوج: الفلاتر المحفوظة أساسٌ وتطغى عليها فلاتر هذا الاستدعاء.
            Dim params = TryCast(definition("params"), JObject)
            If params Is Nothing Then params = New JObject()
            Dim [overrides] = TryCast(args("params"), JObject)
            ' Override keys replace saved ones, and arrays are replaced whole rather than
            ' combined: saved {"a":"x","b":[1,2]} merged with {"a":"y","b":[3]} gives
            ' {"a":"y","b":[3]}. Only the parsed copy is changed, never the stored row.
            If [overrides] IsNot Nothing Then params.Merge([overrides], New JsonMergeSettings With {.MergeArrayHandling = MergeArrayHandling.Replace})
            Try
                Return SilaAiCatalogReports.Execute(ctx, webSession, New JObject From {
                    {"report_key", definition.Value(Of String)("report_key")},
                    {"params", params}, {"format", format}})
            Catch ex As SilaWebRejection
                ' A web rejection is turned into a failure result using its code and field.
                Return SilaAgentToolResult.Fail(SilaWebSyncCenterService.ErrorText(ex.Code, ex.Field, ""))
            End Try
        End If
        ' تقرير حر: يحتاج صلاحية الاستعلام الحر.
        If Not SilaAiTools.SqlAvailable(ctx) Then
            Return SilaAgentToolResult.Fail("هذا تقرير حر، والاستعلام الحر غير متاح لصلاحيتك.")
        End If
        ' For free reports a format of text is sent as both.
        Return SilaAiReports.Run(ctx, New JObject From {
            {"title", definition.Value(Of String)("title")},
            {"sql", definition.Value(Of String)("sql")},
            {"purpose", "تقرير محفوظ"},
            {"format", If(format = "text", "both", format)}})
    End Function
End Class
