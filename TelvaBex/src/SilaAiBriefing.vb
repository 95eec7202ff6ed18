' Builds a daily briefing from yesterday's figures and delivers it on a schedule or on demand. The
' agent tool calls Run, which either saves the per-user preference (off, or a time) or composes
' the briefing at once. A sweep calls RunDue on each tick; it reads every web-enabled user's
' preference and last-sent day, then calls DeliverFor for each user who is due. DeliverFor
' composes inside the user's authenticated context through InUserContext and Compose, records the
' day, and hands the text to Deliver. Deliver writes the assistant message and a bell reminder in
' one transaction.
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>Morning Briefing: every day, at the user's chosen local time, a
''' message composed deterministically from yesterday's real figures (sales vs
''' the same weekday of the previous four weeks, collections, pending vouchers,
''' overdue receivables and reorder signals) lands both as an assistant turn in
''' the user's conversation and as a bell notification. The tool turns it on/off
''' and sets the time.</summary>
Public NotInheritable Class SilaAiBriefing
    ''' <summary>
    ''' Deliver stores this value both as the message's ResultClassification and as the reminder's
    ''' SourceKind.
    ''' </summary>
    Public Const ReminderKind As String = "AiBriefing"
    Public Const ScheduleReminderKind As String = "AiSchedule"
    Public Const ReminderAction As String = "assistant"

    Friend Const PreferenceKey As String = "briefing"      ' On+Value("HH:mm") / Off
    Friend Const LastSentKey As String = "briefing_last"   ' yyyy-MM-dd, per-user idempotency

    ''' <summary>
    ''' Used when "on" arrives without a time, and by RunDue when a user has no saved preference row
    ''' at all.
    ''' </summary>
    Private Shared ReadOnly DefaultTime As TimeSpan = New TimeSpan(8, 0, 0)

    ''' <summary>
    ''' Shared members only, so the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>The tool the model drives: now (compose and show), on (+time),
    ''' off.</summary>
    Public Shared Function Tool() As SilaAgentTool
        ' Run is synchronous; the handler wraps its result in an already-completed task.
        Return New SilaAgentTool() With {.Name = "daily_briefing",
            .Description = "موجز الصباح: now = اعرضه الآن؛ on = فعّله كل يوم في الوقت time (HH:mm، الافتراضي 08:00)؛ off = أوقفه. يصل كل صباح رسالةً في هذه المحادثة وتنبيهًا في الجرس على سيلا ويب.",
            .Schema = SilaAgentText.ObjectSchema(New Newtonsoft.Json.Linq.JProperty() {
                SilaAgentText.Prop("action", "string", "now أو on أو off.", New String() {"now", "on", "off"}),
                SilaAgentText.Prop("time", "string", "وقت الموجز HH:mm (مع on).", Nothing)}, New String() {"action"}),
            .Handler = Function(ctx, args) Task.FromResult(Run(ctx, args))}
    End Function

    Private Shared Function Run(ctx As SilaAgentToolContext, args As Newtonsoft.Json.Linq.JObject) As SilaAgentToolResult
        ' Matching ignores case, so "OFF" turns the briefing off. "now", an empty action and any
        ' unknown value all reach Case Else and compose immediately.
        Select Case SilaAgentText.Str(args, "action").ToLowerInvariant()
            Case "off"
                ' SavePreference returning False is reported as a failure instead of claiming the
                ' setting took effect.
                If Not SilaAgentConversationStore.SavePreference(ctx.Session.UserNo, PreferenceKey, "off") Then _
                    Return SilaAgentToolResult.Fail("تعذر الحفظ (الذاكرة الدائمة غير مثبتة).")
                Return SilaAgentToolResult.Text("أُوقف موجز الصباح لهذا المستخدم.", 0)
            Case "on"
                Dim time As TimeSpan = DefaultTime
                Dim raw As String = SilaAgentText.Str(args, "time").Trim()
                ' An empty time keeps the 08:00 default. A time that does not parse fails before
                ' anything is saved, so the previous preference stays.
                If raw <> "" AndAlso Not TryTime(raw, time) Then
                    Return SilaAgentToolResult.Fail("الوقت يُكتب HH:mm مثل 07:30.")
                End If
                ' The stored value is normalised. For example, "7" parses through "%H" to 07:00
                ' and is saved as "07:00", which is the form RunDue parses back with TryTime.
                If Not SilaAgentConversationStore.SavePreference(ctx.Session.UserNo, PreferenceKey, FormatTime(time)) Then _
                    Return SilaAgentToolResult.Fail("تعذر الحفظ (الذاكرة الدائمة غير مثبتة).")
                Return SilaAgentToolResult.Text("فُعّل موجز الصباح كل يوم الساعة " & FormatTime(time) & " على سيلا ويب (رسالة هنا وتنبيه في الجرس)، ما دام «خدمة سيلا» أو الجهاز الرئيسي يعمل.", 0)
            Case Else
                Dim content As String = Compose(ctx)
                Dim cm0 As SilaAgentCommitments = SilaAgentCommitments.Current
                ' The composed text passes through the current commitments object only when one
                ' exists; otherwise it is used unchanged.
                If cm0 IsNot Nothing Then content = cm0.TakeSuggestions(content)
                Dim briefing As SilaProcessResult = SilaProcessResult.CreateSuccess(content, "", 1, "silaai_briefing",
                                                                                    "", "", "", "application/pdf")
                ' The briefing goes back as the user-facing result. The model receives only a
                ' short note that it was shown as is.
                Return New SilaAgentToolResult() With {.Succeeded = True, .StopLoop = True, .UserFacing = briefing, .RowCount = 1,
                    .TextForModel = "[عُرض موجز الصباح على المستخدم كما هو.]"}
        End Select
    End Function

    ''' <summary>Composes today's briefing deterministically from the existing
    ''' tools' own figures (never invents a number). Every section is gated by
    ''' the tools available to the user, so the briefing only speaks to what the
    ''' user is entitled to.</summary>
    Friend Shared Function Compose(ctx As SilaAgentToolContext) As String
        ' Sections are gated on tool names, not on raw permissions. The set ignores case, so a
        ' tool name in any casing still enables its section.
        Dim tools As List(Of SilaAgentTool) = SilaAiTools.ForContext(ctx)
        Dim allowed As New HashSet(Of String)(tools.Select(Function(t) t.Name), StringComparer.OrdinalIgnoreCase)

        Dim sb As New System.Text.StringBuilder()
        Dim suggestions As New List(Of String)()
        ' Yesterday and today come from the server's local clock, not the user's.
        Dim yesterday As Date = Date.Today.AddDays(-1)
        sb.AppendLine("**موجز الصباح — " & Date.Today.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & "**")

        ' (a) Yesterday's figures, the same weekday of the previous four weeks
        ' for the average, and the last 30 days for pending vouchers.
        If allowed.Contains("business_pulse") Then
            Try
                ' Entry 0 is yesterday alone. Entries 1–4 are the same weekday one to four weeks
                ' earlier: if today is Wednesday, they are the four preceding Tuesdays. Entry 5
                ' runs from 30 days ago through today.
                Dim froms As Date() = New Date() {yesterday, yesterday.AddDays(-7), yesterday.AddDays(-14), yesterday.AddDays(-21), yesterday.AddDays(-28), Date.Today.AddDays(-30)}
                Dim tos As Date() = New Date() {yesterday, yesterday.AddDays(-7), yesterday.AddDays(-14), yesterday.AddDays(-21), yesterday.AddDays(-28), Date.Today}
                Dim figures As SilaAiTools.PulseFigures() = SilaAiTools.ReadPulseBatch(ctx, froms, tos)
                Dim b As SilaAiTools.PulseFigures = figures(0)
                Dim total As Decimal = 0D
                For n As Integer = 1 To 4
                    total += figures(n).NetSales
                Next
                ' Example: prior sales of 100, 120, 80 and 100 total 400, giving an average of
                ' 100.000.
                Dim avg As Decimal = Math.Round(total / 4D, 3)
                Dim dev As String = ""
                ' With a zero or negative average no percentage is shown, which also avoids
                ' dividing by zero.
                If avg > 0D Then
                    ' With yesterday at 130 and an average of 100, dpct is 30 and the line reads
                    ' "(+30٪)". Beyond ±300 a worded phrase replaces the number.
                    Dim dpct As Decimal = Math.Round((b.NetSales - avg) / avg * 100D, 0)
                    dev = If(Math.Abs(dpct) <= 300D,
                        " (" & If(dpct >= 0D, "+", "−") & Math.Abs(dpct).ToString(CultureInfo.InvariantCulture) & "٪)",
                        If(dpct > 0D, " (أعلى بكثير من المعتاد)", " (أقل بكثير من المعتاد)"))
                End If
                sb.AppendLine("- مبيعات أمس: " & SilaAiTools.Money(b.NetSales) & " (عدد الفواتير " & b.Invoices.ToString(CultureInfo.InvariantCulture) & ") — متوسط اليوم نفسه في الأسابيع الأربعة الماضية " & SilaAiTools.Money(avg) & dev)
                ' Collections and payments are reported separately.
                sb.AppendLine("- تحصيل أمس: " & SilaAiTools.Money(b.Collections) & "، ومدفوعات: " & SilaAiTools.Money(b.Payments))
                ' Vouchers saved but never approved over the last 30 days.
                Dim b30 As SilaAiTools.PulseFigures = figures(5)
                ' Only entry 5, the 30-day range, supplies the pending count. The line is omitted
                ' when nothing is pending.
                If b30.PendingSales > 0 Then _
                    sb.AppendLine("- فواتير بيع معلّقة غير معتمدة (آخر 30 يومًا): " & b30.PendingSales.ToString(CultureInfo.InvariantCulture) & " بقيمة " & SilaAiTools.Money(b30.PendingSalesAmount))
                ' Added only when the whole section succeeded; on failure the catch below skips
                ' it.
                suggestions.Add("قارن مبيعات هذا الأسبوع بالماضي")
            Catch
                sb.AppendLine("- تعذر حساب أرقام المبيعات الآن.")
            End Try
        End If

        ' (b) Collection campaign: customers owing 30 days or more — the same
        ' receivable population the campaign tool uses.
        If allowed.Contains("collection_campaign") OrElse
           SilaAiAccess.CanListed(ctx.Session, "accounting.accountmovement.access") Then
            Try
                ' The same 30-day threshold as the campaign tool is used, so both report the same
                ' customers.
                Dim candidates As List(Of Newtonsoft.Json.Linq.JObject) = SilaAiCollection.Overdue(ctx, 30, 0D, 500, Nothing)
                If candidates.Count > 0 Then
                    sb.AppendLine("- استحقاق حسابات العملاء بعمر قيود 30 يومًا (العملة الأساسية): المعروض " & candidates.Count.ToString(CultureInfo.InvariantCulture) &
                                  " بمجموع " & SilaAiTools.Money(candidates.Sum(Function(r) r.Value(Of Decimal)("amount"))) &
                                  " — أكبرهم: " & String.Join("، ", candidates.Take(3).Select(Function(r) "«" & r.Value(Of String)("name") & "» " & SilaAiTools.Money(r.Value(Of Decimal)("amount")))))
                    If allowed.Contains("collection_campaign") Then suggestions.Add("جهّز حملة تحصيل للمتأخرين 30 يومًا")
                Else
                    sb.AppendLine("- لا استحقاق حسابات عملاء وفق عمر القيود 30 يومًا في النطاق المسموح.")
                End If
            Catch
                sb.AppendLine("- تعذر حساب المتأخرين الآن.")
            End Try
        End If

        ' (c) Reorder signals (qty at or below the reorder level).
        If allowed.Contains("reorder_suggestion") Then
            Try
                ' Quantities are summed across the stores allowed by StockScope. An item with no
                ' store rows counts as quantity 0. Only items that are not deleted, have a
                ' positive reorder level and whose ItemType is not '1' or '4' are counted.
                Dim below As Integer = Convert.ToInt32(SilaSqlExecutor.ExecuteLookup(
                    "SELECT COUNT(*) N FROM dbo.TblItem i OUTER APPLY (SELECT SUM(StoreMelsavel) Qty FROM dbo.TblStoreItem s WHERE s.ItemID=i.ItemID" & SilaAiFinancialReadPolicy.StockScope(ctx, "s.StoreID", 0L) & ") b " &
                    "WHERE ISNULL(i.Del,0)=0 AND ISNULL(i.ItemType,N'') NOT IN(N'1',N'4') AND ISNULL(i.ItemMelsavelLow,0)>0 AND ISNULL(b.Qty,0)<=i.ItemMelsavelLow", New SqlParameter() {}, Nothing).Rows(0)("N"), CultureInfo.InvariantCulture)
                If below > 0 Then
                    sb.AppendLine("- أصناف وصلت حد الطلب أو أقل: " & below.ToString(CultureInfo.InvariantCulture))
                    suggestions.Add("ماذا أطلب من الموردين؟")
                End If
            Catch
            End Try
        End If

        ' This suggestion adds no body line, so it does not affect the empty-briefing check below.
        If allowed.Contains("audit") Then suggestions.Add("دقّق حسابات هذا الشهر")
        ' A briefing with nothing but the header says so instead of staying empty.
        If sb.ToString().Split(ChrW(10)).Length <= 2 Then _
            sb.AppendLine("لا أرقام متاحة لك في الموجز بصلاحياتك الحالية.")
        sb.AppendLine()
        sb.AppendLine("لإيقافه أو تغيير وقته قل: «أوقف موجز الصباح» أو «اجعل الموجز الساعة 7».")
        ' At most four suggestions are emitted, inside the [[...]] marker that DeliverFor strips
        ' with a regex.
        If suggestions.Count > 0 Then sb.Append("[[اقتراحات: " & String.Join(" | ", suggestions.Take(4)) & "]]")
        ' Trim removes the trailing newline left by AppendLine.
        Return sb.ToString().Trim()
    End Function

    ''' <summary>One sweep tick: delivers the briefing to every enabled, eligible
    ''' user whose time has come and who has not yet received it today. Returns
    ''' how many were delivered.</summary>
    Public Shared Function RunDue(connectionString As String) As Integer
        ' Returns 0 without querying users when either the conversation store or the reminder
        ' schema is not ready.
        If Not SilaAgentConversationStore.IsReady() OrElse Not ReminderReady(connectionString) Then Return 0

        ' If sila_web.UserAccess does not exist, the typed empty SELECT still yields the UserNo,
        ' Pref and LastSent columns, so the loop runs zero times instead of failing on missing
        ' columns.
        Dim cand As DataTable = SilaSqlExecutor.ExecuteLookup(
            "IF OBJECT_ID(N'sila_web.UserAccess',N'U') IS NULL " &
            "SELECT CONVERT(int,0) UserNo, N'' Pref, N'' LastSent WHERE 1=0 ELSE " &
            "SELECT CONVERT(int,a.UserNo) UserNo, ISNULL(p.PrefValue,N'') Pref, ISNULL(l.PrefValue,N'') LastSent " &
            "FROM sila_web.UserAccess a JOIN dbo.TblUser u ON u.UserNo=a.UserNo " &
            "LEFT JOIN dbo.TblTelegramUserPreference p ON p.UserNo=a.UserNo AND p.PrefKey=N'" & PreferenceKey & "' AND ISNULL(p.Del,0)=0 " &
            "LEFT JOIN dbo.TblTelegramUserPreference l ON l.UserNo=a.UserNo AND l.PrefKey=N'" & LastSentKey & "' AND ISNULL(l.Del,0)=0 " &
            "WHERE a.WebEnabled=1 AND a.UserNo>0", New SqlParameter() {}, Nothing)
        Dim today As String = Date.Today.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        Dim delivered As Integer = 0
        For Each row As DataRow In cand.Rows
            Dim userNo As Integer = Convert.ToInt32(row("UserNo"), CultureInfo.InvariantCulture)
            Dim pref As String = Convert.ToString(row("Pref"), CultureInfo.InvariantCulture).Trim()
            ' Compared with the same yyyy-MM-dd string that DeliverFor writes. A user already
            ' attempted today is skipped, whether or not anything was delivered.
            If Convert.ToString(row("LastSent"), CultureInfo.InvariantCulture) = today Then Continue For  ' once a day
            If pref.Equals("off", StringComparison.OrdinalIgnoreCase) Then Continue For
            Dim at As TimeSpan = DefaultTime
            ' A stored preference that does not parse skips the user entirely; it does not fall
            ' back to 08:00.
            If pref <> "" AndAlso Not TryTime(pref, at) Then Continue For
            ' With a preference of "07:30", a tick at 07:29 skips and the first tick at 07:30 or
            ' later delivers.
            If DateTime.Now.TimeOfDay < at Then Continue For  ' not yet the user's morning
            Try
                ' explicit is True only when the user saved a time. Users with no preference row
                ' are still briefed at 08:00, but only if they hold the trial-balance permission.
                If DeliverFor(connectionString, userNo, pref <> "") Then delivered += 1
            Catch ex As Exception
                ' If an exception escapes before DeliverFor saves the day marker, LastSent stays
                ' unchanged and the user is tried again on the next sweep.
                SilaAiRuntimeLogger.WriteRuntimeEvent("SILAAI_BRIEFING_FAILED", "", New Dictionary(Of String, Object)() From {{"user", userNo}, {"exception", ex.GetType().Name}})
            End Try
        Next
        Return delivered
    End Function

    ''' <summary>Composes the briefing and delivers it for one user. A briefing
    ''' that was not explicitly requested needs the trial-balance permission.
    ''' The last-sent day marker advances on every attempt, even an empty
    ''' compose, so the scheduled path never re-tries every minute for a user
    ''' with nothing to report.</summary>
    Public Shared Function DeliverFor(connectionString As String, userNo As Integer, explicit As Boolean) As Boolean
        Dim content As String = ""
        ' content is set from inside the lambda. It stays empty when the permission check returns
        ' False or when InUserContext refuses before running the work.
        Dim composed As Boolean = InUserContext(userNo,
            Function(ctx)
                If Not explicit AndAlso Not SilaAiAccess.Can(ctx.Session, "accounting.trialbalance") Then Return False
                ' The suggestion marker is removed, so the delivered message and notification
                ' carry only the briefing text.
                content = System.Text.RegularExpressions.Regex.Replace(Compose(ctx), "\[\[اقتراحات:[^\]]*\]\]", "").Trim()
                Return True
            End Function)
        SilaAgentConversationStore.SavePreference(userNo, LastSentKey, Date.Today.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
        If Not composed OrElse content = "" Then Return False
        ' Deliver's returned message id is not needed here and is discarded.
        Deliver(connectionString, userNo, ReminderKind, "موجز الصباح جاهز", "افتح سيلا AI لقراءة موجز اليوم.", content)
        Return True
    End Function

    ''' <summary>Runs the work inside an authenticated web context for the user.
    ''' Returns False when the user is no longer allowed, no session could be
    ''' opened or the resource use is not authorized.</summary>
    Public Shared Function InUserContext(userNo As Integer,
                                         work As Func(Of SilaAgentToolContext, Boolean)) As Boolean
        ' The checks run in order: web access, session, then resource budget. The work runs only
        ' after all three pass.
        If Not SilaTelegramAccessGuard.StillAllowedForWeb(userNo) Then Return False
        Dim chatId As Long = VelratoAiChannelPolicy.ChatIdForWebUser(userNo)
        Dim log As SilaAiLogContext = SilaAiRuntimeLogger.CreateContext(chatId, "", "web_service", "")
        Dim licenseWork As SilaLicenseWork = SilaActivationRuntime.CaptureLicenseWork()
        Dim session As SilaTelegramAuthSession = SilaTelegramAuthService.OpenTrustedWebSession(chatId, userNo, licenseWork, log)
        If session Is Nothing Then Return False
        Dim resource As New SilaAiResourceUse(chatId, session, licenseWork, True)
        ' Pre-paid like every delivery path — never compose (a SQL read) for a
        ' user over budget.
        If Not SilaAiOrchestrator.AuthorizeResourceUse(chatId, resource, False) Then Return False
        ' Blocks on the async wrapper and returns whatever the work function returned.
        Return SilaTelegramAuthService.RunWithAuthenticatedContextAsync(chatId, log,
            Function() Task.FromResult(work(New SilaAgentToolContext() With {.ChatId = chatId, .Session = session, .LogContext = log, .ResourceUse = resource, .UserText = ""}))).GetAwaiter().GetResult()
    End Function

    ''' <summary>Writes reminder+message in one transaction and returns the
    ''' assistant TblTelegramMessage.ID (the reminder's SourceID).</summary>
    Friend Shared Function Deliver(connectionString As String, userNo As Integer, kind As String, title As String, alert As String, text As String) As Long
        Dim chatId As Long = VelratoAiChannelPolicy.ChatIdForWebUser(userNo)
        ' "notice-" plus 32 hex digits makes 39 characters, within the 64-character @req
        ' parameter. The same value is written as the message RequestId and as the reminder
        ' SourceStamp.
        Dim requestId As String = "notice-" & Guid.NewGuid().ToString("N")

        Using con As New SqlConnection(connectionString)
            con.Open()
            ' If ExecuteScalar throws, disposing the uncommitted transaction rolls it back. The
            ' message and reminder are therefore written together or not at all.
            Using tx As SqlTransaction = con.BeginTransaction()
                ' UPDLOCK holds the chosen conversation row until commit. A new open conversation
                ' is created only when none exists. The reminder's FireAt is GETDATE() with
                ' LeadMinutes 0, so it is due immediately.
                Using cmd As New SqlCommand(
                    "DECLARE @conv bigint=(SELECT TOP(1) ConversationID FROM dbo.TblTelegramConversation WITH(UPDLOCK) WHERE ChatId=@chat AND UserNo=@user AND Status=N'open' AND ISNULL(Del,0)=0 ORDER BY ConversationID DESC);
IF @conv IS NULL
BEGIN
 DECLARE @ids TABLE(ID bigint);
 INSERT dbo.TblTelegramConversation(ChatId,TelegramUserId,UserNo,StartedAt,LastMessageAt,Status,RollingSummary,SummaryUpToMessageID,TurnCount,SaveUser,SaveDate,SaveTime,Del)
 OUTPUT INSERTED.ConversationID INTO @ids VALUES(@chat,@chat,@user,GETDATE(),GETDATE(),N'open',N'',0,0,@user,CAST(GETDATE() AS date),CAST(GETDATE() AS time),0);
 SELECT @conv=ID FROM @ids;
END
DECLARE @msg TABLE(ID bigint);
INSERT dbo.TblTelegramMessage(ConversationID,Role,Content,ToolName,ToolArgsJson,RequestId,InputTokens,OutputTokens,CostUsd,LatencyMs,ResultClassification,SaveUser,SaveDate,SaveTime,Del)
OUTPUT INSERTED.MessageID INTO @msg VALUES(@conv,N'assistant',@text,N'',N'',@req,0,0,0,0,@kind,@user,CAST(GETDATE() AS date),CAST(GETDATE() AS time),0);
UPDATE dbo.TblTelegramConversation SET LastMessageAt=GETDATE() WHERE ConversationID=@conv;
DECLARE @id bigint=(SELECT ID FROM @msg);
INSERT dbo.TblReminder(SourceKind,SourceSheetID,SourceID,TargetUserNo,EventAt,LeadMinutes,FireAt,Title,AlertText,ActionType,State,SourceStamp,SaveUser,SaveDate,SaveTime,Del)
VALUES(@kind,0,@id,@user,GETDATE(),0,GETDATE(),@title,@alert,N'assistant',0,@req,0,CONVERT(date,GETDATE()),CONVERT(time(0),GETDATE()),0);
SELECT @id;", con, tx)
                    cmd.Parameters.Add("@chat", SqlDbType.BigInt).Value = chatId
                    cmd.Parameters.Add("@user", SqlDbType.Int).Value = userNo
                    cmd.Parameters.Add("@text", SqlDbType.NVarChar, -1).Value = text
                    cmd.Parameters.Add("@req", SqlDbType.NVarChar, 64).Value = requestId
                    cmd.Parameters.Add("@kind", SqlDbType.NVarChar, 30).Value = kind
                    ' Truncated to match the 200-character parameter size declared on the same
                    ' line.
                    cmd.Parameters.Add("@title", SqlDbType.NVarChar, 200).Value = SilaAgentText.Truncate(title, 200)
                    cmd.Parameters.Add("@alert", SqlDbType.NVarChar, -1).Value = alert
                    Dim messageId As Long = Convert.ToInt64(cmd.ExecuteScalar(), CultureInfo.InvariantCulture)
                    tx.Commit()
                    Return messageId
                End Using
            End Using
        End Using
    End Function

    ''' <summary>Reads an assistant turn only if it belongs to the recipient's own
    ''' conversation, inside the caller's transaction, so a guessed message id
    ''' can never match a foreign user's row.</summary>
    Friend Shared Function ReadAuthorized(con As SqlConnection, tx As SqlTransaction, messageId As Long, recipient As Long) As DataRow
        ' Non-positive ids return Nothing before any query runs.
        If messageId <= 0 OrElse recipient <= 0 Then Return Nothing
        Dim ownerRows As New DataTable()
        Using cmd As New SqlCommand(
            "SELECT m.MessageID,m.ConversationID,m.RequestId " &
            "FROM dbo.TblTelegramMessage m WITH(HOLDLOCK) JOIN dbo.TblTelegramConversation v WITH(HOLDLOCK) ON v.ConversationID=m.ConversationID " &
            "WHERE m.MessageID=@id AND m.Role=N'assistant' AND ISNULL(m.Del,0)=0 AND v.ChatId=@chat AND v.UserNo=@user", con, tx)
            Using adapter As New SqlDataAdapter(cmd)
                cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = messageId
                cmd.Parameters.Add("@chat", SqlDbType.BigInt).Value = VelratoAiChannelPolicy.ChatIdForWebUser(CInt(recipient))
                cmd.Parameters.Add("@user", SqlDbType.Int).Value = CInt(recipient)
                adapter.Fill(ownerRows)
            End Using
        End Using
        ' Anything other than exactly one row is treated as not authorised.
        Return If(ownerRows.Rows.Count = 1, ownerRows.Rows(0), Nothing)
    End Function

    ''' <summary>
    ''' Opens its own short-lived connection just for the schema check.
    ''' </summary>
    Private Shared Function ReminderReady(connectionString As String) As Boolean
        Using con As New SqlConnection(connectionString)
            con.Open()
            Return SilaReminderService.SchemaReady(con)
        End Using
    End Function

    ''' <summary>
    ''' Accepts "7:30", "07:30" and a bare hour such as "7", which becomes 07:00. "7:5" and "24:00"
    ''' fail. On failure, value is left as the caller set it.
    ''' </summary>
    Friend Shared Function TryTime(text As String, ByRef value As TimeSpan) As Boolean
        Dim parsed As Date
        If Date.TryParseExact(text.Trim(), New String() {"H:mm", "HH:mm", "%H"}, CultureInfo.InvariantCulture, DateTimeStyles.None, parsed) Then
            value = parsed.TimeOfDay
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Seconds are dropped and both parts are zero-padded: 7 hours 5 minutes becomes "07:05".
    ''' </summary>
    Friend Shared Function FormatTime(value As TimeSpan) As String
        Return value.Hours.ToString("00", CultureInfo.InvariantCulture) & ":" &
               value.Minutes.ToString("00", CultureInfo.InvariantCulture)
    End Function

End Class
