' Builds the read-only system-status dashboard snapshot for the current session. It fills text
' metrics from license, program, user and company state, and a detail table of licensed modules
' parsed from the activation string. It also fills a bar chart. LoadAsync decides from the module
' definition whether user history is visible, then hands off to BuildSnapshotAsync, which chooses
' between a seven-day user-activity chart plus recent-activity alerts and an alert-category chart.
' Database reads go through VelratoReadOnlyDataLoader with short timeouts. Failures other than
' cancellation are swallowed, so a partial snapshot is still returned.
Imports System.Globalization
Imports System.Threading

''' <summary>
''' Dashboard provider whose every helper is Shared and reads global session state. The only
''' instance state is the module definition, used to gate the user-history chart.
''' </summary>
Public NotInheritable Class SilaWorkspaceSystemStatusProvider
    Inherits VelratoWorkspaceModuleDashboardProviderBase

    ''' <summary>
    ''' Kept only so LoadAsync can check whether the history command is present and allowed; it may
    ''' be Nothing, which ModuleContainsCommand treats as no permission.
    ''' </summary>
    Private ReadOnly _moduleDefinition As VelratoWorkspaceModuleDefinition

    Public Sub New(moduleDefinition As VelratoWorkspaceModuleDefinition)
        _moduleDefinition = moduleDefinition
    End Sub

    ''' <summary>
    ''' Fixed key the base dashboard infrastructure uses to identify this provider.
    ''' </summary>
    Public Overrides ReadOnly Property ProviderKey As String
        Get
            Return "SystemStatus"
        End Get
    End Property

    ''' <summary>
    ''' Returns False because every metric here is a text status with a zero numeric value, not a
    ''' monetary amount.
    ''' </summary>
    Public Overrides ReadOnly Property CanViewAmounts As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Wraps AddMetric for text-only metrics. The numeric value is always 0D and the displayed text
    ''' goes in the last argument. Null or whitespace input becomes a dash, so a missing company
    ''' name still shows a placeholder.
    ''' </summary>
    Private Shared Sub AddTextMetric(snapshot As SilaWorkspaceModuleDashboardSnapshot, key As String, caption As String, value As String)
        Dim normalizedValue = If(value, String.Empty).Trim()
        If normalizedValue = String.Empty Then
            normalizedValue = "—"
        End If

        AddMetric(snapshot, caption, 0D, VelratoWorkspaceMetricKind.Count, key, False,
                  VelratoWorkspaceMetricAvailability.Available, String.Empty, String.Empty,
                  "CurrentPeriod", "Current runtime session state", "Current company and user", normalizedValue)
    End Sub

    ''' <summary>
    ''' Builds the three-column licensed-module table from the activation string. The plan token, if
    ''' any, gets its own row. Explicit module tokens win over the Premium expansion. A fully
    ''' allowed license with no plan and no explicit modules gets one "basic edition" row. Every row
    ''' shares one status text taken from the decision.
    ''' </summary>
    Private Shared Function CreateLicensedModuleRows(decision As LicenseRuntimeDecision) As System.Data.DataTable
        Dim dt As New System.Data.DataTable("LicensedModules")
        dt.Columns.Add("الموديول", GetType(String))
        dt.Columns.Add("نوع الإتاحة", GetType(String))
        dt.Columns.Add("الحالة", GetType(String))

        ' A null decision counts as not allowed, so all rows show the unavailable status.
        Dim statusText = If(decision IsNot Nothing AndAlso decision.IsAllowed, "مفعّل", "غير متاح")
        Dim tokens = ParseActivationModules(GlobalVariables.ActivationModule)
        ' Only the first plan token is used. For "Golden|Premium" the plan row shows Golden, and
        ' the Premium expansion below is skipped.
        Dim licensePlan = tokens.FirstOrDefault(Function(token) IsPlanToken(token))
        If Not String.IsNullOrWhiteSpace(licensePlan) Then
            dt.Rows.Add(ResolvePlanCaption(licensePlan), "الباقة", statusText)
        End If

        ' Example: for "Premium;Sales" the result is a plan row plus one Sales row, and no Premium
        ' captions are added because explicit modules exist.
        Dim explicitModules = tokens.Where(Function(token) Not IsPlanToken(token)).ToList()
        If explicitModules.Count > 0 Then
            For Each moduleToken In explicitModules
                dt.Rows.Add(moduleToken, "موديول مرخص", statusText)
            Next
        ElseIf String.Equals(licensePlan, "Premium", StringComparison.OrdinalIgnoreCase) Then
            For Each moduleCaption In PremiumModuleCaptions()
                dt.Rows.Add(moduleCaption, "ضمن الخطة المميزة", statusText)
            Next
        ElseIf decision IsNot Nothing AndAlso decision.IsAllowed AndAlso String.IsNullOrWhiteSpace(licensePlan) Then
            dt.Rows.Add("النسخة الأساسية", "ترخيص كامل", statusText)
        End If

        Return dt
    End Function

    ''' <summary>
    ''' Splits the activation string into distinct tokens. CRLF, LF, semicolons and commas all act
    ''' as separators like the pipe. Example: "Premium; Sales,sales|None" gives ["Premium",
    ''' "Sales"], because blanks and "None" are dropped and duplicates are removed
    ''' case-insensitively, keeping the first spelling.
    ''' </summary>
    Private Shared Function ParseActivationModules(value As String) As List(Of String)
        ' vbCrLf is replaced before vbLf so a CRLF pair becomes a single separator rather than
        ' leaving a stray carriage return.
        Return (If(value, String.Empty)).
            Replace(vbCrLf, "|").
            Replace(vbLf, "|").
            Replace(";", "|").
            Replace(",", "|").
            Split("|"c).
            Select(Function(token) token.Trim()).
            Where(Function(token) token <> String.Empty AndAlso Not String.Equals(token, "None", StringComparison.OrdinalIgnoreCase)).
            Distinct(StringComparer.OrdinalIgnoreCase).
            ToList()
    End Function

    ''' <summary>
    ''' Recognises the three plan names case-insensitively; any other token is treated as a module
    ''' name.
    ''' </summary>
    Private Shared Function IsPlanToken(token As String) As Boolean
        Return String.Equals(token, "Premium", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(token, "Golden", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(token, "Standard", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Maps a plan token to its Arabic caption, comparing on the trimmed upper-invariant form.
    ''' </summary>
    Private Shared Function ResolvePlanCaption(token As String) As String
        Select Case (If(token, String.Empty)).Trim().ToUpperInvariant()
            Case "PREMIUM"
                Return "الخطة المميزة"
            Case "GOLDEN"
                Return "الخطة الذهبية"
            Case "STANDARD"
                Return "الخطة القياسية"
            ' Unknown tokens are returned trimmed, so a caller passing a module name gets it back
            ' unchanged.
            Case Else
                Return (If(token, String.Empty)).Trim()
        End Select
    End Function

    ''' <summary>
    ''' Fixed captions listed under the Premium plan when the activation string names no modules; a
    ''' fresh array is created on each call.
    ''' </summary>
    Private Shared Function PremiumModuleCaptions() As IEnumerable(Of String)
        Return New String() {
            "المبيعات",
            "المشتريات",
            "المستندات المخزنية",
            "إدارة المخزون",
            "المقبوضات",
            "المدفوعات",
            "التسويات",
            "إدارة العملات الأجنبية",
            "بطاقات الحسابات",
            "الحسابات",
            "الأصول الثابتة",
            "أوامر العمل والتصنيع",
            "المرتبات"
        }
    End Function

    ''' <summary>
    ''' Shared chart shape: a string argument column and a decimal value column. Both chart builders
    ''' and the final fallback produce tables of this layout.
    ''' </summary>
    Private Shared Function CreateChartTable(tableName As String) As System.Data.DataTable
        Dim dt As New System.Data.DataTable(tableName)
        dt.Columns.Add("Argument", GetType(String))
        dt.Columns.Add("MetricValue", GetType(Decimal))
        Return dt
    End Function

    ''' <summary>
    ''' Counts alerts per category for the fallback chart. A missing table or a missing CategoryName
    ''' column yields an empty chart rather than an error.
    ''' </summary>
    Private Shared Function CreateAlertCategoryChart(alerts As System.Data.DataTable) As System.Data.DataTable
        Dim dt = CreateChartTable("SystemAlertCategories")
        If alerts Is Nothing OrElse Not alerts.Columns.Contains("CategoryName") Then Return dt

        ' Blank category names are grouped under one generic caption. Groups are ordered by count
        ' descending, then by name. Example: 3 "Stock", 1 blank and 3 "Cheques" give Cheques 3,
        ' Stock 3, generic 1.
        For Each categoryGroup In alerts.Rows.Cast(Of System.Data.DataRow)().
            GroupBy(Function(row)
                        Dim categoryName = ReadDataRowText(row, "CategoryName")
                        If categoryName <> String.Empty Then Return categoryName
                        Return "تنبيه عام"
                    End Function).
            OrderByDescending(Function(categoryRows) categoryRows.Count()).
            ThenBy(Function(categoryRows) categoryRows.Key)

            dt.Rows.Add(categoryGroup.Key, CDec(categoryGroup.Count()))
        Next

        Return dt
    End Function

    ''' <summary>
    ''' Picks one status text in priority order: no decision, a denied reason, an active trial with
    ''' a days-left count, the modern license kind, and finally a plain "activated" text. The trial
    ''' check runs before the modern-kind check, so a trial with an expiry date never reaches the
    ''' kind captions.
    ''' </summary>
    Private Shared Function ResolveLicenseStatus(decision As LicenseRuntimeDecision) As String
        If decision Is Nothing Then Return "الحالة غير متاحة"
        If Not decision.IsAllowed Then
            Select Case decision.Reason
                Case LicenseDecisionReason.Expired
                    Return "منتهي"
                Case LicenseDecisionReason.OnlineCheckRequired
                    Return "يتطلب تحققًا عبر الإنترنت"
                Case LicenseDecisionReason.ClockRollbackDetected
                    Return "يتطلب التحقق من الوقت"
                Case Else
                    Return "غير مفعّل"
            End Select
        End If

        ' A Date.MinValue expiry means no expiry is set, so no days-left text is shown.
        If String.Equals(GlobalVariables.ActivateionType, "Trail Version", StringComparison.OrdinalIgnoreCase) AndAlso GlobalVariables.ActivationExpireDate > Date.MinValue Then
            ' Whole days are counted from the date parts only, and the result is clamped at zero.
            ' Expiring tomorrow gives 1; an expiry yesterday gives -1, clamped to 0.
            Dim daysLeft = Math.Max(0, CInt((GlobalVariables.ActivationExpireDate.Date - Date.Today).TotalDays))
            Return "تجريبي - متبقي " & daysLeft.ToString(CultureInfo.CurrentCulture) & " يوم"
        End If

        ' An unrecognised kind falls through to the plain "activated" text below.
        If GlobalVariables.IsModernLicense Then
            Select Case (If(GlobalVariables.ModernLicenseKind, String.Empty)).Trim().ToUpperInvariant()
                Case "PERPETUAL"
                    Return "مفعّل - دائم"
                Case "SUBSCRIPTION"
                    Return "مفعّل - اشتراك"
                Case "TRIAL"
                    Return "مفعّل - تجريبي"
            End Select
        End If

        Return "مفعّل"
    End Function

    ''' <summary>
    ''' Maps the program row's SystemType to an activity caption. ReadProgramValue returns 0 when
    ''' the row, column or value is missing, so missing data shows the case-0 caption rather than
    ''' the "undefined" one.
    ''' </summary>
    Private Shared Function ResolveActivityType() As String
        Select Case CInt(OBJ.ToDec(ReadProgramValue("SystemType"), Nothing))
            Case 0
                Return "نظام تجاري"
            Case 1
                Return "نظام خدمي"
            Case 2
                Return "نظام صناعي"
            Case 3
                Return "نظام تجاري صناعي"
            Case 4
                Return "نظام محاسبي"
            Case 5
                Return "نظام مخازن ومستودعات"
            Case 6
                Return "نظام طبي"
            Case 7
                Return "نظام فندقي"
            Case Else
                Return "نوع النشاط غير محدد"
        End Select
    End Function

    ''' <summary>
    ''' Returns the first non-blank of the system company name, company database and database name.
    ''' If all are blank the result is Nothing, which AddTextMetric turns into a dash.
    ''' </summary>
    Private Shared Function ResolveCompanyName() As String
        Return {
            (If(SysCompanyName, String.Empty)).ToString().Trim(),
            (If(Company_db, String.Empty)).ToString().Trim(),
            (If(DataBaseName, String.Empty)).ToString().Trim()
        }.FirstOrDefault(Function(value) value <> String.Empty)
    End Function

    ''' <summary>
    ''' Returns True only when some group contains a command that is allowed and whose source item
    ''' name matches, ignoring case. Null definitions, groups, commands or source items are skipped
    ''' instead of throwing.
    ''' </summary>
    Private Shared Function ModuleContainsCommand(moduleDefinition As VelratoWorkspaceModuleDefinition, commandName As String) As Boolean
        Return moduleDefinition IsNot Nothing AndAlso
               moduleDefinition.Groups IsNot Nothing AndAlso
               moduleDefinition.Groups.Where(Function(group) group IsNot Nothing AndAlso group.Commands IsNot Nothing) _
                   .SelectMany(Function(group) group.Commands) _
                   .Any(Function(command) command IsNot Nothing AndAlso command.Allowed AndAlso command.SourceItem IsNot Nothing AndAlso
                                          String.Equals(command.SourceItem.Name, commandName, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Reads a column as trimmed text using the current culture. Missing rows or columns, DBNull
    ''' and any conversion exception all yield an empty string, which callers treat as "no value".
    ''' </summary>
    Private Shared Function ReadSessionRowText(row As System.Data.DataRow, columnName As String) As String
        Try
            If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then Return String.Empty
            If IsDBNull(row(columnName)) Then Return String.Empty
            Return Convert.ToString(row(columnName), CultureInfo.CurrentCulture).Trim()
        Catch
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Alias used for query results, sharing the same tolerant read logic as session rows.
    ''' </summary>
    Private Shared Function ReadDataRowText(row As System.Data.DataRow, columnName As String) As String
        Return ReadSessionRowText(row, columnName)
    End Function

    ''' <summary>
    ''' Unlike the text reader this does not catch conversion errors. A non-numeric value throws,
    ''' which the async loaders' bare Catch absorbs.
    ''' </summary>
    Private Shared Function ReadDecimal(row As System.Data.DataRow, columnName As String) As Decimal
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then Return 0D
        If IsDBNull(row(columnName)) Then Return 0D
        Return Convert.ToDecimal(row(columnName), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Reads from the global program row, returning boxed 0 instead of Nothing or DBNull so numeric
    ''' conversions downstream always have a value.
    ''' </summary>
    Private Shared Function ReadProgramValue(columnName As String) As Object
        If ProgDr Is Nothing OrElse ProgDr.Table Is Nothing OrElse Not ProgDr.Table.Columns.Contains(columnName) Then Return 0
        If IsDBNull(ProgDr(columnName)) Then Return 0
        Return ProgDr(columnName)
    End Function

    ''' <summary>
    ''' Loads per-day event counts for the user over the last seven days, today included because of
    ''' the -6 offset. Days with no events produce no row, so the chart may have fewer than seven
    ''' bars.
    ''' </summary>
    Private Shared Async Function LoadUserActivityChartAsync(userNo As Long, cancellationToken As CancellationToken) As Task(Of System.Data.DataTable)
        Dim chartTable = CreateChartTable("RecentUserActivity")

        Try
            cancellationToken.ThrowIfCancellationRequested()
            ' Dates are formatted as yyyy-mm-dd (style 120) on the server, so arguments sort and
            ' display the same whatever the client culture.
            Dim rows = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync(
                "SELECT CONVERT(nvarchar(10),CAST(EventDate AS date),120) AS Argument, CAST(COUNT_BIG(*) AS decimal(18,0)) AS MetricValue " &
                "FROM TblUserHitory WHERE UserNo=" & userNo.ToString(CultureInfo.InvariantCulture) &
                " AND CAST(EventDate AS date)>=DATEADD(day,-6,CAST(GETDATE() AS date)) " &
                "GROUP BY CAST(EventDate AS date) ORDER BY CAST(EventDate AS date)",
                15, cancellationToken).ConfigureAwait(False)

            If rows IsNot Nothing Then
                For Each row As System.Data.DataRow In rows.Rows
                    cancellationToken.ThrowIfCancellationRequested()
                    chartTable.Rows.Add(ReadDataRowText(row, "Argument"), ReadDecimal(row, "MetricValue"))
                Next
            End If
        Catch ex As OperationCanceledException
            ' Cancellation is rethrown so the caller can stop. Any other failure is swallowed and
            ' whatever rows were already added are returned.
            Throw
        Catch
        End Try

        Return chartTable
    End Function

    ''' <summary>
    ''' Adds up to five of the user's newest history entries as alerts, newest first by IDNumber.
    ''' Each alert uses the description, or a generic caption when it is blank, with the date and
    ''' time joined by a space.
    ''' </summary>
    Private Shared Async Function LoadRecentUserActivityAsync(snapshot As SilaWorkspaceModuleDashboardSnapshot, userNo As Long, cancellationToken As CancellationToken) As Task
        Try
            cancellationToken.ThrowIfCancellationRequested()
            Dim activities = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync(
                "SELECT TOP (5) EventDate,EventTime,ISNULL(HarakaWasf,N'') AS HarakaWasf " &
                "FROM TblUserHitory WHERE UserNo=" & userNo.ToString(CultureInfo.InvariantCulture) &
                " ORDER BY IDNumber DESC",
                15, cancellationToken).ConfigureAwait(False)

            For Each row As System.Data.DataRow In activities.Rows
                cancellationToken.ThrowIfCancellationRequested()
                Dim action = ReadDataRowText(row, "HarakaWasf")
                Dim dateText = ReadDataRowText(row, "EventDate")
                Dim timeText = ReadDataRowText(row, "EventTime")
                ' Empty date or time parts are filtered out before joining, so a missing time
                ' leaves no trailing space.
                AddAlert(snapshot,
                         If(action = String.Empty, "نشاط مستخدم", action),
                         String.Join(" ", {dateText, timeText}.Where(Function(item) item <> String.Empty)),
                         "نشاطي الأخير")
            Next
        Catch ex As OperationCanceledException
            Throw
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Builds "user - group" text. Session values are preferred, and the database is queried only
    ''' when the name or group is still missing. The query fills only the blank parts.
    ''' </summary>
    Private Shared Async Function ResolveCurrentUserAsync(userNo As Long, cancellationToken As CancellationToken) As Task(Of String)
        Dim userName = If(UserCaption, String.Empty).ToString().Trim()
        Dim groupName = ReadSessionRowText(UserDr, "GroupName")
        ' GroupNo is the fallback when the session row has no group name, so the group may appear
        ' as a number.
        If groupName = String.Empty Then groupName = ReadSessionRowText(UserDr, "GroupNo")

        If userName = String.Empty OrElse groupName = String.Empty Then
            Try
                Dim userRows = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync(
                    "SELECT TOP (1) ISNULL(u.UserName,N'') AS UserName, " &
                    "ISNULL(s.GroupName,CONVERT(nvarchar(50),u.GroupNo)) AS GroupName " &
                    "FROM TblUser u LEFT JOIN TblSecurity s ON s.GroupNo=u.GroupNo WHERE u.UserNo=" & userNo.ToString(CultureInfo.InvariantCulture),
                    10, cancellationToken).ConfigureAwait(False)

                ' An unknown user number returns no rows and leaves both values as they were.
                If userRows.Rows.Count > 0 Then
                    If userName = String.Empty Then userName = ReadDataRowText(userRows.Rows(0), "UserName")
                    If groupName = String.Empty Then groupName = ReadDataRowText(userRows.Rows(0), "GroupName")
                End If
            Catch ex As OperationCanceledException
                Throw
            Catch
            End Try
        End If

        ' Without a name, the user number is shown. Without a group, the hyphen is omitted: user
        ' 12 with no data gives just the numbered caption.
        If userName = String.Empty Then userName = "المستخدم رقم " & userNo.ToString(CultureInfo.CurrentCulture)
        If groupName = String.Empty Then Return userName
        Return userName & " - " & groupName
    End Function

    ''' <summary>
    ''' Entry point. It resolves the permission and the current user number on the calling context,
    ''' then builds the snapshot off it.
    ''' </summary>
    Public Overrides Async Function LoadAsync(context As VelratoWorkspaceModuleDashboardContext, cancellationToken As System.Threading.CancellationToken) As Task(Of SilaWorkspaceModuleDashboardSnapshot)
        cancellationToken.ThrowIfCancellationRequested()

        ' History charts and recent-activity alerts appear only when the module exposes an allowed
        ' BarUserHistory command.
        Dim canViewUserHistory = ModuleContainsCommand(_moduleDefinition, "BarUserHistory")
        Dim currentUserNo = CLng(OBJ.ToDec(User, Nothing))
        Return Await BuildSnapshotAsync(canViewUserHistory, currentUserNo, cancellationToken).ConfigureAwait(False)
    End Function

    Private Shared Async Function BuildSnapshotAsync(canViewUserHistory As Boolean, userNo As Long, cancellationToken As CancellationToken) As Task(Of SilaWorkspaceModuleDashboardSnapshot)
        cancellationToken.ThrowIfCancellationRequested()
        ' The license decision is evaluated once and shared by the status metric and the detail
        ' table, so both agree.
        Dim decision = SilaActivationRuntime.EvaluateLocalLicense(Nothing)

        ' The chart title starts from the permission and is overwritten below if the history chart
        ' turns out empty. All filtering, search, paging and drilldown capabilities are turned
        ' off.
        Dim snapshot As New SilaWorkspaceModuleDashboardSnapshot() With {
            .AccessState = SilaWorkspaceDashboardAccessState.Allowed,
            .ChartTitle = If(canViewUserHistory, "نشاط المستخدم خلال آخر 7 أيام", "التنبيهات حسب النوع"),
            .AlertsTitle = "تنبيهات النظام والنشاط الأخير",
            .DetailTitle = "الميزات المفعّلة في الاشتراك",
            .ChartKind = VelratoWorkspaceModuleChartKind.Bar,
            .AccentColor = VelratoWorkspaceThemeHelper.PrimaryColor,
            .EmptyMessage = "لا توجد تفاصيل إضافية متاحة لهذه الجلسة.",
            .Capabilities = New SilaWorkspaceDashboardCapabilities() With {
                .SupportsDateRange = False,
                .SupportsSheetFilter = False,
                .SupportsStoreFilter = False,
                .SupportsCurrencyFilter = False,
                .SupportsSearch = False,
                .SupportsPaging = False,
                .SupportsDrilldown = False
            }
        }

        AddTextMetric(snapshot, "LicenseStatus", "حالة التفعيل", ResolveLicenseStatus(decision))
        AddTextMetric(snapshot, "ActivityType", "نوع النشاط", ResolveActivityType())
        ' This is the only metric that may hit the database, so it is awaited in sequence with the
        ' synchronous ones.
        Dim currentUser = Await ResolveCurrentUserAsync(userNo, cancellationToken).ConfigureAwait(False)
        AddTextMetric(snapshot, "CurrentUser", "المستخدم والمجموعة", currentUser)
        AddTextMetric(snapshot, "CurrentCompany", "الشركة الحالية", ResolveCompanyName())
        AddTextMetric(snapshot, "SystemVersion", "إصدار النظام", (If(TelvaBexVersion, String.Empty)).Trim())
        AddTextMetric(snapshot, "AutoBackupStatus", "النسخ التلقائي", If(VelratoBackupFolderService.IsAutomaticBackupDisabled(), "متوقف", "مفعّل"))
        snapshot.DetailRows = CreateLicensedModuleRows(decision)

        ' Column captions must match the DataTable column names created in
        ' CreateLicensedModuleRows, in the same order.
        SetDetailColumns(snapshot, {
            DetailColumn("الموديول", "ActivationModule entitlement or license plan", 0, "", False, True, False, DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn("نوع الإتاحة", "License plan or explicitly activated module", 1, "", False, True, False, DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn("الحالة", "Authoritative local license decision", 2, "", False, True, False, DevExpress.Data.SummaryItemType.None, "")
        })

        Dim alerts As New System.Data.DataTable("SystemAlerts")

        ' Without permission, ChartRows stays unset and the alert-category fallback below always
        ' runs.
        If canViewUserHistory Then
            snapshot.ChartRows = Await LoadUserActivityChartAsync(userNo, cancellationToken).ConfigureAwait(False)
            Await LoadRecentUserActivityAsync(snapshot, userNo, cancellationToken).ConfigureAwait(False)
        End If

        ' The fallback also covers a permitted user with no history in the last seven days, or a
        ' failed history query. In that case the title switches so it matches the alert data.
        If snapshot.ChartRows Is Nothing OrElse snapshot.ChartRows.Rows.Count = 0 Then
            snapshot.ChartTitle = "التنبيهات حسب النوع"
            ' The alert service runs on a thread pool thread with today as both range bounds. The
            ' token only prevents the task from starting; it does not stop a running load.
            alerts = Await Task.Run(Function() TelvaBexAlertCenterService.LoadAllAlerts(Date.Today, Date.Today), cancellationToken).ConfigureAwait(False)
            snapshot.ChartRows = CreateAlertCategoryChart(alerts)
        End If
        If snapshot.ChartRows Is Nothing Then snapshot.ChartRows = CreateChartTable("SystemStatusChart")

        ' Local time is recorded after all loads finish, so it reflects when the snapshot was
        ' completed.
        snapshot.LastUpdated = DateTime.Now
        Return snapshot
    End Function
End Class
