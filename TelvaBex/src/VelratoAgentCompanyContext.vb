' Builds a short Arabic list of facts about the company, base currency, enabled modules and the
' user's group sheets, plus a note about a pending operation left by an earlier request. Lines
' caches its text per connection string and group number for 10 minutes under a shared lock. Each
' fact is read inside its own Try, so a failed read drops only that line. PendingDescription reads
' the latest pending plan for a chat and turns its entity type into a label for what input is
' still expected.
Option Strict On
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Linq
Imports System.Text

''' <summary>
''' جلب سياق الشركة والمجموعة والمستخدم لنشرهما في كلمة Main System Prompt مرة واحدة.
''' النتيجة سطور حقائق مقتضبة. إن فشلت قراءة سطر، يعود إلى تخطيه دون مقاطعة.
''' كاش محلي 10 دقائق لتفادي إعادة البناء في كل مناوبة.
''' </summary>
Public NotInheritable Class VelratoAgentCompanyContext

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Guards _cache, which is shared by all callers of Lines.
    ''' </summary>
    Private Shared ReadOnly _syncRoot As New Object()
    ''' <summary>
    ''' Maps a cache key to the UTC time an entry was built and the text that was built.
    ''' </summary>
    Private Shared ReadOnly _cache As New Dictionary(Of String, Tuple(Of DateTime, String))(StringComparer.Ordinal)

    Public Shared Function Lines(session As SilaTelegramAuthSession) As String
        ' Stays "" if reading the connection string throws; both database lookups below are then
        ' skipped.
        Dim conn As String = ""
        Try
            conn = SilaSqlExecutor.GetConnectionString()
        Catch
        End Try
        ' For example, connection "X" and GroupNo 3 give the key "X|3". A null session uses "0" as
        ' its group part.
        Dim cacheKey As String = (If(conn, "")) & "|" & If(session IsNot Nothing, session.GroupNo.ToString(CultureInfo.InvariantCulture), "0")
        SyncLock _syncRoot
            Dim e As Tuple(Of DateTime, String) = Nothing
            If _cache.TryGetValue(cacheKey, e) Then
                ' A fresh entry is returned at once. A stale one falls through and is overwritten
                ' when the text is rebuilt.
                If (DateTime.UtcNow - e.Item1).TotalMinutes < 10 Then Return e.Item2
            End If
        End SyncLock

        Dim sb As New StringBuilder()
        ' The lock is released while the text is built, so two callers can rebuild at the same
        ' time; the later write wins.
        Try
            Dim cn As String = Convert.ToString(SysCompanyName, CultureInfo.InvariantCulture).Trim()
            If cn <> "" Then sb.AppendLine("- الشركة: " & cn)
        Catch
        End Try

        Dim currName As String = ""
        Try
            currName = Convert.ToString(SysCurrName, CultureInfo.InvariantCulture).Trim()
            ' The database is queried only when the settings value is blank, ProgDr is set and a
            ' connection string is known.
            If currName = "" AndAlso ProgDr IsNot Nothing AndAlso conn <> "" Then
                Using cn = New SqlConnection(conn)
                    cn.Open()
                    Using cmd = New SqlCommand("SELECT TOP 1 CurrName FROM dbo.TblCurrency WHERE CurrID=@c", cn)
                        cmd.Parameters.AddWithValue("@c", ProgDr("CurrID"))
                        ' If no row is found, ExecuteScalar returns Nothing and Convert.ToString
                        ' turns it into "", so no currency line is added.
                        currName = Convert.ToString(cmd.ExecuteScalar(), CultureInfo.InvariantCulture).Trim()
                    End Using
                End Using
            End If
        Catch
        End Try
        If currName <> "" Then sb.AppendLine("- العملة الأساسية: " & currName)

        ' Each module check runs through SafeBool, so one failing check does not stop the others.
        ' Module names are listed in this fixed order.
        Dim mods As New List(Of String)()
        If SilaAgentCoreTools.SafeBool(Function() VelratoProjectSettings.IsEnabled()) Then mods.Add("المشاريع")
        If SilaAgentCoreTools.SafeBool(Function() VelratoBranchSettings.IsEnabled()) Then mods.Add("الفروع")
        If SilaAgentCoreTools.SafeBool(Function() SilaSubLedgerSettings.IsEnabled()) Then mods.Add("الحسابات التحليلية")
        If SilaAgentCoreTools.SafeBool(Function() SilaCostCenterSettings.IsEnabled()) Then mods.Add("مراكز التكلفة")
        If SilaAgentCoreTools.SafeBool(Function() VelratoModuleAccessService.ScopeAvailable("Shifts")) Then mods.Add("الورديات")
        If SilaAgentCoreTools.SafeBool(Function() VelratoModuleAccessService.ScopeAvailable("Payroll")) Then mods.Add("المرتبات")
        If SilaAgentCoreTools.SafeBool(Function() VelratoModuleAccessService.ScopeAvailable("FixedAssets")) Then mods.Add("الأصول الثابتة")
        If SilaAgentCoreTools.SafeBool(Function() VelratoModuleAccessService.ScopeAvailable("WorkOrders")) Then mods.Add("أوامر العمل")
        If mods.Count > 0 Then sb.AppendLine("- الأنظمة المفعلة: " & String.Join("، ", mods.ToArray()))

        If session IsNot Nothing AndAlso conn <> "" Then
            Try
                Dim sheets = New List(Of String)()
                Using cn = New SqlConnection(conn)
                    cn.Open()
                    ' Takes at most 12 sheets linked to the user's group, ordered by SheetID.
                    Using cmd = New SqlCommand("SELECT TOP 12 s.SheetName FROM dbo.TblSheet s JOIN dbo.TblGroupAndSheet g ON g.SheetID=s.SheetID WHERE g.GroupNo=@g ORDER BY s.SheetID", cn)
                        cmd.Parameters.AddWithValue("@g", session.GroupNo)
                        Using r = cmd.ExecuteReader()
                            While r.Read()
                                Dim snm As String = Convert.ToString(r(0), CultureInfo.InvariantCulture).Trim()
                                If snm <> "" Then sheets.Add(snm)
                            End While
                        End Using
                    End Using
                End Using
                ' The line is appended only after the reader finishes, so an error while reading
                ' drops every sheet.
                If sheets.Count > 0 Then sb.AppendLine("- دفاتر المستخدم: " & String.Join("، ", sheets.ToArray()))
            Catch
            End Try
        End If

        ' Trim removes the final newline. If nothing was found, an empty string is cached.
        Dim result As String = sb.ToString().Trim()
        SyncLock _syncRoot
            _cache(cacheKey) = Tuple.Create(DateTime.UtcNow, result)
        End SyncLock
        Return result
    End Function

    ''' <summary>
    ''' وصف الإجراء المعلّق من الدورة السابقة (مسجل في البوت) إن وُجد، لإبلاغ الوسيط الجديد عنه.
    ''' نص مقتضب: عنوان المهمة + ماذا تنتظره (اختيار، مبلغ، حساب…). فارغ إذا لا معلّق.
    ''' </summary>
    Public Shared Function PendingDescription(chatId As Long) As String
        Dim pend As SilaPendingPlanSession = Nothing
        Dim k As String = ""
        Try
            ' Returns "" when there is no pending plan, when the plan is Nothing, or when the
            ' lookup throws.
            If Not SilaAiSessionStore.TryGetLatestPendingPlanByChat(chatId, pend, k) OrElse pend Is Nothing Then Return ""
        Catch
            Return ""
        End Try

        Dim raw As String = (If(pend.PendingEntityType, "")).ToLowerInvariant()
        Dim label As String = "اختيار أو معلومة"
        ' The first matching substring wins, so the order of these checks matters. For example,
        ' "confirm_amount" gets the confirm label, not the amount label.
        If raw.Contains("confirm") Then
            label = "ضغط زر التأكيد أو الإلغاء"
        ElseIf raw.Contains("edit") Then
            label = "نص التعديل (مثل: القيمة 5000، البيان دفعة)"
        ElseIf raw.Contains("amount") Then
            label = "المبلغ"
        ElseIf raw.Contains("account") Then
            label = "اسم الحساب"
        ElseIf raw.Contains("sheet") Then
            label = "الدفتر"
        ElseIf raw.Contains("currency") Then
            label = "العملة"
        ElseIf raw.Contains("cost") Then
            label = "مركز التكلفة"
        ElseIf raw.Contains("item") Then
            label = "الصنف"
        End If

        Dim sb As New System.Text.StringBuilder()
        ' The user's original text is truncated to 160 characters.
        sb.Append("- عملية معلّقة من طلب سابق «" & SilaAgentText.Truncate(If(pend.UserText, ""), 160) & "» تنتظر: " & label & ".")
        If pend.Options IsNot Nothing AndAlso pend.Options.Count > 0 Then
            ' Lists up to 6 non-null options; an option whose label is Nothing contributes an
            ' empty entry.
            sb.Append(" الخيارات المعروضة: " & String.Join("، ", pend.Options.Where(Function(o) o IsNot Nothing).Take(6).Select(Function(o) If(o.Label, "")).ToArray()) & ".")
        End If
        ' Tells the agent to call resume_pending when the user is answering, and to ignore the
        ' pending operation when the message is a new request.
        sb.Append(" إن كانت رسالة المستخدم جوابًا عليها فاستدعِ resume_pending{answer} بنص جوابه؛ وإن كانت طلبًا جديدًا فتجاهلها.")
        Return sb.ToString()
    End Function

End Class
