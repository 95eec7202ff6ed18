' Builds three agent tools that answer operational questions: an alert summary, a list of shifts
' and a log of user actions. Create returns them as SilaAgentTool objects. Each Handler calls one
' private query method synchronously and wraps its result in a completed Task. Each method reads
' its arguments from a JObject, defaults or clamps them, then either filters a loaded DataTable or
' builds a parameterized SQL WHERE clause, and renders the rows as text through
' SilaAgentText.TableForModel. The shift and activity tools call TableExists in their IsAvailable
' checks, so they are offered only when their tables exist.
Imports System.Globalization
Imports System.Text
Imports Newtonsoft.Json.Linq
Imports System.Data.SqlClient

''' <summary>
''' أدوات التشغيلية: مركز التنبيهات، الورديات، سجل حركات المستخدمين — operational agent tools.
''' </summary>
Public NotInheritable Class SilaAgentOperationsTools

    ''' <summary>
    ''' The private constructor keeps the class from being instantiated, since every member is
    ''' Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' A new list is built on each call, so each caller gets fresh tool objects and delegates.
    ''' </summary>
    Public Shared Function Create() As List(Of SilaAgentTool)
        Dim tools As New List(Of SilaAgentTool)

        ' This tool sets no AnyPermission or IsAvailable; the per-domain visibility check happens
        ' inside Alerts through CanShowDomain instead.
        tools.Add(New SilaAgentTool With {
            .Name = "alerts",
            .Description = "مركز تنبيهات سيلا: فواتير معلقة أو محذوفة، فواتير مستحقة على العملاء وللموردين، إيصالات وقيود معلقة، جودة البيانات، أصناف بالسالب أو قاربت الانتهاء، أوامر عمل متأخرة، ورديات وغرف. يحترم صلاحيات المستخدم في كل مجال. استعملها لأسئلة «ما تنبيهات اليوم؟» أو «ماذا يحتاج انتباهي؟» أو «من استحقت فواتيره هذا الأسبوع؟».",
            .Schema = SilaAgentText.ObjectSchema(New JProperty() {
                SilaAgentText.Prop("days_ahead", "integer", "عدد الأيام القادمة لإدراج الاستحقاقات (افتراضي 0 = اليوم).", Nothing),
                SilaAgentText.Prop("days_back", "integer", "عدد الأيام السابقة للمستندات المعلقة (افتراضي 30).", Nothing),
                SilaAgentText.Prop("domain", "string", "مجال واحد (اختياري): System, Documents, Reminders, Receivables, Payables, DataQuality, Inventory, WorkOrders, Shifts, Rooms.", Nothing)
            }, New String() {}),
            .Handler = Function(ctx, args) Task.FromResult(Alerts(ctx, args))
        })

        ' Either of the two permissions is enough, and the tool is offered only when the Shifts
        ' scope is available and TblUserShift exists; that combined check runs through SafeBool.
        tools.Add(New SilaAgentTool With {
            .Name = "shifts",
            .Description = "الورديات: الوردية المفتوحة للمستخدم أو أرشيف الورديات لفترة (الخزينة، الافتتاح، المتوقع والفعلي والفرق، الأعضاء، الحالة).",
            .Schema = SilaAgentText.ObjectSchema(
                (New List(Of JProperty) From {
                    SilaAgentText.Prop("mode", "string", "open الورديات المفتوحة الآن، archive أرشيف الفترة.", New String() {"open", "archive"}),
                    SilaAgentText.Prop("user", "string", "اسم المستخدم لتصفية الورديات (اختياري).", Nothing)
                }).Concat(SilaAgentText.PeriodProps()), New String() {}),
            .AnyPermission = {"BarShiftAnalysis", "BarShiftArchive"},
            .IsAvailable = Function(ctx) SilaAgentCoreTools.SafeBool(Function() VelratoModuleAccessService.ScopeAvailable("Shifts") AndAlso TableExists("TblUserShift")),
            .Handler = Function(ctx, args) Task.FromResult(Shifts(ctx, args))
        })

        ' Offered only when TblUserHitory exists, under the name spelled exactly that way.
        tools.Add(New SilaAgentTool With {
            .Name = "user_activity",
            .Description = "سجل حركات المستخدمين في سيلا (من أضاف أو عدل أو حذف أو طبع ماذا ومتى). مفيد لأسئلة «ماذا فعل علي أمس؟» أو «من حذف الفاتورة؟».",
            .Schema = SilaAgentText.ObjectSchema(
                (New List(Of JProperty) From {
                    SilaAgentText.Prop("user", "string", "اسم المستخدم (اختياري).", Nothing),
                    SilaAgentText.Prop("action", "string", "نوع الحركة أو جزء منه مثل حذف، تعديل، طباعة (اختياري).", Nothing),
                    SilaAgentText.Prop("top", "integer", "عدد الحركات (افتراضي 30، أقصى 200).", Nothing)
                }).Concat(SilaAgentText.PeriodProps()), New String() {}),
            .AnyPermission = {"BarUserHistory"},
            .IsAvailable = Function(ctx) TableExists("TblUserHitory"),
            .Handler = Function(ctx, args) Task.FromResult(UserActivity(ctx, args))
        })

        Return tools
    End Function

    ''' <summary>
    ''' The name is prefixed with dbo., and OBJECT_ID is asked for type U, so only user tables in
    ''' that schema count. Any exception returns False, so a failed check hides the tool rather than
    ''' throwing.
    ''' </summary>
    Friend Shared Function TableExists(name As String) As Boolean
        Try
            Dim t = SilaSqlExecutor.ExecuteLookup(
                "SELECT CASE WHEN OBJECT_ID(@n, N'U') IS NULL THEN 0 ELSE 1 END AS E",
                {New SqlParameter("@n", SqlDbType.NVarChar, 256) With {.Value = "dbo." & name}}, Nothing)
            ' An empty result also counts as not existing.
            Return t.Rows.Count > 0 AndAlso Convert.ToInt32(t.Rows(0)(0), CultureInfo.InvariantCulture) = 1
        Catch
            Return False
        End Try
    End Function

    Private Shared Function Alerts(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        ' Both values are clamped as Long before CInt, so it cannot overflow: days_ahead 90
        ' becomes 60, -5 becomes 0, and days_back is held to 0..365.
        Dim daysAhead As Integer = CInt(Math.Max(0L, Math.Min(60L, SilaAgentText.Int(args, "days_ahead", 0L))))
        Dim daysBack As Integer = CInt(Math.Max(0L, Math.Min(365L, SilaAgentText.Int(args, "days_back", 30L))))
        ' With the defaults the window runs from 30 days ago through today.
        Dim all As DataTable = TelvaBexAlertCenterService.LoadAllAlerts(Date.Today.AddDays(-daysBack), Date.Today.AddDays(daysAhead))

        Dim domainFilter As String = SilaAgentText.Str(args, "domain")
        ' Clone copies the schema but no rows, so ImportRow can add matching rows with the same
        ' columns.
        Dim filtered = all.Clone()
        For Each r As DataRow In all.Rows
            Dim dk As String = Convert.ToString(r("DomainKey"), CultureInfo.InvariantCulture)
            ' An empty domain matches every row, and the comparison ignores case, so inventory
            ' matches Inventory. A row is kept only if the user may see its domain.
            If domainFilter = "" OrElse String.Equals(dk, domainFilter, StringComparison.OrdinalIgnoreCase) Then
                If TelvaBexAlertCenterService.CanShowDomain(dk) Then filtered.ImportRow(r)
            End If
        Next

        ' No rows are left when the domain name is unknown, nothing is due, or every domain is
        ' hidden by permissions.
        If filtered.Rows.Count = 0 Then
            Return SilaAgentToolResult.Text("لا توجد تنبيهات في هذه الفترة ضمن صلاحيات المستخدم.", 0)
        End If

        Dim summary = TelvaBexAlertCenterService.BuildSummaryTable(filtered)
        ' The display table keeps only these ten columns, each with its source type, so the next
        ' loop can copy values in the same column order.
        Dim top As New DataTable()
        For Each col As String In {"DomainName", "SeverityName", "Title", "AlertText", "CountValue", "AmountValue",
                "DocumentDate", "DueDate", "DaysValue", "DocumentNo"}
            top.Columns.Add(col, filtered.Columns(col).DataType)
        Next
        ' Rows are sorted by numeric Severity, highest first, and at most 40 are kept;
        ' OrderByDescending is stable, so rows with equal severity keep their load order.
        For Each r As DataRow In filtered.Rows.Cast(Of DataRow)().OrderByDescending(Function(x) Convert.ToInt32(x("Severity"), CultureInfo.InvariantCulture)).Take(40)
            top.Rows.Add(top.Columns.Cast(Of DataColumn)().Select(Function(c) r(c.ColumnName)).ToArray())
        Next

        Dim sb As New StringBuilder()
        sb.AppendLine("ملخص التنبيهات حسب المجال:")
        sb.AppendLine(SilaAgentText.TableForModel(summary, 15, 1500))
        sb.AppendLine("أهم التنبيهات:")
        sb.AppendLine(SilaAgentText.TableForModel(top, 40, 4000))
        ' The reported count covers all filtered rows, not just the 40 shown.
        Return SilaAgentToolResult.Text(sb.ToString(), filtered.Rows.Count)
    End Function

    Private Shared Function Shifts(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        ' Any mode other than archive, including an absent one, lists open shifts; lower-casing
        ' lets Archive match.
        Dim mode As String = SilaAgentText.Str(args, "mode").ToLowerInvariant()
        Dim where As New List(Of SqlParameter)
        ' The always-true-looking ShiftID<>0 start lets every later clause begin with AND.
        Dim sql As New StringBuilder(" WHERE ShiftID<>0 ")

        If mode = "archive" Then
            Dim d1 As Date, d2 As Date
            ' With no period argument the current month is used; BETWEEN on Date parameters
            ' includes both end days.
            SilaAgentText.PeriodDates(SilaAgentText.ResolvePeriod(args, "this_month"), d1, d2, False)
            sql.Append(" AND OpenDate BETWEEN @from AND @to ")
            where.Add(New SqlParameter("@from", SqlDbType.Date) With {.Value = d1.Date})
            where.Add(New SqlParameter("@to", SqlDbType.Date) With {.Value = d2.Date})
        Else
            ' A NULL status is treated as 0, which the SELECT's CASE also labels as open.
            sql.Append(" AND ISNULL(ShiftStatus,0)=0 ")
        End If

        Dim user As String = SilaAgentText.Str(args, "user")
        If user <> "" Then
            sql.Append(" AND UserName LIKE @user ")
            ' The value is parameterized, but any % or _ typed by the user still acts as a LIKE
            ' wildcard.
            where.Add(New SqlParameter("@user", SqlDbType.NVarChar, 200) With {.Value = "%" & user & "%"})
        End If
        ' When the session's ShowAllDocument value is 0, the results are limited to the caller's
        ' own UserNo.
        If SilaTelegramAuthService.GetSecurityValue(ctx.Session, "ShowAllDocument", 1) = 0 Then
            sql.Append(" AND UserNo=@me ")
            where.Add(New SqlParameter("@me", SqlDbType.Int) With {.Value = ctx.Session.UserNo})
        End If

        ' Up to 60 of the newest shifts are fetched by descending ShiftID. MemberCount comes from
        ' a correlated count over TblUserShiftMember.
        Dim t As DataTable = SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP 60 ShiftID, ShiftNo, UserName, KhazenaName, OpenDate, OpenTime, CloseDate, CloseTime, OpeningCash," & vbCrLf &
            "ExpectedCash, ActualCash, ShiftDifference, CASE WHEN ISNULL(ShiftStatus,0)=0 THEN N'مفتوحة' ELSE N'مقفلة' END AS ShiftStatusName," & vbCrLf &
            "ISNULL((SELECT COUNT(*) FROM TblUserShiftMember m WHERE m.ShiftID=TblUserShift.ShiftID),0) AS MemberCount" & vbCrLf &
            "FROM TblUserShift" & sql.ToString() & " ORDER BY ShiftID DESC", where, ctx.LogContext)
        Return SilaAgentToolResult.Text(If(mode = "archive", "أرشيف الورديات:", "الورديات المفتوحة الآن:") & vbLf & SilaAgentText.TableForModel(t, 40, 4000), t.Rows.Count)
    End Function

    Private Shared Function UserActivity(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        ' Clamped to 1..200, so 0 becomes 1 and 500 becomes 200; the value is passed as the @top
        ' parameter to TOP (@top).
        Dim top As Integer = CInt(Math.Max(1L, Math.Min(200L, SilaAgentText.Int(args, "top", 30L))))
        Dim d1 As Date, d2 As Date
        ' With no period argument the current week is used.
        SilaAgentText.PeriodDates(SilaAgentText.ResolvePeriod(args, "this_week"), d1, d2, False)

        Dim where As New List(Of SqlParameter) From {
            New SqlParameter("@top", SqlDbType.Int) With {.Value = top},
            New SqlParameter("@from", SqlDbType.Date) With {.Value = d1.Date},
            New SqlParameter("@to", SqlDbType.Date) With {.Value = d2.Date}
        }
        Dim sql As New StringBuilder(" WHERE a.EventDate BETWEEN @from AND @to ")
        Dim user As String = SilaAgentText.Str(args, "user")
        If user <> "" Then
            ' The log stores UserNo, so a name filter is matched through a subquery on TblUser.
            sql.Append(" AND a.UserNo IN (SELECT UserNo FROM TblUser WHERE UserName LIKE @user) ")
            where.Add(New SqlParameter("@user", SqlDbType.NVarChar, 200) With {.Value = "%" & user & "%"})
        End If
        Dim action As String = SilaAgentText.Str(args, "action")
        If action <> "" Then
            sql.Append(" AND a.HarakaType LIKE @action ")
            where.Add(New SqlParameter("@action", SqlDbType.NVarChar, 200) With {.Value = "%" & action & "%"})
        End If

        ' Readable user and sheet names are selected ahead of a.*, and the subqueries give NULL
        ' when no match is found. a.* repeats EventDate and HarakaType, which the DataTable
        ' receives as EventDate1 and HarakaType1.
        Dim t As DataTable = SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP (@top) a.EventDate, (SELECT UserName FROM TblUser WHERE UserNo=a.UserNo) AS UserName, a.HarakaType," & vbCrLf &
            "(SELECT SheetName FROM TblSheet WHERE SheetID=a.DocumentType) AS DocumentTypeName, a.*" & vbCrLf &
            "FROM TblUserHitory a" & sql.ToString() & " ORDER BY a.IDNumber DESC", where, ctx.LogContext)
        ' Raw keys and the duplicated columns are dropped so the model sees names; Contains skips
        ' any column that is absent.
        For Each c As String In {"IDNumber", "UserNo", "DocumentType", "EventDate1", "HarakaType1"}
            If t.Columns.Contains(c) Then t.Columns.Remove(c)
        Next
        ' The header echoes the resolved period in invariant yyyy-MM-dd form, and the row limit
        ' passed to TableForModel matches top.
        Return SilaAgentToolResult.Text("سجل حركات المستخدمين من " & d1.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & " إلى " & d2.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & ":" & vbLf & SilaAgentText.TableForModel(t, top, 4500), t.Rows.Count)
    End Function

End Class
