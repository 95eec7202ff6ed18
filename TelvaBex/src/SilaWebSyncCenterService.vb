' Serves the sync-center admin screen. It reads one snapshot of web and offline requests, devices,
' worker status, recent audit entries and web users, then adds display labels to those rows. It
' also runs admin commands: retry, cancel or resubmit a request, wake the worker, stop, resume or
' rename desktop devices, and allow or exclude offline employees. LoadSnapshot and Details check
' schema readiness with SchemaMessageFor and the actor's view right before querying. Every command
' calls DemandReady and DemandManage first, and the request commands lock the row with LockRow
' inside a transaction and write an audit row. View and manage decisions are cached on the
' instance for 60 seconds and shared by CanView, CanManage and LoadSnapshot. Many queries first
' probe for tables, columns and procedures, so the same code runs on databases at different
' upgrade levels.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>مركز المزامنة (شاشة المسؤول): لقطة العرض، وأوامر الإدارة على طلبات سيلا ويب وأجهزة العمل دون اتصال.</summary>
Public NotInheritable Class SilaWebSyncCenterService
    Public Const MaxRows As Integer = 2000
    ''' <summary>
    ''' Permission keys passed to EvaluateKey. The manage key gates every command through
    ''' DemandManage, and holding it also implies view in RefreshPermissionCache and
    ''' HasManageCached.
    ''' </summary>
    Public Const ManageKey As String = "settings.websync.manage"
    Public Const ViewKey As String = "settings.websync.access"
    ''' <summary>
    ''' Error code that Cancel writes onto the cancelled row. ErrorLabels maps the same constant to
    ''' its display text, so both places must keep using it.
    ''' </summary>
    Public Const CancelledByAdminCode As String = "WEB_CANCELLED_BY_ADMIN"

    ''' <summary>
    ''' Each operation opens and disposes its own SqlConnection from this string; no connection is
    ''' kept on the instance between calls.
    ''' </summary>
    Public ReadOnly ConnectionString As String
    ''' <summary>
    ''' User number used in every check and audit row. 0 passes the view and manage checks without a
    ''' query, a negative value fails them, and a positive one is evaluated against the security
    ''' tables and permission keys.
    ''' </summary>
    Public ReadOnly Actor As Long

    Public Sub New(connectionString As String, actor As Long)
        Me.ConnectionString = connectionString
        Me.Actor = actor
    End Sub

    ''' <summary>أنواع المستندات التي يجوز إعادة إرسالها (بتعديل الحمولة) من مركز المزامنة.</summary>
    Public Shared ReadOnly RetryableKinds As String() =
        {"sale.invoice", "sale.return", "purchase.invoice", "purchase.return",
         "sale.quotation", "sale.supplyorder", "purchase.quotation", "purchase.order",
         "stock.transfer", "stock.issue", "stock.receipt", "stock.opening",
         "receipt.collection", "receipt.payment", "receipt.transfer",
         "journal.entry", "currency.purchase", "currency.sale",
         "settlement.cash", "settlement.card",
         "account.create", "account.update", "item.create", "category.create", "costcenter.create",
         "invoice.update", "invoice.delete", "invoice.approve", "receipt.update", "receipt.delete",
         "journal.update", "journal.delete", "journal.post", "invoice.cancel",
         "receipt.approve", "receipt.cancel", "journal.cancel",
         "financialtxn.entry", "financialtxn.update", "financialtxn.approve", "financialtxn.cancel",
         "financialtxn.delete", "financialtxn.lock", "financialtxn.unlock",
         "branch.doc.edit", "branch.doc.delete", "workorder.delete"}

    ''' <summary>
    ''' Ordinal, case-sensitive lookup in RetryableKinds. A null kind is treated as an empty string,
    ''' which is not in the list, so it returns False.
    ''' </summary>
    Public Shared Function IsRetryableKind(kind As String) As Boolean
        Return RetryableKinds.Contains(If(kind, ""), StringComparer.Ordinal)
    End Function

    ''' <summary>أنواع خارج RetryableKinds تجوز إعادة محاولتها دون تعديل إن وصلت برقم بلا اتصال.</summary>
    Public Shared Function IsRetryableRequest(kind As String, offlineRef As String) As Boolean
        ' Kinds in RetryableKinds always qualify. The four extra kinds qualify only with a
        ' non-blank offline reference: item.update with offlineRef "A-12" is retryable, but the
        ' same kind sent online is not. Retry and Details.CanRetry use this rule, while Resubmit
        ' uses the stricter IsRetryableKind.
        Return IsRetryableKind(kind) OrElse
            ((String.Equals(kind, "stock.count.submit", StringComparison.Ordinal) OrElse
              String.Equals(kind, "item.update", StringComparison.Ordinal) OrElse
              String.Equals(kind, "receipt.reservation", StringComparison.Ordinal) OrElse
              String.Equals(kind, "marble.dailywage", StringComparison.Ordinal)) AndAlso
             Not String.IsNullOrWhiteSpace(offlineRef))
    End Function

    ''' <summary>عبارة SQL تحوّل رمز Kind إلى تسميته الصريحة (ELSE: الرمز حتى لا تختفي الصفوف).</summary>
    Friend Shared Function KindLabelSql(column As String) As String
        ' Builds one WHEN per entry of AllKinds with the label from SilaWebRequests.KindLabel.
        ' Single quotes in labels are doubled so each stays a valid N'' literal. The column text
        ' is inserted verbatim, so callers pass a column name or expression.
        Dim sql As New StringBuilder("CASE " & column)
        For Each kind As String In AllKinds
            sql.Append(" WHEN '").Append(kind).Append("' THEN N'").Append(SilaWebRequests.KindLabel(kind).Replace("'", "''")).Append("'")
        Next
        ' Kinds outside AllKinds fall through as their raw code, limited to 40 characters by the
        ' nvarchar(40) conversion.
        sql.Append(" ELSE CONVERT(nvarchar(40),").Append(column).Append(") END")
        Return sql.ToString()
    End Function

#Region "الصلاحيات"

    ''' <summary>الصلاحيات تُقرأ من طبقة الصلاحيات الموحدة (مدير الأمن يرى كل شيء).
    ''' العامل (Actor=0) يُسمح له. القرار يُحفظ 60 ثانية.</summary>
    Private permissionCacheUtc As DateTime = DateTime.MinValue
    ''' <summary>
    ''' Cached decisions, valid while permissionCacheUtc is under 60 seconds old. Because
    ''' permissionCacheUtc starts at DateTime.MinValue, the first call to CanView, CanManage or
    ''' LoadSnapshot always queries.
    ''' </summary>
    Private cachedView As Boolean
    Private cachedManage As Boolean

    ''' <summary>
    ''' Both accessors refresh a stale cache and otherwise return the stored decision, so a change
    ''' in the user's rights can take up to 60 seconds to appear here.
    ''' </summary>
    Public Function CanView() As Boolean
        RefreshPermissionCache()
        Return cachedView
    End Function

    Public Function CanManage() As Boolean
        RefreshPermissionCache()
        Return cachedManage
    End Function

    ''' <summary>
    ''' Opens a fresh connection only when the cache has expired. Manage is evaluated first and
    ''' implies view, so HasView is not queried for managers.
    ''' </summary>
    Private Sub RefreshPermissionCache()
        If (DateTime.UtcNow - permissionCacheUtc).TotalSeconds < 60 Then Exit Sub

        Dim manage As Boolean = False
        Dim view As Boolean = False
        Try
            Using c As New SqlConnection(ConnectionString)
                c.Open()
                manage = HasManage(c, Nothing)
                view = manage OrElse HasView(c, Nothing)
            End Using
        Catch ex As SqlException
            ' A database error counts as no access, and that denial is cached for the full 60
            ' seconds like a real result.
            manage = False
            view = False
        End Try
        ' The cache time is taken after the query, so the 60 seconds count from when the decision
        ' was actually read.
        cachedManage = manage
        cachedView = view
        permissionCacheUtc = DateTime.UtcNow
    End Sub

    ''' <summary>
    ''' Actor 0 is allowed and negative actors are refused before any query. For others, a
    ''' security-admin group wins; otherwise the view key is evaluated. Only IsSecurityAdmin uses
    ''' the given connection and transaction; EvaluateKey loads its data separately through
    ''' ConnectionString.
    ''' </summary>
    Private Function HasView(c As SqlConnection, tx As SqlTransaction) As Boolean
        If Actor = 0 Then Return True
        If Actor < 0 Then Return False
        Return IsSecurityAdmin(c, tx) OrElse EvaluateKey(ViewKey)
    End Function

    ''' <summary>
    ''' Same order as HasView but with the manage key. DemandManage calls it uncached, so every
    ''' command checks the rights as they are at that moment.
    ''' </summary>
    Private Function HasManage(c As SqlConnection, tx As SqlTransaction) As Boolean
        If Actor = 0 Then Return True
        If Actor < 0 Then Return False
        Return IsSecurityAdmin(c, tx) OrElse EvaluateKey(ManageKey)
    End Function

    ''' <summary>
    ''' True when the actor's user row joins a TblSecurity group row whose BarSecurity is non-zero.
    ''' A user without a group, or a null flag, gives a count of 0 and False.
    ''' </summary>
    Private Function IsSecurityAdmin(c As SqlConnection, tx As SqlTransaction) As Boolean
        Return Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx,
            "SELECT COUNT(*) FROM dbo.TblUser u JOIN dbo.TblSecurity s ON s.GroupNo=u.GroupNo WHERE u.UserNo=@u AND ISNULL(s.BarSecurity,0)<>0",
            "@u", Actor), CultureInfo.InvariantCulture) > 0
    End Function

    ''' <summary>
    ''' Builds the permission subject from the actor's legacy user row and permission snapshot, then
    ''' asks the evaluator whether the key allows execution. Any exception, not only SQL errors,
    ''' yields False.
    ''' </summary>
    Private Function EvaluateKey(key As String) As Boolean
        Try
            Return SilaPermissionEvaluator.EvaluateFor(SilaPermissionSubject.ForUser(Actor, SilaPermissionDiagnostics.LoadLegacyRow(Actor, ConnectionString), SilaPermissionEvaluator.LoadSnapshot(Actor)), key, False).ExecuteAllowed
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Availability is checked before the permission query, so an unavailable system throws from
    ''' RequireAvailable whatever the actor's rights.
    ''' </summary>
    Private Sub DemandManage(c As SqlConnection, tx As SqlTransaction)
        SilaWebAvailability.RequireAvailable()
        If Not HasManage(c, tx) Then
            Throw New UnauthorizedAccessException("لا تملك صلاحية «إدارة مركز المزامنة».")
        End If
    End Sub

#End Region

#Region "لقطة العرض"

    ''' <summary>سبب تعطل المركز بنص مقروء ("" = المركز جاهز). حارس مشترك بين العرض
    ''' والكتابة يمنع أي استعلام على جداول غير مهيأة.</summary>
    Public Shared Function SchemaMessageFor(c As SqlConnection) As String
        ' Checks in order: product availability, the request table, then the admin view. OBJECT_ID
        ' returns NULL, seen here as DBNull, when the object is missing. The first failing check
        ' returns its message; an empty string means ready, and LoadSnapshot and Details test for
        ' it with <> "".
        If Not SilaWebAvailability.IsAvailable Then Return "مركز المزامنة متاح في نظام سيلا فقط."
        If IsDBNull(VelratoStoreRepository.Scalar(c, Nothing, "SELECT OBJECT_ID(N'sila_web.Request')")) Then
            Return "سيلا ويب غير مهيأ لهذه الشركة. شغّله من «إعدادات سيلا ويب» أولًا."
        End If
        If IsDBNull(VelratoStoreRepository.Scalar(c, Nothing, "SELECT OBJECT_ID(N'sila_web.v1_admin_requests')")) Then
            Return "مركز المزامنة يحتاج تحديث ربط سيلا ويب: اضغط «تشغيل سيلا ويب» في إعدادات سيلا ويب (أو انتظر التحديث التلقائي على الجهاز الرئيسي)."
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Runs one multi-statement batch that returns six result sets and fills them into the snapshot
    ''' in order: filtered requests, awaiting approvals, devices, worker status, recent audit, and
    ''' users with web access. It then marks batch-approvable rows and adds display columns. When
    ''' the schema is not ready or the actor lacks view, it returns early with only SchemaMessage,
    ''' CanManage, CanView and ElapsedMs set and no tables filled.
    ''' </summary>
    Public Function LoadSnapshot(filter As SilaWebSyncFilter, auditDays As Integer) As SilaWebSyncSnapshot
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Dim s As New SilaWebSyncSnapshot()
        ' A null filter is replaced by a new SilaWebSyncFilter, so the filter reads below never
        ' meet Nothing.
        If filter Is Nothing Then filter = New SilaWebSyncFilter()
        Using c As New SqlConnection(ConnectionString)
            c.Open()
            s.SchemaMessage = SchemaMessageFor(c)
            ' HasManageCached refreshes both cached flags when stale, so the cachedView read on
            ' the next line is current for this call.
            s.CanManage = HasManageCached(c)
            s.CanView = s.CanManage OrElse cachedView
            ' Nothing further is queried when the schema is missing, which keeps the batch below
            ' from failing on absent objects.
            If s.SchemaMessage <> "" OrElse Not s.CanView Then
                s.ElapsedMs = sw.ElapsedMilliseconds
                Return s
            End If

            ' Trimmed once and used for both @q and the escaped @ql, so surrounding spaces never
            ' take part in matching.
            Dim search As String = If(filter.Search, "").Trim()
            ' عمود Origin اختياري: يُقرأ حيث وُجد.
            Dim orig As String = If(IsDBNull(VelratoStoreRepository.Scalar(c, Nothing, "SELECT COL_LENGTH(N'sila_web.v1_admin_requests',N'Origin')")), "", ",Origin")
            Dim sql As New StringBuilder()
            ' Each condition has the form (empty parameter OR Column = parameter). An empty state,
            ' kind or device string, a negative user number, or a null date bound turns that
            ' condition off. The upper date bound is exclusive.
            sql.Append("SELECT TOP(@max) ").Append(RequestColumns).Append(orig).Append(" FROM sila_web.v1_admin_requests WHERE (@st='' OR State=@st) AND (@u<0 OR UserNo=@u) AND (@k='' OR Kind=@k) ")
            sql.Append("AND (@d='' OR OfflineDevice=@d) AND (@from IS NULL OR ReceivedUtc>=@from) AND (@to IS NULL OR ReceivedUtc<@to) ")
            ' Free-text search matches any of these columns through LIKE @ql. RequestID is
            ' converted to its 36-character text, so part of a GUID can be searched.
            sql.Append("AND (@q='' OR DocumentNo LIKE @ql OR OfflineRef LIKE @ql OR ErrorCode LIKE @ql OR ErrorMessage LIKE @ql OR UserName LIKE @ql OR CONVERT(varchar(36),RequestID) LIKE @ql) ")
            ' OPTION(RECOMPILE) plans the query for the actual parameter values on each call,
            ' since the optional conditions switch on and off per call.
            sql.Append("ORDER BY ReceivedUtc DESC OPTION(RECOMPILE);")
            ' Awaiting approvals are read without the screen filter and add ReviewJson, which
            ' Decorate turns into ReviewText. The same RequestColumns and optional Origin keep
            ' both request tables shaped alike.
            sql.Append("SELECT TOP(@max) ").Append(RequestColumns).Append(orig).Append(",ReviewJson FROM sila_web.v1_admin_requests WHERE State='awaiting_approval' ORDER BY ReceivedUtc DESC;")
            ' الأجهزة: الأعمدة الأحدث (Kind/GapCount ثم DeviceName) تُقرأ بحسب ما رفعته الترقية.
            sql.Append("IF COL_LENGTH(N'sila_web.PosDevice',N'GapCount') IS NULL OR COL_LENGTH(N'sila_web.PosDevice',N'Kind') IS NULL ")
            sql.Append("SELECT CONVERT(int,d.DeviceCode) DeviceCode,d.UserNo,CONVERT(nvarchar(200),COALESCE(u.UserName,CASE WHEN d.UserNo=0 THEN N'Administrator' END)) UserName,d.LastSeenUtc,d.CreatedUtc,d.KitchenStation,CONVERT(bit,CASE WHEN d.AgentTokenHash IS NOT NULL THEN 1 ELSE 0 END) AgentPaired,d.Released,")
            sql.Append("CONVERT(bit,0) IsDesktop,CONVERT(uniqueidentifier,NULL) DeviceKey,CONVERT(bigint,0) LastSeq,CONVERT(int,0) GapCount,CONVERT(bit,0) Stopped,CONVERT(varchar(128),NULL) Machine,CONVERT(nvarchar(60),NULL) DeviceName")
            sql.Append(" FROM sila_web.PosDevice d LEFT JOIN dbo.TblUser u ON u.UserNo=d.UserNo ORDER BY d.DeviceCode")
            ' The newer branches run through sp_executesql because SQL Server compiles the whole
            ' batch at once. Naming Kind, GapCount or DeviceName directly would fail compilation
            ' on a database that lacks them, even in a branch that never runs.
            sql.Append(" ELSE IF COL_LENGTH(N'sila_web.PosDevice',N'DeviceName') IS NULL EXEC sys.sp_executesql N'")
            ' Quotes in this shared prefix are doubled with Replace so it fits inside the N'...'
            ' literal. The fragments that follow already carry hand-doubled quotes, such as
            ' ''desktop''.
            sql.Append("SELECT CONVERT(int,d.DeviceCode) DeviceCode,d.UserNo,CONVERT(nvarchar(200),COALESCE(u.UserName,CASE WHEN d.UserNo=0 THEN N'Administrator' END)) UserName,d.LastSeenUtc,d.CreatedUtc,d.KitchenStation,CONVERT(bit,CASE WHEN d.AgentTokenHash IS NOT NULL THEN 1 ELSE 0 END) AgentPaired,d.Released,".Replace("'", "''"))
            sql.Append("CONVERT(bit,CASE WHEN d.Kind=''desktop'' THEN 1 ELSE 0 END) IsDesktop,d.DeviceKey,CONVERT(bigint,ISNULL(d.LastSeq,0)) LastSeq,CONVERT(int,ISNULL(d.GapCount,0)) GapCount,CONVERT(bit,ISNULL(d.Stopped,0)) Stopped,CONVERT(varchar(128),d.Machine) Machine,")
            sql.Append("CONVERT(nvarchar(60),NULL) DeviceName") ' تسمية ربط قديم: تظهر الأجهزة بلا اسم.
            sql.Append(" FROM sila_web.PosDevice d LEFT JOIN dbo.TblUser u ON u.UserNo=d.UserNo ORDER BY d.DeviceCode").Append("'")
            sql.Append(" ELSE EXEC sys.sp_executesql N'")
            sql.Append("SELECT CONVERT(int,d.DeviceCode) DeviceCode,d.UserNo,CONVERT(nvarchar(200),COALESCE(u.UserName,CASE WHEN d.UserNo=0 THEN N'Administrator' END)) UserName,d.LastSeenUtc,d.CreatedUtc,d.KitchenStation,CONVERT(bit,CASE WHEN d.AgentTokenHash IS NOT NULL THEN 1 ELSE 0 END) AgentPaired,d.Released,".Replace("'", "''"))
            sql.Append("CONVERT(bit,CASE WHEN d.Kind=''desktop'' THEN 1 ELSE 0 END) IsDesktop,d.DeviceKey,CONVERT(bigint,ISNULL(d.LastSeq,0)) LastSeq,CONVERT(int,ISNULL(d.GapCount,0)) GapCount,CONVERT(bit,ISNULL(d.Stopped,0)) Stopped,CONVERT(varchar(128),d.Machine) Machine,")
            sql.Append("CONVERT(nvarchar(60),d.DeviceName) DeviceName")
            sql.Append(" FROM sila_web.PosDevice d LEFT JOIN dbo.TblUser u ON u.UserNo=d.UserNo ORDER BY d.DeviceCode").Append("';")
            ' Returns a single row by cross-joining the worker lease and settings rows with Id=1;
            ' if either row is missing, the result set is empty. The counts are read in the same
            ' statement as the server clock in NowUtc.
            sql.Append("SELECT l.Token,l.UntilUtc,l.Machine,l.ProcessKind,l.LastState,l.LastCycleUtc,s.Enabled,s.WorkerPollSeconds,s.PausedCode,s.LastWorkerUtc,s.WakeRequestedUtc,s.WakeRequestedBy,")
            ' FailedToday covers the 24 hours before the server's current UTC time, not a calendar
            ' day.
            sql.Append("(SELECT COUNT(*) FROM sila_web.Request WHERE State='pending') PendingCount,(SELECT COUNT(*) FROM sila_web.Request WHERE State='failed' AND ReceivedUtc>DATEADD(day,-1,SYSUTCDATETIME())) FailedToday,")
            sql.Append("(SELECT COUNT(*) FROM sila_web.Request WHERE State='awaiting_approval') AwaitingCount,SYSUTCDATETIME() NowUtc FROM sila_web.WorkerLease l CROSS JOIN sila_web.Settings s WHERE l.Id=1 AND s.Id=1;")
            ' Audit entries from the last @days days, newest first and capped at @max rows. @days
            ' is clamped to 1..365, so 0 shows one day and 1000 shows 365.
            sql.Append("SELECT TOP(@max) a.AuditID,a.Actor,CONVERT(nvarchar(200),u.UserName) ActorName,a.Action,a.EntityID,a.AtUtc,a.Detail FROM sila_web.Audit a LEFT JOIN dbo.TblUser u ON u.UserNo=a.Actor ")
            sql.Append("WHERE a.AtUtc>=DATEADD(day,-@days,SYSUTCDATETIME()) ORDER BY a.AuditID DESC;")
            ' Lists only users with a row in the web access table, sorted by name.
            sql.Append("SELECT u.UserNo,CONVERT(nvarchar(200),u.UserName) UserName FROM dbo.TblUser u WHERE EXISTS(SELECT 1 FROM sila_web.UserAccess a WHERE a.UserNo=u.UserNo) ORDER BY u.UserName;")

            ' Worked example for @ql: the search "a_b%" becomes "%a[_]b[%]%". The bracket is
            ' escaped first so the brackets added for % and _ are not escaped again. An empty @q
            ' skips the LIKE test entirely.
            Using cmd As SqlCommand = VelratoStoreRepository.Cmd(c, Nothing, sql.ToString(),
                                    "@max", Math.Max(1, Math.Min(MaxRows, filter.MaxRows)),
                                    "@st", If(filter.State, ""),
                                    "@u", filter.UserNo,
                                    "@k", If(filter.Kind, ""),
                                    "@d", If(filter.Device, ""),
                                    "@from", If(filter.FromUtc.HasValue, CObj(filter.FromUtc.Value), DBNull.Value),
                                    "@to", If(filter.ToUtc.HasValue, CObj(filter.ToUtc.Value), DBNull.Value),
                                    "@q", search,
                                    "@ql", "%" & search.Replace("[", "[[]").Replace("%", "[%]").Replace("_", "[_]") & "%",
                                    "@days", Math.Max(1, Math.Min(365, auditDays)))
                ' Setting DateTime2 after the command is built makes both null and valued bounds
                ' go out as datetime2, whatever type the helper chose from the value.
                cmd.Parameters("@from").SqlDbType = SqlDbType.DateTime2
                cmd.Parameters("@to").SqlDbType = SqlDbType.DateTime2
                Using da As New SqlDataAdapter(cmd)
                    Dim ds As New DataSet()
                    ' The table indexes below depend on statement order in the batch; any
                    ' statement added before the user list shifts every later index.
                    da.Fill(ds)
                    s.Requests = ds.Tables(0)
                    s.Awaiting = ds.Tables(1)
                    s.Devices = ds.Tables(2)
                    ' Worker holds at most one row, and none when the lease or settings row is
                    ' missing.
                    s.Worker = ds.Tables(3)
                    s.Audit = ds.Tables(4)
                    s.Users = ds.Tables(5)
                End Using
            End Using
            ' يحدد ما يجوز اعتماده دفعةً من الطلبات المنتظرة.
            MarkBatchApprove(c, s.Awaiting)
        End Using
        ' Decoration runs after the connection is closed and works only on the in-memory tables.
        DecorateSnapshot(s)
        s.ElapsedMs = sw.ElapsedMilliseconds
        Return s
    End Function

    ''' <summary>
    ''' Every kind that KindLabelSql names. Codes missing here still appear in SQL output as their
    ''' raw code. Every entry of RetryableKinds is also in this list.
    ''' </summary>
    Public Shared ReadOnly AllKinds As String() =
        {"sale.invoice", "sale.return", "purchase.invoice", "purchase.return", "sale.quotation",
         "sale.supplyorder", "purchase.quotation", "purchase.order", "stock.transfer", "stock.issue",
         "stock.receipt", "stock.opening", "stock.count.open", "stock.count.lines", "stock.count.submit",
         "receipt.collection", "receipt.payment", "receipt.transfer",
         "journal.entry", "currency.purchase", "currency.sale", "settlement.cash", "settlement.card", "receipt.reservation",
         "marble.dailywage",
         "account.create", "account.update", "item.create", "item.update", "category.create", "costcenter.create",
         "shift.open", "shift.join", "shift.close",
         "invoice.update", "invoice.delete", "invoice.approve",
         "receipt.update", "receipt.delete",
         "journal.update", "journal.delete", "journal.post",
         "invoice.cancel", "receipt.approve", "receipt.cancel", "journal.cancel",
         "message.claim", "message.statement", "message.invoice", "message.receipt",
         "pos.preview",
         "financialtxn.entry", "financialtxn.update", "financialtxn.approve", "financialtxn.cancel",
         "financialtxn.delete", "financialtxn.lock", "financialtxn.unlock",
         "branch.doc.edit", "branch.doc.delete", "workorder.delete"}

    ''' <summary>التسمية العربية لرموز الأخطاء التي يعرضها مركز المزامنة.</summary>
    Private Shared ReadOnly ErrorLabels As New Dictionary(Of String, String)(StringComparer.Ordinal) From {
        {CancelledByAdminCode, "ألغاه مسؤول المزامنة من مركز المزامنة."},
        {"WEB_DISABLED", "سيلا ويب متوقف لهذه الشركة."},
        {"WEB_USER_NOT_ENABLED", "المستخدم غير مفعّل للدخول من الويب."},
        {"WEB_INVALID_ENVELOPE", "بيانات المستند غير مكتملة."},
        {"WEB_KIND_NOT_AVAILABLE", "هذا النوع من المستندات غير متاح من الويب بعد."},
        {"WEB_PERMISSION_DENIED", "صلاحيات المستخدم في سيلا لا تسمح بحفظ هذا المستند."},
        {"WEB_SHEET_NOT_ALLOWED", "هذا الدفتر غير مسموح للمستخدم في صلاحيات سيلا."},
        {"WEB_SHEET_REQUIRED", "الدفتر غير محدد."},
        {"WEB_ACCOUNT_UNAVAILABLE", "الحساب غير متاح لهذا المستند."},
        {"WEB_ACCOUNT_OUTSIDE_BOOK", "الحساب خارج حسابات الدفتر المسموحة في سيلا."},
        {"WEB_CASH_SALE_WITHOUT_ACCOUNT_ONLY", "البيع النقدي لزبون بلا حساب فقط."},
        {"WEB_CURRENCY_MISMATCH", "عملة المستند لا تطابق عملة الحساب."},
        {"WEB_STORE_NOT_ALLOWED", "المخزن غير متاح للمستخدم."},
        {"WEB_LINES_REQUIRED", "لا يوجد سطر في المستند."},
        {"WEB_DUPLICATE_LINE", "سطر مكرر في المستند."},
        {"WEB_ITEM_OR_UNIT_UNAVAILABLE", "الصنف أو الوحدة غير متاح."},
        {"WEB_ITEM_SALE_STOPPED", "بيع هذا الصنف موقوف في سيلا."},
        {"WEB_ITEM_MOVEMENT_STOPPED", "حركة هذا الصنف موقوفة في سيلا."},
        {"WEB_PRICE_NOT_ALLOWED", "السعر يختلف عن السعر المسموح للمستخدم."},
        {"WEB_DISCOUNT_EXCEEDS_LIMIT", "الخصم أكبر من المسموح للمستخدم."},
        {"WEB_INSUFFICIENT_STOCK", "الكمية أكبر من رصيد المخزن."},
        {"WEB_CREDIT_LIMIT", "الحساب تجاوز سقف التعامل المحدد لمجموعته في سيلا."},
        {"WEB_OPEN_SHIFT_REQUIRED", "المستخدم بلا وردية مفتوحة."},
        {"WEB_FISCAL_DATABASE_LOCKED", "السنة المالية مقفلة."},
        {"WEB_AMOUNT_REQUIRED", "المبلغ غير مكتوب."},
        {"WEB_AMOUNT_INVALID", "المبلغ غير صحيح."},
        {"WEB_ID_REQUIRED", "حقل مطلوب غير موجود."},
        {"WEB_ID_INVALID", "قيمة غير صحيحة."},
        {"WEB_TEXT_INVALID", "نص أطول من المسموح أو غير صحيح."},
        {"WEB_JOURNAL_LINE_SIDE", "سطر القيد بمبلغ في المدين والدائن معًا أو بلا مبلغ."},
        {"WEB_JOURNAL_NOT_BALANCED", "مجموع المدين لا يساوي مجموع الدائن."},
        {"WEB_NOTE_REQUIRED", "شرح القيد غير مكتوب."},
        {"WEB_COST_CENTER_REQUIRED", "مركز التكلفة مطلوب في إعدادات النظام."},
        {"WEB_ACCOUNT_NATURE", "طبيعة الحساب لا تسمح بهذا الطرف."},
        {"WEB_RATE_CHANGED", "تغيّر سعر الصرف."},
        {"WEB_BOOK_CURRENCY_LOCKED", "عملة هذا الدفتر ثابتة في سيلا."},
        {"WEB_DOCUMENT_NOT_FOUND", "المستند غير موجود أو حُذف."},
        {"WEB_DOCUMENT_CHANGED", "تغيّر المستند في سيلا منذ فتحه."},
        {"WEB_DOCUMENT_LOCKED", "المستند مراجَع ومقفل في سيلا."},
        {"WEB_DOCUMENT_OPEN_IN_DESKTOP", "المستند مفتوح للتعديل في البرنامج."},
        {"WEB_NOT_FROM_WEB", "المستند أُنشئ من برنامج سيلا."},
        {"WEB_NOT_YOUR_DOCUMENT", "المستند لمستخدم آخر."},
        {"WEB_APPROVE_IN_DESKTOP", "اعتماد هذا النوع من شاشة المستند في البرنامج."},
        {"WEB_SERIAL_COUNT", "عدد الأرقام التسلسلية لا يطابق الكمية."},
        {"WEB_SERIAL_DUPLICATE", "رقم تسلسلي مكرر في الفاتورة."},
        {"WEB_DESKTOP_SERIAL_UNAVAILABLE", "الرقم التسلسلي بيع من قبل أو غير موجود في المخزن. حُفظ المستند منتظرًا المراجعة."},
        {"WEB_DESKTOP_SERIAL_IN_STOCK", "الرقم التسلسلي موجود في المخزن من قبل. حُفظ المستند منتظرًا المراجعة."},
        {"WEB_DESKTOP_SERIAL_NOT_SOLD", "الرقم التسلسلي لم يُبع من قبل. حُفظ المستند منتظرًا المراجعة."},
        {"WEB_ACCOUNT_NAME_REQUIRED", "اسم الحساب غير مكتوب."},
        {"WEB_ACCOUNT_NAME_TAKEN", "يوجد حساب آخر بهذا الاسم تحت نفس الحساب الرئيسي."},
        {"WEB_ITEM_NAME_REQUIRED", "اسم الصنف غير مكتوب."},
        {"WEB_ITEM_NAME_TAKEN", "يوجد صنف بهذا الاسم بوحدات أو تصنيف مختلف."},
        {"WEB_ITEM_CODE_DUPLICATE", "كود الصنف مستخدم مسبقًا."},
        {"WEB_BARCODE_TAKEN", "رقم الباركود موجود لصنف آخر."},
        {"WEB_BARCODE_DUPLICATE", "الباركود مكرر في البطاقة."},
        {"WEB_OFFLINE_DUPLICATE", "المستند وصل إلى سيلا من قبل، ولم يُكرَّر."},
        {"WEB_OFFLINE_REF_CONFLICT", "رقم هذا المستند استُعمل من قبل لمستند آخر من الجهاز نفسه، فلم يُحفظ. راجعه في مركز المزامنة."},
        {"WEB_DESKTOP_DISABLED", "العمل دون اتصال غير مفعّل لهذه الشركة."},
        {"WEB_DESKTOP_DEVICE_INVALID", "هذا الجهاز غير مجهّز للعمل دون اتصال. جهّزه من الإعدادات."},
        {"WEB_DESKTOP_DEVICE_STOPPED", "أوقف المدير هذا الجهاز. المستند محفوظ هنا للمراجعة ولم يُرحَّل."},
        {"WEB_DESKTOP_SEAL_INVALID", "ملف هذا المستند تغيّر بعد تسجيله، فلم يُحفظ. راجعه مع المدير."},
        {"WEB_DESKTOP_VOID_AFTER_POST", "طُلب إلغاء هذا المستند بعد ترحيله. راجعه المحاسب."},
        {"WEB_DESKTOP_VOID_TARGET_MISSING", "المستند المطلوب إلغاؤه لم يصل من هذا الجهاز."},
        {"WEB_DESKTOP_VOIDED", "أُلغي هذا المستند على الجهاز قبل إرساله."},
        {"WEB_DESKTOP_PERIOD_LOCKED", "تاريخ المستند في فترة مقفلة. حُفظ منتظرًا المراجعة."},
        {"WEB_DESKTOP_DATE_FUTURE", "تاريخ المستند بعد تاريخ اليوم. حُفظ منتظرًا المراجعة."},
        {"WEB_DESKTOP_CLOCK_DRIFT", "ساعة الجهاز تختلف عن ساعة الخادم. راجع تاريخ المستند."},
        {"WEB_DESKTOP_USER_STOPPED", "المستخدم موقوف الآن. حُفظ المستند منتظرًا المراجعة."},
        {"WEB_DESKTOP_NO_SHIFT", "لا توجد وردية مفتوحة للمستخدم. حُفظ المستند منتظرًا المراجعة."},
        {"WEB_DESKTOP_FREE_DOCUMENT", "كل أصناف المستند دون سعر. راجعه واعتمده من شاشته."},
        {"WEB_DESKTOP_MARBLE_REVIEW", "تفاصيل الرخام لم تُكتب على الفاتورة. افتحها من شاشتها وأدخل المقاسات ثم اعتمدها."},
        {"WEB_DESKTOP_SLAB_MISSING", "لوح هذا السطر لم يصل إلى الشركة بعد. اختر اللوح على السطر من شاشة الفاتورة ثم اعتمدها."},
        {"WEB_DESKTOP_SLAB_SOLD", "لوح هذا السطر بيع في فاتورة أخرى معتمدة. راجع الفاتورتين ثم اعتمد."},
        {"WEB_DESKTOP_SLAB_QUANTITY", "كمية سطر اللوح لا تساوي مقاساته. صحّح الكمية أو المقاسات ثم اعتمد الفاتورة."},
        {"WEB_MARBLE_REJECTED", "قيد مصنعيات الرخام لم يُكتب. راجع «إعدادات الرخام» ثم اعتمد الفاتورة."},
        {"WEB_DESKTOP_SAME_ACCOUNT", "الحساب نفسه في طرفي الإيصال. صحّحه من شاشة الإيصال ثم اعتمده."},
        {"WEB_DESKTOP_NEGATIVE_LINE", "سطر بسعر أو كمية سالبة لم يُكتب في المستند. راجعه من شاشته ثم اعتمده."},
        {"WEB_DESKTOP_COST_CENTER_RIGHT", "تغيير مركز التكلفة صلاحية لم تعد متاحة. حُفظ المستند بمركزه الافتراضي بانتظار الاعتماد."},
        {"WEB_DESKTOP_PROJECT_RIGHT", "تغيير مشروع المستند صلاحية لم تعد متاحة. حُفظ المستند بلا مشروع بانتظار الاعتماد."},
        {"WEB_DESKTOP_BRANCH_RIGHT", "تغيير فرع المستند صلاحية لم تعد متاحة. حُفظ المستند على فرع الجلسة بانتظار الاعتماد."},
        {"WEB_DESKTOP_KIND_RIGHT", "المستخدم لم يعد يعمل على هذا النوع من المستندات في الشركة. حُفظ المستند بانتظار من يعتمده."},
        {"WEB_DESKTOP_POSTING_REFUSED", "حُفظ المستند ولم يُرحَّل. صحّحه من شاشته ثم اعتمده."},
        {"WEB_DESKTOP_INVOICE_WAITING", "فاتورة هذا الإيصال بانتظار الاعتماد. اعتمد الفاتورة ثم الإيصال."},
        {"WEB_DESKTOP_INVOICE_MISSING", "فاتورة هذا الإيصال لم تصل بعد. حُفظ الإيصال منتظرًا المراجعة."},
        {"WEB_DESKTOP_DEMAND_LINK", "فاتورة البيع المربوطة بالمنتج لم تصل بعد. راجع ربط المبيعات ثم اعتمد المذكرة."},
        {"WEB_DESKTOP_WAITS_EXPENSE", "إيصالات مصاريف المذكرة لم تصل كلها بعد. تُعتمد المذكرة عند وصولها."},
        {"WEB_MANUFACTURING_REVIEW", "تكلفة فاتورة التصنيع تحتاج مراجعة مصادرها. افتحها من شاشتها ثم اعتمدها."},
        {"WEB_MANUFACTURING_BLOCKED", "فاتورة التصنيع لا تُعتمد الآن لأن تكلفتها تغيّر مستندات مقفلة. راجعها من شاشتها."},
        {"WEB_MANUFACTURING_REJECTED", "لم تُحفظ فاتورة التصنيع. راجع منتجاتها وخاماتها في شاشتها."},
        {"WEB_DESKTOP_CARD_CHANGED", "غيّرت الشركة هذه البطاقة أيضًا. اختر القيمة الصحيحة ثم اعتمد."},
        {"WEB_DESKTOP_CARD_DELETED", "حُذفت هذه البطاقة في الشركة. تعديل الفرع محفوظ هنا ولم يُكتب."},
        {"WEB_DESKTOP_CARD_STOPPED", "أوقفت الشركة هذه البطاقة. راجع تعديل الفرع ثم اعتمده."},
        {"WEB_DESKTOP_CARD_NO_RIGHT", "المستخدم لا يعدّل هذه البطاقة في الشركة. راجع التعديل ثم اعتمده."},
        {"WEB_DESKTOP_CARD_ROW_REFUSED", "لم يُكتب هذا السطر من البطاقة. صحّحه من شاشة البطاقة."},
        {"WEB_DESKTOP_TOTALS_DIFFER", "إجماليات المستند تختلف عن حساب المركز. راجعه ثم اعتمده."},
        {"WEB_DESKTOP_NUMBER_USED", "رقم المستند مستعمل في الشركة. راجعه ثم اعتمده."},
        {"WEB_DESKTOP_DOC_CHANGED", "غُيِّر هذا المستند في الشركة أثناء انقطاع الفرع. قارن النسختين واختر."},
        {"WEB_DESKTOP_DOC_GONE", "حُذف هذا المستند في الشركة أثناء انقطاع الفرع."},
        {"WEB_DESKTOP_DOC_LATER", "تعديل هذا النوع من المستندات يصل إلى الشركة في تحديث قادم. التعديل محفوظ هنا ولم يُطبَّق."},
        {"WEB_DESKTOP_WORK_ORDER_MOVES", "لا يمكن حذف أمر العمل لأن لديه حركة في الشركة. اختر «أبقِ نسخة الشركة»."},
        {"WEB_DESKTOP_APPLY_FAILED", "تعذّر تطبيق التعديل في الشركة؛ أعد المحاولة أو راجعه."},
        {"WEB_DESKTOP_DOC_KEPT", "اعتُمدت نسخة الشركة وبقي المستند كما هو."},
        {"WEB_BOOK_ON_LOAN", "الدفتر مع فرع الآن. أعد المحاولة بعد رجوع الفرع."},
        {"WEB_BOOK_CASH_ONLY", "هذا الدفتر للبيع النقدي فقط."},
        {"WEB_BOOK_CREDIT_ONLY", "هذا الدفتر للبيع الآجل فقط."},
        {"WEB_CARD_SALE_WITHOUT_ACCOUNT_ONLY", "البيع بالبطاقة لزبون بلا حساب فقط."},
        {"WEB_ITEM_REPEATED", "الصنف مكرر في المستند."},
        {"WEB_ITEM_OUTSIDE_BOOK", "الصنف خارج أصناف هذا الدفتر."},
        {"WEB_DESKTOP_CURRENCY_ORDER", "إذن العملة محفوظ معلّقًا. تُحسب تكلفته ومتوسط العملة عند اعتماده بترتيبه."},
        {"WEB_DESKTOP_APPROVE_ORDER", "ينتظر اعتماد مستند سابق له."},
        {"WEB_DESKTOP_APPROVE_RIGHT", "اعتمده صاحبه دون اتصال، واعتماد هذا النوع ليس له الآن. يعتمده من له ذلك."},
        {"WEB_DESKTOP_COUNT_DRAFT", "مذكرة الجرد محفوظة مسودة بانتظار الاعتماد."},
        {"WEB_DESKTOP_COUNT_MOVED", "حركة في المخزن بعد العد. راجع الكمية في مذكرة الجرد."},
        {"WEB_DESKTOP_COUNT_BOOK_DIFFERS", "رصيد الصنف عند الشركة يختلف عن رصيد الفرع. راجع الكمية ثم اعتمدها."},
        {"WEB_DESKTOP_COUNT_NOT_APPROVED", "بقيت مذكرة الجرد مسودة ولم تُعتمد عند وصولها. اعتمدها بعد المراجعة."},
        {"WEB_DESKTOP_SETTLEMENT_BALANCE", "التسوية محفوظة معلّقة على رصيد الخزينة يوم وصولها. راجع العجز والزيادة قبل اعتمادها."},
        {"WEB_SHIFT_CLOSED", "وردية المستند مقفلة."},
        {"WEB_LINKED_DOCUMENT", "المستند مرتبط بفاتورة أو مستند آخر."},
        {"WEB_AUTHORIZATION_RETRY", "تعذرت قراءة الصلاحيات الآن. أعد المحاولة."},
        {"WEB_SETTLEMENT_CASHBOX_REQUIRED", "لا توجد خزينة لهذا المستخدم في سيلا. راجع المحاسب."},
        {"WEB_SETTLEMENT_SETUP", "حسابات التسوية غير مضبوطة في سيلا. راجع المحاسب."},
        {"WEB_COUNT_REJECTED", "لم تُحفظ مذكرة الجرد. راجع الأصناف في شاشة مذكرة الجرد."},
        {"WEB_DESKTOP_SHIFT_ALREADY_OPEN", "للمستخدم وردية مفتوحة في الشركة، فبقيت المبيعات عليها. المبلغ الذي كتبه الكاشير"},
        {"WEB_DESKTOP_SHIFT_COUNTED", "الوردية باقية مفتوحة. المبلغ الذي عدّه الكاشير عند الإقفال"},
        {"WEB_DESKTOP_SHIFT_NOT_OPENED", "الوردية التي فُتحت على الجهاز لم تُفتح في الشركة. أقفل الوردية المفتوحة من شاشتها."},
        {"WEB_DESKTOP_SHIFT_NOT_CURRENT", "الوردية أُقفلت أو تغيّرت في الشركة قبل وصول الإقفال. راجعها من شاشة الورديات."},
        {"WEB_DESKTOP_SHIFT_DOCS_MISSING", "لم تصل كل مستندات الوردية من الجهاز أو لم يُحفظ بعضها. راجعها قبل اعتماد الإقفال."},
        {"WEB_DESKTOP_SHIFT_DOCS_WAITING", "في الوردية مستندات بانتظار الاعتماد. تُقفل الوردية بعد اعتمادها."},
        {"WEB_DESKTOP_SHIFT_LATE_DOCS", "حُفظت مستندات في الوردية بعد وقت الإقفال. تدخل في الإقفال عند اعتماده."},
        {"WEB_DESKTOP_SHIFT_MISMATCH", "وردية المستند في الفرع ليست وردية المستخدم المفتوحة في الشركة. راجع الوردية قبل الاعتماد."},
        {"WEB_DESKTOP_SHIFT_BOOK_DIFFERS", "رصيد الخزينة في الفرع غير رصيدها في الشركة، فمستند من الوردية لم يصل أو وصل مختلفًا. الوردية باقية مفتوحة."},
        {"WEB_DESKTOP_PAYROLL_EMPLOYEE_PAID", "لهم كشف مرتبات في الشركة لنفس الفترة، فلم يُصرف لهم مرة ثانية."},
        {"WEB_DESKTOP_PAYROLL_NOT_POSTED", "لم يُرحَّل كشف المرتبات عند وصوله. رحّله من شاشة كشف المرتبات بعد المراجعة."},
        {"WEB_DESKTOP_JOURNAL_CHANGED", "يختلف في الشركة عن الفرع، فبقي المستند دون ترحيل. راجعه ثم رحّله."},
        {"WEB_DESKTOP_ASSET_CHANGED", "قيم الأصل في الشركة تختلف عما رآه الفرع، فلم تُكتب الحركة."},
        {"WEB_SHIFT_SETTLEMENT_PENDING", "في الوردية تسوية بانتظار الترحيل. رحّلها ثم أقفل الوردية."},
        {"WEB_SHIFT_PENDING_DOCUMENTS", "في الوردية مستندات بانتظار الاعتماد."},
        {"WEB_SHIFT_SETUP_INCOMPLETE", "حسابات إقفال الوردية غير مضبوطة في سيلا. راجع المحاسب."},
        {"WEB_SHIFT_ACCOUNTS_CHANGED", "تغيّرت خزائن الوردية أو مصارفها. أقفلها من شاشة الورديات."},
        {"WEB_SHIFT_COUNT_REQUIRED", "المبلغ المعدود غير مكتوب لكل خزينة."},
        {"WEB_SHIFT_NONE_OPEN", "لا توجد وردية مفتوحة للمستخدم."},
        {"WEB_SHIFT_ALREADY_CLOSED", "الوردية مقفلة من قبل."},
        {"WEB_SHIFT_ALREADY_OPEN", "للمستخدم وردية مفتوحة من قبل."},
        {"WEB_SHIFT_NOT_EMPLOYEE", "المستخدم ليس موظف وردية في سيلا."},
        {"WEB_SHIFT_CASHBOX_REQUIRED", "لا توجد خزينة لهذا المستخدم في سيلا. راجع المحاسب."},
        {"WEB_SHIFT_FAILED", "لم تُقفل الوردية. أقفلها من شاشة الورديات."},
        {"WEB_OFFLINE_DEPENDENCY", "ينتظر وصول البطاقة الجديدة (عميل أو صنف) أولًا."},
        {"WEB_OFFLINE_DEPENDENCY_FAILED", "البطاقة الجديدة التي يذكرها المستند لم تُقبل، أو لم توجد وحدتها."},
        {"WEB_SHIFT_NOTE_REQUIRED", "ملاحظة فرق الوردية غير مكتوبة."},
        {"WEB_SHIFT_DIFFERENCE", "معدود الوردية لا يطابق المتوقع."},
        {"WEB_SHIFT_NOT_OPEN", "الوردية مقفلة أو غير موجودة."},
        {"WEB_PROJECT_REQUIRED", "المشروع مطلوب لهذا الحساب."},
        {"WEB_PROJECT_UNAVAILABLE", "المشروع غير متاح."},
        {"WEB_PROJECT_BUDGET_BLOCKED", "بند المشروع سيتجاوز المخطط."},
        {"WEB_BRANCH_NOT_ALLOWED", "الفرع غير متاح للمستخدم."},
        {"WEB_BRANCH_SWITCH_NOT_ALLOWED", "تبديل فرع العمل يمنحه المدير من «الصلاحيات»."},
        {"WEB_ORDER_REQUIRED_IN_DESKTOP", "إعدادات سيلا تُلزم بأمر بيع أو شراء قبل الفاتورة."},
        {"WEB_PURCHASE_VARIANCE_REASON_REQUIRED", "فاتورة مشتريات مرتبطة بأمر فيها فروق تحتاج سبب قبولها. افتح المستند من شاشته."},
        {"WEB_ORDER_REQUIRED", "الرجاء اختيار أمر بيع/ شراء أولاً."},
        {"WEB_ORDER_UNAVAILABLE", "أمر التوريد/ الشراء غير متاح: غير موجود أو معلق أو من نوع آخر."},
        {"WEB_DESKTOP_LINK_MISSING", "المستند المرتبط به غير موجود في الشركة، فحُفظ دون الربط. اربطه من شاشته ثم اعتمده."},
        {"WEB_DESKTOP_LINK_WAITING", "المستند المرتبط به بانتظار الاعتماد. اعتمده أولًا ثم اعتمد هذا المستند."},
        {"WEB_DESKTOP_EXPENSES_NOT_WRITTEN", "مصاريف الشراء لم تُكتب لأن الشركة لا تحمّلها على التكلفة. راجع المستند ثم اعتمده."},
        {"WEB_DESKTOP_EXPENSES_RIGHT", "مصاريف الشراء كُتبت، وتعديلها ليس للمستخدم الآن. يعتمده من له ذلك."},
        {"WEB_ROOM_NOT_AVAILABLE", "الغرفة محجوزة في هذه الفترة. راجع الحجز ثم اعتمد الفاتورة."},
        {"WEB_ROOM_UNAVAILABLE", "الغرفة غير موجودة أو ليست غرفة الآن."},
        {"WEB_ROOM_REQUIRED", "اختر الغرفة."},
        {"WEB_COMMISSION_IN_DESKTOP", "للصنف عمولة تُسجَّل من برنامج سيلا."},
        {"WEB_GIFT_IN_DESKTOP", "للصنف هدية تُضاف من برنامج سيلا."},
        {"WEB_CARD_AMOUNT_INVALID", "مبلغ البطاقة غير صحيح."},
        {"WEB_MESSAGE_FAILED", "تعذر إرسال الرسالة."},
        {"WEB_MESSAGE_UNCONFIRMED", "انقطع الاتصال أثناء الإرسال؛ قد تكون الرسالة وصلت."}
    }

    ''' <summary>
    ''' Shared select list for both request queries in LoadSnapshot, so the filtered and awaiting
    ''' tables carry the same columns for Decorate and OrderAwaitingRows.
    ''' </summary>
    Private Const RequestColumns As String = "RequestID,UserNo,UserName,Kind,State,Attempts,NextAttemptUtc,ReceivedUtc,ProcessedUtc,CapturedUtc,ErrorCode,ErrorField,ErrorMessage,SheetID,DocumentID,DocumentNo,ResultCode,OfflineDevice,OfflineRef,ReplacesRequestID,SupersededBy,LastActor,DocumentState,HasStack"

    ''' <summary>يملأ حقول العرض المشتقة في اللقطة كلها (تسمية الأجهزة من لقطة واحدة، بلا استعلام لكل سطر).</summary>
    Friend Shared Sub DecorateSnapshot(snapshot As SilaWebSyncSnapshot)
        ' Device names are collected once from the devices table and reused for both request
        ' tables, with no query per row. A null snapshot is ignored.
        If snapshot Is Nothing Then Exit Sub
        Dim names As Dictionary(Of String, String) = DesktopNames(snapshot.Devices)
        Decorate(snapshot.Requests, awaiting:=False, desktopNames:=names)
        Decorate(snapshot.Awaiting, awaiting:=True, desktopNames:=names)
        DecorateAudit(snapshot.Audit)
        DecorateDevices(snapshot.Devices)
    End Sub

    ''' <summary>أسماء أجهزة سطح المكتب بحسب كود الجهاز كما يرد في OfflineDevice.</summary>
    Friend Shared Function DesktopNames(devices As DataTable) As Dictionary(Of String, String)
        ' Returns an empty map when the devices table or either needed column is missing. Only
        ' desktop rows with a non-empty cleaned name are added, and a later row with the same code
        ' overwrites an earlier one.
        Dim names As New Dictionary(Of String, String)(StringComparer.Ordinal)
        If devices Is Nothing OrElse Not devices.Columns.Contains("DeviceName") OrElse Not devices.Columns.Contains("DeviceCode") Then Return names
        For Each row As DataRow In devices.Rows
            Dim name As String = CleanDeviceName(TextOf(row, "DeviceName"))
            Dim code As Integer
            ' IsDesktop arrives as a bit, which TextOf turns into "True" or "False". Keys are
            ' written the way OfflineDevice stores codes: device 7 is keyed "07" and device 123 is
            ' keyed "123".
            If name <> "" AndAlso TextOf(row, "IsDesktop") = "True" AndAlso
               Integer.TryParse(TextOf(row, "DeviceCode"), NumberStyles.Integer, CultureInfo.InvariantCulture, code) Then
                ' الكود الأقل من 100 يُكتب برقمين.
                names(If(code < 100, code.ToString("00", CultureInfo.InvariantCulture), code.ToString(CultureInfo.InvariantCulture))) = name
            End If
        Next
        Return names
    End Function

    ''' <summary>
    ''' Same 60-second rule as RefreshPermissionCache, but it reuses the caller's open connection
    ''' and lets SQL errors propagate instead of caching a denial.
    ''' </summary>
    Private Function HasManageCached(c As SqlConnection) As Boolean
        If (DateTime.UtcNow - permissionCacheUtc).TotalSeconds >= 60 Then
            cachedManage = HasManage(c, Nothing)
            cachedView = cachedManage OrElse HasView(c, Nothing)
            permissionCacheUtc = DateTime.UtcNow
        End If
        Return cachedManage
    End Function

    ''' <summary>
    ''' Adds the display columns when missing, so decorating a table twice just overwrites them.
    ''' BeginLoadData and EndLoadData suspend notifications and constraint checks while each row is
    ''' written. Optional columns such as Origin read as empty through TextOf.
    ''' </summary>
    Friend Shared Sub Decorate(table As DataTable, awaiting As Boolean, Optional desktopNames As Dictionary(Of String, String) = Nothing)
        If table Is Nothing Then Exit Sub
        For Each name As String In {"KindText", "StateText", "ErrorText", "SourceText", "DocumentText", "ChainText", "ReviewText", "ResultText"}
            If Not table.Columns.Contains(name) Then table.Columns.Add(name, GetType(String))
        Next
        For Each name As String In {"ReceivedLocal", "ProcessedLocal", "NextAttemptLocal", "CapturedLocal"}
            If Not table.Columns.Contains(name) Then table.Columns.Add(name, GetType(DateTime))
        Next
        table.BeginLoadData()
        For Each row As DataRow In table.Rows
            Dim kind As String = TextOf(row, "Kind")
            Dim state As String = TextOf(row, "State")
            row("KindText") = KindText(kind)
            ' Superseded is true when SupersededBy holds any text; StateLabel then marks failed or
            ' cancelled rows as re-sent.
            row("StateText") = StateLabel(state, TextOf(row, "SupersededBy") <> "")
            row("ErrorText") = CustomerErrorText(TextOf(row, "ErrorCode"), TextOf(row, "ErrorField"), TextOf(row, "ErrorMessage"))
            Dim devName As String = Nothing
            ' TryGetValue leaves devName as Nothing when the device code has no name, and
            ' SourceLabel then returns the label without a name.
            If desktopNames IsNot Nothing Then desktopNames.TryGetValue(TextOf(row, "OfflineDevice"), devName)
            row("SourceText") = SourceLabel(TextOf(row, "OfflineRef"), TextOf(row, "Origin"), devName)
            row("DocumentText") = DocumentLabel(TextOf(row, "DocumentState"), TextOf(row, "DocumentNo"))
            row("ChainText") = If(TextOf(row, "SupersededBy") <> "", "استُبدل بطلب جديد",
                              If(TextOf(row, "ReplacesRequestID") <> "", "يحل محل طلب سابق", ""))
            row("ResultText") = ResultLabel(TextOf(row, "ResultCode"))
            row("ReceivedLocal") = LocalOf(row, "ReceivedUtc")
            row("ProcessedLocal") = LocalOf(row, "ProcessedUtc")
            ' The next attempt time is shown only for pending rows. For any other state it is
            ' DBNull even when the column holds a value.
            row("NextAttemptLocal") = If(state = "pending", LocalOf(row, "NextAttemptUtc"), CObj(DBNull.Value))
            row("CapturedLocal") = LocalOf(row, "CapturedUtc")
            ' ReviewText is filled only for the awaiting table and only when ReviewJson was
            ' selected; it stays null elsewhere.
            If awaiting AndAlso table.Columns.Contains("ReviewJson") Then row("ReviewText") = ReviewText(TextOf(row, "ReviewJson"))
        Next
        table.EndLoadData()
    End Sub

    ''' <summary>تسمية نوع الطلب للشاشة، مع أنواع الجهاز الخاصة.</summary>
    Friend Shared Function KindText(kind As String) As String
        ' The desktop-specific kinds and stock.count.submit get local labels first. Every other
        ' code, with null treated as empty, goes to SilaWebRequests.KindLabel.
        Select Case If(kind, "")
            Case "desktop.gap" : Return "رقم ناقص من الجهاز"
            Case "desktop.void" : Return "إلغاء مستند من الجهاز"
            Case "desktop.note" : Return "اعتمد نسخة الشركة من الفرع"
            Case "stock.count.submit" : Return "مذكرة جرد"
            Case Else : Return SilaWebRequests.KindLabel(kind)
        End Select
    End Function

    ''' <summary>
    ''' Web devices get the kitchen and agent texts. Desktop devices show a dash there and get their
    ''' name and stopped state instead.
    ''' </summary>
    Private Shared Sub DecorateDevices(table As DataTable)
        If table Is Nothing Then Exit Sub
        For Each name As String In {"KitchenText", "AgentText", "ReleasedText", "SourceText"}
            If Not table.Columns.Contains(name) Then table.Columns.Add(name, GetType(String))
        Next
        If Not table.Columns.Contains("LastSeenLocal") Then table.Columns.Add("LastSeenLocal", GetType(DateTime))
        table.BeginLoadData()
        For Each row As DataRow In table.Rows
            Dim isDesktop As Boolean = TextOf(row, "IsDesktop") = "True"
            row("SourceText") = If(isDesktop, SourceLabel("", "desktop", TextOf(row, "DeviceName")), "ويب")
            row("KitchenText") = If(isDesktop, "—", If(TextOf(row, "KitchenStation") = "True", "محطة طباعة", "—"))
            row("AgentText") = If(isDesktop, "—", If(TextOf(row, "AgentPaired") = "True", "مقترن", "غير مقترن"))
            ' Status priority: released wins over stopped, and stopped counts only for desktop
            ' devices. A desktop row with Released false, Stopped true and GapCount 2 shows the
            ' stopped label followed by the missing-document note.
            Dim rel As String
            If TextOf(row, "Released") = "True" Then
                rel = "مفرج عنه"
            ElseIf isDesktop AndAlso TextOf(row, "Stopped") = "True" Then
                rel = "موقوف"
            Else
                rel = "يعمل"
            End If
            ' جهاز سطح مكتب له أرقام ناقصة يُنبَّه عليه في الحالة.
            Dim gaps As Integer
            If isDesktop AndAlso Integer.TryParse(TextOf(row, "GapCount"), gaps) AndAlso gaps > 0 Then
                rel &= " — مستند ناقص من الجهاز"
            End If
            row("ReleasedText") = rel
            row("LastSeenLocal") = LocalOf(row, "LastSeenUtc")
        Next
        table.EndLoadData()
    End Sub

    ''' <summary>نتيجة التنفيذ (ResultCode) بالعربي.</summary>
    Public Shared Function ResultLabel(resultCode As String) As String
        ' Null is treated as empty and yields an empty label.
        Select Case If(resultCode, "")
            Case "" : Return ""
            Case "created" : Return "أُنشئت البطاقة"
            Case "existing" : Return "بطاقة موجودة"
            Case "updated" : Return "عُدّلت البطاقة"
            Case "offline" : Return "بلا اتصال"
            Case "preview" : Return "معاينة"
            Case "desktop.gap" : Return "علامة رقم ناقص"
            Case "desktop.void" : Return "إلغاء مستند"
            Case "desktop.note" : Return "اعتمد الفرع نسخة الشركة"
            Case "WEB_OFFLINE_DUPLICATE" : Return "مكرر لم يُعَد"
            ' Unrecognised codes starting with WEB_ show the generic for-review label; any other
            ' unknown code is shown as is.
            Case Else : Return If(resultCode.StartsWith("WEB_", StringComparison.Ordinal), "للمراجعة", resultCode)
        End Select
    End Function

    ''' <summary>
    ''' Adds action, detail and local-time columns, then fills a readable actor name wherever the
    ''' join found no user.
    ''' </summary>
    Private Shared Sub DecorateAudit(table As DataTable)
        If table Is Nothing Then Exit Sub
        For Each name As String In {"ActionText", "DetailText"}
            If Not table.Columns.Contains(name) Then table.Columns.Add(name, GetType(String))
        Next
        If Not table.Columns.Contains("AtLocal") Then table.Columns.Add("AtLocal", GetType(DateTime))
        table.BeginLoadData()
        For Each row As DataRow In table.Rows
            row("ActionText") = ActionLabel(TextOf(row, "Action"))
            row("DetailText") = DetailLabel(TextOf(row, "Detail"))
            row("AtLocal") = LocalOf(row, "AtUtc")
            ' Fallback name: Actor 0 or null shows the administrator label, -2 shows the cloud
            ' label, and any other number shows as #n. For example, Actor 15 without a user row
            ' shows "#15".
            If TextOf(row, "ActorName") = "" Then
                row("ActorName") = If(Convert.ToInt64(If(IsDBNull(row("Actor")), CObj(0L), row("Actor")), CultureInfo.InvariantCulture) = 0L, "المسؤول",
                    If(TextOf(row, "Actor") = "-2", "سحابة سيلا", "#" & TextOf(row, "Actor")))
            End If
        Next
        table.EndLoadData()
    End Sub

    ''' <summary>
    ''' Returns an empty string for a null row, a missing column or a DBNull value, so callers can
    ''' read optional columns such as Origin without checks. Other values are formatted with
    ''' invariant culture, so a bit becomes "True" or "False".
    ''' </summary>
    Friend Shared Function TextOf(row As DataRow, column As String) As String
        If row Is Nothing OrElse Not row.Table.Columns.Contains(column) OrElse IsDBNull(row(column)) Then Return ""
        Return Convert.ToString(row(column), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The stored value is taken as UTC whatever its Kind, then converted to the machine's local
    ''' time zone. A missing column or null returns DBNull, which the DateTime display columns
    ''' accept.
    ''' </summary>
    Private Shared Function LocalOf(row As DataRow, column As String) As Object
        If Not row.Table.Columns.Contains(column) OrElse IsDBNull(row(column)) Then Return DBNull.Value
        Return DateTime.SpecifyKind(Convert.ToDateTime(row(column), CultureInfo.InvariantCulture), DateTimeKind.Utc).ToLocalTime()
    End Function

    ''' <summary>تسمية الحالة بالعربي لعرض المدير. الرمز الخام يبقى في State؛ هذا عرض فقط.</summary>
    Public Shared Function StateLabel(state As String, superseded As Boolean) As String
        ' Unknown states are returned unchanged; null becomes an empty string.
        Select Case If(state, "")
            Case "pending" : Return "بانتظار المعالجة"
            Case "processing" : Return "قيد المعالجة"
            Case "done" : Return "منفّذ"
            Case "awaiting_approval" : Return "بانتظار الاعتماد"
            Case "failed" : Return If(superseded, "فشل (أُعيد)", "فشل")
            Case "cancelled" : Return If(superseded, "ملغى (أُعيد)", "ملغى")
            Case Else : Return If(state, "")
        End Select
    End Function

    ''' <summary>منشأ الطلب مختصرًا: رقم بلا اتصال، أو طلب مباشر من الويب.</summary>
    Public Shared Function SourceLabel(offlineRef As String) As String
        ' A non-blank offline reference is trimmed and appended to the offline label; otherwise
        ' the request is labelled as coming from the web.
        If Not String.IsNullOrWhiteSpace(offlineRef) Then Return "بلا اتصال " & offlineRef.Trim()
        Return "من الويب"
    End Function

    Public Shared Function SourceLabel(offlineRef As String, origin As String) As String
        ' Origin "desktop", trimmed and compared case-sensitively, takes priority over any offline
        ' reference.
        If String.Equals(If(origin, "").Trim(), "desktop", StringComparison.Ordinal) Then Return "سطح المكتب"
        Return SourceLabel(offlineRef)
    End Function

    ''' <summary>مع اسم جهاز سطح المكتب إن كان معروفًا.</summary>
    Public Shared Function SourceLabel(offlineRef As String, origin As String, deviceName As String) As String
        ' The device name is appended only for desktop-origin rows and only when cleaning leaves
        ' text, joined with a dash.
        Dim label As String = SourceLabel(offlineRef, origin)
        Dim name As String = CleanDeviceName(deviceName)
        If name = "" OrElse Not String.Equals(If(origin, "").Trim(), "desktop", StringComparison.Ordinal) Then Return label
        Return label & " — " & name
    End Function

    ''' <summary>تنظيف اسم الجهاز: بلا محارف تحكم أو اتجاه، مسافات مضغوطة، وطول أقصاه DeviceNameMaxLength.</summary>
    Public Shared Function CleanDeviceName(text As String) As String
        ' Treats each control character, whitespace, left-to-right and right-to-left mark (U+200E,
        ' U+200F), bidi embedding or override (U+202A to U+202E) and bidi isolate (U+2066 to
        ' U+2069) as a blank. Runs of blanks become one space, so "  Front", two U+200F marks,
        ' then "Desk  " becomes "Front Desk".
        If String.IsNullOrEmpty(text) Then Return ""
        Dim sb As New StringBuilder(text.Length)
        ' Starting as True drops leading blanks, because a space is written only after a visible
        ' character.
        Dim lastSpace As Boolean = True
        For Each c As Char In text
            Dim cp As Integer = AscW(c)
            Dim blank As Boolean = Char.IsControl(c) OrElse Char.IsWhiteSpace(c) OrElse
                                   cp = &H200E OrElse cp = &H200F OrElse
                                   (cp >= &H202A AndAlso cp <= &H202E) OrElse (cp >= &H2066 AndAlso cp <= &H2069)
            If blank Then
                If Not lastSpace Then sb.Append(" "c)
                lastSpace = True
            Else
                sb.Append(c)
                lastSpace = False
            End If
        Next
        Dim result As String = sb.ToString().Trim()
        ' Names over DeviceNameMaxLength (60) are cut. If character 60 is the first half of a
        ' surrogate pair, the cut moves to 59 so no half pair is kept, and trailing spaces left by
        ' the cut are trimmed.
        If result.Length > DeviceNameMaxLength Then
            Dim take As Integer = DeviceNameMaxLength
            If Char.IsHighSurrogate(result(take - 1)) Then take -= 1
            result = result.Substring(0, take).TrimEnd()
        End If
        Return result
    End Function

    ''' <summary>اسم الجهاز للواجهة، وإلا أول 8 محارف من اسم الجهاز في الشبكة (Machine).</summary>
    Public Shared Function DeviceLabel(deviceName As String, machine As String) As String
        ' Uses the cleaned name when there is one, else the trimmed machine name cut to 8
        ' characters, so "WORKSTATION-12" becomes "WORKSTAT". Both missing gives an empty string.
        Dim name As String = CleanDeviceName(deviceName)
        If name <> "" Then Return name
        Dim m As String = If(machine, "").Trim()
        Return If(m.Length > 8, m.Substring(0, 8), m)
    End Function

    ''' <summary>حالة المستند في سيلا (DocumentState) مع رقمه: محذوف، مفقود، معلّق، معتمد.</summary>
    Public Shared Function DocumentLabel(documentState As String, documentNo As String) As String
        ' The number is trimmed. A deleted document adds it in parentheses, a missing one omits
        ' it, a waiting one appends the waiting label, and a posted one shows just the number. Any
        ' other state returns the number alone, possibly empty.
        Dim no As String = If(documentNo, "").Trim()
        Select Case If(documentState, "")
            Case "deleted" : Return "حُذف المستند" & If(no = "", "", " (" & no & ")")
            Case "missing" : Return "المستند غير موجود"
            Case "waiting" : Return If(no = "", "معلّق", no & " — معلّق")
            Case "posted" : Return If(no = "", "معتمد", no)
            Case Else : Return no
        End Select
    End Function

    ''' <summary>نص الخطأ الكامل لعرض المدير: السبب بالعربي، ثم الحقل، ثم الرسالة.</summary>
    Public Shared Function ErrorText(code As String, field As String, message As String) As String
        ' With no code, only the message is returned. For code WEB_LINES_REQUIRED, field "lines"
        ' and message "empty", the result is the Arabic label followed by " [lines] — empty". A
        ' message equal to the code is dropped so the code is not shown twice.
        code = If(code, "").Trim()
        field = If(field, "").Trim()
        message = If(message, "").Trim()
        If code = "" Then Return message
        Dim label As String = ErrorLabel(code)
        If field <> "" Then label &= " [" & field & "]"
        If message <> "" AndAlso Not String.Equals(message, code, StringComparison.Ordinal) Then label &= " — " & message
        Return label
    End Function

    ''' <summary>مسار JSON التقني للسطر (lines[2].qty) يصير "السطر 3"؛ غيره من المسارات التقنية لا يُعرض،
    ''' وما سواها يُعرض كما هو.</summary>
    Friend Shared Function CustomerFieldLabel([field] As String) As String
        Dim f As String = If([field], String.Empty).Trim()
        If f.Length = 0 Then Return String.Empty
        If Regex.IsMatch(f, "^[a-z0-9_.\[\]]+$") Then
            Dim lineMatch As Match = Regex.Match(f, "^lines\[(\d+)\]")
            Dim index As Integer
            If lineMatch.Success AndAlso
               Integer.TryParse(lineMatch.Groups(1).Value, NumberStyles.Integer, CultureInfo.InvariantCulture, index) AndAlso index >= 0 Then
                Return "السطر " & (index + 1).ToString(CultureInfo.InvariantCulture)
            End If
            Return String.Empty
        End If
        Return f
    End Function

    ''' <summary>نص الخطأ للعرض: الحقل العملي ثم السبب بالعربي، ثم الرسالة إن اختلفت عن الرمز.</summary>
    Friend Shared Function CustomerErrorText(code As String, [field] As String, message As String) As String
        ' Unlike ErrorText, this puts the readable field label first as a prefix and hides raw
        ' technical paths.
        code = If(code, String.Empty).Trim()
        message = If(message, String.Empty).Trim()
        If code.Length = 0 Then Return message
        Dim fieldLabel As String = CustomerFieldLabel([field])
        ' The card-changed code with a known field gets its own sentence naming the field, which
        ' replaces both the generic label and the message.
        If fieldLabel.Length > 0 AndAlso String.Equals(code, "WEB_DESKTOP_CARD_CHANGED", StringComparison.Ordinal) Then
            Return "غيّرت الشركة " & fieldLabel & " في هذه البطاقة أيضًا. اختر القيمة الصحيحة ثم اعتمد."
        End If
        Dim result As String = ErrorLabel(code)
        If fieldLabel.Length > 0 Then result = fieldLabel & ": " & result
        If message.Length > 0 AndAlso Not String.Equals(message, code, StringComparison.Ordinal) Then result &= " — " & message
        Return result
    End Function

    ''' <summary>سبب عربي مختصر لرمز الخطأ؛ الرمز المجهول يظهر كما هو.</summary>
    Public Shared Function ErrorLabel(code As String) As String
        ' Lookup is ordinal and exact. Codes with the WEB_IMPORT_ prefix get a generic
        ' technical-failure text with the part after the 11-character prefix, so WEB_IMPORT_FK
        ' shows "FK". Any other unknown code is returned as is.
        Dim label As String = Nothing
        If ErrorLabels.TryGetValue(If(code, ""), label) Then Return label
        If If(code, "").StartsWith("WEB_IMPORT_", StringComparison.Ordinal) Then _
            Return "تعذّر حفظ المستند في سيلا لسبب فني (" & code.Substring(11) & ")."
        Return If(code, "")
    End Function

    ''' <summary>ملاحظات المراجعة بالعربي بلا تكرار، مفصولة بـ«؛».</summary>
    Public Shared Function ReviewText(json As String) As String
        ' Reads the "review" array of the JSON object and turns each entry's code and field into
        ' text. It removes duplicates in first-seen order, trims trailing periods and question
        ' marks, then joins the lines with the Arabic semicolon and adds one final period. Entries
        ' without a code produce empty lines, which the length filter drops.
        If String.IsNullOrWhiteSpace(json) Then Return ""
        Try
            Dim review As JArray = TryCast(JObject.Parse(json)("review"), JArray)
            If review Is Nothing OrElse review.Count = 0 Then Return ""
            Dim customerLines As IEnumerable(Of String) = _
                From r In review.OfType(Of JObject)() Select CustomerErrorText(CStr(r("code")), CStr(r("field")), "")
            Dim displayLines As List(Of String) = (
                From line As String In customerLines.Distinct()
                Let text = line.Trim().TrimEnd("."c, "?"c, "؟"c)
                Where text.Length > 0
                Select text).ToList()
            If displayLines.Count = 0 Then Return ""
            Return String.Join("؛ ", displayLines) & "."
        Catch ex As JsonException
            ' Unparseable JSON, including a root that is not an object, gives no review text
            ' instead of failing the whole snapshot.
            Return ""
        End Try
    End Function

    ''' <summary>رموز ملاحظات المراجعة بلا تكرار.</summary>
    Friend Shared Function ReviewCodes(json As String) As List(Of String)
        ' Same source as ReviewText, but returns the distinct non-empty codes in first-seen order.
        ' Invalid JSON or a missing array returns an empty list.
        Dim codes As New List(Of String)
        If String.IsNullOrWhiteSpace(json) Then Return codes
        Try
            Dim review As JArray = TryCast(JObject.Parse(json)("review"), JArray)
            If review Is Nothing Then Return codes
            For Each code As String In review.OfType(Of JObject)().Select(Function(r) If(r("code") Is Nothing, "", CStr(r("code")))).Where(Function(x) x <> "").Distinct()
                codes.Add(code)
            Next
        Catch ex As JsonException
        End Try
        Return codes
    End Function

    ''' <summary>تسمية مختصرة لملاحظة المراجعة في الاعتماد دفعة.</summary>
    Friend Shared Function BatchRemarkLabel(code As String) As String
        ' Short labels for the remark list shown before batch approval. Codes without a short form
        ' fall back to ErrorLabel.
        Select Case If(code, "")
            Case "WEB_INSUFFICIENT_STOCK" : Return "نقص مخزون"
            Case "WEB_CREDIT_LIMIT" : Return "عميل تجاوز حده"
            Case "WEB_PRICE_NOT_ALLOWED" : Return "سعر مختلف عن المسموح"
            Case "WEB_DESKTOP_PERIOD_LOCKED" : Return "فترة مقفلة"
            Case "WEB_DESKTOP_DATE_FUTURE" : Return "تاريخ بعد اليوم"
            Case "WEB_DESKTOP_CLOCK_DRIFT" : Return "فرق ساعة الجهاز"
            Case "WEB_DESKTOP_NO_SHIFT" : Return "بلا وردية مفتوحة"
            Case "WEB_DESKTOP_USER_STOPPED" : Return "المستخدم موقوف"
            Case "WEB_DESKTOP_COUNT_MOVED" : Return "صنف تحرّك بعد العد"
            Case "WEB_DESKTOP_COUNT_BOOK_DIFFERS" : Return "رصيد الصنف يختلف عن رصيد الفرع"
            Case "WEB_DESKTOP_SETTLEMENT_BALANCE" : Return "تسوية تُحسب على رصيد الخزينة الآن"
            Case "WEB_DESKTOP_SERIAL_UNAVAILABLE", "WEB_DESKTOP_SERIAL_IN_STOCK", "WEB_DESKTOP_SERIAL_NOT_SOLD" : Return "رقم تسلسلي للمراجعة"
            Case "WEB_DESKTOP_TOTALS_DIFFER" : Return "إجماليات مختلفة عن حساب المركز"
            Case "WEB_DESKTOP_DOC_CHANGED" : Return "مستند غيّرته الشركة أثناء انقطاع الفرع"
            Case "WEB_DESKTOP_DOC_GONE" : Return "مستند حُذف في الشركة"
            Case "WEB_ACCOUNT_NATURE" : Return "طبيعة الحساب"
            Case "WEB_DESKTOP_SHIFT_DOCS_MISSING" : Return "مستندات لم تصل من الجهاز"
            Case "WEB_DESKTOP_SHIFT_DOCS_WAITING" : Return "مستندات الوردية تُعتمد أولًا"
            Case "WEB_DESKTOP_SHIFT_LATE_DOCS" : Return "مستندات بعد وقت الإقفال"
            Case "WEB_DESKTOP_SHIFT_NOT_OPENED", "WEB_DESKTOP_SHIFT_NOT_CURRENT" : Return "وردية تغيّرت في الشركة"
            Case "WEB_SHIFT_NOTE_REQUIRED", "WEB_SHIFT_DIFFERENCE" : Return "فرق في معدود الوردية"
            Case "WEB_DESKTOP_SHIFT_MISMATCH" : Return "وردية غير وردية الفرع"
            Case "WEB_DESKTOP_SHIFT_BOOK_DIFFERS" : Return "رصيد خزينة يختلف عن الفرع"
            Case "WEB_DESKTOP_INVOICE_WAITING" : Return "فاتورة الإيصال تُعتمد أولًا"
            Case "WEB_DESKTOP_INVOICE_MISSING" : Return "فاتورة الإيصال لم تصل"
            Case "WEB_DESKTOP_CARD_CHANGED" : Return "بطاقة غيّرتها الشركة أيضًا: تؤخذ قيمة الفرع"
            Case "WEB_DESKTOP_CARD_STOPPED" : Return "بطاقة أوقفتها الشركة: يُكتب تعديل الفرع"
            Case "WEB_DESKTOP_CARD_NO_RIGHT" : Return "تعديل بطاقة يعتمده صاحب الحق"
            Case "WEB_DESKTOP_CARD_DELETED" : Return "بطاقة حُذفت في الشركة"
            Case "WEB_DESKTOP_CARD_ROW_REFUSED" : Return "سطر بطاقة لم يُكتب"
            Case Else : Return ErrorLabel(If(code, ""))
        End Select
    End Function

    ''' <summary>هل الرمز ملاحظة مراجعة تُعرض قبل الاعتماد دفعة.</summary>
    Friend Shared Function IsBatchRemark(code As String) As Boolean
        ' Empty codes and these ordering, draft, shift-count, right and period codes are not
        ' listed as remarks before batch approval; any other code is.
        Select Case If(code, "")
            Case "", "WEB_DESKTOP_CURRENCY_ORDER", "WEB_DESKTOP_COUNT_DRAFT", "WEB_DESKTOP_SHIFT_COUNTED" : Return False
            Case "WEB_DESKTOP_APPROVE_ORDER" : Return False
            Case "WEB_DESKTOP_APPROVE_RIGHT" : Return False
            Case "WEB_DESKTOP_PERIOD_LOCKED" : Return False
            Case Else : Return True
        End Select
    End Function

    ''' <summary>سبب رفض اعتماد طلب ضمن الدفعة.</summary>
    Friend Shared Function BatchRefusalText(code As String) As String
        ' The conflict codes share one refresh hint, and the period-locked code uses
        ' PeriodLockedStop. Anything else goes through ErrorText with no field and no message.
        Select Case If(code, "")
            Case "WEB_ALREADY_POSTED", "WEB_DOCUMENT_NOT_FOUND", "WEB_DOCUMENT_CHANGED", "WEB_EDIT_POSTED_IN_DESKTOP" : Return "تغيّر المستند. حدّث القائمة."
            Case "WEB_APPROVE_IN_DESKTOP" : Return "يُعتمد من شاشته"
            Case "WEB_ACCOUNT_UNAVAILABLE" : Return "اختر اسم الحساب أو الخزينة من شاشة المستند ثم اعتمده."
            Case "WEB_SHIFT_CLOSE_WAITING" : Return "الوردية باقية مفتوحة."
            Case "WEB_DESKTOP_PERIOD_LOCKED" : Return PeriodLockedStop
            Case Else : Return ErrorText(If(code, ""), "", "")
        End Select
    End Function

    ''' <summary>ترتيب الطلبات المنتظرة: إقفال الوردية أخيرًا، ثم وقت الالتقاط، ثم وقت الوصول.</summary>
    Friend Shared Function OrderAwaitingRows(rows As IEnumerable(Of DataRow)) As List(Of DataRow)
        ' Shift closes sort after everything else so their documents are approved first; the other
        ' rows go by capture time, then arrival. OrderBy is stable, so rows with equal keys keep
        ' their input order.
        Return rows.OrderBy(Function(r) If(SilaWebRequests.BatchApproveServiceKind(TextOf(r, "Kind")) = "shift.close", 1, 0)) _
                   .ThenBy(Function(r) AwaitingMoment(r, "CapturedUtc")) _
                   .ThenBy(Function(r) AwaitingMoment(r, "ReceivedUtc")).ToList()
    End Function

    ''' <summary>
    ''' Tries the requested column, then ReceivedUtc. A row with neither value sorts last with
    ''' DateTime.MaxValue.
    ''' </summary>
    Private Shared Function AwaitingMoment(row As DataRow, column As String) As DateTime
        For Each name As String In {column, "ReceivedUtc"}
            If row.Table.Columns.Contains(name) AndAlso Not IsDBNull(row(name)) Then
                Return Convert.ToDateTime(row(name), CultureInfo.InvariantCulture)
            End If
        Next
        Return DateTime.MaxValue
    End Function

    ''' <summary>تسمية عمليات السجل بالعربي.</summary>
    Public Shared Function ActionLabel(action As String) As String
        ' Unknown actions are shown as their raw code.
        Select Case If(action, "")
            Case "request_failed" : Return "فشل طلب"
            Case "request_deferred" : Return "تأجيل طلب"
            Case "request_approved_desktop" : Return "اعتُمد المستند من البرنامج"
            Case "request_approved_batch" : Return "اعتُمد دفعة من البرنامج"
            Case "request_retry" : Return "إعادة المحاولة"
            Case "request_cancel" : Return "إلغاء طلب"
            Case "request_resubmit" : Return "تعديل وإعادة"
            Case "worker_wake" : Return "تشغيل المزامنة الآن"
            Case "install", "auto_install" : Return "تحديث ربط سيلا ويب"
            Case "enable" : Return "تشغيل سيلا ويب"
            Case "disable" : Return "إيقاف سيلا ويب"
            Case "user_enable" : Return "تفعيل مستخدم للويب"
            Case "user_disable" : Return "إيقاف مستخدم من الويب"
            Case "desktop.device.name" : Return "تسمية جهاز سطح المكتب"
            Case "desktop.reference.enable" : Return "تفعيل المرجع الكامل على جهاز"
            Case "desktop.reference.remove" : Return "إزالة المرجع الكامل من جهاز"
            Case "desktop.user.allow" : Return "السماح لموظف بالعمل دون اتصال"
            Case "desktop.user.exclude" : Return "منع موظف من العمل دون اتصال"
            Case "desktop_count_session" : Return "فتح مذكرة الجرد"
            Case Else : Return If(action, "")
        End Select
    End Function

    ''' <summary>تفاصيل عملية السجل (JSON) بنص مقروء؛ النص غير الصالح يظهر كما هو.</summary>
    Private Shared Function DetailLabel(detail As String) As String
        ' Builds a " · "-joined summary from known JSON keys in a fixed order: source, kind, batch
        ' flag, accepted remarks, error, reason, request user, new request. Text that does not
        ' parse as a JSON object is shown unchanged.
        If String.IsNullOrWhiteSpace(detail) Then Return ""
        Try
            Dim o As JObject = JObject.Parse(detail)
            Dim parts As New List(Of String)
            Dim source As String = CStr(o("by"))
            If source = "worker" Then
                parts.Add("العامل")
            ElseIf source = "desktop" Then
                parts.Add("من البرنامج")
            ElseIf source = "web" Then
                parts.Add("من سيلا ويب")
            End If
            If o("kind") IsNot Nothing Then parts.Add(SilaWebRequests.KindLabel(CStr(o("kind"))))
            If o("batch") IsNot Nothing AndAlso CBool(o("batch")) Then parts.Add("اعتماد دفعة قبل ملاحظات المراجعة")
            ' Accepted remarks count as present when their JSON text is longer than 2 characters,
            ' so an empty array "[]" adds nothing.
            If o("accepted") IsNot Nothing AndAlso o("accepted").ToString().Length > 2 Then parts.Add("قُبلت الملاحظات")
            If o("code") IsNot Nothing AndAlso CStr(o("code")) <> "" Then parts.Add(CustomerErrorText(CStr(o("code")), CStr(o("field")), ""))
            If o("reason") IsNot Nothing AndAlso CStr(o("reason")) <> "" Then parts.Add("السبب: " & CStr(o("reason")))
            If o("user_no") IsNot Nothing Then parts.Add("مستخدم الطلب #" & CStr(o("user_no")))
            ' Shows the first 8 characters of the new request's GUID text.
            If o("new_request") IsNot Nothing Then parts.Add("الطلب الجديد " & CStr(o("new_request")).Substring(0, 8))
            Return String.Join(" · ", parts)
        Catch ex As JsonException
            Return detail
        End Try
    End Function

    ''' <summary>يحدد لكل طلب منتظر هل يملك المستخدم اعتماده دفعةً (CanApprove) أو قرار مستند الفرع
    ''' (CanBranchDoc): الدفتر ظاهر له، والصلاحية المطابقة لنوع المستند.</summary>
    Friend Sub MarkBatchApprove(c As SqlConnection, table As DataTable)
        ' Makes two passes over the awaiting rows. The first pass resets both flags and gathers
        ' the sheet IDs and count-session IDs that need a lookup. One query then checks the count
        ' sessions, and another reads each sheet's document type and whether the actor can see it.
        ' The second pass decides each row, caching each right in knownRight so EvaluateKey runs
        ' once per combination.
        If table Is Nothing Then Exit Sub
        If Not table.Columns.Contains("CanApprove") Then table.Columns.Add("CanApprove", GetType(Boolean))
        If Not table.Columns.Contains("CanBranchDoc") Then table.Columns.Add("CanBranchDoc", GetType(Boolean))
        table.BeginLoadData()
        Try
            ' Exiting here still runs the Finally block, so EndLoadData always follows
            ' BeginLoadData.
            If table.Rows.Count = 0 Then Exit Sub
            ' Lookups filled by the two queries below. Each is keyed by the IDs gathered in the
            ' first pass; a missing key means the sheet or session was not found.
            Dim docTypeBySheet As New Dictionary(Of Integer, Integer)
            Dim visibleBySheet As New Dictionary(Of Integer, Boolean)
            Dim countApproved As New HashSet(Of Long)
            Dim sheetIds As New List(Of Integer)
            Dim jardIds As New List(Of Long)
            For Each r As DataRow In table.Rows
                r("CanApprove") = False
                r("CanBranchDoc") = False
                ' BatchApproveServiceKind maps the request kind to its approval service. An empty
                ' result means the kind cannot be approved in a batch.
                Dim svc As String = SilaWebRequests.BatchApproveServiceKind(TextOf(r, "Kind"))
                If svc = "branchdoc.apply" Then
                    ' IDs are capped at Integer.MaxValue before CInt, so a large value cannot
                    ' overflow the conversion.
                    Dim bSheet As Integer = CInt(Math.Min(Integer.MaxValue, IdOf(r, "SheetID")))
                    If IsBranchDocWaiting(r) AndAlso bSheet > 0 AndAlso Not sheetIds.Contains(bSheet) Then sheetIds.Add(bSheet)
                    Continue For
                End If
                If svc = "workorder.delete" Then Continue For
                If svc = "" OrElse svc = "shift.close" OrElse svc = "card.apply" Then Continue For ' تُقاس في الحلقة الثانية بلا دفتر
                ' Count approvals are checked by the session in DocumentID, whatever DocumentState
                ' holds. Every other service needs the document to be waiting.
                If svc = "count.approve" Then
                    Dim countId As Long = IdOf(r, "DocumentID")
                    If countId > 0 AndAlso Not jardIds.Contains(countId) Then jardIds.Add(countId)
                ElseIf TextOf(r, "DocumentState") <> "waiting" Then
                    Continue For ' المستند المنتظر فقط يُقاس
                End If
                Dim sheet As Integer = CInt(Math.Min(Integer.MaxValue, IdOf(r, "SheetID")))
                If sheet > 0 AndAlso Not sheetIds.Contains(sheet) Then sheetIds.Add(sheet)
            Next
            ' The IN list is built from parsed Long values, so only digits and commas reach the
            ' SQL text. A session qualifies when the memo table exists, the row is not deleted,
            ' and its status is Draft or Approved; a null status counts as Draft.
            If jardIds.Count > 0 Then
                Dim prm As String = ","c
                Dim idList As String = String.Join(prm, jardIds.Select(Function(id) id.ToString(CultureInfo.InvariantCulture)))
                For Each jr As DataRow In VelratoStoreRepository.Table(c, Nothing, "IF OBJECT_ID(N'dbo.TblItemJardMemo',N'U') IS NOT NULL SELECT JardSessionID FROM dbo.TblItemJardMemo WHERE JardSessionID IN(" & idList & ") AND ISNULL(Del,0)<>1 AND ISNULL(SessionStatus,N'Draft') IN(N'Draft',N'Approved')").Rows
                    countApproved.Add(Convert.ToInt64(jr("JardSessionID"), CultureInfo.InvariantCulture))
                Next
            End If
            ' Actor 0 sees every sheet. Other actors see a sheet when it is linked to their user
            ' group or to a group from their security roles.
            If sheetIds.Count > 0 Then
                Dim prm As String = ","c
                Dim idList As String = String.Join(prm, sheetIds.Select(Function(id) id.ToString(CultureInfo.InvariantCulture)))
                For Each sr As DataRow In VelratoStoreRepository.Table(c, Nothing,
                    "SELECT s.SheetID,ISNULL(s.DocumentType,0) DocumentType,CASE WHEN @u=0 OR EXISTS(SELECT 1 FROM dbo.TblGroupAndSheet g WHERE g.SheetID=s.SheetID AND g.GroupNo IN(SELECT u.GroupNo FROM dbo.TblUser u WHERE u.UserNo=@u AND ISNULL(u.GroupNo,0)>0 UNION SELECT r.GroupNo FROM dbo.TblUserSecurityRole r WHERE r.UserNo=@u)) THEN 1 ELSE 0 END Visible FROM dbo.TblSheet s WHERE s.SheetID IN(" & idList & ")", "@u", Actor).Rows
                    docTypeBySheet(CInt(sr("SheetID"))) = CInt(sr("DocumentType"))
                    visibleBySheet(CInt(sr("SheetID"))) = CInt(sr("Visible")) = 1
                Next
            End If
            ' Rights already evaluated in this call, keyed by service and document type, or by
            ' service and request kind for cards.
            Dim knownRight As New Dictionary(Of String, Boolean)(StringComparer.Ordinal)
            For Each r As DataRow In table.Rows
                Dim svc As String = SilaWebRequests.BatchApproveServiceKind(TextOf(r, "Kind"))
                If svc = "" Then Continue For
                ' A branch-document decision needs a waiting row whose sheet was found and is
                ' visible. It sets CanBranchDoc, not CanApprove.
                If svc = "branchdoc.apply" Then
                    If IsBranchDocWaiting(r) Then
                        Dim bSheet As Integer = CInt(Math.Min(Integer.MaxValue, IdOf(r, "SheetID")))
                        If docTypeBySheet.ContainsKey(bSheet) AndAlso visibleBySheet(bSheet) Then
                            Dim rk As String = svc & ":" & docTypeBySheet(bSheet).ToString(CultureInfo.InvariantCulture)
                            If Not knownRight.ContainsKey(rk) Then knownRight(rk) = BatchApproveRight(svc, docTypeBySheet(bSheet))
                            r("CanBranchDoc") = knownRight(rk)
                        End If
                    End If
                    Continue For
                End If
                ' Work order deletions have no sheet, so the right is evaluated once with document
                ' type 0.
                If svc = "workorder.delete" Then
                    If IsBranchDocWaiting(r) Then
                        If Not knownRight.ContainsKey(svc) Then knownRight(svc) = BatchApproveRight(svc, 0)
                        r("CanBranchDoc") = knownRight(svc)
                    End If
                    Continue For
                End If
                ' Shift closes and card changes can be batch-approved only when they came from a
                ' desktop device. Rows without an Origin column read as empty and stay False.
                If svc = "shift.close" Then
                    If String.Equals(TextOf(r, "Origin"), "desktop", StringComparison.Ordinal) Then
                        If Not knownRight.ContainsKey(svc) Then knownRight(svc) = BatchApproveRight(svc, 0)
                        r("CanApprove") = knownRight(svc)
                    End If
                    Continue For
                End If
                ' Actor 0 may apply any card. A positive actor needs at least one of the card
                ' family keys, and a negative actor gets False.
                If svc = "card.apply" Then
                    If String.Equals(TextOf(r, "Origin"), "desktop", StringComparison.Ordinal) Then
                        Dim ck As String = svc & ":" & TextOf(r, "Kind")
                        If Not knownRight.ContainsKey(ck) Then knownRight(ck) = (Actor = 0 OrElse
                            (Actor > 0 AndAlso SilaWebRequests.CardFamilyKeys(TextOf(r, "Kind")).Any(AddressOf EvaluateKey)))
                        r("CanApprove") = knownRight(ck)
                    End If
                    Continue For
                End If
                ' A count approval whose session was not found as Draft or Approved stays False.
                If svc = "count.approve" Then
                    If Not countApproved.Contains(IdOf(r, "DocumentID")) Then Continue For
                ElseIf TextOf(r, "DocumentState") <> "waiting" Then
                    Continue For ' المستند المنتظر فقط يُقاس
                End If
                ' Rows whose sheet was not returned, or is not visible to the actor, keep
                ' CanApprove False.
                Dim sheet As Integer = CInt(Math.Min(Integer.MaxValue, IdOf(r, "SheetID")))
                If docTypeBySheet.ContainsKey(sheet) AndAlso visibleBySheet(sheet) Then
                    Dim key As String = svc & ":" & docTypeBySheet(sheet).ToString(CultureInfo.InvariantCulture)
                    If Not knownRight.ContainsKey(key) Then knownRight(key) = BatchApproveRight(svc, docTypeBySheet(sheet))
                    r("CanApprove") = knownRight(key)
                End If
            Next
        Finally
            table.EndLoadData()
        End Try
    End Sub

    ''' <summary>طلب فرع (تعديل/حذف مستند) اصطدم بتغيير المستند أو حذفه في الشركة.</summary>
    Friend Shared Function IsBranchDocConflict(row As DataRow) As Boolean
        ' True only for branch edit or delete requests whose result code says the company copy
        ' changed or was deleted.
        Dim kind As String = TextOf(row, "Kind")
        If kind <> "branch.doc.edit" AndAlso kind <> "branch.doc.delete" Then Return False
        Dim c As String = TextOf(row, "ResultCode")
        Return c = "WEB_DESKTOP_DOC_CHANGED" OrElse c = "WEB_DESKTOP_DOC_GONE"
    End Function

    ''' <summary>طلب فرع (تعديل/حذف مستند أو حذف أمر عمل) ينتظر قرار الشركة.</summary>
    Friend Shared Function IsBranchDocWaiting(row As DataRow) As Boolean
        ' Covers the two branch-document kinds and work order deletion. An empty State counts as
        ' waiting, so rows from a table without a State column also qualify.
        Dim kind As String = TextOf(row, "Kind")
        If kind <> "branch.doc.edit" AndAlso kind <> "branch.doc.delete" AndAlso kind <> "workorder.delete" Then Return False
        Dim s As String = TextOf(row, "State")
        Return s = "" OrElse s = "awaiting_approval"
    End Function

    ''' <summary>
    ''' Missing, null or non-numeric values give 0, which callers treat as no ID.
    ''' </summary>
    Private Shared Function IdOf(row As DataRow, column As String) As Long
        Dim v As Long
        If Long.TryParse(TextOf(row, column), NumberStyles.Integer, CultureInfo.InvariantCulture, v) Then Return v
        Return 0
    End Function

    ''' <summary>
    ''' An empty right key refuses even Actor 0. After that check, Actor 0 is allowed and negative
    ''' actors are refused. Count approval uses its own check on the permission subject and refuses
    ''' on any exception; every other service evaluates the key.
    ''' </summary>
    Private Function BatchApproveRight(serviceKind As String, documentType As Integer) As Boolean
        Dim rightKey As String = SilaWebRequests.BatchApproveRightKey(serviceKind, documentType)
        If rightKey = "" Then Return False
        If Actor = 0 Then Return True
        If Actor < 0 Then Return False
        If serviceKind = "count.approve" Then
            Try
                Return SilaWebRequests.CountApproveAllowed(SilaPermissionSubject.ForUser(Actor, SilaPermissionDiagnostics.LoadLegacyRow(Actor, ConnectionString), SilaPermissionEvaluator.LoadSnapshot(Actor)))
            Catch
                Return False
            End Try
        End If
        Return EvaluateKey(rightKey)
    End Function

#End Region

    ''' <summary>ترتيب الطلبات للتنفيذ: إقفال الوردية بعد مستنداتها، ثم وقت الالتقاط ورقم التسلسل،
    ''' ثم وقت الوصول. المعرّفات غير الموجودة تُلحق في آخر القائمة.</summary>
    Public Function BatchOrder(ids As IEnumerable(Of Guid)) As List(Of Guid)
        ' Public entry that lets BatchOrder probe the database for the optional ordering columns.
        Return BatchOrder(ids, Nothing)
    End Function

    Friend Function BatchOrder(ids As IEnumerable(Of Guid), captureColumns As Boolean?) As List(Of Guid)
        Dim unique As List(Of Guid) = ids.Where(Function(id) id <> Guid.Empty).Distinct().ToList()
        If unique.Count <= 1 Then Return unique
        Dim names As New List(Of String)
        Dim params As New List(Of Object)
        For i As Integer = 0 To unique.Count - 1
            Dim name As String = "@i" & i.ToString(CultureInfo.InvariantCulture)
            names.Add(name)
            params.Add(name)
            params.Add(unique(i))
        Next
        Dim ordered As New List(Of Guid)
        Using c As New SqlConnection(ConnectionString)
            c.Open()
            ' عمودا CapturedUtc وSeq قد لا يكونان مرفوعين بعد: يُرتَّب بهما حيث وُجدا.
            Dim ordered2 As Boolean = If(captureColumns.HasValue, captureColumns.Value,
                Not IsDBNull(VelratoStoreRepository.Scalar(c, Nothing, "SELECT CASE WHEN COL_LENGTH(N'sila_web.Request',N'CapturedUtc') IS NOT NULL AND COL_LENGTH(N'sila_web.Request',N'Seq') IS NOT NULL THEN 1 END")))
            ' Order: shift closes last, then capture time (falling back to arrival) and sequence
            ' when those columns exist, then arrival, with RequestID as the final tie-break so the
            ' order is repeatable.
            Dim table As DataTable = VelratoStoreRepository.Table(c, Nothing,
                "SELECT r.RequestID FROM sila_web.Request r WHERE r.RequestID IN(" & String.Join(",", names.ToArray()) & ") " &
                "ORDER BY CASE WHEN r.Kind='shift.close' THEN 1 ELSE 0 END," &
                If(ordered2, "ISNULL(r.CapturedUtc,r.ReceivedUtc),ISNULL(r.Seq,0),", "") &
                "r.ReceivedUtc,r.RequestID", params.ToArray())
            For Each row As DataRow In table.Rows
                ordered.Add(CType(row("RequestID"), Guid))
            Next
        End Using
        ' IDs not found in the table are appended in input order, so the result holds every unique
        ' non-empty input.
        For Each id As Guid In unique
            If Not ordered.Contains(id) Then ordered.Add(id)
        Next
        Return ordered
    End Function

    Public Const DeviceNameMaxLength As Integer = 60

#Region "أجهزة سطح المكتب وموظفو العمل دون اتصال"

    ''' <summary>
    ''' Refusal text for the period-locked code, returned by BatchRefusalText.
    ''' </summary>
    Friend Const PeriodLockedStop As String = "تاريخ المستند في فترة مقفلة. افتح الفترة أو صحّح التاريخ من شاشة المستند ثم اعتمده."

    ''' <summary>أجهزة سطح المكتب المجهّزة للعمل دون اتصال وحالتها؛ جدول فارغ إن لم تُرفع أعمدتها بعد.</summary>
    Public Function LoadDesktopDevices() As DataTable
        ' Returns desktop rows only, with the same columns as EmptyDesktopDevices. A missing
        ' device table returns the empty table directly.
        Using c As New SqlConnection(ConnectionString)
            c.Open()
            If IsDBNull(VelratoStoreRepository.Scalar(c, Nothing, "SELECT OBJECT_ID(N'sila_web.PosDevice')")) Then Return EmptyDesktopDevices()
            ' بلا Kind أو GapCount: لا أجهزة سطح مكتب بعد. بلا DeviceName: الأجهزة بلا أسماء.
            Dim t As DataTable = VelratoStoreRepository.Table(c, Nothing,
                "IF COL_LENGTH(N'sila_web.PosDevice',N'Kind') IS NULL OR COL_LENGTH(N'sila_web.PosDevice',N'GapCount') IS NULL SELECT TOP(0) CONVERT(int,0) DeviceCode FROM sila_web.PosDevice " &
                "ELSE IF COL_LENGTH(N'sila_web.PosDevice',N'DeviceName') IS NULL OR COL_LENGTH(N'sila_web.PosDevice',N'ReferenceAsOfUtc') IS NULL OR OBJECT_ID(N'sila_web.v1_desktop_device_name',N'P') IS NULL " &
                "EXEC sys.sp_executesql N'SELECT CONVERT(int,d.DeviceCode) DeviceCode,d.DeviceKey,d.UserNo,CONVERT(nvarchar(200),COALESCE(u.UserName,CASE WHEN d.UserNo=0 THEN N''Administrator'' END)) UserName,d.Machine,CONVERT(bigint,ISNULL(d.LastSeq,0)) LastSeq,CONVERT(int,ISNULL(d.GapCount,0)) GapCount,CONVERT(bit,ISNULL(d.Stopped,0)) Stopped,d.StoppedUtc,d.LastSeenUtc,d.CreatedUtc,CONVERT(nvarchar(60),NULL) DeviceName,CONVERT(datetime2(0),NULL) ReferenceSinceUtc,CONVERT(datetime2(0),NULL) ReferenceAsOfUtc,CONVERT(bit,0) NamesReady FROM sila_web.PosDevice d LEFT JOIN dbo.TblUser u ON u.UserNo=d.UserNo WHERE d.Kind=''desktop'' ORDER BY d.DeviceCode' " &
                "ELSE EXEC sys.sp_executesql N'SELECT CONVERT(int,d.DeviceCode) DeviceCode,d.DeviceKey,d.UserNo,CONVERT(nvarchar(200),COALESCE(u.UserName,CASE WHEN d.UserNo=0 THEN N''Administrator'' END)) UserName,d.Machine,CONVERT(bigint,ISNULL(d.LastSeq,0)) LastSeq,CONVERT(int,ISNULL(d.GapCount,0)) GapCount,CONVERT(bit,ISNULL(d.Stopped,0)) Stopped,d.StoppedUtc,d.LastSeenUtc,d.CreatedUtc,d.DeviceName,d.ReferenceSinceUtc,d.ReferenceAsOfUtc,CONVERT(bit,1) NamesReady FROM sila_web.PosDevice d LEFT JOIN dbo.TblUser u ON u.UserNo=d.UserNo WHERE d.Kind=''desktop'' ORDER BY d.DeviceCode'")
            ' The oldest branch returns only DeviceCode. Its missing Machine column is the signal
            ' to return the full empty shape instead, so callers always see one schema.
            If Not t.Columns.Contains("Machine") Then Return EmptyDesktopDevices()
            t.Columns.Add("StateText", GetType(String))
            t.Columns.Add("LastSeenLocal", GetType(DateTime))
            For Each row As DataRow In t.Rows
                ' Stopped comes from CONVERT(bit,ISNULL(...)) in both data branches, so CBool
                ' never meets a null here.
                row("StateText") = If(CBool(row("Stopped")), "موقوف", "يعمل")
                row("LastSeenLocal") = LocalOf(row, "LastSeenUtc")
            Next
            Return t
        End Using
    End Function

    ''' <summary>
    ''' Mirrors the desktop-device query columns in the same order, plus the two display columns, so
    ''' screens bind to one schema even when there is no data.
    ''' </summary>
    Private Shared Function EmptyDesktopDevices() As DataTable
        Dim t As New DataTable("DesktopDevices")
        t.Columns.Add("DeviceCode", GetType(Integer))
        t.Columns.Add("DeviceKey", GetType(Guid))
        t.Columns.Add("UserNo", GetType(Long))
        t.Columns.Add("UserName", GetType(String))
        t.Columns.Add("Machine", GetType(String))
        t.Columns.Add("LastSeq", GetType(Long))
        t.Columns.Add("GapCount", GetType(Integer))
        t.Columns.Add("Stopped", GetType(Boolean))
        t.Columns.Add("StoppedUtc", GetType(DateTime))
        t.Columns.Add("LastSeenUtc", GetType(DateTime))
        t.Columns.Add("CreatedUtc", GetType(DateTime))
        t.Columns.Add("DeviceName", GetType(String))
        t.Columns.Add("ReferenceSinceUtc", GetType(DateTime))
        t.Columns.Add("ReferenceAsOfUtc", GetType(DateTime))
        t.Columns.Add("NamesReady", GetType(Boolean))
        t.Columns.Add("StateText", GetType(String))
        t.Columns.Add("LastSeenLocal", GetType(DateTime))
        Return t
    End Function

    ''' <summary>
    ''' Stop and resume share ChangeDesktopDevice; only the stopped flag differs.
    ''' </summary>
    Public Sub StopDevice(deviceKey As Guid)
        ChangeDesktopDevice(deviceKey, True)
    End Sub

    Public Sub ResumeDevice(deviceKey As Guid)
        ChangeDesktopDevice(deviceKey, False)
    End Sub

    ''' <summary>
    ''' Checks schema readiness, then rights, then calls the stop procedure with key, flag and
    ''' actor. Procedure error 51702 becomes an authorisation error and 51701 an invalid-device
    ''' error; other SQL errors propagate unchanged.
    ''' </summary>
    Private Sub ChangeDesktopDevice(deviceKey As Guid, stopped As Boolean)
        Using c As New SqlConnection(ConnectionString)
            c.Open()
            DemandReady(c, Nothing)
            DemandManage(c, Nothing)
            Try
                VelratoStoreRepository.Exec(c, Nothing, "EXEC sila_web.v1_desktop_device_stop @k,@s,@a",
                    "@k", deviceKey, "@s", stopped, "@a", Actor)
            Catch ex As SqlException When ex.Number = 51702
                Throw New UnauthorizedAccessException("إيقاف جهاز سطح المكتب واستئنافه للمدير فقط.")
            Catch ex As SqlException When ex.Number = 51701
                Throw New InvalidOperationException("هذا الجهاز غير مجهّز للعمل دون اتصال.")
            End Try
        End Using
        ' استئناف الجهاز يوقظ العامل لمعالجة مستنداته المحفوظة دون انتظار الدورة التالية.
        If Not stopped Then WakeQuietly()
    End Sub

    ''' <summary>تسمية جهاز سطح المكتب (للمدير وحده)؛ يعيد الاسم المحفوظ.</summary>
    Public Function RenameDevice(deviceKey As Guid, name As String) As String
        ' Requires readiness and manage rights, writes the name through WriteDeviceName, and
        ' returns the name the server stored. Nothing from WriteDeviceName means the naming
        ' procedure is absent and is reported as an update-needed error. The procedure errors map
        ' as in ChangeDesktopDevice.
        Using c As New SqlConnection(ConnectionString)
            c.Open()
            DemandReady(c, Nothing)
            DemandManage(c, Nothing)
            Try
                Dim saved As String = WriteDeviceName(c, deviceKey, name, Actor)
                If saved Is Nothing Then Throw New InvalidOperationException(
                    "تسمية الأجهزة تحتاج تحديث ربط العمل دون اتصال على الجهاز الرئيسي. حدّث البرنامج عليه ثم أعد المحاولة.")
                Return saved
            Catch ex As SqlException When ex.Number = 51702
                Throw New UnauthorizedAccessException("تسمية أجهزة سطح المكتب للمدير فقط.")
            Catch ex As SqlException When ex.Number = 51701
                Throw New InvalidOperationException("هذا الجهاز غير مجهّز للعمل دون اتصال.")
            End Try
        End Using
    End Function

    ''' <summary>يكتب اسم الجهاز المنظَّف ويعيد ما حفظه الخادم؛ Nothing إن لم يوجد إجراء التسمية بعد.</summary>
    Friend Shared Function WriteDeviceName(c As SqlConnection, deviceKey As Guid, name As String, actor As Long) As String
        ' Cleans the name, then calls the naming procedure; when the procedure is absent, the
        ' batch returns a marker row with DeviceCode -1 instead. No row or a negative first column
        ' returns Nothing; otherwise it returns the stored name, or an empty string if the server
        ' saved null.
        Dim cleaned As String = CleanDeviceName(name)
        Using cmd As New SqlCommand("IF OBJECT_ID(N'sila_web.v1_desktop_device_name',N'P') IS NULL " &
                                    "SELECT CONVERT(int,-1) DeviceCode,CONVERT(nvarchar(60),NULL) DeviceName " &
                                    "ELSE EXEC sila_web.v1_desktop_device_name @k,@n,@a", c)
            cmd.CommandTimeout = 30
            cmd.Parameters.Add("@k", SqlDbType.UniqueIdentifier).Value = deviceKey
            ' An empty cleaned name is sent as NULL. Non-empty cleaned text already fits the
            ' 60-character parameter.
            cmd.Parameters.Add("@n", SqlDbType.NVarChar, DeviceNameMaxLength).Value = If(cleaned <> "", CObj(cleaned), DBNull.Value)
            cmd.Parameters.Add("@a", SqlDbType.BigInt).Value = actor
            Using reader As SqlDataReader = cmd.ExecuteReader()
                If Not reader.Read() OrElse
                   Convert.ToInt32(reader(0), CultureInfo.InvariantCulture) < 0 Then Return Nothing
                Return If(reader.IsDBNull(1), "", reader.GetString(1))
            End Using
        End Using
    End Function

    ''' <summary>موظفو الشركة ومن يُسمح له منهم بالعمل دون اتصال. إن لم يُرفع إجراء القائمة أو جدولها
    ''' بعد، يُسمح للجميع والقائمة للقراءة فقط.</summary>
    Public Function LoadOfflineEmployees() As DataTable
        ' When either the procedure or the exclusion table is missing, every user above 0 is
        ' listed as allowed and the table is flagged read-only. Otherwise a user is allowed unless
        ' an exclusion row has Excluded=1.
        Using c As New SqlConnection(ConnectionString)
            c.Open()
            ' OBJECT_ID with type P or U returns NULL unless a procedure or user table of that
            ' name exists.
            Dim readOnlyContract As Boolean = IsDBNull(VelratoStoreRepository.Scalar(c, Nothing, "SELECT OBJECT_ID(N'sila_web.v1_desktop_user_offline',N'P')")) OrElse
                IsDBNull(VelratoStoreRepository.Scalar(c, Nothing, "SELECT OBJECT_ID(N'sila_web.DesktopOfflineUser',N'U')"))
            Dim customerEmployeeSql As String =
                If(readOnlyContract,
                    "SELECT CONVERT(bigint,u.UserNo) UserNo,CONVERT(nvarchar(200),ISNULL(u.UserName,N'')) UserName," &
                    "CONVERT(bit,1) Allowed " &
                    "FROM dbo.TblUser u WHERE u.UserNo>0 ORDER BY u.UserNo",
                    "SELECT CONVERT(bigint,u.UserNo) UserNo,CONVERT(nvarchar(200),ISNULL(u.UserName,N'')) UserName," &
                    "CONVERT(bit,CASE WHEN ISNULL(x.Excluded,0)=1 THEN 0 ELSE 1 END) Allowed " &
                    "FROM dbo.TblUser u LEFT JOIN sila_web.DesktopOfflineUser x ON x.UserNo=u.UserNo " &
                    "WHERE u.UserNo>0 ORDER BY u.UserNo")
            Dim table As DataTable = VelratoStoreRepository.Table(c, Nothing, customerEmployeeSql)
            ' The read-only flag travels with the table in ExtendedProperties and is read back by
            ' OfflineEmployeesReadOnly.
            table.ExtendedProperties("ReadOnlyContract") = readOnlyContract
            Return table
        End Using
    End Function

    ''' <summary>هل قائمة موظفي العمل دون اتصال للقراءة فقط.</summary>
    Public Shared Function OfflineEmployeesReadOnly(table As DataTable) As Boolean
        ' A null table or one flagged read-only returns True; a table without the flag returns
        ' False.
        Return table Is Nothing OrElse
            (table.ExtendedProperties.ContainsKey("ReadOnlyContract") AndAlso
             Convert.ToBoolean(table.ExtendedProperties("ReadOnlyContract"), CultureInfo.InvariantCulture))
    End Function

    ''' <summary>يحفظ السماح/المنع لكل موظف عبر إجراء سيلا؛ يرفض إن لم يُرفع الإجراء بعد.</summary>
    Public Sub SaveOfflineEmployees(changes As IEnumerable(Of KeyValuePair(Of Long, Boolean)))
        ' Null input does nothing. Each pair of user number and allowed flag is sent in its own
        ' procedure call on the same connection without a transaction, so pairs before a failure
        ' stay saved.
        If changes Is Nothing Then Exit Sub
        Using c As New SqlConnection(ConnectionString)
            c.Open()
            DemandReady(c, Nothing)
            DemandManage(c, Nothing)
            ' Unlike LoadOfflineEmployees, saving checks only that the procedure exists.
            If IsDBNull(VelratoStoreRepository.Scalar(c, Nothing, "SELECT OBJECT_ID(N'sila_web.v1_desktop_user_offline',N'P')")) Then _
                Throw New InvalidOperationException("قائمة موظفي العمل دون اتصال تحتاج تحديث ربط العمل دون اتصال على الجهاز الرئيسي. حدّث البرنامج عليه ثم أعد المحاولة.")
            ' Error 51702 stops the loop with an authorisation error. Error 51705 is ignored for
            ' that pair, and the loop moves on.
            For Each pair As KeyValuePair(Of Long, Boolean) In changes
                Try
                    VelratoStoreRepository.Exec(c, Nothing, "EXEC sila_web.v1_desktop_user_offline @u,@a,@x",
                        "@u", pair.Key, "@a", pair.Value, "@x", Actor)
                Catch ex As SqlException When ex.Number = 51702
                    Throw New UnauthorizedAccessException("اختيار موظفي العمل دون اتصال للمدير فقط.")
                Catch ex As SqlException When ex.Number = 51705
                End Try
            Next
        End Using
    End Sub

#End Region

    ''' <summary>
    ''' Checks schema readiness and the current view right without the cache, then reads the request
    ''' joined to the admin view. It also loads audit entries for this request and for the requests
    ''' it replaces or was replaced by. Throws when the ID matches no row.
    ''' </summary>
    Public Function Details(id As Guid) As SilaWebSyncRequestDetails
        Using c As New SqlConnection(ConnectionString)
            c.Open()
            Dim schemaMessage As String = SchemaMessageFor(c)
            If schemaMessage <> "" Then Throw New InvalidOperationException(schemaMessage)
            If Not HasView(c, Nothing) Then Throw New UnauthorizedAccessException("لا تملك صلاحية «مركز المزامنة».")
            Dim table As DataTable = VelratoStoreRepository.Table(c, Nothing,
                "SELECT r.RequestID,r.UserNo,v.UserName,r.SessionID,r.Kind,r.State,r.Attempts,r.NextAttemptUtc,r.ReceivedUtc,r.ProcessedUtc,r.CapturedUtc,r.ErrorCode,r.ErrorField,r.ErrorMessage,r.ErrorStack,r.SheetID,r.DocumentID,r.DocumentNo,r.QaidID,r.ResultCode,r.ResultJson,r.OfflineDevice,r.OfflineRef,r.ReplacesRequestID,r.SupersededBy,r.LastActor,r.Payload,v.DocumentState,v.Family " &
                "FROM sila_web.Request r JOIN sila_web.v1_admin_requests v ON v.RequestID=r.RequestID WHERE r.RequestID=@id", "@id", id)
            If table.Rows.Count <> 1 Then Throw New InvalidOperationException("الطلب غير موجود.")
            ' Chain IDs that are absent are passed as empty strings and match no EntityID.
            Dim auditRows As DataTable = VelratoStoreRepository.Table(c, Nothing,
                "SELECT a.AuditID,a.Actor,CONVERT(nvarchar(200),u.UserName) ActorName,a.Action,a.EntityID,a.AtUtc,a.Detail " &
                "FROM sila_web.Audit a LEFT JOIN dbo.TblUser u ON u.UserNo=a.Actor " &
                "WHERE a.EntityID IN(@a,@b,@c) ORDER BY a.AuditID",
                "@a", id.ToString(), "@b", TextOf(table.Rows(0), "ReplacesRequestID"), "@c", TextOf(table.Rows(0), "SupersededBy"))
            DecorateAudit(auditRows)
            Dim row As DataRow = table.Rows(0)
            Dim kind As String = TextOf(row, "Kind")
            Dim state As String = TextOf(row, "State")
            Dim superseded As Boolean = TextOf(row, "SupersededBy") <> ""
            ' The Can flags repeat the state checks that Retry, Cancel and Resubmit enforce, so
            ' the screen offers only actions those methods would accept; the methods still recheck
            ' under a row lock.
            Return New SilaWebSyncRequestDetails() With {
                .Row = row,
                .Audit = auditRows,
                .KindLabel = SilaWebRequests.KindLabel(kind),
                .StateLabel = StateLabel(state, superseded),
                .ErrorText = ErrorText(TextOf(row, "ErrorCode"), TextOf(row, "ErrorField"), TextOf(row, "ErrorMessage")),
                .CanRetry = state = "failed" AndAlso Not superseded AndAlso IsRetryableRequest(kind, TextOf(row, "OfflineRef")),
                .CanCancel = state = "pending",
                .CanResubmit = (state = "failed" OrElse state = "cancelled") AndAlso Not superseded AndAlso IsRetryableKind(kind)
            }
        End Using
    End Function

    ''' <summary>نص قابل للصق للدعم الفني؛ بلا الحمولة الخام.</summary>
    Public Function CopyForSupport(id As Guid) As String
        ' Builds on Details, so it enforces the same readiness and view checks. It includes the
        ' error stack but leaves out Payload and ResultJson.
        Dim d As SilaWebSyncRequestDetails = Details(id)
        Dim r As DataRow = d.Row
        Dim sb As New StringBuilder()
        sb.AppendLine("سيلا ويب — طلب مزامنة")
        sb.AppendLine("RequestID: " & id.ToString())
        sb.AppendLine("Kind: " & TextOf(r, "Kind") & " (" & d.KindLabel & ")")
        sb.AppendLine("State: " & TextOf(r, "State") & " (" & d.StateLabel & ")")
        sb.AppendLine("UserNo: " & TextOf(r, "UserNo"))
        sb.AppendLine("Attempts: " & TextOf(r, "Attempts"))
        sb.AppendLine("ReceivedUtc: " & TextOf(r, "ReceivedUtc") & "  ProcessedUtc: " & TextOf(r, "ProcessedUtc"))
        If TextOf(r, "OfflineRef") <> "" Then sb.AppendLine("Offline: " & TextOf(r, "OfflineRef") & " captured " & TextOf(r, "CapturedUtc"))
        If TextOf(r, "DocumentID") <> "" Then sb.AppendLine("Document: sheet " & TextOf(r, "SheetID") & " id " & TextOf(r, "DocumentID") & " no " & TextOf(r, "DocumentNo") & " (" & TextOf(r, "DocumentState") & ")")
        sb.AppendLine("ErrorCode: " & TextOf(r, "ErrorCode") & "  Field: " & TextOf(r, "ErrorField"))
        sb.AppendLine("Error: " & TextOf(r, "ErrorMessage"))
        If TextOf(r, "ErrorStack") <> "" Then
            sb.AppendLine("Stack:")
            sb.AppendLine(TextOf(r, "ErrorStack"))
        End If
        If TextOf(r, "ReplacesRequestID") <> "" Then sb.AppendLine("Replaces: " & TextOf(r, "ReplacesRequestID"))
        If TextOf(r, "SupersededBy") <> "" Then sb.AppendLine("SupersededBy: " & TextOf(r, "SupersededBy"))
        ' Version of the assembly running this code.
        sb.AppendLine("Sila: " & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString())
        Return sb.ToString()
    End Function

#Region "الأوامر"

    ''' <summary>
    ''' Sets the wake request in Settings and writes the audit row in one transaction. After commit
    ''' it also wakes the worker inside this process.
    ''' </summary>
    Public Sub RunNow()
        Using c As New SqlConnection(ConnectionString)
            c.Open()
            Using tx As SqlTransaction = c.BeginTransaction(IsolationLevel.ReadCommitted)
                DemandReady(c, tx)
                DemandManage(c, tx)
                VelratoStoreRepository.Exec(c, tx, "UPDATE sila_web.Settings SET WakeRequestedUtc=SYSUTCDATETIME(),WakeRequestedBy=@a WHERE Id=1", "@a", Actor)
                Audit(c, tx, "worker_wake", "1", New JObject(New JProperty("by", "desktop")))
                tx.Commit()
            End Using
        End Using
        SilaWebWorker.Wake() ' يوقظ العامل في هذه العملية أيضًا
    End Sub

    ''' <summary>
    ''' Locks the row, then checks the kind, that the state is failed and that the row was not
    ''' superseded. It resets the row to pending for immediate pickup, clears the error fields and
    ''' processed time, and audits the previous error code.
    ''' </summary>
    Public Sub Retry(id As Guid)
        Using c As New SqlConnection(ConnectionString)
            c.Open()
            Using tx As SqlTransaction = c.BeginTransaction(IsolationLevel.ReadCommitted)
                DemandReady(c, tx)
                DemandManage(c, tx)
                ' LockRow takes an update lock held until commit, so other writers cannot change
                ' the row between these checks and the UPDATE.
                Dim row As DataRow = LockRow(c, tx, id)
                Dim kind As String = TextOf(row, "Kind")
                If Not IsRetryableRequest(kind, TextOf(row, "OfflineRef")) Then
                    ' هذه الأنواع قد تكون نفّذت جزءًا خارج معاملة الطلب.
                    Throw New InvalidOperationException("لا يُعاد «" & SilaWebRequests.KindLabel(kind) & "» من مركز المزامنة؛ قد يكون نفّذ جزءًا منه خارج معاملة الطلب. يُعالج من شاشته في البرنامج.")
                End If
                If TextOf(row, "State") <> "failed" Then Throw New InvalidOperationException("إعادة المحاولة للطلب الفاشل فقط.")
                If TextOf(row, "SupersededBy") <> "" Then Throw New InvalidOperationException("هذا الطلب أُعيد بطلب جديد؛ تابع الطلب الجديد.")
                ' The State='failed' condition repeats the check in SQL.
                VelratoStoreRepository.Exec(c, tx, "UPDATE sila_web.Request SET State='pending',NextAttemptUtc=SYSUTCDATETIME(),ErrorCode=NULL,ErrorField=NULL,ErrorMessage=NULL,ErrorStack=NULL,ProcessedUtc=NULL,LastActor=@a WHERE RequestID=@id AND State='failed'", "@a", Actor, "@id", id)
                ' The audit keeps the error code from before the reset, since the UPDATE above has
                ' already cleared it from the row.
                Audit(c, tx, "request_retry", id.ToString(), New JObject(New JProperty("by", "desktop"), New JProperty("kind", kind), New JProperty("user_no", Convert.ToInt64(row("UserNo"), CultureInfo.InvariantCulture)), New JProperty("previous_code", TextOf(row, "ErrorCode"))))
                tx.Commit()
            End Using
        End Using
        ' Wakes the in-process worker and also sets the database wake request; errors from the
        ' latter are ignored because the retry is already committed.
        SilaWebWorker.Wake()
        WakeQuietly()
    End Sub

    ''' <summary>
    ''' Only a pending request can be cancelled. It becomes cancelled with CancelledByAdminCode as
    ''' its error code and the reason as its message.
    ''' </summary>
    Public Sub Cancel(id As Guid, reason As String)
        reason = If(reason, "").Trim()
        ' The reason is trimmed and cut to 300 characters. An empty reason is stored as NULL on
        ' the row but as an empty string in the audit detail.
        If reason.Length > 300 Then reason = reason.Substring(0, 300)
        Using c As New SqlConnection(ConnectionString)
            c.Open()
            ' لا ينتظر أكثر من ثلاث ثوانٍ قفلَ العامل على الطلب (1222).
            VelratoStoreRepository.Exec(c, Nothing, "SET LOCK_TIMEOUT 3000")
            Try
                Using tx As SqlTransaction = c.BeginTransaction(IsolationLevel.ReadCommitted)
                    DemandReady(c, tx)
                    DemandManage(c, tx)
                    ' On a lock timeout, the transaction is disposed uncommitted and the catch
                    ' below turns error 1222 into a try-again message. The timeout stays set on
                    ' this connection for the rest of the method.
                    Dim row As DataRow = LockRow(c, tx, id)
                    If TextOf(row, "State") <> "pending" Then _
                        Throw New InvalidOperationException("الإلغاء للطلب الذي لم يُعالج بعد فقط (الحالة الآن: " & StateLabel(TextOf(row, "State"), False) & ").")
                    ' The UPDATE repeats State='pending' in its WHERE clause.
                    VelratoStoreRepository.Exec(c, tx, "UPDATE sila_web.Request SET State='cancelled',ErrorCode=@code,ErrorField=NULL,ErrorMessage=@m,ProcessedUtc=SYSUTCDATETIME(),LastActor=@a WHERE RequestID=@id AND State='pending'",
                        "@code", CancelledByAdminCode, "@m", If(reason <> "", CObj(reason), DBNull.Value), "@a", Actor, "@id", id)
                    Audit(c, tx, "request_cancel", id.ToString(), New JObject(New JProperty("by", "desktop"), New JProperty("kind", TextOf(row, "Kind")), New JProperty("user_no", Convert.ToInt64(row("UserNo"), CultureInfo.InvariantCulture)), New JProperty("reason", reason)))
                    tx.Commit()
                End Using
            Catch ex As SqlException When ex.Number = 1222
                Throw New InvalidOperationException("يعالج العامل هذا الطلب الآن؛ حدّث الشاشة بعد لحظة.")
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Creates a new request with an edited payload and links the old one to it. The old request
    ''' must be failed or cancelled, not superseded, and of a kind in RetryableKinds. The payload
    ''' must pass Prevalidate with the original offline reference and device. Returns the new
    ''' request ID.
    ''' </summary>
    Public Function Resubmit(id As Guid, newPayloadJson As String) As Guid
        ' The ID is generated before the transaction, so the same value goes into the INSERT, the
        ' SupersededBy link and the audit detail.
        Dim newId As Guid = Guid.NewGuid()
        Using c As New SqlConnection(ConnectionString)
            c.Open()
            Using tx As SqlTransaction = c.BeginTransaction(IsolationLevel.ReadCommitted)
                DemandReady(c, tx)
                DemandManage(c, tx)
                Dim row As DataRow = LockRow(c, tx, id)
                Dim kind As String = TextOf(row, "Kind")
                Dim state As String = TextOf(row, "State")
                If Not IsRetryableKind(kind) Then Throw New InvalidOperationException("لا يُعاد إرسال «" & SilaWebRequests.KindLabel(kind) & "» من مركز المزامنة.")
                If state <> "failed" AndAlso state <> "cancelled" Then Throw New InvalidOperationException("التعديل والإعادة للطلب الفاشل أو الملغى فقط؛ المنفّذ والمعلّق لا يُعاد.")
                If TextOf(row, "SupersededBy") <> "" Then Throw New InvalidOperationException("هذا الطلب أُعيد من قبل بطلب جديد.")
                ' فحص بنية الحمولة المعدّلة قبل قبولها.
                Dim flaw As String = Prevalidate(kind, newPayloadJson, TextOf(row, "OfflineRef"), TextOf(row, "OfflineDevice"))
                If flaw <> "" Then Throw New InvalidOperationException("الحمولة المعدّلة لا تصلح: " & flaw)
                ' طلب سطح المكتب يُنسخ بأعمدة منشئه ويُعلَّم AdminEdited؛ يحتاج العمود مرفوعًا.
                Dim sealed As Boolean = False
                ' Origin is read only when the column exists. A desktop-origin request is copied
                ' with its origin, sequence, local date and app columns plus AdminEdited=1, which
                ' needs the AdminEdited column.
                If Not IsDBNull(VelratoStoreRepository.Scalar(c, tx, "SELECT COL_LENGTH(N'sila_web.Request',N'Origin')")) Then
                    sealed = String.Equals(Convert.ToString(VelratoStoreRepository.Scalar(c, tx, "SELECT CONVERT(varchar(10),Origin) FROM sila_web.Request WHERE RequestID=@id", "@id", id), CultureInfo.InvariantCulture), "desktop", StringComparison.Ordinal)
                    If sealed AndAlso IsDBNull(VelratoStoreRepository.Scalar(c, tx, "SELECT COL_LENGTH(N'sila_web.Request',N'AdminEdited')")) Then _
                        Throw New InvalidOperationException("مركز المزامنة يحتاج تحديث ربط سيلا ويب: اضغط «تشغيل سيلا ويب» في إعدادات سيلا ويب.")
                End If
                ' The column list and select list must stay aligned; the literal 1 fills
                ' AdminEdited.
                Dim col As String = If(sealed, ",Origin,Seq,LocalDate,App,AdminEdited", "")
                Dim sel As String = If(sealed, ",Origin,Seq,LocalDate,App,1", "")
                ' Runs one batch. It inserts the copy with the new payload and a SHA2-256 hash of
                ' the payload converted to varbinary. It points the old row at the new one,
                ' turning failed into cancelled and leaving cancelled as is, and sets the wake
                ' request. The new row's ReplacesRequestID holds the old ID.
                VelratoStoreRepository.Exec(c, tx,
                    "INSERT sila_web.Request(RequestID,UserNo,SessionID,Kind,Payload,PayloadHash,BranchID,ProjectID,OfflineDevice,OfflineRef,CapturedUtc,ReplacesRequestID,LastActor" & col & ") " &
                      "SELECT @n,UserNo,SessionID,Kind,@p,HASHBYTES('SHA2_256',CONVERT(varbinary(max),@p)),BranchID,ProjectID,OfflineDevice,OfflineRef,CapturedUtc,RequestID,@a" & sel & " FROM sila_web.Request WHERE RequestID=@id;" &
                    "UPDATE sila_web.Request SET SupersededBy=@n,State=CASE WHEN State='failed' THEN 'cancelled' ELSE State END,LastActor=@a WHERE RequestID=@id;" &
                    "UPDATE sila_web.Settings SET WakeRequestedUtc=SYSUTCDATETIME(),WakeRequestedBy=@a WHERE Id=1;",
                    "@n", newId, "@p", newPayloadJson, "@a", Actor, "@id", id)
                Audit(c, tx, "request_resubmit", id.ToString(), New JObject(New JProperty("by", "desktop"), New JProperty("kind", kind), New JProperty("user_no", Convert.ToInt64(row("UserNo"), CultureInfo.InvariantCulture)), New JProperty("new_request", newId.ToString()), New JProperty("previous_state", state)))
                tx.Commit()
            End Using
        End Using
        ' Only the in-process worker is woken here; the database wake request was written inside
        ' the transaction.
        SilaWebWorker.Wake()
        Return newId
    End Function

    ''' <summary>فحص بنية الحمولة: JSON صالح بإصدار 1 وحجم مسموح، ثم قواعد البنية.</summary>
    Friend Shared Function Prevalidate(kind As String, body As String, Optional offlineRef As String = "", Optional offlineDevice As String = "") As String
        ' Parsing comes first: any SilaWebRejection from SilaWebRequests.Parse becomes the
        ' invalid-JSON message.
        Dim node As JObject
        Try
            node = SilaWebRequests.Parse(If(body, ""))
        Catch ex As SilaWebRejection
            Return "JSON غير صالح أو بلا version=1"
        End Try
        ' Size is counted in UTF-16 bytes, so the 2,097,152-byte limit allows 1,048,576
        ' characters.
        If Encoding.Unicode.GetByteCount(body) > 2097152 Then Return "الحمولة أكبر من المسموح"
        Return Prevalidate(kind, node, offlineRef, offlineDevice)
    End Function

    ''' <summary>قواعد البنية الدنيا: السطور ومعرّفاتها، المبلغ، الاسم، ومرجع الالتقاط بلا اتصال
    ''' الذي يجب أن يبقى كما وصل.</summary>
    Friend Shared Function Prevalidate(kind As String, body As JObject, Optional offlineRef As String = "", Optional offlineDevice As String = "") As String
        If body Is Nothing Then Return "JSON غير صالح"
        ' Line-based kinds need 1 to 500 lines, each a JSON object with a string line_id. The
        ' first bad line is reported with its 1-based number.
        If {"sale.invoice", "sale.return", "purchase.invoice", "purchase.return",
            "sale.quotation", "sale.supplyorder", "purchase.quotation", "purchase.order",
            "stock.transfer", "stock.issue", "stock.receipt", "stock.opening", "journal.entry",
            "invoice.update", "financialtxn.entry", "financialtxn.update"}.Contains(If(kind, "")) Then
            Dim lines As JArray = TryCast(body("lines"), JArray)
            If lines Is Nothing OrElse lines.Count = 0 Then Return "السطور (lines) غير موجودة"
            If lines.Count > 500 Then Return "السطور أكثر من 500"
            For i As Integer = 0 To lines.Count - 1
                Dim line As JObject = TryCast(lines(i), JObject)
                If line Is Nothing Then Return "السطر " & (i + 1).ToString(CultureInfo.InvariantCulture) & " ليس كائنًا"
                If line("line_id") Is Nothing OrElse line("line_id").Type <> JTokenType.String Then Return "السطر " & (i + 1).ToString(CultureInfo.InvariantCulture) & " بلا line_id"
            Next
        End If
        ' For these kinds the amount key only has to be present; its value is not checked here.
        If {"receipt.collection", "receipt.payment", "receipt.transfer", "currency.purchase", "currency.sale"}.Contains(If(kind, "")) Then
            If body("amount") Is Nothing Then Return "المبلغ (amount) غير موجود"
        End If
        If {"account.create", "item.create"}.Contains(If(kind, "")) Then
            If body("name") Is Nothing OrElse body("name").Type <> JTokenType.String Then Return "الاسم (name) غير موجود"
        End If
        Dim off As JObject = TryCast(body("offline"), JObject)
        ' An online request (blank offlineRef) may not carry an offline object, though an explicit
        ' JSON null is accepted.
        If String.IsNullOrWhiteSpace(offlineRef) Then
            ' الطلب المتصل لا يُضاف إليه مرجع بلا اتصال.
            If body("offline") IsNot Nothing AndAlso body("offline").Type <> JTokenType.Null Then Return "لا يُضاف مرجع بلا اتصال لطلب متصل"
        Else
            ' An offline request must keep offline.ref and offline.device exactly, compared
            ' ordinally. With original ref "A-17" and device "03", {"ref":"A-17","device":"03"}
            ' passes, while device "3" or a missing offline object is refused.
            If off Is Nothing OrElse
               Not String.Equals(CStr(off("ref")), offlineRef, StringComparison.Ordinal) OrElse Not String.Equals(CStr(off("device")), offlineDevice, StringComparison.Ordinal) Then _
                Return "مرجع الالتقاط (offline.ref/device) يجب أن يبقى " & offlineRef
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Reads the fields the commands check, with UPDLOCK and ROWLOCK inside the caller's
    ''' transaction, so the lock lasts until commit or rollback. Throws when the request does not
    ''' exist.
    ''' </summary>
    Private Shared Function LockRow(c As SqlConnection, tx As SqlTransaction, id As Guid) As DataRow
        Dim t As DataTable = VelratoStoreRepository.Table(c, tx,
            "SELECT RequestID,UserNo,Kind,State,ErrorCode,OfflineRef,OfflineDevice,SupersededBy FROM sila_web.Request WITH(UPDLOCK,ROWLOCK) WHERE RequestID=@id", "@id", id)
        If t.Rows.Count <> 1 Then Throw New InvalidOperationException("الطلب غير موجود.")
        Return t.Rows(0)
    End Function

    ''' <summary>
    ''' Checks availability first, then the admin view. Every command calls this before
    ''' DemandManage.
    ''' </summary>
    Private Shared Sub DemandReady(c As SqlConnection, tx As SqlTransaction)
        SilaWebAvailability.RequireAvailable()
        If IsDBNull(VelratoStoreRepository.Scalar(c, tx, "SELECT OBJECT_ID(N'sila_web.v1_admin_requests')")) Then _
            Throw New InvalidOperationException("مركز المزامنة يحتاج تحديث ربط سيلا ويب: اضغط «تشغيل سيلا ويب» في إعدادات سيلا ويب.")
    End Sub

    ''' <summary>
    ''' When the Detail column is absent, only actor, action and entity are inserted. The Detail
    ''' insert runs through sp_executesql so the batch still compiles on a table without that
    ''' column. The detail JSON is written without indentation.
    ''' </summary>
    Private Sub Audit(c As SqlConnection, tx As SqlTransaction, action As String, entity As String, detail As JObject)
        VelratoStoreRepository.Exec(c, tx,
            "IF COL_LENGTH(N'sila_web.Audit',N'Detail') IS NULL " &
            "INSERT sila_web.Audit(Actor,Action,EntityID) VALUES(@u,@a,@e) ELSE " &
            "EXEC sys.sp_executesql N'INSERT sila_web.Audit(Actor,Action,EntityID,Detail) VALUES(@u,@a,@e,@d)'," &
            "N'@u bigint,@a nvarchar(60),@e nvarchar(100),@d nvarchar(max)',@u=@u,@a=@a,@e=@e,@d=@d",
            "@u", Actor, "@a", action, "@e", entity, "@d", detail.ToString(Newtonsoft.Json.Formatting.None))
    End Sub

    ''' <summary>
    ''' Best-effort wake request on its own connection. SQL errors are swallowed because the
    ''' caller's change is already committed.
    ''' </summary>
    Private Sub WakeQuietly()
        Try
            Using c As New SqlConnection(ConnectionString)
                c.Open()
                VelratoStoreRepository.Exec(c, Nothing, "UPDATE sila_web.Settings SET WakeRequestedUtc=SYSUTCDATETIME(),WakeRequestedBy=@a WHERE Id=1", "@a", Actor)
            End Using
        Catch ex As SqlException
        End Try
    End Sub

#End Region

End Class
