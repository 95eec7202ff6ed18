' Builds the set of tools the Sila chat agent may call, and implements four of them here: an
' activity pulse of posted sales, purchases and receipts, a top/bottom ranking of customers,
' suppliers or items, a free read-only SQL tool, and a single-document draft tool. ForContext
' merges the lazily built private tool list with the shared registry, and ToClaude turns each
' chosen tool into the name/description/input_schema shape of the Claude Messages API. Each
' handler takes the call context and the JSON arguments, runs parameterised queries or a drafting
' service, and returns text for the model, sometimes also adding a report card to the current
' commitments jar. The pulse path runs ComparePeriod to find an optional second window,
' ReadPulseBatch to read all windows inside one captured financial read, and Describe, Money and
' Pct to render the figures.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports Newtonsoft.Json.Linq

''' <summary>أدوات سيلا AI الخاصة بالدردشة، تُضاف إليها الأدوات العامة المسموح بها للسياق.</summary>
Public NotInheritable Class SilaAiTools

    ''' <summary>أدوات عامة لا تُعرض ضمن هذه المجموعة.</summary>
    Private Shared ReadOnly Excluded As _
        New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "sila_command", "create_draft", "resume_pending", "run_readonly_sql",
            "bot_capabilities"}

    ''' <summary>
    ''' The class holds only shared members, and the private constructor stops it being
    ''' instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>الأدوات المسموح بها للسياق: أدوات سيلا الخاصة أولًا، ثم الأدوات العامة غير المستثناة
    ''' وغير المكررة بالاسم.</summary>
    Public Shared Function ForContext(context As SilaAgentToolContext) As List(Of SilaAgentTool)
        ' Private tools are added first, so when a shared tool has the same name (compared
        ' case-insensitively) the private version wins and the shared one is skipped below.
        Dim list As New List(Of SilaAgentTool)
        ' IsAllowed fills this with a refusal reason, which is not used here; the same variable is
        ' reused for every check.
        Dim reason = ""
        For Each t In Own()
            If SilaAgentToolRegistry.IsAllowed(t, context, reason) Then list.Add(t)
        Next
        ' A shared tool is taken only if its name is not in Excluded, no tool with that name is
        ' already in the list, and the registry allows it for this context; short-circuiting means
        ' IsAllowed is not called for excluded or duplicate names.
        For Each [shared] In SilaAgentToolRegistry.All()
            If Not Excluded.Contains([shared].Name) AndAlso
               Not list.Any(Function(t) String.Equals(t.Name, [shared].Name,
                                                      StringComparison.OrdinalIgnoreCase)) AndAlso
               SilaAgentToolRegistry.IsAllowed([shared], context, reason) Then list.Add([shared])
        Next
        ' A new list is returned on each call, with private tools first in their Own() order and
        ' then shared tools in registry order.
        Return list
    End Function

    ''' <summary>تنسيق أداة سيلا لمخاطبة Claude (Messages API):
    ''' {name, description, input_schema}.</summary>
    Public Shared Function ToClaude(tool As SilaAgentTool) As JObject
        ' The web description is preferred; a blank or whitespace-only one falls back to the
        ' general description, and a null result becomes an empty string below.
        Dim desc = If(String.IsNullOrWhiteSpace(tool.WebDescription), tool.Description, tool.WebDescription)
        ' A tool without a schema is sent as an object schema with no properties, so every tool
        ' carries an input_schema.
        Dim schema = If(tool.Schema,
                        New JObject(New JProperty("type", "object"),
                                    New JProperty("properties", New JObject())))
        Return New JObject(
            New JProperty("name", tool.Name),
            New JProperty("description", If(desc, "")),
            New JProperty("input_schema", schema))
    End Function

    ''' <summary>
    ''' Cache of the private tools, filled on the first Own() call and guarded by _syncRoot.
    ''' </summary>
    Private Shared _own As List(Of SilaAgentTool)
    ''' <summary>
    ''' Lock object for building _own; being ReadOnly, it stays the same object for every caller.
    ''' </summary>
    Private Shared ReadOnly _syncRoot As New Object()

    ''' <summary>قائمة الأدوات الخاصة، تُبنى مرة واحدة.</summary>
    Private Shared Function Own() As List(Of SilaAgentTool)
        ' The whole check-and-build runs under the lock, so concurrent first callers build the
        ' list only once; later calls take the lock and return the same list instance.
        SyncLock _syncRoot
            If _own Is Nothing Then
                ' This order is the order in which ForContext offers these tools, ahead of any
                ' shared tools.
                _own = New List(Of SilaAgentTool) From
                {
                    BusinessPulse(), TopRanking(), SqlQuery(), DraftDocument(), SilaAiKnowledge.Tool(),
                    SilaAiDocumentSender.Tool(), VelratoAiInsights.Tool(), VelratoAiCompanyMemory.RememberTool(),
                    VelratoAiCompanyMemory.ForgetTool(), VelratoAiUsage.Tool(),
                    SilaAiDocumentTools.DraftTool(), SilaAiDocumentTools.ConfirmTool(), SilaAiDocumentTools.PendingTool(),
                    SilaAiReports.BuildTool(), SilaAiCatalogReports.Tool(), SilaAiSavedReports.Tool(),
                    SilaAiAnalytics.AnalyzeTool(), SilaAiAnalytics.ChartTool(), VelratoAiCapabilities.Tool(),
                    SilaAiCollection.Tool(), SilaAiAnalytics.ReorderTool(), SilaAiAudit.Tool(),
                    VelratoAiWorkOrders.Tool(), SilaAiBriefing.Tool(), SilaAiSchedules.Tool()
                }
            End If
            Return _own
        End SyncLock
    End Function

    ''' <summary>نبض النشاط: أرقام فترة من المستندات المعتمدة في دفاتر المستخدم، مع مقارنة اختيارية
    ''' بفترة أخرى. التحصيل هو إيصالات القبض، والمدفوعات إيصالات الصرف.</summary>
    Private Shared Function BusinessPulse() As SilaAgentTool
        ' Starts from the shared period properties and adds the comparison arguments; none is
        ' required, so a bare call reads today with no comparison.
        Dim props As New List(Of JProperty)(SilaAgentText.PeriodProps())
        ' The enum also allows none and previous_period: previous_period is handled like yesterday
        ' in ComparePeriod, and none means no comparison.
        props.Add(SilaAgentText.Prop("compare_period", "string",
            "فترة للمقارنة (اختياري): yesterday لليوم، last_week، last_month، last_year، أو same_period_last_year.",
            New String() {"none", "yesterday", "last_week", "last_month", "last_year", "same_period_last_year",
                          "previous_period"}))
        ' When compare_from parses, ComparePeriod uses the explicit dates and ignores
        ' compare_period.
        props.Add(SilaAgentText.Prop("compare_from", "string", "بداية فترة المقارنة yyyy-MM-dd (يتجاوز compare_period).", Nothing))
        props.Add(SilaAgentText.Prop("compare_to", "string", "نهاية فترة المقارنة yyyy-MM-dd.", Nothing))
        Return New SilaAgentTool With {
            .Name = "business_pulse",
            .Description =
                "نبض النشاط لفترة، ومقارنتها بفترة أخرى في نداء واحد: صافي المبيعات " &
                "(المبيعات − المردود)، عدد فواتير البيع، متوسط الفاتورة، أكبر فاتورة، الآجل " &
                "المتبقي على فواتير الفترة، المشتريات، التحصيل النقدي (إيصالات القبض)، والمدفوعات " &
                "(إيصالات الصرف). المستندات المعتمدة فقط وبدفاتر المستخدم. استعملها أولًا لكل سؤال عن " &
                "المبيعات أو المشتريات أو التحصيل أو المقارنة بين يوم/أسبوع/شهر/سنة. المبالغ بالعملة " &
                "المحلية.",
            .Schema = SilaAgentText.ObjectSchema(props, New String() {}),
            .PermissionGroup = "invoice",
            .Handler = Function(ctx, args)
                           ' The work is synchronous, so the result is wrapped in an already
                           ' completed task.
                           Return Task.FromResult(RunPulse(ctx, args))
                       End Function
        }
    End Function

    ''' <summary>
    ''' Reads one or two windows, renders them as text for the model and, when a commitments jar is
    ''' active, records a report card with net sales, collections and invoice count.
    ''' </summary>
    Private Shared Function RunPulse(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        Dim fromDate As Date, toDate As Date
        ' The period defaults to "today" when the arguments name none; only the date part of
        ' fromDate and toDate is used below.
        Call SilaAgentText.PeriodDates(SilaAgentText.ResolvePeriod(args, "today"), fromDate, toDate, False)
        Dim cmpFrom As Date, cmpTo As Date
        Dim current As PulseFigures = Nothing, previous As PulseFigures = Nothing
        Try
            ' With a comparison, both windows are read in one batch so they come from the same
            ' captured read; batch(0) is the requested period and batch(1) the comparison.
            If ComparePeriod(args, fromDate.Date, toDate.Date, cmpFrom, cmpTo) Then
                Dim batch = ReadPulseBatch(ctx, {fromDate.Date, cmpFrom}, {toDate.Date, cmpTo})
                current = batch(0)
                previous = batch(1)
            Else
                current = ReadPulse(ctx, fromDate.Date, toDate.Date)
            End If
        Catch ex As Exception
            ' Any failure in date validation, licensing, session checks or SQL is returned to the
            ' model as a failed tool result, with the message cut to 200 characters, instead of
            ' propagating.
            Return SilaAgentToolResult.Fail("تعذر حساب نبض النشاط: " & SilaAgentText.Truncate(ex.Message, 200))
        End Try

        Dim sb As New StringBuilder()
        ' The requested window is always described first, then the comparison window if there is
        ' one.
        sb.AppendLine(Describe("الفترة", current))
        If previous IsNot Nothing Then
            sb.AppendLine(Describe("فترة المقارنة", previous))
            ' Differences are current minus comparison; Pct adds a percentage only when the
            ' comparison value is non-zero.
            sb.AppendLine(
                "الفرق (الفترة − المقارنة): صافي المبيعات " & Money(current.NetSales - previous.NetSales) &
                Pct(current.NetSales, previous.NetSales) & "، عدد الفواتير " &
                (current.Invoices - previous.Invoices).ToString(CultureInfo.InvariantCulture) &
                "، التحصيل " & Money(current.Collections - previous.Collections) &
                Pct(current.Collections, previous.Collections) & "، المشتريات " &
                Money(current.Purchases - previous.Purchases) &
                Pct(current.Purchases, previous.Purchases))
        End If
        ' This bracketed note tells the model to quote no figures other than the ones above.
        sb.AppendLine(
            "[المبالغ صافية بالعملة المحلية من المستندات المعتمدة في دفاتر هذا المستخدم." &
            " لا تذكر أي رقم غير هذه.]")
        ' The report card is optional and is only added when a commitments jar exists for the
        ' current call.
        Dim jar = SilaAgentCommitments.Current
        If jar IsNot Nothing Then
            Dim cardFacts As New List(Of KeyValuePair(Of String, Decimal)) From {
                New KeyValuePair(Of String, Decimal)("صافي المبيعات", current.NetSales),
                New KeyValuePair(Of String, Decimal)("التحصيل", current.Collections),
                New KeyValuePair(Of String, Decimal)("عدد الفواتير", CDec(current.Invoices))}
            jar.AddReportCard("نبض النشاط",
                              PeriodLabel(current) & If(previous IsNot Nothing,
                                                        " مقارنة بـ " & PeriodLabel(previous), ""),
                              current.Invoices, cardFacts)
        End If
        ' RowCount is the number of posted sales invoices in the requested period, not the number
        ' of text lines.
        Return New SilaAgentToolResult With {
            .TextForModel = sb.ToString().Trim(),
            .RowCount = current.Invoices
        }
    End Function

    ''' <summary>تحسب حدود فترة المقارنة، وتعيد <c>False</c> إن لم تُطلب مقارنة. التواريخ الصريحة
    ''' (<c>compare_from</c>/<c>compare_to</c>) تتقدم على كلمة الفترة.</summary>
    Friend Shared Function ComparePeriod(args As JObject, fromDate As Date, toDate As Date,
                                               ByRef cmpFrom As Date, ByRef cmpTo As Date) As Boolean
        Dim explicitFrom = SilaAgentText.Str(args, "compare_from")
        Dim explicitTo = SilaAgentText.Str(args, "compare_to")
        Dim parsedFrom As Date
        ' Only a compare_from in exact yyyy-MM-dd form enables explicit mode; a compare_to given
        ' without a valid compare_from is ignored.
        If Date.TryParseExact(explicitFrom, "yyyy-MM-dd",
                              CultureInfo.InvariantCulture, DateTimeStyles.None, parsedFrom) Then
            cmpFrom = parsedFrom.[Date]
            Dim parsedTo As Date
            ' A missing or unparsable compare_to makes the comparison a single day equal to
            ' compare_from.
            cmpTo = If(Date.TryParseExact(explicitTo, "yyyy-MM-dd",
                                          CultureInfo.InvariantCulture, DateTimeStyles.None, parsedTo),
                       parsedTo.[Date], cmpFrom)
            ' Reversed explicit dates are swapped rather than rejected.
            If cmpTo < cmpFrom Then
                Dim t = cmpFrom : cmpFrom = cmpTo : cmpTo = t
            End If
            Return True
        End If
        ' Inclusive day count of the current window; callers pass date-only values, so a window
        ' from day 8 through day 14 gives days = 7.
        Dim days = CInt((toDate - fromDate).TotalDays) + 1
        Select Case SilaAgentText.Str(args, "compare_period").ToLowerInvariant()
            ' Picks the window of the same length ending the day before the current one starts:
            ' for days 8 to 14, cmpTo is day 7 and cmpFrom is day 7 plus (1 − 7), which is day 1.
            ' For a single-day period this is simply the previous day.
            Case "yesterday", "previous_period"
                cmpTo = fromDate.AddDays(-1)
                cmpFrom = cmpTo.AddDays(1 - days)
            ' Shifts both ends back 7 days, keeping the same length and weekdays.
            Case "last_week"
                cmpFrom = fromDate.AddDays(-7)
                cmpTo = toDate.AddDays(-7)
            ' AddMonths clamps to the last day of a shorter month, so a window ending on the 31st
            ' compares with one ending on the 30th or earlier, and the comparison can be shorter
            ' than the current window.
            Case "last_month"
                cmpFrom = fromDate.AddMonths(-1)
                cmpTo = toDate.AddMonths(-1)
            ' AddYears moves a 29 February to 28 February when the earlier year is not a leap
            ' year.
            Case "last_year", "same_period_last_year"
                cmpFrom = fromDate.AddYears(-1)
                cmpTo = toDate.AddYears(-1)
            ' "none", an empty value and any unknown word all mean no comparison.
            Case Else
                Return False
        End Select
        Return True
    End Function

    ''' <summary>أرقام فترة واحدة من المستندات المعتمدة ضمن دفاتر المستخدم، مع عدد فواتير البيع
    ''' المعلّقة وقيمتها وتاريخ آخر فاتورة بيع معتمدة.</summary>
    Friend Shared Function ReadPulse(ctx As SilaAgentToolContext, fromDate As Date, toDate As Date) As PulseFigures
        ' A single-period wrapper over the batch reader; it has the same validation and
        ' exceptions.
        Return ReadPulseBatch(ctx, {fromDate}, {toDate})(0)
    End Function

    ''' <summary>أرقام فترة أو أكثر (حتى ثماني فترات) ضمن قراءة مالية واحدة.</summary>
    Friend Shared Function ReadPulseBatch(ctx As SilaAgentToolContext,
                                                 starts As Date(), ends As Date()) As PulseFigures()
        ' At least one and at most eight windows are accepted, with start and end arrays of equal
        ' length; anything else throws before any database work.
        If starts Is Nothing OrElse ends Is Nothing OrElse
           starts.Length = 0 OrElse starts.Length <> ends.Length OrElse starts.Length > 8 Then
            Throw New ArgumentException("فترات المقارنة غير صالحة.")
        End If
        For i As Integer = 0 To starts.Length - 1
            ' Each window must not end before it starts, and ends in year 9999 are refused so that
            ' DATEADD(day,1,@to) in the queries stays within the SQL date range.
            If starts(i).Date > ends(i).Date OrElse ends(i).Year = 9999 Then
                Throw New ArgumentException("فترة المقارنة غير صالحة.")
            End If
        Next
        ' The captured context is used for the actor scope, the licence demand and the snapshot,
        ' and again for the session demand after the read.
        Dim context = SilaAgentFinancialReadBridge.CaptureContext(ctx)
        Dim results As New List(Of PulseFigures)
        Using SilaReportStudioService.EnterActor(context)
            ' The licence demand runs inside the actor scope and before any query.
            SilaReportStudioService.DemandAiLicensed(context)
            Using snapshot = SilaCapturedFinancialRead.Begin(context)
                ' Document scopes are built once and shared by every window: alias f with document
                ' types 1 to 4 for invoices, and alias e with types 8 and 9 for receipts. The text
                ' is appended straight after each WHERE clause.
                Dim docScope = SilaAiFinancialReadPolicy.DocumentScope(ctx, "f", {1, 2, 3, 4}, False, "")
                Dim rcptScope = SilaAiFinancialReadPolicy.DocumentScope(ctx, "e", {8, 9}, True, "")
                For i As Integer = 0 To starts.Length - 1
                    ' Cancellation is checked before each window, so a cancelled request stops
                    ' between windows and the snapshot is not completed.
                    ctx.CancellationToken.ThrowIfCancellationRequested()
                    results.Add(ReadPulseWithin(ctx, starts(i).Date, ends(i).Date, docScope, rcptScope))
                Next
                ' CompleteRead is reached only after every window was read without error.
                snapshot.CompleteRead()
            End Using
        End Using
        ' The session check runs after the scopes are left; if it throws, no figures are returned.
        SilaAgentFinancialReadBridge.DemandSession(ctx, context)
        Return results.ToArray()
    End Function

    ''' <summary>
    ''' Runs three statements for one window in a single batch and maps the three single-row results
    ''' into a PulseFigures.
    ''' </summary>
    Private Shared Function ReadPulseWithin(ctx As SilaAgentToolContext, fromDate As Date,
                                                  toDate As Date, scope As String,
                                                  receiptScope As String) As PulseFigures
        ' DocumentType 1 is summed as sales, 3 as returns, 2 as purchases and 4 as purchase
        ' returns, which is how NetSales and Describe combine them. Only rows that are neither
        ' deleted nor pending count. The date test uses "before the day after @to", so the whole
        ' last day counts even if DocumentDate carries a time. SUM over CASE without ELSE is NULL
        ' when nothing matches, so each aggregate is wrapped in ISNULL to give 0.
        Dim invSql As String =
            "SELECT" & vbCrLf &
            " ISNULL(SUM(CASE WHEN s.DocumentType=1 THEN ISNULL(f.FatoraAlsafy,0) END),0) Sales," & vbCrLf &
            " ISNULL(SUM(CASE WHEN s.DocumentType=3 THEN ISNULL(f.FatoraAlsafy,0) END),0) Returns," & vbCrLf &
            " ISNULL(SUM(CASE WHEN s.DocumentType=1 THEN 1 ELSE 0 END),0) Invoices," & vbCrLf &
            " ISNULL(MAX(CASE WHEN s.DocumentType=1 THEN ISNULL(f.FatoraAlsafy,0) END),0) Largest," & vbCrLf &
            " ISNULL(SUM(CASE WHEN s.DocumentType=1 THEN ISNULL(f.FatoraAlbaqy,0) END),0) CreditRemaining," & vbCrLf &
            " ISNULL(SUM(CASE WHEN s.DocumentType=2 THEN ISNULL(f.FatoraAlsafy,0) END),0) Purchases," & vbCrLf &
            " ISNULL(SUM(CASE WHEN s.DocumentType=4 THEN ISNULL(f.FatoraAlsafy,0) END),0) PurchaseReturns" & vbCrLf &
            "FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType" & vbCrLf &
            "WHERE s.DocumentType IN (1,2,3,4) AND ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,1)<>1" & vbCrLf &
            " AND f.DocumentDate>=@from AND f.DocumentDate<DATEADD(day,1,@to)" & scope & ";" & vbCrLf &
            "SELECT COUNT(*) PendingSales, ISNULL(SUM(ISNULL(f.FatoraAlsafy,0)),0) PendingAmount," & vbCrLf &
            " (SELECT MAX(p.DocumentDate) FROM dbo.TblFatora p JOIN dbo.TblSheet s ON s.SheetID=p.DocumentType" & vbCrLf &
            "  WHERE s.DocumentType=1 AND ISNULL(p.Del,0)<>1 AND ISNULL(p.DocumentWait,1)<>1 AND p.DocumentDate<DATEADD(day,1,@to)" &
            scope.Replace("f.", "p.") & ") LastPostedSale" & vbCrLf &
            "FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType" & vbCrLf &
            "WHERE s.DocumentType=1 AND ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,0)=1" & vbCrLf &
            " AND f.DocumentDate>=@from AND f.DocumentDate<DATEADD(day,1,@to)" & scope & ";"
        ' Receipt types 8 (collections) and 9 (payments) come from TblEsal with the receipt scope
        ' and the same deletion, pending and inclusive-date rules; Receipts counts rows of both
        ' types.
        Dim rcptSql As String =
            "SELECT" & vbCrLf &
            " ISNULL(SUM(CASE WHEN s.DocumentType=8 THEN ISNULL(e.EsalAlQema,0) END),0) Collections," & vbCrLf &
            " ISNULL(SUM(CASE WHEN s.DocumentType=9 THEN ISNULL(e.EsalAlQema,0) END),0) Payments," & vbCrLf &
            " COUNT(*) Receipts" & vbCrLf &
            "FROM dbo.TblEsal e JOIN dbo.TblSheet s ON s.SheetID=e.DocumentType" & vbCrLf &
            "WHERE s.DocumentType IN (8,9) AND ISNULL(e.Del,0)<>1 AND ISNULL(e.DocumentWait,1)<>1" & vbCrLf &
            " AND e.DocumentDate>=@from AND e.DocumentDate<DATEADD(day,1,@to)" & receiptScope & ";"
        ' All three statements go in one call with the same @from and @to, typed as SQL date so
        ' any time part of the arguments is dropped.
        Dim ds = SilaCapturedFinancialRead.Batch(ctx.ConnectionString, invSql & vbCrLf & rcptSql,
            New SqlParameter() {
                New SqlParameter("@from", SqlDbType.Date) With {.Value = fromDate},
                New SqlParameter("@to", SqlDbType.Date) With {.Value = toDate}})
        ' Exactly three result sets with one row each are expected, since each statement
        ' aggregates without GROUP BY; any other shape is treated as an incomplete read and
        ' thrown.
        If ds.Tables.Count <> 3 OrElse ds.Tables.Cast(Of DataTable).Any(Function(table) table.Rows.Count <> 1) Then Throw New InvalidOperationException("لم تكتمل قراءة أرقام نبض النشاط.")
        ' t holds the posted invoice totals and rt the receipt totals. pt holds the pending sales
        ' plus LastPostedSale, which is the latest posted sale on or before the window end with no
        ' lower bound; its scope text is rewritten from alias f. to p.
        Dim t = ds.Tables(0).Rows(0), pt = ds.Tables(1).Rows(0), rt = ds.Tables(2).Rows(0)
        ' Counts are converted through Dec and then CInt, so a NULL would read as 0.
        Dim P As New PulseFigures() With {
            .FromDate = fromDate, .ToDate = toDate,
            .Sales = Dec(t("Sales")), .Returns = Dec(t("Returns")),
            .Invoices = CInt(Dec(t("Invoices"))), .Largest = Dec(t("Largest")),
            .CreditRemaining = Dec(t("CreditRemaining")),
            .Purchases = Dec(t("Purchases")), .PurchaseReturns = Dec(t("PurchaseReturns")),
            .PendingSales = CInt(Dec(pt("PendingSales"))),
            .PendingSalesAmount = Dec(pt("PendingAmount")),
            .Collections = Dec(rt("Collections")), .Payments = Dec(rt("Payments")),
            .Receipts = CInt(Dec(rt("Receipts")))}
        ' LastPostedSale is NULL when no posted sale exists up to the window end; the property
        ' then stays empty and Describe says so.
        If Not IsDBNull(pt("LastPostedSale")) Then _
            P.LastPostedSale = Convert.ToDateTime(pt("LastPostedSale"), CultureInfo.InvariantCulture).[Date]
        Return P
    End Function

    ''' <summary>
    ''' Figures for one window, filled by ReadPulseWithin; amounts are in local currency, and the
    ''' derived properties are computed on each read.
    ''' </summary>
    Friend NotInheritable Class PulseFigures
        Public Property FromDate As Date
        Public Property ToDate As Date
        Public Property Sales As Decimal
        Public Property Returns As Decimal
        Public Property Invoices As Integer
        Public Property Largest As Decimal
        Public Property CreditRemaining As Decimal
        Public Property Purchases As Decimal
        Public Property PurchaseReturns As Decimal
        Public Property Collections As Decimal
        Public Property Payments As Decimal
        Public Property Receipts As Integer
        Public Property PendingSales As Integer
        Public Property PendingSalesAmount As Decimal
        ''' <summary>
        ''' Empty when no posted sale exists on or before ToDate.
        ''' </summary>
        Public Property LastPostedSale As Date?
        ''' <summary>المبيعات بعد المردود.</summary>
        Public ReadOnly Property NetSales As Decimal
            Get
                ' Sales of 1,000 and Returns of 150 give 850.
                Return Sales - Returns
            End Get
        End Property
        ''' <summary>متوسط فاتورة البيع، أو صفر إن لم توجد فواتير.</summary>
        Public ReadOnly Property AverageInvoice As Decimal
            Get
                ' Guards against division by zero when the window has no sales invoices.
                If Invoices <= 0 Then Return 0D
                ' Uses gross Sales, not NetSales, rounded to 3 decimals: Sales of 1,000 over 3
                ' invoices give 333.333.
                Return Math.Round(Sales / Invoices, 3)
            End Get
        End Property
    End Class

    ''' <summary>وصف نصي لأرقام فترة واحدة، بما فيها الفواتير المعلّقة وآخر فاتورة بيع معتمدة.</summary>
    Friend Shared Function Describe(title As String, p As PulseFigures) As String
        ' Purchases are shown net of purchase returns, while sales show both net and gross
        ' figures; the pending and last-posted-sale sentences always appear, in one of two
        ' wordings each.
        Return title & " " & PeriodLabel(p) & ": صافي المبيعات " & Money(p.NetSales) &
            " (مبيعات " & Money(p.Sales) & "، مردود " & Money(p.Returns) & ")، عدد فواتير البيع " &
            p.Invoices.ToString(CultureInfo.InvariantCulture) & "، متوسط الفاتورة " & Money(p.AverageInvoice) &
            "، أكبر فاتورة " & Money(p.Largest) & "، الآجل المتبقي على فواتير الفترة " &
            Money(p.CreditRemaining) & "، المشتريات " & Money(p.Purchases - p.PurchaseReturns) &
            " (بعد المردود " & Money(p.PurchaseReturns) & ")، التحصيل النقدي " & Money(p.Collections) &
            "، المدفوعات " & Money(p.Payments) & "." &
            If(p.PendingSales > 0,
               " فواتير بيع معلّقة غير معتمدة في الفترة: " &
               p.PendingSales.ToString(CultureInfo.InvariantCulture) &
               " بقيمة " & Money(p.PendingSalesAmount) & " (لا تدخل الأرقام حتى تُعتمد).",
               " لا فواتير بيع معلّقة في الفترة.") &
            If(p.LastPostedSale.HasValue,
               " آخر فاتورة بيع معتمدة حتى نهاية الفترة بتاريخ " &
               p.LastPostedSale.Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & ".",
               " لا فواتير بيع معتمدة حتى نهاية الفترة.")
    End Function

    Private Shared Function PeriodLabel(p As PulseFigures) As String
        ' A single-day window prints one date; otherwise both ends are joined with the Arabic
        ' connective.
        If p.FromDate = p.ToDate Then Return p.FromDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        Return p.FromDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & " إلى " &
               p.ToDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>مبلغ بفواصل الآلاف وثلاث خانات عشرية كحد أقصى.</summary>
    Friend Shared Function Money(value As Decimal) As String
        ' The invariant culture keeps comma thousands and a dot decimal whatever the server
        ' locale. Values round to at most 3 decimals and trailing zeros are dropped, so 1234.5
        ' prints as 1,234.5, −1234.5 as -1,234.5 and 0.0004 as 0.
        Return value.ToString("#,##0.###", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>نسبة التغير عن القيمة السابقة، أو نص فارغ إذا كانت القيمة السابقة صفرًا.</summary>
    Friend Shared Function Pct(current As Decimal, previous As Decimal) As String
        ' A zero comparison value yields no percentage instead of dividing by zero.
        If previous = 0 Then Return ""
        ' Dividing by the absolute previous value keeps the sign meaning up or down: 150 against
        ' 100 gives 50.0, and 50 against −100 gives 150.0 because the value rose.
        Dim change = Math.Round((current - previous) / Math.Abs(previous) * 100D, 1)
        ' Non-negative changes get an explicit plus sign, and the suffix ends with the Arabic
        ' percent sign.
        Return " (" & If(change >= 0D, "+", "") & change.ToString("0.0", CultureInfo.InvariantCulture) & "٪)"
    End Function

    Private Shared Function Dec(value As Object) As Decimal
        ' Nothing and DBNull both count as zero, so NULL aggregates read as 0.
        If value Is Nothing OrElse IsDBNull(value) Then Return 0D
        Return Convert.ToDecimal(value, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>ترتيب أعلى (أو أقل) العملاء أو الموردين أو الأصناف في فترة بالقيمة الصافية بعد المردود
    ''' أو بالكمية، مع عدد المستندات، ضمن دفاتر المستخدم ومستنداته.</summary>
    Private Shared Function TopRanking() As SilaAgentTool
        ' Adds dimension, measure, limit and order to the period properties; only dimension is
        ' required.
        Dim props As New List(Of JProperty)(SilaAgentText.PeriodProps())
        props.Add(SilaAgentText.Prop("dimension", "string",
            "ما يُرتَّب: customer العملاء (المبيعات)، supplier الموردون (المشتريات)، item الأصناف (المبيعات).",
            New [String]() {"customer", "supplier", "item"}))
        props.Add(SilaAgentText.Prop("measure", "string", "الترتيب بالقيمة الصافية أو بالكمية (للأصناف).",
            New [String]() {"value", "quantity"}))
        props.Add(SilaAgentText.Prop("limit", "integer", "عدد الصفوف (1 إلى 30، افتراضيًا 10).", Nothing))
        props.Add(SilaAgentText.Prop("order", "string", "top الأعلى (افتراضي) أو bottom الأقل.",
            New [String]() {"top", "bottom"}))
        Return New SilaAgentTool With {
            .Name = "top_ranking",
            .Description =
                "ترتيب أعلى (أو أقل) العملاء أو الموردين أو الأصناف في فترة: القيمة الصافية بعد المردود، " &
                "وعدد الفواتير، والكمية. المستندات المعتمدة فقط وبدفاتر المستخدم ومستنداته. استعملها " &
                "لأسئلة «من أكثر العملاء شراء»، «أكثر الأصناف مبيعًا»، «أكبر الموردين»، «أقل الأصناف حركة».",
            .Schema = SilaAgentText.ObjectSchema(props, New String() {"dimension"}),
            .PermissionGroup = "invoice",
            .Handler = Function(ctx, args)
                           ' The work is synchronous, so the result is wrapped in a completed
                           ' task.
                           Return Task.FromResult(RunRanking(ctx, args))
                       End Function
        }
    End Function

    ''' <summary>
    ''' Builds one of two grouped queries from the arguments, runs it, and lists the rows as
    ''' numbered lines, adding a report card of the displayed total when a jar is active.
    ''' </summary>
    Private Shared Function RunRanking(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        Dim fromDate As Date, toDate As Date
        ' Defaults to this year when no period is given.
        Call SilaAgentText.PeriodDates(SilaAgentText.ResolvePeriod(args, "this_year"), fromDate, toDate, True)
        Dim dimension = SilaAgentText.Str(args, "dimension").ToLowerInvariant()
        ' Quantity ranking applies only to items; for customers and suppliers the measure argument
        ' is ignored and value is used.
        Dim byQuantity As Boolean = SilaAgentText.Str(args, "measure").ToLowerInvariant() = "quantity" AndAlso
                                    dimension = "item"
        ' The limit defaults to 10 and is clamped to the range 1 to 30: 0 becomes 1 and 50 becomes
        ' 30.
        Dim limit = CInt(Math.Max(1L, Math.Min(30L, SilaAgentText.Int(args, "limit", 10L))))
        ' Anything other than "bottom", including an empty value, ranks highest first.
        Dim descending = SilaAgentText.Str(args, "order").ToLowerInvariant() <> "bottom"
        Dim supplierMode = dimension = "supplier"
        ' Suppliers use document type 2 with returns of type 4; customers and items use type 1
        ' with returns of type 3.
        Dim sign As Integer = If(supplierMode, 2, 1)
        Dim returnType As Integer = If(supplierMode, 4, 3)
        Call SilaPermissionService.BuildCurrentSheetPermissionCondition(
            "s.SheetID", ctx.LogContext, "")
        Call SilaPermissionService.BuildCurrentInvoiceOwnerCondition(
            "f.SaveUser", "f.FatoraType", ctx.LogContext)
        ' The item query passes alias h so the scope can also cover invoice lines; the other
        ' queries pass no line alias.
        Dim scope = SilaAiFinancialReadPolicy.DocumentScope(
            ctx, "f", {sign, returnType}, False, If(dimension = "item", "h", ""))
        ' Template for a +1/−1 factor in which the forward document type counts positively and its
        ' return negatively; for customers, type 1 gives 1 and type 3 gives −1.
        Const signedAmount As String =
            "CASE WHEN s.DocumentType=" & "{0}" & " THEN 1 ELSE -1 END"
        Dim sql As String
        ' sign is an integer formatted with the invariant culture, so only digits are spliced into
        ' the SQL.
        Dim signExpr = signedAmount.Replace("{0}", sign.ToString(CultureInfo.InvariantCulture))
        ' Items are grouped by ItemID over sales and sales returns with hidden lines excluded.
        ' Quantity applies the sign factor, so returned quantities are subtracted. Documents
        ' counts distinct invoice id/type pairs, so an invoice with several lines of one item
        ' counts once.
        If dimension = "item" Then
            ' قيمة الصنف من أساس المبيعات بعد توزيع الخصم على السطور.
            sql = "SELECT TOP (@n) h.ItemID Id, MAX(ISNULL(i.ItemName,h.ItemName)) Name," &
                  " SUM(profitLine.SalesBase-profitLine.DiscountBase) Amount," &
                  " SUM(" & signExpr & "*ISNULL(h.Kmia,0)) Quantity," &
                  " COUNT(DISTINCT CONVERT(varchar(20),f.FatoraID)+'-'+" &
                  "CONVERT(varchar(20),f.DocumentType)) Documents" &
                  " FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType" &
                  " JOIN dbo.TblFatoraHaraka h ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType" &
                  " LEFT JOIN dbo.TblItem i ON i.ItemID=h.ItemID" &
                  VelratoInvoiceProfitCalculationService.BuildSalesLineAllocationApply("f", "h", "profitLine") &
                  " WHERE s.DocumentType IN (" & sign.ToString(CultureInfo.InvariantCulture) & "," &
                  returnType.ToString(CultureInfo.InvariantCulture) & ")" &
                  " AND ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,1)<>1 AND ISNULL(h.HideRow,0)<>1" &
                  " AND f.DocumentDate>=@from AND f.DocumentDate<DATEADD(day,1,@to)" & scope &
                  " GROUP BY h.ItemID ORDER BY " & If(byQuantity, "Quantity", "Amount") &
                  If(descending, " DESC", " ASC")
        Else
            ' Parties are grouped by the invoice's TreeID, so invoices without a party account
            ' collapse into one NULL-Id row. Amount nets out returns through the sign factor,
            ' Documents and Remaining count only forward documents, and Quantity is a constant
            ' zero so both queries expose the same columns.
            sql = "SELECT TOP (@n) f.TreeID Id, MAX(ISNULL(t.TreeName,N'')) Name," &
                  " SUM(" & signExpr & "*ISNULL(f.FatoraAlsafy,0)) Amount," &
                  " CONVERT(decimal(18,3),0) Quantity," &
                  " SUM(CASE WHEN s.DocumentType=" & sign.ToString(CultureInfo.InvariantCulture) &
                  " THEN 1 ELSE 0 END) Documents," &
                  " SUM(CASE WHEN s.DocumentType=" & sign.ToString(CultureInfo.InvariantCulture) &
                  " THEN ISNULL(f.FatoraAlbaqy,0) ELSE 0 END) Remaining" &
                  " FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType" &
                  " LEFT JOIN dbo.TblTree t ON t.TreeID=f.TreeID" &
                  " WHERE s.DocumentType IN (" & sign.ToString(CultureInfo.InvariantCulture) & "," &
                  returnType.ToString(CultureInfo.InvariantCulture) & ")" &
                  " AND ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,1)<>1" &
                  " AND f.DocumentDate>=@from AND f.DocumentDate<DATEADD(day,1,@to)" & scope &
                  " GROUP BY f.TreeID ORDER BY Amount" & If(descending, " DESC", " ASC")
        End If
        Dim table As New DataTable()
        Try
            ' The connection, command and adapter are disposed when their blocks end; any failure
            ' is returned as a failed tool result.
            Using conn As New SqlConnection(ctx.ConnectionString)
                conn.Open()
                Using cmd As New SqlCommand(sql, conn)
                    ' The ranking query gets a 30-second limit.
                    cmd.CommandTimeout = 30
                    ' TOP (@n) is parameterised, so the clamped limit never enters the SQL text.
                    cmd.Parameters.Add("@n", SqlDbType.Int).Value = limit
                    cmd.Parameters.Add("@from", SqlDbType.Date).Value = fromDate.Date
                    cmd.Parameters.Add("@to", SqlDbType.Date).Value = toDate.Date
                    Using adapter As New SqlDataAdapter(cmd)
                        adapter.Fill(table)
                    End Using
                End Using
            End Using
        Catch ex As Exception
            Return SilaAgentToolResult.Fail("تعذر حساب الترتيب: " & SilaAgentText.Truncate(ex.Message, 200))
        End Try

        Dim noun As String = If(dimension = "item", "الأصناف",
                           If(supplierMode, "الموردون", "العملاء"))
        Dim sb As New StringBuilder()
        sb.AppendLine("ترتيب " & noun & " " & If(descending, "الأعلى", "الأقل") &
                      If(byQuantity, " بالكمية", " بالقيمة الصافية") & " من " & fromDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & " إلى " & toDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & ":")
        Dim index = 0
        For Each row As DataRow In table.Rows
            index += 1
            ' Line breaks in names become spaces, so each ranked entry stays on one output line.
            Dim name = Convert.ToString(row("Name"), CultureInfo.InvariantCulture).
                        Replace(ControlChars.Cr, " ").Replace(ControlChars.Lf, " ").Trim()
            ' In the customer/supplier query a NULL Id is the group of invoices without a party
            ' account; it gets a fixed label and no number.
            Dim unattributed = dimension <> "item" AndAlso IsDBNull(row("Id"))
            If unattributed Then
                name = If(supplierMode, "مشتريات نقدية بلا حساب مورد", "مبيعات نقدية بلا حساب عميل")
            ElseIf name = "" Then
                ' An empty name falls back to the id, prefixed as an item or an account.
                name = If(dimension = "item", "صنف رقم ", "حساب رقم ") & Convert.ToString(row("Id"), CultureInfo.InvariantCulture)
            End If
            sb.Append(index.ToString(CultureInfo.InvariantCulture) & ". " & name &
                      If(unattributed, "", " (رقم " & Convert.ToString(row("Id"), CultureInfo.InvariantCulture) & ")") &
                      ": القيمة " & Money(Dec(row("Amount"))))
            ' Quantities are shown only for items, because the party query returns a constant
            ' zero.
            If dimension = "item" Then
                sb.Append("، الكمية بالوحدة الأساسية " & Money(Dec(row("Quantity"))))
            End If
            sb.Append("، المستندات " & Convert.ToString(row("Documents"), CultureInfo.InvariantCulture))
            ' Remaining exists only in the customer/supplier query, so items show no credit
            ' figure.
            If table.Columns.Contains("Remaining") Then
                sb.Append("، الآجل المتبقي " & Money(Dec(row("Remaining"))))
            End If
            sb.AppendLine()
        Next
        ' An empty result still produces the header followed by this explicit sentence.
        If table.Rows.Count = 0 Then sb.AppendLine("لا مستندات معتمدة في الفترة ضمن دفاتر هذا المستخدم ومستنداته.")
        sb.AppendLine("[المبالغ بالعملة المحلية بعد المردود، من المستندات المعتمدة في دفاتر هذا المستخدم" &
                      " ومستنداته فقط.]")
        Dim jar = SilaAgentCommitments.Current
        ' The card is only added when rows exist.
        If jar IsNot Nothing AndAlso table.Rows.Count > 0 Then
            ' grand is the sum of the displayed rows only, not of every party in the period; a top
            ' 3 of 500, 300 and 200 gives 1,000.
            Dim grand As Decimal = 0D
            For Each row As DataRow In table.Rows
                grand += Dec(row("Amount"))
            Next
            jar.AddReportCard("ترتيب " & noun,
                              fromDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & " إلى " &
                              toDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture),
                              table.Rows.Count,
                              New List(Of KeyValuePair(Of String, Decimal)) From {
                                      New KeyValuePair(Of String, Decimal)(
                                          "مجموع المعروض", grand)})
        End If
        ' RowCount is the number of ranked rows returned, at most the clamped limit.
        Return New SilaAgentToolResult With {
            .TextForModel = sb.ToString().Trim(),
            .RowCount = table.Rows.Count
        }
    End Function

    ''' <summary>أداة الاستعلام الحر: تستعمل مخطط أداة القراءة الآمنة ومعالجها، بوصف خاص بالدردشة.</summary>
    Private Shared Function SqlQuery() As SilaAgentTool
        ' Borrows the first tool returned by the read-only SQL factory for its schema and handler,
        ' so sql_query validates and runs queries exactly as that tool does; only the name,
        ' description and availability rule differ.
        Dim read = SilaAgentReadonlySqlTool.Create()(0)
        Return New SilaAgentTool With {
            .Name = "sql_query",
            .Description =
                "استعلام قراءة SELECT/WITH واحد تكتبه بنفسك على قاعدة سيلا حين لا تكفي الأدوات " &
                "الأخرى (تجميعات خاصة، أعلى N، توزيعات، مقارنات غير معتادة). اتبع «قاعدة بيانات سيلا» في " &
                "تعليماتك حرفيًا (النوع من الدفتر، استبعاد المحذوف والمعلق، الربط بالرقم + الدفتر)، " &
                "واستعمل describe_schema إن لم تعرف الأعمدة. 200 صف و4 ربطات كحد أقصى، بلا تعليقات. " &
                "فضّل SUM/COUNT/GROUP BY. اشرح للمستخدم النتيجة لا الاستعلام.",
            .Schema = read.Schema,
            .IsAvailable = AddressOf SqlAvailable,
            .Handler = read.Handler
        }
    End Function

    ''' <summary>هل تُتاح أداة <c>sql_query</c> لهذا السياق.</summary>
    Friend Shared Function SqlAvailable(ctx As SilaAgentToolContext) As Boolean
        ' Without a context the tool is never offered.
        If ctx Is Nothing Then Return False
        ' The global off switch is checked first, so it applies even to group 1.
        If VelratoAiEngine.FreeSqlExplicitlyOff() Then Return False
        ' Group 1 sessions get the tool regardless of the read-only mode and the per-session
        ' setting.
        If ctx.Session.GroupNo = 1 Then Return True
        ' For other sessions, mode 1 turns the tool off; otherwise the security value
        ' AllowTelegramFreeSql must be non-zero, and it defaults to 0.
        If VelratoAiProviderSettings.ReadonlySqlMode = 1 Then Return False
        Return SilaTelegramAuthService.GetSecurityValue(
            ctx.Session, "AllowTelegramFreeSql", 0) <> 0
    End Function

    ''' <summary>مسودة مستند (إيصال قبض أو صرف، قيد يومية، فاتورة مبيعات أو مشتريات) لا تُحفظ إلا حين
    ''' يؤكدها المستخدم.</summary>
    Private Shared Function DraftDocument() As SilaAgentTool
        ' Schema of one invoice line: item_id and quantity are required, and price is optional.
        Dim itemSchema = New JObject(
            New JProperty("type", "object"),
            New JProperty("properties", New JObject(
                New JProperty("item_id", New JObject(
                    New JProperty("type", "integer"),
                    New JProperty("description", "رقم الصنف من find_item."))),
                New JProperty("quantity", New JObject(
                    New JProperty("type", "number"),
                    New JProperty("description", "الكمية بوحدة البيع الافتراضية."))),
                New JProperty("price", New JObject(
                    New JProperty("type", "number"),
                    New JProperty("description", "سعر الوحدة (اختياري؛ فارغ = سعر سيلا)."))))),
            New JProperty("required", New JArray("item_id", "quantity")))
        ' Schema of one journal line: side must be debit or credit, and side, account_id and
        ' amount are required.
        Dim lineSchema = New JObject(
            New JProperty("type", "object"),
            New JProperty("properties", New JObject(
                New JProperty("side", New JObject(
                    New JProperty("type", "string"),
                    New JProperty("enum", New JArray("debit", "credit")))),
                New JProperty("account_id", New JObject(
                    New JProperty("type", "integer"),
                    New JProperty("description", "رقم حساب تحليلي من find_account."))),
                New JProperty("amount", New JObject(
                    New JProperty("type", "number"))),
                New JProperty("note", New JObject(
                    New JProperty("type", "string"))))),
            New JProperty("required", New JArray("side", "account_id", "amount")))
        ' kind is the only required property; which other fields matter depends on kind and is
        ' checked in RunDraft, not by the schema.
        Dim schema = SilaAgentText.ObjectSchema(
            New JProperty() {
                SilaAgentText.Prop("kind", "string", "نوع المسودة.",
                    New [String]() {"receipt", "payment", "journal",
                                    "sales_invoice", "purchase_invoice"}),
                SilaAgentText.Prop("party_account_id", "integer",
                    "إيصال: رقم حساب العميل/الجهة (قبض) أو المورد/المصروف (صرف).", Nothing),
                SilaAgentText.Prop("cash_account_id", "integer",
                    "إيصال: رقم الخزينة أو المصرف (اختياري؛ فارغ = خزينة المستخدم).", Nothing),
                SilaAgentText.Prop("amount", "number", "إيصال: القيمة.", Nothing),
                SilaAgentText.Prop("currency", "string", "اسم العملة إن لم تكن المحلية (اختياري).", Nothing),
                SilaAgentText.Prop("account_id", "integer",
                    "فاتورة: رقم حساب العميل أو المورد (أو الخزينة للنقدي).", Nothing),
                SilaAgentText.Prop("store_id", "integer", "فاتورة: رقم المخزن (اختياري).", Nothing),
                SilaAgentText.Prop("discount", "number", "فاتورة: خصم على الفاتورة كلها (اختياري).", Nothing),
                SilaAgentText.Prop("note", "string", "البيان كما سيظهر في المستند.", Nothing)},
            New String() {"kind"})
        ' The array properties are added after ObjectSchema because they carry nested item
        ' schemas; the cast requires "properties" to be a JObject.
        DirectCast(schema("properties"), JObject).Add(
            "items", New JObject(
                New JProperty("type", "array"),
                New JProperty("items", itemSchema),
                New JProperty("description", "فاتورة: الأصناف.")))
        DirectCast(schema("properties"), JObject).Add(
            "lines", New JObject(
                New JProperty("type", "array"),
                New JProperty("items", lineSchema),
                New JProperty("description", "قيد: السطور المتوازنة.")))
        ' ConfirmRequired marks the call as one whose result the user must confirm before anything
        ' is saved.
        Return New SilaAgentTool With {
            .Name = "draft_document",
            .Description =
                "يجهّز مسودة مستند للمستخدم ليؤكدها بزر: إيصال قبض أو صرف، قيد يومية، فاتورة مبيعات " &
                "أو مشتريات. احسم كل حساب وصنف إلى رقمه أولًا (find_account / find_item). المسودة " &
                "لا تُحفظ إلا حين يضغط المستخدم «تأكيد» (القيد والفاتورة معلّقين، والإيصال كما تحفظه " &
                "شاشة الإيصال). إن نقص شيء يسأل سيلا المستخدم بأزرار. بعد النداء اكتب جملة قصيرة تطلب " &
                "مراجعة المسودة.",
            .Schema = schema,
            .Kind = SilaAgentToolKind.ConfirmRequired,
            .Handler = Function(ctx, args)
                           ' The work is synchronous, so the result is wrapped in a completed
                           ' task.
                           Return Task.FromResult(RunDraft(ctx, args))
                       End Function
        }
    End Function

    ''' <summary>
    ''' Validates the arguments for the chosen kind and starts the matching structured draft service
    ''' for this chat. When a warning was computed and the draft succeeded, VelratoAiInsights'
    ''' warning text is appended to the result.
    ''' </summary>
    Private Shared Function RunDraft(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        Dim kind = SilaAgentText.Str(args, "kind").ToLowerInvariant()
        Dim note = SilaAgentText.Str(args, "note")
        Dim r As SilaProcessResult
        Dim warning As String = ""
        Try
            ' When document mode is on, this tool refuses and points the model to draft_documents
            ' instead.
            If VelratoAiDocumentRegistry.DocumentModeOn() Then _
                Return SilaAgentToolResult.Fail(
                    "استعمل draft_documents (kind=" & kind &
                    ") بدل draft_document: ينشئ المستند ويعتمده بقواعد شاشته.")
            ' Pending plans of this chat are removed before any access check or new draft, so even
            ' a refused call clears them.
            SilaAiSessionStore.RemovePendingPlansByChat(ctx.ChatId, ctx.LogContext)
            ' The access denial for the kind comes before the per-feature permission check; a
            ' non-empty text is a refusal.
            Dim denial = SilaAiAccess.CreateDenial(ctx.Session, kind)
            If denial <> "" Then Return SilaAgentToolResult.Fail(denial)
            Select Case kind
                Case "receipt", "payment"
                    If Not SilaPermissionService.IsFeatureAllowedForSession(
                        ctx.Session, "receipt") Then _
                        Return SilaAgentToolResult.Fail("لا تملك صلاحية إنشاء الإيصالات.")
                    ' Missing ids read as 0; a cash id of 0 is passed on as is, while a party id
                    ' of 0 is refused below.
                    Dim party = CInt(SilaAgentText.Int(args, "party_account_id", 0))
                    Dim cash = CInt(SilaAgentText.Int(args, "cash_account_id", 0))
                    ' DecimalArg gives 0 for a missing or unparsable amount.
                    Dim amount = DecimalArg(args, "amount")
                    If party <= 0 Then _
                        Return SilaAgentToolResult.Fail("حدد حساب الطرف برقمه (find_account) قبل المسودة.")
                    ' The warning is computed before the draft and is only used if the draft
                    ' succeeds.
                    warning = VelratoAiInsights.DraftWarning(ctx, party, amount)
                    ' Receipts pass cash then party and payments pass party then cash, so the two
                    ' ids swap places in the service call depending on kind.
                    r = If(kind = "receipt",
                            SilaReceiptEntryService.StartStructuredDraft(
                                ctx.ChatId, kind, cash, party, amount, note,
                                SilaAgentText.Str(args, "currency"), ctx.LogContext),
                            SilaReceiptEntryService.StartStructuredDraft(
                                ctx.ChatId, kind, party, cash, amount, note,
                                SilaAgentText.Str(args, "currency"), ctx.LogContext))
                Case "journal"
                    If Not SilaPermissionService.IsFeatureAllowedForSession(
                        ctx.Session, "journal") Then _
                        Return SilaAgentToolResult.Fail("لا تملك صلاحية إنشاء القيود.")
                    Dim lines As New List(Of VelratoJournalEntryService.StructuredLine)
                    ' Non-object entries in lines are skipped; a missing or non-array lines value
                    ' leaves the list empty, and the service receives no lines.
                    Dim arr = TryCast(args("lines"), JArray)
                    If arr IsNot Nothing Then
                        For Each l As JObject In arr.OfType(Of JObject)()
                            lines.Add(New VelratoJournalEntryService.StructuredLine() With {
                                .Side = SilaAgentText.Str(l, "side"),
                                .AccountId = CInt(SilaAgentText.Int(l, "account_id", 0)),
                                .Amount = DecimalArg(l, "amount"),
                                .Note = SilaAgentText.Str(l, "note")
                            })
                        Next
                    End If
                    ' The journal warning looks only at the first line's account and amount.
                    If lines.Count > 0 Then warning = VelratoAiInsights.DraftWarning(
                        ctx, lines(0).AccountId, lines(0).Amount)
                    r = VelratoJournalEntryService.StartStructuredDraft(
                        ctx.ChatId, lines, note, ctx.LogContext)
                Case "sales_invoice", "purchase_invoice"
                    If Not SilaPermissionService.IsFeatureAllowedForSession(
                        ctx.Session, "invoice") Then _
                        Return SilaAgentToolResult.Fail("لا تملك صلاحية إنشاء الفواتير.")
                    Dim lines As New List(Of SilaInvoiceEntryService.StructuredLine)
                    Dim arr = TryCast(args("items"), JArray)
                    If arr IsNot Nothing Then
                        For Each it As JObject In arr.OfType(Of JObject)()
                            ' A missing, zero or negative price becomes Nothing, so the line
                            ' carries no price of its own.
                            Dim price = DecimalArg(it, "price")
                            lines.Add(New SilaInvoiceEntryService.StructuredLine() With {
                                .ItemId = CInt(SilaAgentText.Int(it, "item_id", 0)),
                                .Quantity = DecimalArg(it, "quantity"),
                                .Price = If(price > 0D, CType(price, Decimal?), Nothing)
                            })
                        Next
                    End If
                    ' التحذير يُحسب فقط حين تكون أسعار كل السطور معروفة.
                    If lines.Count > 0 AndAlso
                        lines.All(Function(l) l.Price.HasValue) Then _
                        warning = VelratoAiInsights.DraftWarning(
                            ctx, SilaAgentText.Int(args, "account_id", 0),
                            lines.Sum(Function(l) l.Quantity * l.Price.Value) -
                            DecimalArg(args, "discount"))
                    ' Sales invoices use document type 1 and purchase invoices type 2; account_id
                    ' and store_id default to 0 when missing.
                    r = SilaInvoiceEntryService.StartStructuredDraft(
                        ctx.ChatId,
                        If(kind = "sales_invoice", 1, 2),
                        CInt(SilaAgentText.Int(args, "account_id", 0)),
                        CInt(SilaAgentText.Int(args, "store_id", 0)),
                        lines, DecimalArg(args, "discount"), note, ctx.LogContext)
                Case Else
                    Return SilaAgentToolResult.Fail("نوع المسودة غير معروف: " & kind)
            End Select
        Catch ex As Exception
            ' Failures are logged with the kind in the tag before being returned as a failed
            ' result.
            SilaAiRuntimeLogger.WriteFailure(ctx.LogContext, "silaai_draft:" & kind, ex)
            Return SilaAgentToolResult.Fail("تعذر تجهيز المسودة: " & SilaAgentText.Truncate(ex.Message, 200))
        End Try
        ' Every branch that reaches this line has set r, because the others return early.
        Dim out = SilaAgentToolResult.FromProcessResult(r, "")
        ' The warning is appended only to successful results.
        If warning <> "" AndAlso out.Succeeded Then _
            out.TextForModel &= warning
        Return out
    End Function

    ''' <summary>
    ''' Reads the argument as text and parses it with NumberStyles.Any and the invariant culture, so
    ''' "1,250.5" gives 1250.5; empty or unparsable values give 0.
    ''' </summary>
    Friend Shared Function DecimalArg(args As JObject, name As String) As Decimal
        Dim s = SilaAgentText.Str(args, name)
        Dim d As Decimal
        If s <> "" AndAlso Decimal.TryParse(s, NumberStyles.Any,
                                            CultureInfo.InvariantCulture, d) Then Return d
        Return 0D
    End Function

End Class
