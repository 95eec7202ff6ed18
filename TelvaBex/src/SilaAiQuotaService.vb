' Tracks and enforces a per-client daily and monthly dollar budget for AI requests, stored in
' three SQL Server tables that are created on first use. Every public entry point resolves a
' client ID, calls EnsureSchema once per connection string, and makes sure the client's settings
' row and today's usage row exist before reading them. EvaluateExecution combines the stored
' settings, the tier-adjusted limits from EffectiveLimits, today's cost and the month-to-date cost
' into one decision: disabled, monthly block, daily block, lite-only, or allowed. RegisterUsage is
' the write side: it adds a finished request's tokens and cost to today's row and appends a log
' row in one transaction.
Imports System.Data.SqlClient

''' <summary>
''' خدمة حصة المساعد الذكي اليومية للعميل.
''' - تحديد حصة ~0.5$/اليوم (متدرجة حسب مستوى الباقة).
''' - مستوى اقتصادي عند 80%.
''' - حظر الاستخدام عند تجاوز الحصة أو عند تعطيل المساعد.
''' </summary>
Public NotInheritable Class SilaAiQuotaService
    ''' <summary>
    ''' Holds one row per ClientID with the daily limit, the lite threshold, the enabled flag and,
    ''' once the ALTER in EnsureSchema has run, MonthlyUsdLimit.
    ''' </summary>
    Private Const QuotaSettingsTable As String = "dbo.SilaAiClientQuotaSettings"
    ''' <summary>
    ''' Holds one row per client per calendar day, enforced by the unique index created in
    ''' EnsureSchema; RegisterUsage's UPDATE and every month sum rely on that uniqueness.
    ''' </summary>
    Private Const DailyUsageTable As String = "dbo.SilaAiClientDailyUsage"
    Private Const UsageLogTable As String = "dbo.SilaAiClientUsageLog"

    ''' <summary>
    ''' Tier names are lowercase because ResolveTier lower-cases TierOverride before comparing, and
    ''' GatewayWindows lower-cases its argument.
    ''' </summary>
    Public Const TierBase As String = "base"
    Public Const TierPlus As String = "plus"
    Public Const TierPro As String = "pro"

    ''' <summary>
    ''' License titles are compared ordinally and exactly against the " | "-separated parts of
    ''' ActivationModule in HasExplicitTitle, so the text must match byte for byte.
    ''' </summary>
    Public Const LicenseSilaAiPlus As String = "الذكاء الاصطناعي +"
    Public Const LicenseSilaAiPro As String = "الذكاء الاصطناعي برو"

    Public Const TierMax As String = "max"
    Public Const LicenseSilaAiMax As String = "الذكاء الاصطناعي ماكس"

    ''' <summary>
    ''' These reason codes are stored in VelratoAiQuotaDecision.FailureReason, so callers can tell a
    ''' monthly block from a daily one.
    ''' </summary>
    Public Const DailyLimitReason As String = "daily_limit_reached"
    Public Const MonthlyLimitReason As String = "monthly_limit_reached"

    Private Const DefaultMonthlyBlockedMessage As String = "لقد استهلكت حصة هذا الشهر من المساعد الذكي. تتجدد الحصة تلقائيًا في أول الشهر القادم، ويمكن رفعها بترقية «الذكاء الاصطناعي» من برنامج التراخيص."

    ''' <summary>تجاوز الباقة لغرض الاختبار؛ اتركه فارغاً في الإنتاج.</summary>
    Friend Shared Property TierOverride As String

    Private Const DefaultLiteThresholdPercent As Integer = 80
    Private Const DefaultBlockedMessage As String = "لقد استهلكت حصتك اليومية من المساعد الذكي. سيتم تجديد الاستخدام تلقائيًا غدًا."
    Private Const DefaultDisabledMessage As String = "سيلا AI موقوف لهذه الشركة في إعدادات حصته؛ يعيد تشغيله دعم سيلا."
    Private Const DefaultQuotaFailureMessage As String = "تعذر التحقق من حصة المساعد الذكي الآن. حاول مرة أخرى لاحقًا."

    ''' <summary>
    ''' Used as the fallback whenever a stored daily limit is missing or not positive; the column
    ''' default in EnsureSchema (0.50) matches it.
    ''' </summary>
    Friend Const DefaultDailyUsdLimit As Decimal = 0.5D
    ''' <summary>سقف يومي عندما لا يوجد مفتاح مخصّص للشركة.</summary>
    Public Const HardDailyUsdCapWithoutCompanyKey As Decimal = 5D

    ''' <summary>
    ''' Fallback monthly limit, and also the column default given to MonthlyUsdLimit by the ALTER in
    ''' EnsureSchema. In gateway mode it is the upper bound below which a stored monthly limit still
    ''' applies.
    ''' </summary>
    Public Const DefaultMonthlyUsdLimit As Decimal = 15D
    ''' <summary>
    ''' The Plus and Pro values are floors rather than replacements. EffectiveLimits raises a lower
    ''' stored limit to them with Math.Max and keeps a higher one.
    ''' </summary>
    Public Const PlusDailyUsd As Decimal = 1.5D
    Public Const PlusMonthlyUsd As Decimal = 45D
    Public Const ProDailyUsd As Decimal = 5D
    Public Const ProMonthlyUsd As Decimal = 150D

    ''' <summary>
    ''' Guards only the membership test and the insert on _ensuredConnections; the DDL itself runs
    ''' outside the lock.
    ''' </summary>
    Private Shared ReadOnly _schemaLock As New Object()
    ''' <summary>
    ''' Connection strings whose schema check has succeeded in this process, compared ordinally, so
    ''' two strings that differ only in spacing or case are each checked once.
    ''' </summary>
    Private Shared ReadOnly _ensuredConnections As New HashSet(Of String)(StringComparer.Ordinal)

    ''' <summary>
    ''' Private constructor: the class is a holder of Shared members only.
    ''' </summary>
    Private Sub New()
    End Sub

    ' -------------------------------------------------------------------------
    '  محدد هوية العميل
    ' -------------------------------------------------------------------------

    Public Shared Function ResolveClientId() As String
        ' Client identity falls through four sources in order: the connection string's Initial
        ' Catalog, then Company_db, then SysCompanyName, then the literal "default". Each step is
        ' wrapped so that an exception simply moves on to the next source.
        Try
            Dim cs As String = SilaSchemaCatalog.GetConnectionString()
            If Not String.IsNullOrWhiteSpace(cs) Then
                Dim builder As New SqlClient.SqlConnectionStringBuilder(cs)
                If Not String.IsNullOrWhiteSpace(builder.InitialCatalog) Then
                    Return builder.InitialCatalog.Trim()
                End If
            End If
        Catch
        End Try

        Try
            If Not String.IsNullOrWhiteSpace(Company_db) Then
                Return Company_db.ToString().Trim()
            End If
        Catch
        End Try

        Try
            If Not String.IsNullOrWhiteSpace(SysCompanyName) Then
                Return SysCompanyName.ToString().Trim()
            End If
        Catch
        End Try

        ' Every caller that cannot resolve an identity shares this one bucket of quota and usage.
        Return "default"
    End Function

    ' -------------------------------------------------------------------------
    '  الحصة والأحداث
    ' -------------------------------------------------------------------------

    Public Shared Function GetClientQuotaSettings(Optional clientId As String = "",
                                                  Optional logContext As SilaAiLogContext = Nothing) As VelratoAiQuotaSettings
        ' A blank or whitespace clientId is replaced by ResolveClientId, so the default argument
        ' means "current client".
        Dim effectiveClientId As String = ResolveEffectiveClientId(clientId)
        Dim cs As String = SilaSchemaCatalog.GetConnectionString()
        EnsureSchema(cs)

        Using con As New SqlConnection(cs)
            con.Open()
            ' The settings row is created first with default values, so the SELECT below normally
            ' finds a row. The fallback object at the end is reached only if the row vanished in
            ' between.
            EnsureQuotaSettingsRow(con, effectiveClientId, Nothing)
            ' The monthly limit is read by a separate query because the column may not exist on
            ' databases where the ALTER in EnsureSchema was refused.
            Dim monthlyUsdLimit As Decimal = ReadMonthlyLimit(con, effectiveClientId)

            Dim sql As String =
                "SELECT TOP 1 ClientID, DailyUsdLimit, LiteOnlyThresholdPercent, IsAiEnabled, CreatedAt, UpdatedAt " &
                "FROM " & QuotaSettingsTable & " WHERE ClientID = @ClientID"

            Using cmd As New SqlCommand(sql, con)
                cmd.Parameters.Add("@ClientID", SqlDbType.NVarChar, 200).Value = effectiveClientId

                Using dr As SqlDataReader = cmd.ExecuteReader()
                    If dr.Read() Then
                        Return New VelratoAiQuotaSettings With {
                                    .ClientID = Convert.ToString(dr("ClientID")),
                                    .DailyUsdLimit = SafeDecimal(dr("DailyUsdLimit"), DefaultDailyUsdLimit),
                                    .MonthlyUsdLimit = monthlyUsdLimit,
                                    .LiteOnlyThresholdPercent = ClampThreshold(SafeInt(dr("LiteOnlyThresholdPercent"), DefaultLiteThresholdPercent)),
                                    .IsAiEnabled = SafeBoolean(dr("IsAiEnabled"), True),
                                    .CreatedAt = SafeDateTime(dr("CreatedAt"), DateTime.Now),
                                    .UpdatedAt = SafeDateTime(dr("UpdatedAt"), DateTime.Now)
                                }
                    End If
                End Using
            End Using
        End Using

        ' Reached only when no row was read. It uses the constant monthly default rather than the
        ' value from ReadMonthlyLimit.
        Return New VelratoAiQuotaSettings With {
            .ClientID = effectiveClientId,
            .DailyUsdLimit = DefaultDailyUsdLimit,
            .MonthlyUsdLimit = DefaultMonthlyUsdLimit,
            .LiteOnlyThresholdPercent = DefaultLiteThresholdPercent,
            .IsAiEnabled = True
        }
    End Function

    ''' <summary>
    ''' Returns the client's stored monthly limit, or DefaultMonthlyUsdLimit when the column is
    ''' absent, the value is NULL, zero or negative, or the query throws.
    ''' </summary>
    Private Shared Function ReadMonthlyLimit(con As SqlConnection, clientId As String) As Decimal
        Try
            ' The column reference sits inside sp_executesql so the batch still compiles when
            ' MonthlyUsdLimit does not exist. In that case @m stays NULL and the SELECT returns
            ' NULL.
            Using cmd As New SqlCommand(
                "DECLARE @m decimal(18,6) = NULL;" & vbCrLf &
                "IF COL_LENGTH(N'dbo.SilaAiClientQuotaSettings', N'MonthlyUsdLimit') IS NOT NULL" & vbCrLf &
                "    EXEC sys.sp_executesql N'SELECT @m = MonthlyUsdLimit FROM dbo.SilaAiClientQuotaSettings WHERE ClientID = @c', N'@c nvarchar(200), @m decimal(18,6) OUTPUT', @c = @ClientID, @m = @m OUTPUT;" & vbCrLf &
                "SELECT @m AS MonthlyUsdLimit;", con)
                cmd.Parameters.Add("@ClientID", SqlDbType.NVarChar, 200).Value = clientId
                Dim raw As Decimal = SafeDecimal(cmd.ExecuteScalar(), DefaultMonthlyUsdLimit)
                ' A stored 0 or negative value does not mean "no budget"; it falls back to 15.
                Return If(raw > 0D, raw, DefaultMonthlyUsdLimit)
            End Using
        Catch
            Return DefaultMonthlyUsdLimit
        End Try
    End Function

    ''' <summary>
    ''' Sums TotalCostUsd from the first day of the current local month through today, inclusive, so
    ''' today's spending counts toward the monthly total. No rows gives 0.
    ''' </summary>
    Public Shared Function GetMonthCostUsd(Optional clientId As String = "") As Decimal
        Dim effectiveClientId As String = ResolveEffectiveClientId(clientId)
        Dim cs As String = SilaSchemaCatalog.GetConnectionString()
        EnsureSchema(cs)
        ' On 17 March, for example, the range is 1 March to 17 March; on the first of a month only
        ' today's row is summed.
        Dim monthStart As New Date(Date.Today.Year, Date.Today.Month, 1)

        Using con As New SqlConnection(cs)
            con.Open()
            Using cmd As New SqlCommand(
                "SELECT ISNULL(SUM(TotalCostUsd),0) FROM " & DailyUsageTable &
                " WHERE ClientID = @ClientID AND UsageDate >= @From AND UsageDate <= @To", con)
                cmd.Parameters.Add("@ClientID", SqlDbType.NVarChar, 200).Value = effectiveClientId
                cmd.Parameters.Add("@From", SqlDbType.Date).Value = monthStart
                cmd.Parameters.Add("@To", SqlDbType.Date).Value = Date.Today
                Return SafeDecimal(cmd.ExecuteScalar(), 0D)
            End Using
        End Using
    End Function

    ''' <summary>يحدد مستوى الباقة الحالي من التراخيص.</summary>
    Public Shared Function ResolveTier() As String
        ' A test override wins only when it is exactly one of the four tier names after trimming
        ' and lower-casing. Any other text, and Nothing, is ignored and the license checks run.
        Dim ov As String = If(TierOverride, "").Trim().ToLowerInvariant()
        If ov = TierMax OrElse ov = TierPro OrElse ov = TierPlus OrElse ov = TierBase Then Return ov

        ' ★ ترقّي تدريجي: Max إذا ظهر «ماكس» صراحةً، ثم Pro، ثم Plus.
        If HasExplicitTitle(LicenseSilaAiMax) Then Return TierMax
        If HasExplicitTitle(LicenseSilaAiPro) Then Return TierPro
        If HasExplicitTitle(LicenseSilaAiPlus) Then Return TierPlus

        Return TierBase
    End Function

    ''' <summary>هل يمتلك النظام الترخيص المسمّى صراحةً دون الاعتماد على FormAccess وحده؟
    ''' FormAccess قد يعيد True لأي عنوان؛ لذلك تُجرى مقارنة مباشرة مع
    ''' أجزاء ActivationModule حتى لا تتسرب باقات Plus/Pro/Max.</summary>
    Friend Shared Function HasExplicitTitle(title As String) As Boolean
        ' The first check settles the answer when FormAccess denies the title. The probe name is
        ' not a real license, so a True answer for it shows that FormAccess grants any title. In
        ' that case its earlier True is not trusted, and the title must appear exactly as one of
        ' the " | "-separated parts of ActivationModule.
        Try
            If Not GlobalVariables.FormAccess(title, False) Then Return False
            Dim probe As String = "__sila_ai_tier_probe__"
            If Not GlobalVariables.FormAccess(probe, False) Then Return True
            Return If(GlobalVariables.ActivationModule, "").Split({" | "}, StringSplitOptions.None).Any(Function(part) String.Equals(part.Trim(), title, StringComparison.Ordinal))
        Catch
            ' Any exception counts as not licensed, which lets ResolveTier fall through to base.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Produces the limits actually enforced. The stored limits are first raised to the tier
    ''' floors. When the API key source is anything other than "settings", those values are replaced
    ''' by fixed gateway caps.
    ''' </summary>
    Public Shared Function EffectiveLimits(settings As VelratoAiQuotaSettings,
                                           Optional tier As String = Nothing) As VelratoAiQuotaLimits
        ' A Nothing settings object is treated as daily 0.5 with monthly 0, and the monthly value
        ' then falls back to 15 below.
        Dim s As VelratoAiQuotaSettings = If(settings, New VelratoAiQuotaSettings With {.DailyUsdLimit = DefaultDailyUsdLimit})
        ' An explicit tier string is used as given; any value other than pro, max or plus is
        ' reported as base.
        Dim t As String = If(tier, ResolveTier())

        Dim dLimit As Decimal = If(s.DailyUsdLimit > 0D, s.DailyUsdLimit, DefaultDailyUsdLimit)
        Dim mLimit As Decimal = If(s.MonthlyUsdLimit > 0D, s.MonthlyUsdLimit, DefaultMonthlyUsdLimit)

        ' Example: stored daily 0.5 and monthly 15 on pro become daily 5 and monthly 150. Stored
        ' daily 8 stays 8, because Math.Max only raises.
        If t = TierPro OrElse t = TierMax Then
            ' السقوف الفعلية (اليومي/الشهري) متطابقة بين Pro و Max.
            dLimit = Math.Max(dLimit, ProDailyUsd)
            mLimit = Math.Max(mLimit, ProMonthlyUsd)
        ElseIf t = TierPlus Then
            dLimit = Math.Max(dLimit, PlusDailyUsd)
            mLimit = Math.Max(mLimit, PlusMonthlyUsd)
        Else
            t = TierBase
        End If

        ' حماية حاسمة للعملاء الذين يستخدمون المفاتيح المدمجة (gateway).
        Dim usingGateway As Boolean
        Try
            ' Any exception while reading the key source counts as gateway use, so the gateway
            ' caps apply.
            usingGateway = VelratoAiProviderSettings.ApiKeySource() <> "settings"
        Catch
            usingGateway = True
        End Try

        If usingGateway Then
            ' The gateway caps are always taken from the max row (daily 40, monthly 100), whatever
            ' the resolved tier; the tier is only carried into the result.
            Dim gw As (Session25 As Decimal, DailyCap As Decimal, MonthlyCap As Decimal) = GatewayWindows(TierMax)

            ' A stored monthly limit strictly between 0 and 15 is kept as a tighter cap; anything
            ' else uses 100. Example: stored 10 gives monthly 10. Stored 15 or 150 gives 100.
            Dim hardMonthly As Decimal = If(s.MonthlyUsdLimit > 0D AndAlso s.MonthlyUsdLimit < DefaultMonthlyUsdLimit, s.MonthlyUsdLimit, gw.MonthlyCap)

            ' In gateway mode the daily value ignores both the stored daily limit and the tier
            ' floors computed above.
            Return New VelratoAiQuotaLimits With {
            .Tier = t,
            .DailyUsd = gw.DailyCap,
            .MonthlyUsd = hardMonthly
        }
        End If

        Return New VelratoAiQuotaLimits With {.Tier = t, .DailyUsd = dLimit, .MonthlyUsd = mLimit}
    End Function

    ''' <summary>سقوف الجلسة/اليوم/الشهر الافتراضية للباقات عندما تستخدم الشركة المفتاح المدمج.</summary>
    Public Shared Function GatewayWindows(tier As String) As (Session25 As Decimal, DailyCap As Decimal, MonthlyCap As Decimal)
        ' Each tuple is session, daily and monthly caps. Nothing or an unknown tier gets the base
        ' row (1.5, 4, 10).
        Select Case If(tier, "").ToLowerInvariant()
            Case TierMax
                Return (15D, 40D, 100D)
            Case TierPro
                Return (7.5D, 20D, 50D)
            Case TierPlus
                Return (3D, 8D, 20D)
            Case Else
                Return (1.5D, 4D, 10D)
        End Select
    End Function

    ''' <summary>
    ''' Builds a read-only status view for display. Any failure while reading settings, usage or the
    ''' month total returns Nothing instead of throwing, so callers must check for Nothing.
    ''' </summary>
    Public Shared Function GetSnapshot(Optional clientId As String = "") As VelratoAiQuotaSnapshot
        Try
            Dim settings As VelratoAiQuotaSettings = GetClientQuotaSettings(clientId, Nothing)
            Dim usage As VelratoAiDailyUsage = GetOrCreateTodayUsage(clientId, Nothing)
            Dim snap As New VelratoAiQuotaSnapshot With {
                .Limits = EffectiveLimits(settings, Nothing),
                .DayCostUsd = usage.TotalCostUsd,
                .MonthCostUsd = GetMonthCostUsd(clientId)
            }
            ' The month check runs before the day check, so when both limits are reached the scope
            ' is "month".
            snap.BlockedScope = BlockedScopeOf(snap.Limits, snap.DayCostUsd, snap.MonthCostUsd)
            ' A disabled client is reported as "off" regardless of spending, overriding any month
            ' or day scope.
            If settings IsNot Nothing AndAlso Not settings.IsAiEnabled Then snap.BlockedScope = "off"
            Return snap
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns "month", "day" or "" using greater-or-equal, so spending exactly the limit counts as
    ''' reached. For example, monthCost 15 against a 15 limit gives "month".
    ''' </summary>
    Public Shared Function BlockedScopeOf(limits As VelratoAiQuotaLimits,
                                          dayCost As Decimal, monthCost As Decimal) As String
        If limits Is Nothing Then Return ""
        If monthCost >= limits.MonthlyUsd Then Return "month"
        If dayCost >= limits.DailyUsd Then Return "day"
        Return ""
    End Function

    ''' <summary>
    ''' Returns today's usage row for the client, creating a zeroed row (and the settings row) first
    ''' if needed. The day is the local Date.Today.
    ''' </summary>
    Public Shared Function GetOrCreateTodayUsage(Optional clientId As String = "",
                                                 Optional logContext As SilaAiLogContext = Nothing) As VelratoAiDailyUsage
        Dim effectiveClientId As String = ResolveEffectiveClientId(clientId)
        Dim cs As String = SilaSchemaCatalog.GetConnectionString()
        EnsureSchema(cs)

        Using con As New SqlConnection(cs)
            con.Open()
            ' Creating the row first means a client with no requests today still reads back zero
            ' totals from the database.
            EnsureDailyUsageRow(con, effectiveClientId, Date.Today, Nothing)

            Dim sql As String =
                "SELECT TOP 1 ID, ClientID, UsageDate, TotalInputTokens, TotalOutputTokens, TotalCostUsd, RequestCount, LastRequestAt, LastModelUsed, UpdatedAt " &
                "FROM " & DailyUsageTable & " WHERE ClientID = @ClientID AND UsageDate = @UsageDate"

            Using cmd As New SqlCommand(sql, con)
                cmd.Parameters.Add("@ClientID", SqlDbType.NVarChar, 200).Value = effectiveClientId
                cmd.Parameters.Add("@UsageDate", SqlDbType.Date).Value = Date.Today

                Using dr As SqlDataReader = cmd.ExecuteReader()
                    If dr.Read() Then
                        Return New VelratoAiDailyUsage With {
                                    .ID = SafeLong(dr("ID")),
                                    .ClientID = Convert.ToString(dr("ClientID")),
                                    .UsageDate = SafeDateTime(dr("UsageDate"), Date.Today),
                                    .TotalInputTokens = SafeLong(dr("TotalInputTokens")),
                                    .TotalOutputTokens = SafeLong(dr("TotalOutputTokens")),
                                    .TotalCostUsd = SafeDecimal(dr("TotalCostUsd"), 0D),
                                    .RequestCount = SafeInt(dr("RequestCount"), 0),
                                    .LastRequestAt = SafeNullableDateTime(dr("LastRequestAt")),
                                    .LastModelUsed = Convert.ToString(If(dr("LastModelUsed"), "")),
                                    .UpdatedAt = SafeDateTime(dr("UpdatedAt"), DateTime.Now)
                                }
                    End If
                End Using
            End Using
        End Using

        ' Reached only if the row could not be read after being ensured; it carries zero totals.
        Return New VelratoAiDailyUsage With {
            .ClientID = effectiveClientId,
            .UsageDate = Date.Today
        }
    End Function

    ''' <summary>
    ''' Each call runs a full EvaluateExecution, with its database reads and, when the request is
    ''' blocked, a log row. Calling this and ShouldForceLiteOnly for the same request does that work
    ''' twice.
    ''' </summary>
    Public Shared Function CanExecuteRequest(Optional clientId As String = "",
                                             Optional logContext As SilaAiLogContext = Nothing,
                                             Optional userQuestion As String = "") As Boolean
        Dim d As VelratoAiQuotaDecision = EvaluateExecution(clientId, logContext, userQuestion)
        Return d IsNot Nothing AndAlso d.CanExecute
    End Function

    Public Shared Function ShouldForceLiteOnly(Optional clientId As String = "",
                                               Optional logContext As SilaAiLogContext = Nothing,
                                               Optional userQuestion As String = "") As Boolean
        Dim d As VelratoAiQuotaDecision = EvaluateExecution(clientId, logContext, userQuestion)
        ' Lite-only is reported only for requests that are also allowed to run.
        Return d IsNot Nothing AndAlso d.CanExecute AndAlso d.IsLiteOnly
    End Function

    Public Shared Function EvaluateExecution(Optional clientId As String = "",
                                             Optional logContext As SilaAiLogContext = Nothing,
                                             Optional userQuestion As String = "") As VelratoAiQuotaDecision
        ' The client ID is resolved once here and passed on, so every query below uses the same
        ' identity.
        Dim effectiveClientId As String = ResolveEffectiveClientId(clientId)
        Try
            Dim settings As VelratoAiQuotaSettings = GetClientQuotaSettings(effectiveClientId, logContext)
            Dim usage As VelratoAiDailyUsage = GetOrCreateTodayUsage(effectiveClientId, logContext)
            Dim limits As VelratoAiQuotaLimits = EffectiveLimits(settings, Nothing)
            Dim dailyLimitUsd As Decimal = limits.DailyUsd
            ' Month-to-date cost already includes today's row, so a request can pass the daily
            ' check yet be stopped by the monthly one.
            Dim monthlyCostUsd As Decimal = GetMonthCostUsd(effectiveClientId)
            Dim thresholdPercent As Integer = ClampThreshold(settings.LiteOnlyThresholdPercent)

            Dim decision As New VelratoAiQuotaDecision With {
                .ClientID = effectiveClientId,
                .Settings = settings,
                .Usage = usage,
                .CanExecute = True,
                .IsLiteOnly = False,
                .IsBlocked = False,
                .IsAiDisabled = False,
                .MessageText = "",
                .Limits = limits,
                .MonthCostUsd = monthlyCostUsd
            }

            ' Checks run in a fixed order: disabled, then monthly, then daily. The first that
            ' applies decides the message and reason, and each blocked branch writes its own log
            ' row with WasBlocked set and zero cost.
            If Not settings.IsAiEnabled Then
                decision.CanExecute = False
                decision.IsAiDisabled = True
                decision.IsBlocked = True
                decision.MessageText = BuildAiDisabledMessage()
                decision.FailureReason = "ai_disabled"
                LogBlockedDecision(logContext, decision, "ai_disabled")
                TryWriteUsageLog(effectiveClientId, userQuestion, "", 0, 0, 0D, False, True, "AI disabled by client settings.")
                Return decision
            End If

            ' ★ حماية شهرية: رسالة وسبب منفصلان عن الحد اليومي.
            If monthlyCostUsd >= limits.MonthlyUsd Then
                decision.CanExecute = False
                decision.IsBlocked = True
                decision.MessageText = BuildMonthlyQuotaExceededMessage()
                decision.FailureReason = MonthlyLimitReason
                LogBlockedDecision(logContext, decision, MonthlyLimitReason)
                TryWriteUsageLog(effectiveClientId, userQuestion, usage.LastModelUsed, 0, 0, 0D, False, True, "Monthly AI quota exceeded.")
                Return decision
            End If

            ' Uses the effective daily limit from EffectiveLimits, not the stored settings value.
            If usage.TotalCostUsd >= dailyLimitUsd Then
                decision.CanExecute = False
                decision.IsBlocked = True
                decision.MessageText = BuildQuotaExceededMessage()
                decision.FailureReason = DailyLimitReason
                LogBlockedDecision(logContext, decision, DailyLimitReason)
                TryWriteUsageLog(effectiveClientId, userQuestion, usage.LastModelUsed, 0, 0, 0D, False, True, "Daily AI quota exceeded.")
                Return decision
            End If

            ' The lite percentage is the larger of the daily and monthly usage percentages.
            ' Example: today 10 of 40 is 25%, month 85 of 100 is 85%. With threshold 80, 85 ≥ 80
            ' sets IsLiteOnly.
            Dim usedPercent As Decimal = 0D
            If dailyLimitUsd > 0D Then usedPercent = (usage.TotalCostUsd / dailyLimitUsd) * 100D
            If limits.MonthlyUsd > 0D Then usedPercent = Math.Max(usedPercent, (monthlyCostUsd / limits.MonthlyUsd) * 100D)

            ' Threshold 0 makes every allowed request lite-only. Threshold 100 can never trigger,
            ' because reaching 100% of either limit was already blocked above.
            If usedPercent >= CDec(thresholdPercent) Then
                decision.IsLiteOnly = True
            End If

            Return decision
        Catch ex As Exception
            ' Any exception while evaluating blocks the request with reason
            ' "quota_tracking_failure" and the generic message; no log row is written on this
            ' path.
            Return New VelratoAiQuotaDecision With {
                .ClientID = effectiveClientId,
                .CanExecute = False,
                .IsBlocked = True,
                .MessageText = BuildQuotaTrackingUnavailableMessage(),
                .FailureReason = "quota_tracking_failure"
            }
        End Try
    End Function

    ''' <summary>
    ''' Records a finished request. Today's row is ensured, then its counters are incremented and a
    ''' log row inserted, all in one transaction so they commit or roll back together.
    ''' </summary>
    Public Shared Sub RegisterUsage(clientId As String,
                              modelUsed As String,
                              inputTokens As Long,
                              outputTokens As Long,
                              costUsd As Decimal,
                              userQuestion As String,
                              Optional wasLiteOnly As Boolean = False,
                              Optional wasBlocked As Boolean = False,
                              Optional notes As String = "",
                              Optional logContext As SilaAiLogContext = Nothing)
        Dim effectiveClientId As String = ResolveEffectiveClientId(clientId)
        Dim cs As String = SilaSchemaCatalog.GetConnectionString()

        ' Every failure, including schema, connection or commit errors, is swallowed. The
        ' uncommitted transaction is rolled back when disposed, and the caller gets no signal.
        Try
            EnsureSchema(cs)

            Using con As New SqlConnection(cs)
                con.Open()

                Using tx As SqlTransaction = con.BeginTransaction()
                    ' Ensuring the row inside the transaction means the UPDATE below always finds
                    ' exactly one row to increment, guaranteed by the unique (ClientID, UsageDate)
                    ' index.
                    EnsureDailyUsageRow(con, effectiveClientId, Date.Today, tx)

                    ' Increments are done in SQL rather than as read-then-write in code, so
                    ' concurrent RegisterUsage calls each add their own amounts.
                    Using cmdUsage As New SqlCommand(
                        "UPDATE " & DailyUsageTable & " " &
                        "SET TotalInputTokens = ISNULL(TotalInputTokens, 0) + @InputTokens, " &
                        "TotalOutputTokens = ISNULL(TotalOutputTokens, 0) + @OutputTokens, " &
                        "TotalCostUsd = ISNULL(TotalCostUsd, 0) + @CostUsd, " &
                        "RequestCount = ISNULL(RequestCount, 0) + 1, " &
                        "LastRequestAt = @LastRequestAt, " &
                        "LastModelUsed = @LastModelUsed, " &
                        "UpdatedAt = @UpdatedAt " &
                        "WHERE ClientID = @ClientID AND UsageDate = @UsageDate", con, tx)
                        ' Negative token counts and costs are clamped to 0, so the totals only
                        ' grow.
                        cmdUsage.Parameters.Add("@InputTokens", SqlDbType.BigInt).Value = Math.Max(0L, inputTokens)
                        cmdUsage.Parameters.Add("@OutputTokens", SqlDbType.BigInt).Value = Math.Max(0L, outputTokens)
                        AddDecimalParameter(cmdUsage, "@CostUsd", Math.Max(0D, costUsd))
                        cmdUsage.Parameters.Add("@LastRequestAt", SqlDbType.DateTime2).Value = DateTime.Now
                        cmdUsage.Parameters.Add("@LastModelUsed", SqlDbType.NVarChar, 120).Value = If(modelUsed, "")
                        cmdUsage.Parameters.Add("@UpdatedAt", SqlDbType.DateTime2).Value = DateTime.Now
                        cmdUsage.Parameters.Add("@ClientID", SqlDbType.NVarChar, 200).Value = effectiveClientId
                        cmdUsage.Parameters.Add("@UsageDate", SqlDbType.Date).Value = Date.Today
                        cmdUsage.ExecuteNonQuery()
                    End Using

                    Using cmdLog As New SqlCommand(
                        "INSERT INTO " & UsageLogTable & " (" &
                        "ClientID, RequestDateTime, UserQuestion, ModelUsed, InputTokens, OutputTokens, CostUsd, WasLiteOnly, WasBlocked, Notes" &
                        ") VALUES (" &
                        "@ClientID, @RequestDateTime, @UserQuestion, @ModelUsed, @InputTokens, @OutputTokens, @CostUsd, @WasLiteOnly, @WasBlocked, @Notes" &
                        ")", con, tx)
                        cmdLog.Parameters.Add("@ClientID", SqlDbType.NVarChar, 200).Value = effectiveClientId
                        cmdLog.Parameters.Add("@RequestDateTime", SqlDbType.DateTime2).Value = DateTime.Now
                        ' Question and notes are cut to the column widths (2000 and 1000) so the
                        ' insert does not fail on long text.
                        cmdLog.Parameters.Add("@UserQuestion", SqlDbType.NVarChar, 2000).Value = Left(If(userQuestion, ""), 2000)
                        cmdLog.Parameters.Add("@ModelUsed", SqlDbType.NVarChar, 120).Value = If(modelUsed, "")
                        cmdLog.Parameters.Add("@InputTokens", SqlDbType.BigInt).Value = Math.Max(0L, inputTokens)
                        cmdLog.Parameters.Add("@OutputTokens", SqlDbType.BigInt).Value = Math.Max(0L, outputTokens)
                        AddDecimalParameter(cmdLog, "@CostUsd", Math.Max(0D, costUsd))
                        cmdLog.Parameters.Add("@WasLiteOnly", SqlDbType.Bit).Value = wasLiteOnly
                        cmdLog.Parameters.Add("@WasBlocked", SqlDbType.Bit).Value = wasBlocked
                        cmdLog.Parameters.Add("@Notes", SqlDbType.NVarChar, 1000).Value = Left(If(notes, ""), 1000)
                        cmdLog.ExecuteNonQuery()
                    End Using

                    tx.Commit()
                End Using
            End Using

        Catch ex As Exception
        End Try
    End Sub

    Public Shared Function BuildQuotaExceededMessage() As String
        Return DefaultBlockedMessage
    End Function

    Public Shared Function BuildMonthlyQuotaExceededMessage() As String
        Return DefaultMonthlyBlockedMessage
    End Function

    ''' <summary>
    ''' Returns a fixed literal; no threshold or usage value is put into the text.
    ''' </summary>
    Public Shared Function BuildQuotaWarningMessage() As String
        Return "تم استهلاك معظم حصتك اليومية من المساعد الذكي. سيتم استخدام النموذج الاقتصادي تلقائيًا لبقية اليوم."
    End Function

    Public Shared Function BuildAiDisabledMessage() As String
        Return DefaultDisabledMessage
    End Function

    Public Shared Function BuildQuotaTrackingUnavailableMessage() As String
        Return DefaultQuotaFailureMessage
    End Function

    ' -------------------------------------------------------------------------
    '  داخلي
    ' -------------------------------------------------------------------------

    Private Shared Function ResolveEffectiveClientId(clientId As String) As String
        ' Trims the argument; an empty result triggers ResolveClientId, so " " behaves like "".
        Dim trimmed As String = If(clientId, "").Trim()
        Return If(trimmed <> "", trimmed, ResolveClientId())
    End Function

    ''' <summary>
    ''' Creates the three tables and their indexes when missing, then tries to add MonthlyUsdLimit
    ''' to older settings tables. It runs at most once per connection string per process after a
    ''' success.
    ''' </summary>
    Private Shared Sub EnsureSchema(connStr As String)
        ' An empty connection string is rejected before any caching, so it is never added to the
        ' set.
        If String.IsNullOrWhiteSpace(connStr) Then
            Throw New InvalidOperationException("Connection string is empty.")
        End If

        SyncLock _schemaLock
            ' The set is read under the lock, but the work below runs outside it, and the string
            ' is added only after success, so a failed attempt is retried on the next call.
            If _ensuredConnections.Contains(connStr) Then Return
        End SyncLock

        Try
            Using con As New SqlConnection(connStr)
                con.Open()

                ' Each CREATE is wrapped in IF OBJECT_ID ... IS NULL, so existing tables,
                ' including their columns and data, are left untouched.
                Dim sql As String =
                    "IF OBJECT_ID(N'" & QuotaSettingsTable & "', N'U') IS NULL BEGIN " &
                    "CREATE TABLE " & QuotaSettingsTable & " (" &
                    "ClientID NVARCHAR(200) NOT NULL PRIMARY KEY, " &
                    "DailyUsdLimit DECIMAL(18,6) NOT NULL CONSTRAINT DF_SilaAiClientQuotaSettings_DailyUsdLimit DEFAULT (0.50), " &
                    "LiteOnlyThresholdPercent INT NOT NULL CONSTRAINT DF_SilaAiClientQuotaSettings_LiteThreshold DEFAULT (80), " &
                    "IsAiEnabled BIT NOT NULL CONSTRAINT DF_SilaAiClientQuotaSettings_IsAiEnabled DEFAULT (1), " &
                    "CreatedAt DATETIME2(0) NOT NULL CONSTRAINT DF_SilaAiClientQuotaSettings_CreatedAt DEFAULT (SYSDATETIME()), " &
                    "UpdatedAt DATETIME2(0) NOT NULL CONSTRAINT DF_SilaAiClientQuotaSettings_UpdatedAt DEFAULT (SYSDATETIME())" &
                    "); END; " &
                    "IF OBJECT_ID(N'" & DailyUsageTable & "', N'U') IS NULL BEGIN " &
                    "CREATE TABLE " & DailyUsageTable & " (" &
                    "ID BIGINT IDENTITY(1,1) NOT NULL PRIMARY KEY, " &
                    "ClientID NVARCHAR(200) NOT NULL, " &
                    "UsageDate DATE NOT NULL, " &
                    "TotalInputTokens BIGINT NOT NULL CONSTRAINT DF_SilaAiClientDailyUsage_TotalInputTokens DEFAULT (0), " &
                    "TotalOutputTokens BIGINT NOT NULL CONSTRAINT DF_SilaAiClientDailyUsage_TotalOutputTokens DEFAULT (0), " &
                    "TotalCostUsd DECIMAL(18,6) NOT NULL CONSTRAINT DF_SilaAiClientDailyUsage_TotalCostUsd DEFAULT (0), " &
                    "RequestCount INT NOT NULL CONSTRAINT DF_SilaAiClientDailyUsage_RequestCount DEFAULT (0), " &
                    "LastRequestAt DATETIME2(0) NULL, " &
                    "LastModelUsed NVARCHAR(120) NULL, " &
                    "UpdatedAt DATETIME2(0) NOT NULL CONSTRAINT DF_SilaAiClientDailyUsage_UpdatedAt DEFAULT (SYSDATETIME())" &
                    "); CREATE UNIQUE INDEX UX_SilaAiClientDailyUsage_ClientDate ON " & DailyUsageTable & " (ClientID, UsageDate); END; " &
                    "IF OBJECT_ID(N'" & UsageLogTable & "', N'U') IS NULL BEGIN " &
                    "CREATE TABLE " & UsageLogTable & " (" &
                    "ID BIGINT IDENTITY(1,1) NOT NULL PRIMARY KEY, " &
                    "ClientID NVARCHAR(200) NOT NULL, " &
                    "RequestDateTime DATETIME2(0) NOT NULL CONSTRAINT DF_SilaAiClientUsageLog_RequestDateTime DEFAULT (SYSDATETIME()), " &
                    "UserQuestion NVARCHAR(2000) NULL, " &
                    "ModelUsed NVARCHAR(120) NULL, " &
                    "InputTokens BIGINT NOT NULL CONSTRAINT DF_SilaAiClientUsageLog_InputTokens DEFAULT (0), " &
                    "OutputTokens BIGINT NOT NULL CONSTRAINT DF_SilaAiClientUsageLog_OutputTokens DEFAULT (0), " &
                    "CostUsd DECIMAL(18,6) NOT NULL CONSTRAINT DF_SilaAiClientUsageLog_CostUsd DEFAULT (0), " &
                    "WasLiteOnly BIT NOT NULL CONSTRAINT DF_SilaAiClientUsageLog_WasLiteOnly DEFAULT (0), " &
                    "WasBlocked BIT NOT NULL CONSTRAINT DF_SilaAiClientUsageLog_WasBlocked DEFAULT (0), " &
                    "Notes NVARCHAR(1000) NULL" &
                    "); CREATE INDEX IX_SilaAiClientUsageLog_ClientDateTime ON " & UsageLogTable & " (ClientID, RequestDateTime DESC); END;"
                Using cmd As New SqlCommand(sql, con)
                    cmd.CommandTimeout = 60
                    cmd.ExecuteNonQuery()
                End Using

                ' أضف العمود الجديد للسيرفرات التي كانت مثبّتة من نسخة أقدم.
                Try
                    ' WITH VALUES fills existing rows with 15, so every client created before the
                    ' column existed gets the default monthly limit.
                    Using cmdAlt As New SqlCommand(
                    "IF OBJECT_ID(N'" & QuotaSettingsTable & "', N'U') IS NOT NULL AND COL_LENGTH(N'" & QuotaSettingsTable & "', N'MonthlyUsdLimit') IS NULL " &
                    "ALTER TABLE " & QuotaSettingsTable & " ADD MonthlyUsdLimit DECIMAL(18,6) NOT NULL CONSTRAINT DF_SilaAiClientQuotaSettings_MonthlyUsdLimit DEFAULT (15) WITH VALUES;", con)
                        cmdAlt.CommandTimeout = 60
                        cmdAlt.ExecuteNonQuery()
                    End Using
                Catch
                    ' تجاهل فشل إضافة العمود عند عدم توفر صلاحية ALTER.
                End Try
            End Using
        Catch ex As Exception
            ' Any other schema failure is rethrown as InvalidOperationException with a user-facing
            ' message, keeping the original exception as InnerException.
            Throw New InvalidOperationException(SilaDatabaseSchemaUpdateService.FormatSchemaErrorForUser(ex.Message), ex)
        End Try

        SyncLock _schemaLock
            _ensuredConnections.Add(connStr)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Inserts a settings row with default values only when none exists. MonthlyUsdLimit is not in
    ''' the column list, so it takes its column default of 15 when the column exists.
    ''' </summary>
    Private Shared Sub EnsureQuotaSettingsRow(con As SqlConnection,
                                              clientId As String,
                                              Optional tx As SqlTransaction = Nothing)
        ' UPDLOCK with HOLDLOCK keeps a range lock from the existence check through the insert, so
        ' two concurrent callers cannot both insert and violate the primary key.
        Dim sql As String =
            "IF NOT EXISTS (SELECT 1 FROM " & QuotaSettingsTable & " WITH (UPDLOCK, HOLDLOCK) WHERE ClientID = @ClientID) " &
            "BEGIN INSERT INTO " & QuotaSettingsTable & " " &
            "(ClientID, DailyUsdLimit, LiteOnlyThresholdPercent, IsAiEnabled, CreatedAt, UpdatedAt) " &
            "VALUES (@ClientID, @DailyUsdLimit, @LiteOnlyThresholdPercent, @IsAiEnabled, @NowAt, @NowAt) END"

        Using cmd As New SqlCommand(sql, con, tx)
            cmd.Parameters.Add("@ClientID", SqlDbType.NVarChar, 200).Value = clientId
            AddDecimalParameter(cmd, "@DailyUsdLimit", DefaultDailyUsdLimit)
            cmd.Parameters.Add("@LiteOnlyThresholdPercent", SqlDbType.Int).Value = DefaultLiteThresholdPercent
            cmd.Parameters.Add("@IsAiEnabled", SqlDbType.Bit).Value = True
            cmd.Parameters.Add("@NowAt", SqlDbType.DateTime2).Value = DateTime.Now
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Ensures the settings row first, so every client with a usage row also has a settings row. It
    ''' then inserts a zeroed usage row for the date if none exists, using the same locking pattern.
    ''' </summary>
    Private Shared Sub EnsureDailyUsageRow(con As SqlConnection,
                                           clientId As String,
                                           usageDate As Date,
                                           Optional tx As SqlTransaction = Nothing)
        EnsureQuotaSettingsRow(con, clientId, tx)

        Dim sql As String =
            "IF NOT EXISTS (SELECT 1 FROM " & DailyUsageTable & " WITH (UPDLOCK, HOLDLOCK) WHERE ClientID = @ClientID AND UsageDate = @UsageDate) " &
            "BEGIN INSERT INTO " & DailyUsageTable & " " &
            "(ClientID, UsageDate, TotalInputTokens, TotalOutputTokens, TotalCostUsd, RequestCount, LastRequestAt, LastModelUsed, UpdatedAt) " &
            "VALUES (@ClientID, @UsageDate, 0, 0, 0, 0, NULL, N'', @UpdatedAt) END"

        Using cmd As New SqlCommand(sql, con, tx)
            cmd.Parameters.Add("@ClientID", SqlDbType.NVarChar, 200).Value = clientId
            ' Only the date part is stored, so a DateTime with a time of day still maps to that
            ' day's single row.
            cmd.Parameters.Add("@UsageDate", SqlDbType.Date).Value = usageDate.Date
            cmd.Parameters.Add("@UpdatedAt", SqlDbType.DateTime2).Value = DateTime.Now
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Appends one log row, either on the given transaction's connection or on a newly opened
    ''' connection when tx is Nothing. Both branches bind identical, clamped and truncated
    ''' parameters.
    ''' </summary>
    Private Shared Sub WriteUsageLog(clientId As String,
                                     tx As SqlTransaction,
                                     userQuestion As String,
                                     modelUsed As String,
                                     inputTokens As Long,
                                     outputTokens As Long,
                                     costUsd As Decimal,
                                     wasLiteOnly As Boolean,
                                     wasBlocked As Boolean,
                                     notes As String)
        Dim cs As String = SilaSchemaCatalog.GetConnectionString()
        ' The schema check runs before the tx branch is chosen, so it is always done against the
        ' configured connection string.
        EnsureSchema(cs)

        Dim sql As String =
            "INSERT INTO " & UsageLogTable &
            " (ClientID, RequestDateTime, UserQuestion, ModelUsed, InputTokens, OutputTokens, CostUsd, WasLiteOnly, WasBlocked, Notes)" &
            " VALUES (@ClientID, @RequestDateTime, @UserQuestion, @ModelUsed, @InputTokens, @OutputTokens, @CostUsd, @WasLiteOnly, @WasBlocked, @Notes)"

        If tx IsNot Nothing Then
            Using cmd As New SqlCommand(sql, tx.Connection, tx)
                cmd.Parameters.Add("@ClientID", SqlDbType.NVarChar, 200).Value = clientId
                cmd.Parameters.Add("@RequestDateTime", SqlDbType.DateTime2).Value = DateTime.Now
                cmd.Parameters.Add("@UserQuestion", SqlDbType.NVarChar, 2000).Value = Left(If(userQuestion, ""), 2000)
                cmd.Parameters.Add("@ModelUsed", SqlDbType.NVarChar, 120).Value = If(modelUsed, "")
                cmd.Parameters.Add("@InputTokens", SqlDbType.BigInt).Value = Math.Max(0L, inputTokens)
                cmd.Parameters.Add("@OutputTokens", SqlDbType.BigInt).Value = Math.Max(0L, outputTokens)
                AddDecimalParameter(cmd, "@CostUsd", Math.Max(0D, costUsd))
                cmd.Parameters.Add("@WasLiteOnly", SqlDbType.Bit).Value = wasLiteOnly
                cmd.Parameters.Add("@WasBlocked", SqlDbType.Bit).Value = wasBlocked
                cmd.Parameters.Add("@Notes", SqlDbType.NVarChar, 1000).Value = Left(If(notes, ""), 1000)
                cmd.ExecuteNonQuery()
            End Using
        Else
            Using con As New SqlConnection(cs)
                con.Open()
                Using cmd As New SqlCommand(sql, con)
                    cmd.Parameters.Add("@ClientID", SqlDbType.NVarChar, 200).Value = clientId
                    cmd.Parameters.Add("@RequestDateTime", SqlDbType.DateTime2).Value = DateTime.Now
                    cmd.Parameters.Add("@UserQuestion", SqlDbType.NVarChar, 2000).Value = Left(If(userQuestion, ""), 2000)
                    cmd.Parameters.Add("@ModelUsed", SqlDbType.NVarChar, 120).Value = If(modelUsed, "")
                    cmd.Parameters.Add("@InputTokens", SqlDbType.BigInt).Value = Math.Max(0L, inputTokens)
                    cmd.Parameters.Add("@OutputTokens", SqlDbType.BigInt).Value = Math.Max(0L, outputTokens)
                    AddDecimalParameter(cmd, "@CostUsd", Math.Max(0D, costUsd))
                    cmd.Parameters.Add("@WasLiteOnly", SqlDbType.Bit).Value = wasLiteOnly
                    cmd.Parameters.Add("@WasBlocked", SqlDbType.Bit).Value = wasBlocked
                    cmd.Parameters.Add("@Notes", SqlDbType.NVarChar, 1000).Value = Left(If(notes, ""), 1000)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Wraps WriteUsageLog without a transaction and swallows any error, so a failed log write
    ''' never changes the blocking decision being returned.
    ''' </summary>
    Private Shared Sub TryWriteUsageLog(clientId As String,
                                        userQuestion As String,
                                        modelUsed As String,
                                        inputTokens As Long,
                                        outputTokens As Long,
                                        costUsd As Decimal,
                                        wasLiteOnly As Boolean,
                                        wasBlocked As Boolean,
                                        notes As String)
        Try
            WriteUsageLog(clientId, Nothing, userQuestion, modelUsed, inputTokens, outputTokens, costUsd, wasLiteOnly, wasBlocked, notes)
        Catch
        End Try
    End Sub

    Private Shared Sub LogBlockedDecision(logContext As SilaAiLogContext,
                                          decision As VelratoAiQuotaDecision,
                                          reason As String)
    End Sub

    ''' <summary>
    ''' Fixes precision 18 and scale 6 to match the DECIMAL(18,6) columns. It rounds half away from
    ''' zero first, so 0.0000125 is sent as 0.000013 rather than being truncated by the provider.
    ''' </summary>
    Private Shared Sub AddDecimalParameter(cmd As SqlCommand, name As String, value As Decimal)
        Dim p As SqlParameter = cmd.Parameters.Add(name, SqlDbType.Decimal)
        p.Precision = 18
        p.Scale = 6
        p.Value = Decimal.Round(value, 6, MidpointRounding.AwayFromZero)
    End Sub

    ''' <summary>
    ''' Each Safe* helper returns its default for Nothing, DBNull or any value that fails
    ''' conversion, so a bad column value never throws to the caller.
    ''' </summary>
    Private Shared Function SafeBoolean(value As Object, defaultValue As Boolean) As Boolean
        Try
            If value Is Nothing OrElse Convert.IsDBNull(value) Then Return defaultValue
            Return Convert.ToBoolean(value)
        Catch
            Return defaultValue
        End Try
    End Function

    Private Shared Function SafeDecimal(value As Object, defaultValue As Decimal) As Decimal
        Try
            If value Is Nothing OrElse Convert.IsDBNull(value) Then Return defaultValue
            ' InvariantCulture means a string value is parsed with "." as the decimal separator,
            ' whatever the machine culture.
            Return Convert.ToDecimal(value, System.Globalization.CultureInfo.InvariantCulture)
        Catch
            Return defaultValue
        End Try
    End Function

    Private Shared Function SafeInt(value As Object, defaultValue As Integer) As Integer
        Try
            If value Is Nothing OrElse Convert.IsDBNull(value) Then Return defaultValue
            Return Convert.ToInt32(value, System.Globalization.CultureInfo.InvariantCulture)
        Catch
            Return defaultValue
        End Try
    End Function

    Private Shared Function SafeLong(value As Object) As Long
        Try
            If value Is Nothing OrElse Convert.IsDBNull(value) Then Return 0L
            Return Convert.ToInt64(value, System.Globalization.CultureInfo.InvariantCulture)
        Catch
            Return 0L
        End Try
    End Function

    Private Shared Function SafeDateTime(value As Object, defaultValue As DateTime) As DateTime
        Try
            If value Is Nothing OrElse Convert.IsDBNull(value) Then Return defaultValue
            Return Convert.ToDateTime(value, System.Globalization.CultureInfo.InvariantCulture)
        Catch
            Return defaultValue
        End Try
    End Function

    ''' <summary>
    ''' Unlike SafeDateTime, this returns Nothing for missing or unconvertible values, keeping
    ''' LastRequestAt empty for a day with no requests.
    ''' </summary>
    Private Shared Function SafeNullableDateTime(value As Object) As DateTime?
        Try
            If value Is Nothing OrElse Convert.IsDBNull(value) Then Return Nothing
            Return Convert.ToDateTime(value, System.Globalization.CultureInfo.InvariantCulture)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Limits a percentage to 0–100: -5 becomes 0, 150 becomes 100, and 80 is unchanged.
    ''' </summary>
    Private Shared Function ClampThreshold(value As Integer) As Integer
        If value < 0 Then Return 0
        If value > 100 Then Return 100
        Return value
    End Function
End Class
