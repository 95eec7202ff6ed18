' Lets the Sila AI agent schedule one of its report tools, then runs those schedules later as if
' the user were present. Tool builds the schedule_report tool, whose Run handler adds, lists or
' soft-deletes rows in dbo.SilaAiSchedule. Each row stores the report tool name and its arguments
' as JSON, with date placeholders left unresolved. RunDue is the engine entry point: it picks due
' rows, calls RunOne for each, and then writes LastResult and a fresh NextRunAt from NextRun
' whatever the outcome. RunOne opens a short-lived sila_web.Session, runs the report tool in the
' user's context, saves the produced files as print jobs through StoreFiles, revokes the session
' and delivers a message that links those files.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq
Imports ZaldaTor.Core

''' <summary>
''' التقارير المجدولة لسيلا AI: أداة agent لإنشاء/عرض/إلغاء جداول، ومحرّك يعمل داخل
''' «خدمة سيلا» (وداخل الجهاز الرئيسي)، يشغّل التقرير كأنّ المستخدم حاضر عبر ‎Session
''' ويب حقيقي، ويوصّل النتيجة لمحادثة سيلا ويب نفسها (رسالة + جرس).
''' </summary>
Public NotInheritable Class SilaAiSchedules

    ''' <summary>أدوات التقارير التي يُسمح بالجدولة على أيّ منها.</summary>
    Private Shared ReadOnly ReportTools() As String =
        {"catalog_report", "saved_reports", "build_report"}

    ''' <summary>
    ''' Every member is Shared, so the private constructor keeps the class from being instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>أداة ‎schedule_report لسيلا AI.</summary>
    Public Shared Function Tool() As SilaAgentTool
        ' Only "action" is required. The ReportTools array is used both as the enum for "tool"
        ' here and as the whitelist checked in Run's add branch.
        Dim schema As JObject = SilaAgentText.ObjectSchema(New JProperty() {
            SilaAgentText.Prop("action", "string", "add = جدولة تقرير؛ list = جداول المستخدم؛ remove = إلغاء جدول (schedule_id).", New String() {"add", "list", "remove"}),
            SilaAgentText.Prop("title", "string", "add: اسم الجدول كما يقوله المستخدم (مثل «مبيعات اليوم»).", Nothing),
            SilaAgentText.Prop("tool", "string", "add: أداة التقرير التي نجحت معه الآن.", ReportTools),
            SilaAgentText.Prop("every", "string", "add: day أو week أو month.", New String() {"day", "week", "month"}),
            SilaAgentText.Prop("time", "string", "add: الوقت HH:mm (22:00 = العاشرة مساءً).", Nothing),
            SilaAgentText.Prop("weekday", "integer", "add مع week: 0=الأحد … 6=السبت.", Nothing),
            SilaAgentText.Prop("day_of_month", "integer", "add مع month: 1..28.", Nothing),
            SilaAgentText.Prop("schedule_id", "integer", "remove: رقم الجدول من list.", Nothing)}, New String() {"action"})
        ' "args" is added straight into the properties object as an untyped object with no fixed
        ' fields, because it must carry whatever arguments the chosen report tool accepted.
        CType(schema("properties"), JObject).Add("args", New JObject(
            New JProperty("type", "object"),
            New JProperty("description", "add: وسائط أداة التقرير نفسها كما نجحت (مثل action=run وreport_key وparams). اكتب التواريخ المتغيرة عناصر نائبة: {today} {yesterday} {week_start} {month_start} {last_month_start} {last_month_end} فتُحسب يوم التشغيل.")))
        ' The tool is offered only while Ready finds the schedule table, and its handler runs Run
        ' synchronously and wraps the result in a completed task.
        Return New SilaAgentTool With {
            .Name = "schedule_report",
            .Description = "يجدول تقريرًا يصل للمستخدم نفسه على سيلا ويب (رسالة في هذه المحادثة بملفاته + تنبيه في الجرس) كل يوم أو أسبوع أو شهر في وقت يحدده. شغّل التقرير أولًا بأداته وتأكد أنه صحيح، ثم add بالأداة نفسها ووسائطها. يعمل ما دام «خدمة سيلا» أو الجهاز الرئيسي يعمل. لا يُرسل لأي شخص آخر.",
            .Schema = schema,
            .IsAvailable = Function(ctx) Ready(),
            .Handler = Function(ctx, args) Task.FromResult(Run(ctx, args))}
    End Function

    ''' <summary>وجود جدول الجدولة فعليًا في قاعدة البيانات.</summary>
    Private Shared Function Ready() As Boolean
        ' OBJECT_ID with type N'U' yields NULL when no user table of that name exists, so the
        ' query returns 0 or 1 in a single row named R.
        Try
            Return Convert.ToInt32(SilaSqlExecutor.ExecuteLookup(
                "SELECT CASE WHEN OBJECT_ID(N'dbo.SilaAiSchedule',N'U') IS NULL THEN 0 ELSE 1 END R",
                Array.Empty(Of SqlParameter)(), Nothing).Rows(0)("R"), CultureInfo.InvariantCulture) = 1
        Catch
            ' A failed lookup, for example an unreachable database, counts as "not ready" instead
            ' of propagating, which hides the tool and makes RunDue do nothing.
            Return False
        End Try
    End Function

    ''' <summary>إضافة/عرض/إلغاء جدول.</summary>
    Private Shared Function Run(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        ' Every branch filters or stamps rows by this user number, so a user can only list, remove
        ' or create their own schedules.
        Dim uno As Long = CLng(ctx.Session.UserNo)
        Select Case SilaAgentText.Str(args, "action").ToLowerInvariant()
            Case "list"
                ' Only rows that are both not deleted and enabled are shown. LastResult is
                ' coalesced to an empty string so the later comparison never meets DBNull.
                Dim tl As DataTable = SilaSqlExecutor.ExecuteLookup(
                    "SELECT ScheduleID,Title,Every,AtTime,WeekDayNo,MonthDayNo,NextRunAt,ISNULL(LastResult,N'') LastResult " &
                    "FROM dbo.SilaAiSchedule WHERE UserNo=@u AND Del=0 AND Enabled=1 ORDER BY ScheduleID",
                    New SqlParameter() {New SqlParameter("@u", SqlDbType.BigInt) With {.Value = uno}}, Nothing)
                ' The second argument of Text appears to be a row count; it is zero for the empty
                ' case and the number of schedules otherwise.
                If tl.Rows.Count = 0 Then Return SilaAgentToolResult.Text("لا تقارير مجدولة لهذا المستخدم.", 0)
                Dim sb As New StringBuilder("التقارير المجدولة:" & vbLf)
                For Each r As DataRow In tl.Rows
                    ' Each line combines id, title, period text from EveryText(row), an optional
                    ' next-run time when NextRunAt is not NULL, and an optional last result when
                    ' it is non-empty.
                    sb.AppendLine("- رقم " & Convert.ToString(r("ScheduleID"), CultureInfo.InvariantCulture) & ": «" & Convert.ToString(r("Title"), CultureInfo.InvariantCulture) & "» — " & EveryText(r) &
                        If(IsDBNull(r("NextRunAt")), "", " — التالي " & Convert.ToDateTime(r("NextRunAt"), CultureInfo.InvariantCulture).ToString("yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture)) &
                        If(Convert.ToString(r("LastResult"), CultureInfo.InvariantCulture) <> "", " — آخر تشغيل: " & Convert.ToString(r("LastResult"), CultureInfo.InvariantCulture), ""))
                Next
                Return SilaAgentToolResult.Text(sb.ToString().Trim(), tl.Rows.Count)

            Case "remove"
                ' A missing schedule_id becomes 0, which matches no row, so it falls through to
                ' the failure message.
                Dim id As Long = SilaAgentText.Int(args, "schedule_id", 0L)
                ' This is a soft delete restricted to this user's live rows, and @@ROWCOUNT
                ' reports how many rows changed. Removing an id that is already deleted, or one
                ' owned by someone else, affects 0 rows and returns the failure.
                Return If(Convert.ToInt32(SilaSqlExecutor.ExecuteLookup(
                    "UPDATE dbo.SilaAiSchedule SET Del=1,DeleteUser=@u,DeleteDate=CONVERT(date,GETDATE()),DeleteTime=CONVERT(time(0),GETDATE()) " &
                    "WHERE ScheduleID=@id AND UserNo=@u AND Del=0; SELECT @@ROWCOUNT N",
                    New SqlParameter() {
                        New SqlParameter("@u", SqlDbType.BigInt) With {.Value = uno},
                        New SqlParameter("@id", SqlDbType.BigInt) With {.Value = id}}, Nothing).Rows(0)("N"), CultureInfo.InvariantCulture) = 1,
                    SilaAgentToolResult.Text("أُلغي الجدول رقم " & id.ToString(CultureInfo.InvariantCulture) & ".", 0),
                    SilaAgentToolResult.Fail("لا جدول بهذا الرقم لهذا المستخدم (list)."))

            Case "add"
                ' The title is cut to 200 characters to match the NVarChar(200) parameter used in
                ' the INSERT.
                Dim title As String = SilaAgentText.Truncate(SilaAgentText.Str(args, "title").Trim(), 200)
                Dim toolName As String = SilaAgentText.Str(args, "tool").Trim()
                Dim toolArgs = TryCast(args("args"), JObject)
                ' An empty title, a non-object args, or a tool outside ReportTools rejects the
                ' request before any database work.
                If title = "" OrElse toolArgs Is Nothing OrElse Not ReportTools.Contains(toolName) Then
                    Return SilaAgentToolResult.Fail("add يحتاج title وtool (catalog_report أو saved_reports أو build_report) وargs.")
                End If
                ' لا نقبل أداة ليست ضمن صلاحيات المستخدم اليوم.
                If Not SilaAiTools.ForContext(ctx).Any(Function(t) t.Name = toolName) Then
                    Return SilaAgentToolResult.Fail("أداة التقرير غير متاحة لهذا المستخدم.")
                End If
                Dim every As String = SilaAgentText.Str(args, "every").ToLowerInvariant()
                ' Any value other than week or month, including an empty one, is stored as a daily
                ' schedule.
                If every <> "week" AndAlso every <> "month" Then every = "day"
                Dim at As TimeSpan
                If Not SilaAiBriefing.TryTime(SilaAgentText.Str(args, "time"), at) Then
                    Return SilaAgentToolResult.Fail("الوقت يُكتب HH:mm مثل 22:00.")
                End If
                ' weekday is clamped to 0..6 so it can index the days array in EveryText and match
                ' DayOfWeek in NextRun; for example, 9 becomes 6.
                Dim wd As Integer = CInt(Math.Max(0L, Math.Min(6L, SilaAgentText.Int(args, "weekday", 0L))))
                ' day_of_month defaults to 1 when absent and is clamped to 1..28, so New Date in
                ' NextRun is valid in every month, February included; an explicit 0 becomes 1.
                Dim md As Integer = CInt(Math.Max(1L, Math.Min(28L, If(args("day_of_month") Is Nothing, 1L, SilaAgentText.Int(args, "day_of_month", 0L)))))
                ' The first run is computed from now, so a time already passed today moves to the
                ' next matching period.
                Dim nextAt As Date = NextRun(Date.Now, every, at, wd, md)
                ' The definition keeps args exactly as given, placeholders included. The "v" field
                ' tags the stored shape, and placeholders are resolved only when RunOne reads this
                ' JSON back.
                Dim def As New JObject From {{"v", 1}, {"tool", toolName}, {"args", toolArgs}}
                ' WeekDayNo is stored only for weekly schedules and MonthDayNo only for monthly
                ' ones, with NULL otherwise. OUTPUT INSERTED.ScheduleID returns the new id as the
                ' single result row.
                Dim id2 = Convert.ToInt64(SilaSqlExecutor.ExecuteLookup(
                    "INSERT dbo.SilaAiSchedule(UserNo,Title,Definition,Every,AtTime,WeekDayNo,MonthDayNo,Enabled,NextRunAt,SaveUser,SaveDate,SaveTime,Del) " &
                    "OUTPUT INSERTED.ScheduleID VALUES(@u,@t,@d,@e,@a,@w,@m,1,@n,@u,CONVERT(date,GETDATE()),CONVERT(time(0),GETDATE()),0)",
                    New SqlParameter() {
                        New SqlParameter("@u", SqlDbType.BigInt) With {.Value = uno},
                        New SqlParameter("@t", SqlDbType.NVarChar, 200) With {.Value = title},
                        New SqlParameter("@d", SqlDbType.NVarChar, -1) With {.Value = def.ToString(Newtonsoft.Json.Formatting.None)},
                        New SqlParameter("@e", SqlDbType.VarChar, 10) With {.Value = every},
                        New SqlParameter("@a", SqlDbType.Time) With {.Value = at},
                        New SqlParameter("@w", SqlDbType.TinyInt) With {.Value = If(every = "week", CObj(CByte(wd)), DBNull.Value)},
                        New SqlParameter("@m", SqlDbType.TinyInt) With {.Value = If(every = "month", CObj(CByte(md)), DBNull.Value)},
                        New SqlParameter("@n", SqlDbType.DateTime2) With {.Value = nextAt}}, Nothing).Rows(0)(0), CultureInfo.InvariantCulture)
                Return SilaAgentToolResult.Text("جُدول «" & title & "» (رقم " & id2.ToString(CultureInfo.InvariantCulture) & ") " & EveryText(every, at, wd, md) &
                    "؛ أول تشغيل " & nextAt.ToString("yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture) & ". يصل رسالةً في هذه المحادثة وتنبيهًا في الجرس على سيلا ويب.", 0)
        End Select
        Return SilaAgentToolResult.Fail("action يجب أن يكون add أو list أو remove.")
    End Function

    ''' <summary>أول تشغيل لاحق بعد لحظة معيّنة بحسب الدورية.</summary>
    Friend Shared Function NextRun(after As Date, every As String, at As TimeSpan,
                                   weekday As Integer, monthDay As Integer) As Date
        Select Case every
            Case "week"
                ' من وقت التشغيل في يوم «بعد» فصاعدًا حتى اليوم المطلوب من الأسبوع وبعد اللحظة المعطاة.
                Dim c As Date = after.Date.Add(at)
                ' The loop starts at the run time on after's own date and steps one day at a time
                ' until both the weekday matches and the moment lies strictly after. With after =
                ' Sunday 23:00, at = 22:00 and weekday = 0, the same Sunday is already past, so
                ' the result is the following Sunday 22:00.
                While CInt(c.DayOfWeek) <> weekday OrElse c <= after
                    c = c.AddDays(1)
                End While
                Return c
            Case "month"
                ' monthDay never exceeds 28, so this date exists in every month.
                Dim c As Date = CType(New Date(after.Year, after.Month, monthDay), Date).Add(at)
                ' With after = the 15th and monthDay = 10, the 10th of this month is past, so the
                ' run moves to the 10th of next month at the same time.
                If c <= after Then c = c.AddMonths(1)
                Return c
            Case Else
                ' For daily schedules, after = 23:00 and at = 22:00 gives tomorrow 22:00, while at
                ' = 23:30 gives today 23:30.
                Dim c As Date = after.Date.Add(at)
                Return If(c <= after, c.AddDays(1), c)
        End Select
    End Function

    ''' <summary>وصف دورية الجدول بالعربية (للعرض في list).</summary>
    Private Shared Function EveryText(row As DataRow) As String
        ' NULL weekday or month-day columns fall back to 0 and 1, which are the same defaults Run
        ' applies when the period does not use them.
        Return EveryText(Convert.ToString(row("Every"), CultureInfo.InvariantCulture),
            CType(row("AtTime"), TimeSpan),
            If(IsDBNull(row("WeekDayNo")), 0, Convert.ToInt32(row("WeekDayNo"), CultureInfo.InvariantCulture)),
            If(IsDBNull(row("MonthDayNo")), 1, Convert.ToInt32(row("MonthDayNo"), CultureInfo.InvariantCulture)))
    End Function

    Private Shared Function EveryText(every As String, at As TimeSpan, weekday As Integer, monthDay As Integer) As String
        ' The index follows .NET DayOfWeek order, Sunday = 0, which is the numbering the weekday
        ' argument expects.
        Dim days() As String = {"الأحد", "الاثنين", "الثلاثاء", "الأربعاء", "الخميس", "الجمعة", "السبت"}
        Select Case every
            Case "week" : Return "كل " & days(weekday) & " الساعة " & SilaAiBriefing.FormatTime(at)
            Case "month" : Return "يوم " & monthDay.ToString(CultureInfo.InvariantCulture) & " من كل شهر الساعة " & SilaAiBriefing.FormatTime(at)
            Case Else : Return "كل يوم الساعة " & SilaAiBriefing.FormatTime(at)
        End Select
    End Function

    ''' <summary>تحويل المتغيّرات الزمنية في تعريف التقرير إلى تواريخ يوم التشغيل.</summary>
    Friend Shared Function ResolvePlaceholders(text As String, today As Date) As String
        ' Every placeholder becomes an invariant yyyy-MM-dd date, so the replaced text is the same
        ' whatever the machine culture.
        Dim fmt As Func(Of Date, String) = Function(d) d.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        Dim ms As New Date(today.Year, today.Month, 1)
        ' This makes Saturday the week start: Saturday gives (6+1) Mod 7 = 0, so the week starts
        ' today; Sunday gives 1, so it starts yesterday.
        Dim ws As Date = today.AddDays(-((CInt(today.DayOfWeek) + 1) Mod 7))
        If ws > today Then ws = ws.AddDays(-7)
        ' Replacement works on the raw JSON text before parsing, so a placeholder anywhere in the
        ' arguments, even inside a larger string, is substituted. last_month_end is the day before
        ' this month's first day, for example 2-28 or 2-29 when today is in March.
        Return text.Replace("{today}", fmt(today)) _
                   .Replace("{yesterday}", fmt(today.AddDays(-1))) _
                   .Replace("{week_start}", fmt(ws)) _
                   .Replace("{month_start}", fmt(ms)) _
                   .Replace("{last_month_start}", fmt(ms.AddMonths(-1))) _
                   .Replace("{last_month_end}", fmt(ms.AddDays(-1)))
    End Function

    ''' <summary>المحرّك: شغّل كل ما استحقّ. يعيد عدد الجداول التي نجح تشغيلها.</summary>
    Public Shared Function RunDue(connectionString As String) As Integer
        ' Nothing runs unless both the schedule table and the conversation store exist, because
        ' results are delivered into a conversation.
        If Not Ready() OrElse Not SilaAgentConversationStore.IsReady() Then Return 0
        ' At most 20 due schedules are taken per call, oldest NextRunAt first, so a backlog is
        ' worked through over several calls.
        Dim due As DataTable = SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP(20) ScheduleID,UserNo,Title,Definition,Every,AtTime,WeekDayNo,MonthDayNo " &
            "FROM dbo.SilaAiSchedule WHERE Del=0 AND Enabled=1 AND NextRunAt<=GETDATE() ORDER BY NextRunAt",
            Array.Empty(Of SqlParameter)(), Nothing)
        Dim done As Integer = 0
        For Each row As DataRow In due.Rows
            Dim id As Long = Convert.ToInt64(row("ScheduleID"), CultureInfo.InvariantCulture)
            Dim result As String
            Try
                result = RunOne(connectionString, row)
                ' Success is judged by the "تم" prefix that RunOne puts only on the path where the
                ' tool succeeded. Failures return "تعذر" text instead.
                If result.StartsWith("تم", StringComparison.Ordinal) Then done += 1
            Catch ex As Exception
                ' An exception inside one schedule is turned into a failure result, so the loop
                ' goes on and this row is still rescheduled below.
                result = "تعذر: " & SilaAgentText.Truncate(ex.Message, 300)
            End Try
            ' The next run is computed from now and not from the old NextRunAt, so runs missed
            ' while the service was down are not replayed; only one run happens and then the
            ' schedule moves forward.
            Dim nextAt As Date = NextRun(Date.Now, Convert.ToString(row("Every"), CultureInfo.InvariantCulture),
                CType(row("AtTime"), TimeSpan),
                If(IsDBNull(row("WeekDayNo")), 0, Convert.ToInt32(row("WeekDayNo"), CultureInfo.InvariantCulture)),
                If(IsDBNull(row("MonthDayNo")), 1, Convert.ToInt32(row("MonthDayNo"), CultureInfo.InvariantCulture)))
            ' LastRunAt, NextRunAt and LastResult are written whatever the outcome, so a failing
            ' schedule does not stay due and retry on every call.
            SilaSqlExecutor.ExecuteLookup(
                "UPDATE dbo.SilaAiSchedule SET LastRunAt=GETDATE(),NextRunAt=@n,LastResult=@r WHERE ScheduleID=@id; SELECT 1",
                New SqlParameter() {
                    New SqlParameter("@n", SqlDbType.DateTime2) With {.Value = nextAt},
                    New SqlParameter("@r", SqlDbType.NVarChar, 400) With {.Value = SilaAgentText.Truncate(result, 400)},
                    New SqlParameter("@id", SqlDbType.BigInt) With {.Value = id}}, Nothing)
        Next
        ' Only successful runs are counted, not every due row that was processed.
        Return done
    End Function

    ''' <summary>شغّل جدولًا واحدًا: افتح جلسة ويب قصيرة للمستخدم، نفّذ الأداة، خزّن الملفات،
    ''' ثم أوصل النتيجة لمحادثته في سيلا ويب.</summary>
    Private Shared Function RunOne(connectionString As String, row As DataRow) As String
        Dim uno As Integer = Convert.ToInt32(row("UserNo"), CultureInfo.InvariantCulture)
        Dim title As String = Convert.ToString(row("Title"), CultureInfo.InvariantCulture)
        ' Placeholders resolve against the run day's date, not the creation day, so {today} means
        ' the day the report actually runs.
        Dim def As JObject = JObject.Parse(ResolvePlaceholders(Convert.ToString(row("Definition"), CultureInfo.InvariantCulture), Date.Today))
        Dim toolName As String = def.Value(Of String)("tool")
        Dim toolArgs As JObject = TryCast(def("args"), JObject)
        If toolArgs Is Nothing Then toolArgs = New JObject()
        ' This failure text stays the result if InUserContext never calls the callback below;
        ' otherwise the callback replaces it.
        Dim resultText As String = "تعذر: لم يعد المستخدم مسموحًا له بسيلا AI على الويب."

        ' نشغّل كأنّ المستخدم حاضر: Session ويب حقيقي قصير.
        Dim stored As New JArray()
        Dim headline As String = ""
        ' A fresh session id is created for each run, so runs never share a session.
        Dim session As Guid = Guid.NewGuid()
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' The session row expires 15 minutes after creation and is labelled so it can be told
            ' apart from interactive web sessions.
            VelratoStoreRepository.Exec(cn, Nothing,
                "INSERT sila_web.Session(SessionID,UserNo,ExpiresUtc,ClientLabel) VALUES(@s,@u,DATEADD(minute,15,SYSUTCDATETIME()),N'sila-ai-schedule')",
                New Object() {"@s", session, "@u", CLng(uno)})
        End Using
        ' The engine's current web session is saved so the Finally block can restore it after the
        ' run.
        Dim prev As Guid = VelratoAiEngine.TurnWebSession
        Try
            SilaAiBriefing.InUserContext(uno, Function(ctx)
                                                  ' The session is set inside the callback so the
                                                  ' report tool sees this run's session while it
                                                  ' executes.
                                                  VelratoAiEngine.TurnWebSession = session
                                                  Dim reportTool As SilaAgentTool = SilaAiTools.ForContext(ctx).
                                                      FirstOrDefault(Function(t) t.Name = toolName)
                                                  If reportTool Is Nothing Then
                                                      resultText = "تعذر: أداة التقرير لم تعد متاحة لصلاحيات المستخدم."
                                                      Return False
                                                  End If
                                                  ' The asynchronous handler is awaited synchronously,
                                                  ' so the whole run finishes before the session is
                                                  ' revoked in Finally.
                                                  Dim out As SilaAgentToolResult = reportTool.Handler.Invoke(ctx, toolArgs).GetAwaiter().GetResult()
                                                  If out Is Nothing OrElse Not out.Succeeded Then
                                                      resultText = "تعذر: " & SilaAgentText.Truncate((If(out Is Nothing, "", out.TextForModel)).Replace("ERROR: ", ""), 300)
                                                      Return False
                                                  End If
                                                  ' Files are stored only after the tool succeeds; the
                                                  ' count goes into the result text, for example "تم
                                                  ' (2 ملف)".
                                                  stored = StoreFiles(connectionString, uno, out.UserFacing)
                                                  headline = FirstLine(out.TextForModel)
                                                  resultText = "تم (" & stored.Count.ToString(CultureInfo.InvariantCulture) & " ملف)"
                                                  Return True
                                              End Function)
        Finally
            ' Restoring the previous session and revoking the temporary one both happen in
            ' Finally, so they run even when the tool throws.
            VelratoAiEngine.TurnWebSession = prev
            ' ألغِ الجلسة المؤقتة فور الانتهاء.
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                ' RevokedReason is set only when that column exists. Running it through
                ' sp_executesql keeps the batch from failing to compile on databases that lack the
                ' column.
                VelratoStoreRepository.Exec(cn, Nothing,
                    "UPDATE sila_web.Session SET RevokedUtc=SYSUTCDATETIME() WHERE SessionID=@s; " &
                    "IF COL_LENGTH(N'sila_web.Session',N'RevokedReason') IS NOT NULL EXEC sys.sp_executesql N'UPDATE sila_web.Session SET RevokedReason=''ai.schedule'' WHERE SessionID=@s',N'@s uniqueidentifier',@s",
                    New Object() {"@s", session})
            End Using
        End Try

        ' أوصل النتيجة لمحادثته في سيلا ويب + الجرس.
        Dim body As New StringBuilder()
        ' Every delivered message starts with the title and the delivery time, whether the run
        ' succeeded or not.
        body.AppendLine("**تقريرك المجدول: «" & title & "»** — " & Date.Now.ToString("yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture))
        ' On success the message lists the headline and one link per stored print job; on failure
        ' the "تعذر" prefix is replaced with a friendlier phrase.
        If resultText.StartsWith("تم", StringComparison.Ordinal) Then
            If headline <> "" Then body.AppendLine(headline)
            For Each f As JObject In stored.OfType(Of JObject)()
                ' Each link points to the PDF endpoint of the print job that StoreFiles created,
                ' using its file_name and print_job_id.
                body.AppendLine("- [" & f.Value(Of String)("file_name") & "](/api/v1/print/" & f.Value(Of String)("print_job_id") & "/pdf/)")
            Next
        Else
            body.AppendLine(resultText.Replace("تعذر: ", "لم يُشغَّل هذه المرة: "))
        End If
        body.AppendLine()
        ' The message ends with the phrase the user can say to cancel, naming this schedule's
        ' title.
        body.Append("لإيقافه قل: «ألغِ التقرير المجدول «" & title & "»».")
        ' Delivery happens for failed runs too, so the user sees every scheduled attempt in the
        ' conversation and the bell.
        SilaAiBriefing.Deliver(connectionString, uno, "AiSchedule", "تقريرك المجدول: " & title, "افتح سيلا AI لتنزيل التقرير.", body.ToString())
        Return resultText
    End Function

    ''' <summary>سطر المحتوى الأول من رد الأداة بعد استبعاد ملخّص الملفات/الحالات.</summary>
    Private Shared Function FirstLine(text As String) As String
        ' Blank lines, REPORT_FILES summary lines and lines starting with "[" are skipped, and the
        ' first remaining trimmed line is used.
        Dim l As String = If(text, "").Split(New Char() {ChrW(10)}).Select(Function(x) x.Trim()).
            FirstOrDefault(Function(x) x <> "" AndAlso Not x.StartsWith("REPORT_FILES", StringComparison.Ordinal) AndAlso
                Not x.StartsWith("[", StringComparison.Ordinal))
        If l Is Nothing Then Return ""
        ' The headline needs a «...» quoted name. The row count is optional, so «Sales» 1,234 صف
        ' becomes "«Sales»: 1,234 صف في التقرير." and a line without a count yields "«Sales»."
        Dim m As Match = Regex.Match(l, "«([^»]+)»")
        Dim cnt As Match = Regex.Match(l, "([\d,]+) صف")
        ' With no quoted name the headline is empty, and RunOne then leaves it out of the message.
        If Not m.Success Then Return ""
        Return "«" & m.Groups(1).Value & "»" & If(cnt.Success, ": " & cnt.Groups(1).Value & " صف في التقرير.", ".")
    End Function

    ''' <summary>خزّن ملفات رد الأداة (PDF/Excel) كمهام طباعة لحساب المستخدم وأعد رقم المهمة
    ''' واسم الملف لكلٍّ منها.</summary>
    Private Shared Function StoreFiles(connectionString As String, userNo As Integer,
                                       result As SilaProcessResult) As JArray
        Dim arr As New JArray()
        ' A null result produces an empty array, so RunOne reports 0 files.
        If result Is Nothing Then Return arr
        Dim atts As New List(Of SilaTelegramDocumentAttachment)()
        If result.Documents IsNot Nothing Then atts.AddRange(result.Documents.Where(Function(d) d IsNot Nothing))
        ' The single DocumentPath field is added alongside the Documents list, so a result can
        ' contribute files through both.
        If Not String.IsNullOrWhiteSpace(result.DocumentPath) Then atts.Add(New SilaTelegramDocumentAttachment() With {.DocumentPath = result.DocumentPath, .DocumentFileName = If(result.DocumentFileName, "")})
        For Each att As SilaTelegramDocumentAttachment In atts
            Dim filePath As String = If(att.DocumentPath, "")
            ' Missing paths and files that no longer exist are skipped silently.
            If filePath = "" OrElse Not System.IO.File.Exists(filePath) Then Continue For
            ' Only PDF and XLSX files become print jobs; any other extension is ignored.
            Select Case System.IO.Path.GetExtension(filePath).ToLowerInvariant()
                Case ".pdf", ".xlsx"
                    Dim jid As Guid = Guid.NewGuid()
                    ' The attachment's own file name is preferred, with the file's on-disk name as
                    ' the fallback.
                    Dim nm As String = If(String.IsNullOrWhiteSpace(att.DocumentFileName), System.IO.Path.GetFileName(filePath), att.DocumentFileName)
                    Using cn As New SqlConnection(connectionString)
                        cn.Open()
                        ' The file bytes go into the Pdf column whatever their type. FileName and
                        ' Output are set only when that column exists, again through
                        ' sp_executesql, and Output is 'xlsx' for spreadsheets and NULL for PDFs.
                        VelratoStoreRepository.Exec(cn, Nothing,
                            "INSERT sila_web.PrintJob(JobID,UserNo,Kind,State,PaperName,Pdf,DoneUtc) VALUES(@id,@u,'assistant','done','A4',@p,SYSUTCDATETIME()); " &
                            "IF COL_LENGTH(N'sila_web.PrintJob',N'FileName') IS NOT NULL EXEC sys.sp_executesql N'UPDATE sila_web.PrintJob SET FileName=@f,Output=@o WHERE JobID=@id',N'@f nvarchar(200),@o varchar(10),@id uniqueidentifier',@f,@o,@id",
                            New Object() {"@id", jid, "@u", CLng(userNo), "@p", System.IO.File.ReadAllBytes(filePath),
                            "@f", SilaAgentText.Truncate(nm, 200), "@o", If(System.IO.Path.GetExtension(filePath).ToLowerInvariant() = ".xlsx", CObj("xlsx"), DBNull.Value)})
                    End Using
                    ' Each returned entry pairs the job id, in hyphenated D format, with the
                    ' display name that RunOne uses for the link.
                    arr.Add(New JObject() From {{"print_job_id", jid.ToString("D")}, {"file_name", nm}})
                    ' The source file is deleted once its bytes are in the database; a failed
                    ' delete is ignored so it does not fail the run.
                    Try
                        System.IO.File.Delete(filePath)
                    Catch
                        ' تنظيف مؤقت.
                    End Try
            End Select
        Next
        Return arr
    End Function

End Class
