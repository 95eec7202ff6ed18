' Turns a chat request for a closing-accounts statement into a PDF, and also serves scoped
' in-process reads of the same statements. A chat message is matched by phrase, checked for
' permission and parsed into a SilaFinalReportDraft holding the report type, period and cost
' center. When the type or cost center is unclear, the draft is saved as a pending session behind
' an inline picker, and ProcessDraftPick resumes it. BuildTables then fills the statement
' DataTables in a fixed order (trading, profit and loss, balance, optional WIP, income summary),
' because each later table uses a total from an earlier one. The ReadCaptured entry points run the
' same builders while the thread-static capturedFinal is set. That switches settings lookups, SQL
' predicates, parameters and number formatting to the captured branch, cost-center and project
' scope.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Telegram.Bot.Types.ReplyMarkups

''' <summary>
''' Not inheritable and given a private constructor, so every entry point is shared. Per-call state
''' lives in the draft object or in the thread-static capture, not in instance fields.
''' </summary>
Public NotInheritable Class SilaFinalReportService

    ''' <summary>
    ''' Entity-type tags put on picker options and on pending sessions. ProcessDraftPick and
    ''' IsFinalReportPendingType compare incoming callbacks against these exact lowercase strings.
    ''' Renaming one stops sessions already saved with the old value from resuming.
    ''' </summary>
    Private Const EntityReportType As String = "final_report_type"
    Private Const EntityCostCenter As String = "final_report_cost_center"
    ''' <summary>
    ''' Per-thread scope for a captured read. ReadCapturedCore sets it just before the builders run
    ''' and clears it in its Finally block. While it is not Nothing, ReadProgInt, ReadTreeInt,
    ''' ReadFinalTable, FormatMoney and the predicate builders take their captured branch instead of
    ''' the draft-based one. ReadCapturedCore refuses to start when it is already set on the current
    ''' thread, and chat requests on other threads are unaffected.
    ''' </summary>
    <ThreadStatic>
    Private Shared capturedFinal As CapturedFinalState

    ''' <summary>
    ''' Scope of one captured read. Context, Branch, Cost, Project and the dates are filled before
    ''' any query. ProgramRow and TreeRow are filled only after the settings rows are read, so a
    ''' settings lookup before that point throws from CapturedSetting.
    ''' </summary>
    Private NotInheritable Class CapturedFinalState
        Friend Context As VelratoReportStudioContext
        Friend Branch As SilaFinancialBranchReadScope
        ''' <summary>
        ''' Zero means no cost-center or project filter. CapturedDimensions and
        ''' CapturedInventoryPredicate add their clauses only for values above zero, but
        ''' ReadFinalTable still binds both as BigInt whenever the SQL text mentions them.
        ''' </summary>
        Friend Cost As Long
        Friend Project As Long
        ''' <summary>
        ''' ReadCapturedCore enforces that both dates are set or neither. With neither,
        ''' CapturedJournalPredicate adds no date clause and the whole ledger is read.
        ''' </summary>
        Friend FromDate As Date?
        Friend ToDate As Date?
        Friend ProgramRow As DataRow
        Friend TreeRow As DataRow
    End Class

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Entry point for a chat message. It returns False only when the text is not recognised as a
    ''' closing-accounts request, which leaves the message to other handlers. Every other path
    ''' returns True with result set to a failure, a picker prompt or the finished PDF. The steps
    ''' run in this order: phrase match, permission, draft parsing, cost-center resolution, type
    ''' picker, export.
    ''' </summary>
    Public Shared Function TryProcessMessage(chatId As Long,
                                             userText As String,
                                             logContext As SilaAiLogContext,
                                             ByRef result As SilaProcessResult) As Boolean
        result = Nothing

        Dim text = If(userText, "").Trim()
        If Not LooksLikeFinalReportRequest(text) Then Return False

        Dim denyReason = ""
        ' A denied request still consumes the message by returning True. It is written to user
        ' history with the text cut to 180 characters, and an empty deny reason falls back to the
        ' generic no-permission text.
        If Not SilaPermissionService.CanUseFinalReports(logContext, denyReason) Then
            result = SilaProcessResult.CreateFailure(If(String.IsNullOrWhiteSpace(denyReason), "لا تملك صلاحية عرض هذا التقرير.", denyReason), "")
            SilaUserHistoryService.WriteTelegramHistory(0, 0, "رفض تقرير ختامي Telegram AI",
                                                      "محاولة مرفوضة لطلب تقرير ختامي عبر الذكاء الاصطناعي سيلا من Telegram: " & Shorten(text, 180),
                                                      logContext)
            Return True
        End If

        Dim draft = BuildDraft(text, logContext)

        ' Resolution runs only when the text named a cost center and no id is set yet. A resolved
        ' entity fills the id and name and processing continues. Suggestions without a match lead
        ' to the cost-center picker, with the draft waiting in a session. No result at all ends in
        ' a failure that quotes the text the user typed.
        If draft.CostCenterText <> "" AndAlso draft.CostCenterId <= 0 Then
            Dim costCenterResolution = VelratoCostCenterResolver.Resolve(New VelratoEntityRef("cost_center") With {.Text = draft.CostCenterText}, logContext)
            If costCenterResolution IsNot Nothing AndAlso costCenterResolution.IsResolved Then
                draft.CostCenterId = costCenterResolution.ResolvedEntity.Id.Value
                draft.CostCenterName = If(costCenterResolution.ResolvedEntity.Name, "")
            ElseIf costCenterResolution IsNot Nothing AndAlso costCenterResolution.Suggestions IsNot Nothing AndAlso costCenterResolution.Suggestions.Count > 0 Then
                result = BuildCostCenterPicker(chatId, draft, costCenterResolution.Suggestions, logContext)
                Return True
            Else
                result = SilaProcessResult.CreateFailure("لم أجد مركز تكلفة مطابقاً لـ """ & draft.CostCenterText & """." & vbCrLf &
                                                        "اكتب اسم مركز التكلفة بشكل أوضح أو أعد الطلب بدون مركز تكلفة.", "")
                Return True
            End If
        End If

        ' The cost center is settled before the type, so a draft waiting in the type picker
        ' already carries its cost center. ProcessDraftPick follows the same order when a
        ' cost-center pick arrives without a type.
        If String.IsNullOrWhiteSpace(draft.ReportType) Then
            result = BuildReportTypePicker(chatId, draft, logContext)
            Return True
        End If

        result = BuildAndExport(chatId, draft, logContext)
        Return True
    End Function

    ''' <summary>
    ''' Normalises the text with NormalizeArabic and lowercases it, then checks for any listed
    ''' phrase as a substring using ContainsAny's ordinal, case-insensitive test. Spelling variants
    ''' of each phrase sit side by side, so the match holds whichever form remains after
    ''' normalisation. Null or empty input gives False.
    ''' </summary>
    Public Shared Function LooksLikeFinalReportRequest(text As String) As Boolean
        Dim normalized = VelratoCanonicalTerms.NormalizeArabic(If(text, "")).ToLowerInvariant()
        If normalized = "" Then Return False

        If ContainsAny(normalized, New String() {
            "الحسابات الختاميه",
            "الحسابات الختامية",
            "الحساب الختاميه",
            "الحساب الختامية",
            "التقارير الختاميه",
            "التقارير الختامية",
            "التقرير الختامي",
            "حساب المتاجره",
            "حساب المتاجرة",
            "المتاجره",
            "المتاجرة",
            "الارباح والخسائر",
            "الأرباح والخسائر",
            "حساب الارباح والخسائر",
            "حساب الأرباح والخسائر",
            "الارباح والخساير",
            "الأرباح والخساير",
            "حساب الارباح والخساير",
            "حساب الأرباح والخساير",
            "الميزانيه",
            "الميزانية",
            "قائمه المركز المالي",
            "قائمة المركز المالي",
            "قايمه المركز المالي",
            "ملخص الدخل",
            "حساب ملخص الدخل",
            "قائمه الدخل",
            "قائمة الدخل",
            "انتاج تحت التشغيل",
            "إنتاج تحت التشغيل",
            "حساب التشغيل"}) Then
            Return True
        End If

        ' Fallback for wordings not in the list. The two word stems anywhere in the text, in any
        ' order and not necessarily adjacent, still count as a profit-and-loss request.
        ' DetectReportType applies the same rule.
        If normalized.Contains("ارباح") AndAlso (normalized.Contains("خسائر") OrElse normalized.Contains("خساير")) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Lets the callback dispatcher route a pick to ProcessDraftPick. The value is trimmed and
    ''' lowercased before comparison, and null is treated as empty.
    ''' </summary>
    Public Shared Function IsFinalReportPendingType(entityType As String) As Boolean
        Dim t = If(entityType, "").Trim().ToLowerInvariant()
        Return t = EntityReportType OrElse t = EntityCostCenter
    End Function

    ''' <summary>
    ''' Resumes a draft saved by one of the pickers, rebuilding it from the session's JSON. A
    ''' missing or unreadable draft deletes the session and asks for a new request. A rejected pick,
    ''' such as an unknown option id or a cost center that no longer resolves, returns a failure but
    ''' keeps the session, so another button on the same keyboard still works.
    ''' </summary>
    Public Shared Function ProcessDraftPick(chatId As Long,
                                            pending As SilaPendingPlanSession,
                                            entityType As String,
                                            entityId As Integer,
                                            logContext As SilaAiLogContext) As SilaProcessResult
        If pending Is Nothing Then Return SilaProcessResult.CreateFailure("انتهت جلسة اختيار التقرير الختامي. أرسل الطلب مرة أخرى.", "")

        Dim draft As SilaFinalReportDraft = Nothing
        ' Any deserialisation exception is caught and leaves draft as Nothing. A corrupt payload
        ' and an empty one therefore take the same path below.
        Try
            draft = JsonConvert.DeserializeObject(Of SilaFinalReportDraft)(pending.PendingPlanJson)
        Catch ex As Exception
        End Try
        If draft Is Nothing Then
            SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
            Return SilaProcessResult.CreateFailure("تعذر استرجاع مسودة التقرير الختامي. أرسل الطلب مرة أخرى.", "")
        End If

        Dim normalizedType = If(entityType, "").Trim().ToLowerInvariant()
        If normalizedType = EntityReportType Then
            ' Option ids map through ReportTypeFromOption: 1 trading, 2 profit and loss, 3
            ' balance, 4 income summary, 5 WIP. Any other id gives an empty type, and the method
            ' returns a failure before the session is removed.
            draft.ReportType = ReportTypeFromOption(entityId)
            If draft.ReportType = "" Then Return SilaProcessResult.CreateFailure("نوع التقرير الختامي المحدد غير صالح.", "")

            SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
            Return BuildAndExport(chatId, draft, logContext)
        End If

        If normalizedType = EntityCostCenter Then
            ' The id from the button is looked up again, so a cost center that no longer resolves
            ' is rejected rather than used.
            Dim entity = VelratoCostCenterResolver.LookupById(entityId, logContext)
            If entity Is Nothing OrElse Not entity.Id.HasValue Then
                Return SilaProcessResult.CreateFailure("مركز التكلفة المحدد لم يعد صالحاً.", "")
            End If
            draft.CostCenterId = entity.Id.Value
            draft.CostCenterName = If(entity.Name, "")
            ' The session is removed before any further step. If the type is still missing, a
            ' fresh type picker saves the updated draft under a new session id.
            SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
            If String.IsNullOrWhiteSpace(draft.ReportType) Then Return BuildReportTypePicker(chatId, draft, logContext)
            Return BuildAndExport(chatId, draft, logContext)
        End If

        Return SilaProcessResult.CreateFailure("نوع اختيار التقرير الختامي غير معروف.", "")
    End Function


    ''' <summary>
    ''' Builds the draft only from the message text. Type, dates and cost-center text are each
    ''' extracted independently, and any of them may come back empty.
    ''' </summary>
    Private Shared Function BuildDraft(text As String, logContext As SilaAiLogContext) As SilaFinalReportDraft
        Dim draft = New SilaFinalReportDraft With {
            .OriginalText = If(text, "").Trim()
        }

        draft.ReportType = DetectReportType(draft.OriginalText, logContext)

        ' The range is taken only when the resolver returns both ends. A half-open range leaves
        ' both draft dates empty, which BuildJournalPeriodPredicate treats as no period filter.
        Dim resolvedRange = SilaDateRangeResolver.Resolve(draft.OriginalText, New VelratoPlanDateRange(), logContext)
        If resolvedRange IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(resolvedRange.From) AndAlso Not String.IsNullOrWhiteSpace(resolvedRange.To) Then
            draft.FromDate = resolvedRange.From
            draft.ToDate = resolvedRange.To
        End If

        ' An explicit "until <date>" phrase overrides the resolved end date. For a balance sheet
        ' the start is cleared, so the report is cumulative up to that date; for other types a
        ' start resolved above is kept. UntilOnly is set in both cases, which makes hasFilter true
        ' in BuildTables and sends inventory through the filtered branch of
        ' ComputeInventoryValues.
        Dim untilDate = ExtractUntilDate(draft.OriginalText)
        If untilDate <> "" Then
            draft.ToDate = untilDate
            If draft.ReportType = "final_balance_sheet" Then draft.FromDate = ""
            draft.UntilOnly = True
        End If

        draft.CostCenterText = ExtractCostCenterText(draft.OriginalText)
        Return draft
    End Function

    ''' <summary>
    ''' The first match wins, checked in this order: trading, profit and loss, balance, income
    ''' summary, WIP. A text naming both trading and profit and loss therefore becomes a trading
    ''' report. An empty result means the user is asked for the type with the picker.
    ''' </summary>
    Private Shared Function DetectReportType(text As String, logContext As SilaAiLogContext) As String
        Dim normalized = VelratoCanonicalTerms.NormalizeArabic(If(text, "")).ToLowerInvariant()

        If ContainsAny(normalized, New String() {"حساب المتاجره", "حساب المتاجرة", "المتاجره", "المتاجرة"}) Then
            Return "final_trading_account"
        End If

        If ContainsAny(normalized, New String() {
            "الارباح والخسائر",
            "الأرباح والخسائر",
            "حساب الارباح والخسائر",
            "حساب الأرباح والخسائر",
            "الارباح والخساير",
            "الأرباح والخساير",
            "حساب الارباح والخساير",
            "حساب الأرباح والخساير"}) OrElse
           (normalized.Contains("ارباح") AndAlso (normalized.Contains("خسائر") OrElse normalized.Contains("خساير"))) Then
            Return "final_profit_loss"
        End If

        If ContainsAny(normalized, New String() {"الميزانيه", "الميزانية", "قائمه المركز المالي", "قائمة المركز المالي"}) Then
            Return "final_balance_sheet"
        End If

        If ContainsAny(normalized, New String() {"ملخص الدخل", "حساب ملخص الدخل", "قائمه الدخل", "قائمة الدخل"}) Then
            Return "final_income_summary"
        End If

        If ContainsAny(normalized, New String() {"انتاج تحت التشغيل", "إنتاج تحت التشغيل", "حساب التشغيل"}) Then
            Return "final_wip_production"
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Offers fixed option ids 1 to 4, plus 5 when IsWipReportAvailable. These ids are the contract
    ''' with ReportTypeFromOption. The draft is serialised into the session so ProcessDraftPick can
    ''' rebuild it exactly. The session id, the first 16 hex characters of a new GUID, is what the
    ''' inline keyboard sends back.
    ''' </summary>
    Private Shared Function BuildReportTypePicker(chatId As Long,
                                                  draft As SilaFinalReportDraft,
                                                  logContext As SilaAiLogContext) As SilaProcessResult
        Dim options As New List(Of VelratoSuggestionOption) From {
            New VelratoSuggestionOption With {.EntityType = EntityReportType, .EntityId = 1, .Label = "حساب المتاجرة"},
            New VelratoSuggestionOption With {.EntityType = EntityReportType, .EntityId = 2, .Label = "حساب الأرباح والخسائر"},
            New VelratoSuggestionOption With {.EntityType = EntityReportType, .EntityId = 3, .Label = "الميزانية"},
            New VelratoSuggestionOption With {.EntityType = EntityReportType, .EntityId = 4, .Label = "ملخص الدخل"}
        }
        If IsWipReportAvailable() Then
            options.Add(New VelratoSuggestionOption With {.EntityType = EntityReportType, .EntityId = 5, .Label = "إنتاج تحت التشغيل"})
        End If

        Dim pending = New SilaPendingPlanSession With {
            .SessionId = Guid.NewGuid().ToString("N").Substring(0, 16),
            .ChatId = chatId,
            .UserText = draft.OriginalText,
            .PendingPlanJson = JsonConvert.SerializeObject(draft),
            .PendingEntityType = EntityReportType,
            .Options = options
        }
        SilaAiSessionStore.SavePendingPlan(pending)

        Dim keyboard = VelratoTelegramInlinePicker.BuildPicker(pending.SessionId, EntityReportType, options, logContext)
        Return SilaProcessResult.CreateNeedUserPick("اختر نوع التقرير الختامي:", keyboard, pending)
    End Function

    ''' <summary>
    ''' Copies the resolver's suggestions, dropping null entries and ids of zero or less. Each copy
    ''' is re-tagged with EntityCostCenter so its callback reaches the cost-center branch of
    ''' ProcessDraftPick. If nothing remains after filtering, no session is saved and a failure is
    ''' returned.
    ''' </summary>
    Private Shared Function BuildCostCenterPicker(chatId As Long,
                                                  draft As SilaFinalReportDraft,
                                                  suggestions As IEnumerable(Of VelratoSuggestionOption),
                                                  logContext As SilaAiLogContext) As SilaProcessResult
        Dim options As New List(Of VelratoSuggestionOption)
        If suggestions IsNot Nothing Then
            For Each item In suggestions
                If item Is Nothing OrElse item.EntityId <= 0 Then Continue For
                options.Add(New VelratoSuggestionOption With {
                    .EntityType = EntityCostCenter,
                    .EntityId = item.EntityId,
                    .Label = item.Label,
                    .SecondaryLabel = item.SecondaryLabel,
                    .Score = item.Score,
                    .MatchMode = item.MatchMode
                })
            Next
        End If
        If options.Count = 0 Then Return SilaProcessResult.CreateFailure("لم أجد مركز تكلفة مطابقاً.", "")

        Dim pending = New SilaPendingPlanSession With {
            .SessionId = Guid.NewGuid().ToString("N").Substring(0, 16),
            .ChatId = chatId,
            .UserText = draft.OriginalText,
            .PendingPlanJson = JsonConvert.SerializeObject(draft),
            .PendingEntityType = EntityCostCenter,
            .Options = options
        }
        SilaAiSessionStore.SavePendingPlan(pending)

        Dim keyboard = VelratoTelegramInlinePicker.BuildPicker(pending.SessionId, EntityCostCenter, options, logContext)
        Return SilaProcessResult.CreateNeedUserPick("اختر مركز تكلفة التقرير الختامي:", keyboard, pending)
    End Function

    ''' <summary>
    ''' Builds every statement even though only one is exported, because BuildTables chains them.
    ''' Gross income feeds profit and loss, net income feeds the balance, and the income summary
    ''' copies trading and profit rows. Any exception inside becomes a generic failure carrying the
    ''' exception text as its detail, so callers always receive a result object.
    ''' </summary>
    Private Shared Function BuildAndExport(chatId As Long,
                                           draft As SilaFinalReportDraft,
                                           logContext As SilaAiLogContext) As SilaProcessResult
        Dim result As SilaProcessResult
        Try
            If draft Is Nothing OrElse String.IsNullOrWhiteSpace(draft.ReportType) Then
                Return SilaProcessResult.CreateFailure("حدد نوع التقرير الختامي المطلوب.", "")
            End If

            ' Checked here as well as in the picker, because the type can also come straight from
            ' the text through DetectReportType.
            If draft.ReportType = "final_wip_production" AndAlso Not IsWipReportAvailable() Then
                Return SilaProcessResult.CreateFailure("تقرير إنتاج تحت التشغيل غير مفعل في إعدادات هذا النظام.", "")
            End If

            ' Recomputes stored account balances in the database before reading. This method is
            ' called only from here, not from the captured-read path.
            RefreshAccountBalances(logContext)
            Dim tables = BuildTables(draft, logContext)
            Dim source = SelectReportTable(tables, draft.ReportType)
            If source Is Nothing Then Return SilaProcessResult.CreateFailure("تعذر تجهيز بيانات التقرير الختامي المطلوب.", "")
            ' Hands the chosen DataTable to SilaAgentDataCapture before the PDF is built.
            SilaAgentDataCapture.Offer(source)

            Dim report = BuildPdfReport(draft, source, tables, logContext)
            Dim exportResult = SilaPdfResultExporter.Export(report, logContext)
            If exportResult Is Nothing OrElse String.IsNullOrWhiteSpace(exportResult.DocumentPath) Then
                Return SilaProcessResult.CreateFailure("تم تجهيز بيانات التقرير، لكن تعذر توليد ملف PDF.", "")
            End If

            SilaUserHistoryService.WriteTelegramHistory(0, 0, "تقرير ختامي Telegram AI",
                                                      "طلب تقرير " & GetReportArabicName(draft.ReportType) & " عبر الذكاء الاصطناعي سيلا من Telegram: " & Shorten(draft.OriginalText, 180),
                                                      logContext)

            ' Success carries the data row count of the chosen table, which excludes the
            ' placeholder and totals rows added to the PDF. It also carries the result kind
            ' final_report and the exported file details.
            result = SilaProcessResult.CreateSuccess(
                "تم تجهيز تقرير " & GetReportArabicName(draft.ReportType) & ".",
                "",
                source.Rows.Count,
                "final_report",
                exportResult.DocumentPath,
                exportResult.DocumentCaption,
                exportResult.DocumentFileName,
                "application/pdf")
        Catch ex As Exception
            result = SilaProcessResult.CreateFailure("تعذر تجهيز التقرير الختامي. راجع الفترة أو مركز التكلفة ثم حاول مرة أخرى.", ex.Message)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Resets TreeMelsavel on every account, then sets DocumentWait to 1 where it is NULL in five
    ''' document tables. After that, such rows fall under the ISNULL(DocumentWait, 0) &lt;&gt; 1
    ''' filters in the report queries. Leaf accounts are then recalculated through
    ''' RefreshAccountsOneFormulaChunked. ExecuteNonQuery calls DemandWritesAllowed before the
    ''' updates run.
    ''' </summary>
    Private Shared Sub RefreshAccountBalances(logContext As SilaAiLogContext)
        Try
            ExecuteNonQuery("UPDATE TblTree SET TreeMelsavel = 0; UPDATE TblFatora SET DocumentWait = 1 WHERE DocumentWait IS NULL; UPDATE TblEsal SET DocumentWait = 1 WHERE DocumentWait IS NULL; UPDATE TblQaid SET DocumentWait = 1 WHERE DocumentWait IS NULL; UPDATE TblQaidNo SET DocumentWait = 1 WHERE DocumentWait IS NULL", New List(Of SqlParameter), logContext)

            ' A leaf is an account that is no account's parent. ISNULL(TreeParentID, 0) keeps NULL
            ' parents out of the NOT IN list, where a single NULL would make NOT IN match no rows.
            ' Ids of zero or less are skipped.
            Dim leafRows = ReadFinalTable("SELECT TreeID FROM TblTree WHERE TreeID NOT IN (SELECT ISNULL(TreeParentID, 0) FROM TblTree)", New List(Of SqlParameter), logContext)
            Dim leafIds As New List(Of Long)
            For Each row As DataRow In leafRows.Rows
                Dim treeId = SafeInt(row, "TreeID")
                If treeId > 0 Then leafIds.Add(treeId)
            Next

            TelvaBexModule.RefreshAccountsOneFormulaChunked(leafIds, SilaSqlExecutor.GetConnectionString())
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' hasCleanPeriod needs both dates valid. hasFilter is true for a cost center, a full period or
    ''' UntilOnly, and it decides how inventory and the opening-stock row are computed. The period
    ''' predicate limits journal lines to the period, while the balance predicate is cumulative to
    ''' the end date. The WIP predicate uses alias a because the WIP queries put the journal header
    ''' under a.
    ''' </summary>
    Private Shared Function BuildTables(draft As SilaFinalReportDraft, logContext As SilaAiLogContext) As SilaFinalReportTables
        Dim tables = New SilaFinalReportTables()
        Dim treeType = ReadProgInt("TreeType")
        Dim treeJardType = ReadProgInt("TreeJardType")
        Dim hasCleanPeriod = IsValidDate(draft.FromDate) AndAlso IsValidDate(draft.ToDate)
        Dim hasUntil = IsValidDate(draft.ToDate)
        Dim hasFilter = draft.CostCenterId > 0 OrElse hasCleanPeriod OrElse draft.UntilOnly

        ' Inventory is computed once and shared. Closing stock goes to the credit side of trading
        ' and to the debit side of the balance.
        Dim inventoryFirst As Decimal = 0D
        Dim inventoryLast As Decimal = 0D
        ComputeInventoryValues(draft, treeType, treeJardType, hasFilter, inventoryFirst, inventoryLast, logContext)

        Dim periodPredicate = BuildJournalPeriodPredicate("b", draft, False)
        Dim balancePredicate = BuildJournalPeriodPredicate("b", draft, True)
        Dim wipPeriodPredicate = BuildJournalPeriodPredicate("a", draft, False)
        Dim trading = CreateFinalTable("MotajaraDt", "Motajara")
        BuildTradingTable(trading, draft, treeType, treeJardType, inventoryFirst, inventoryLast, periodPredicate, hasCleanPeriod, hasFilter, tables.TradingTotalDebit, tables.TradingTotalCredit, tables.GrossIncome, logContext)
        tables.Tables.Tables.Add(trading)

        ' Order matters here. GrossIncome is set only after BuildTradingTable runs, and NetIncome
        ' only after BuildProfitLossTable runs.
        Dim grossIncome = tables.GrossIncome
        Dim profit = CreateFinalTable("ArbahDt", "Arbah")
        BuildProfitLossTable(profit, draft, treeType, grossIncome, periodPredicate, tables.ProfitLossTotalDebit, tables.ProfitLossTotalCredit, tables.NetIncome, logContext)
        tables.Tables.Tables.Add(profit)

        Dim netIncome = tables.NetIncome
        Dim balance = CreateFinalTable("MezaniaDt", "Mezania")
        BuildBalanceTable(balance, draft, treeJardType, inventoryLast, netIncome, balancePredicate, tables.BalanceTotalDebit, tables.BalanceTotalCredit, logContext)
        tables.Tables.Tables.Add(balance)

        ' The WIP table is added only when WIP is available, so SelectReportTable finds no
        ' TashgeelDt otherwise.
        If IsWipReportAvailable() Then
            Dim wip = CreateFinalTable("TashgeelDt", "Tashgeel")
            BuildWipTable(wip, draft, wipPeriodPredicate, tables.WipTotalDebit, tables.WipTotalCredit, logContext)
            tables.Tables.Tables.Add(wip)
        End If

        ' Built last, from the finished trading and profit tables.
        Dim summary = CreateFinalTable("AldakhlDt", "Aldakhl")
        BuildIncomeSummaryTable(summary, trading, profit, tables.IncomeSummaryTotalDebit, tables.IncomeSummaryTotalCredit)
        tables.Tables.Tables.Add(summary)
        Return tables
    End Function


    ''' <summary>
    ''' Both values stay zero unless TreeJardType is 0. Stock value is quantity in minus quantity
    ''' out (KmiaShra - KmiaPay), times the item's current ItemCost. The filtered sums leave out
    ''' deleted items, ItemType 1, sheets with StopFatoraHaraka, waiting or deleted invoices, and
    ''' document types 5, 13, 17 and 18.
    ''' </summary>
    Private Shared Sub ComputeInventoryValues(draft As SilaFinalReportDraft,
                                              treeType As Integer,
                                              treeJardType As Integer,
                                              hasFilter As Boolean,
                                              ByRef inventoryFirst As Decimal,
                                              ByRef inventoryLast As Decimal,
                                              logContext As SilaAiLogContext)
        inventoryFirst = 0D
        inventoryLast = 0D
        If treeJardType <> 0 Then Return

        ' Filtered branch, used for a cost center, a period, an until date, or a captured branch
        ' or project scope. Closing stock is every movement up to the end date within the cost
        ' center or the captured scope.
        If hasFilter Then
            inventoryLast = ExecuteDecimal("SELECT SUM((ISNULL(a.KmiaShra, 0) - ISNULL(a.KmiaPay, 0)) * ISNULL(i.ItemCost, 0)) AS Amount " &
                                           "FROM TblFatoraHaraka a " &
                                           "JOIN TblFatora b ON a.FatoraID = b.FatoraID AND a.DocumentType = b.DocumentType " &
                                           "JOIN TblSheet s ON a.DocumentType = s.SheetID " &
                                           "JOIN TblItem i ON a.ItemID = i.ItemID " &
                                           "WHERE ISNULL(i.Del, 0) <> 1 AND ISNULL(i.ItemType, 0) <> 1 " &
                                           BuildInventoryCostCenterPredicate(draft) &
                                           BuildInvoiceToDatePredicate(draft) &
                                           " AND s.DocumentType NOT IN (5, 13, 17, 18) " &
                                           "AND ISNULL(s.StopFatoraHaraka, 0) <> 1 " &
                                           "AND ISNULL(b.DocumentWait, 0) <> 1 AND ISNULL(b.Del, 0) <> 1",
                                           BuildCostCenterParams(draft), logContext)
            ' Opening stock is the same sum over movements dated before the start. A captured read
            ' also counts document type 6 sheets dated on the start day itself.
            If IsValidDate(draft.FromDate) Then
                inventoryFirst = ExecuteDecimal("SELECT SUM((ISNULL(a.KmiaShra, 0) - ISNULL(a.KmiaPay, 0)) * ISNULL(i.ItemCost, 0)) AS Amount " &
                                                "FROM TblFatoraHaraka a " &
                                                "JOIN TblFatora b ON a.FatoraID = b.FatoraID AND a.DocumentType = b.DocumentType " &
                                                "JOIN TblSheet s ON a.DocumentType = s.SheetID " &
                                                "JOIN TblItem i ON a.ItemID = i.ItemID " &
                                                "WHERE ISNULL(i.Del, 0) <> 1 AND ISNULL(i.ItemType, 0) <> 1 " &
                                                BuildInventoryCostCenterPredicate(draft) &
                                                If(capturedFinal Is Nothing,
                                                   " AND b.DocumentDate < @from_date ",
                                                   " AND (b.DocumentDate < @from_date OR (b.DocumentDate >= @from_date AND b.DocumentDate < DATEADD(day,1,@from_date) AND s.DocumentType=6)) ") &
                                                " AND s.DocumentType NOT IN (5, 13, 17, 18) " &
                                                "AND ISNULL(s.StopFatoraHaraka, 0) <> 1 " &
                                                "AND ISNULL(b.DocumentWait, 0) <> 1 AND ISNULL(b.Del, 0) <> 1",
                                                BuildDateCostParams(draft, True, False), logContext)
            ElseIf capturedFinal IsNot Nothing Then
                ' Captured read with no start date but a narrowing scope: opening stock comes from
                ' document type 6 sheets within that scope. With no narrowing scope, opening stays
                ' zero here and the journal fallback below applies.
                If capturedFinal.Cost > 0 OrElse capturedFinal.Project > 0 OrElse Not capturedFinal.Branch.AllBranches Then
                    inventoryFirst = ExecuteDecimal(
                        "SELECT SUM((ISNULL(a.KmiaShra,0)-ISNULL(a.KmiaPay,0))*ISNULL(i.ItemCost,0)) Amount " &
                        "FROM TblFatoraHaraka a " &
                        "JOIN TblFatora b ON a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType " &
                        "JOIN TblSheet s ON a.DocumentType=s.SheetID " &
                        "JOIN TblItem i ON a.ItemID=i.ItemID " &
                        "WHERE ISNULL(i.Del,0)<>1 AND ISNULL(i.ItemType,0)<>1" &
                        CapturedInventoryPredicate() &
                        " AND s.DocumentType=6 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(b.DocumentWait,0)<>1 AND ISNULL(b.Del,0)<>1",
                        New List(Of SqlParameter), logContext)
                End If
            End If
            ' Captured fallback when opening stock is still zero. It takes the net debit of
            ' journal lines on the TreeID_MakhzonFirst account, in entries flagged IsQaidFirst and
            ' not IsQaidLast, within the captured dimensions. The account id is bound as a BigInt
            ' parameter.
            If capturedFinal IsNot Nothing AndAlso inventoryFirst = 0D Then
                inventoryFirst = ExecuteDecimal(
                    "SELECT SUM(ISNULL(a.ma,0)-ISNULL(a.da,0)) Amount FROM TblQaid a JOIN TblQaidNo b ON a.QaidID=b.QaidID WHERE a.TreeID=@nativeOpeningStockTree AND ISNULL(b.IsQaidFirst,0)=1 AND ISNULL(b.IsQaidLast,0)<>1" &
                    CapturedDimensions("a", "a") & " AND ISNULL(a.DocumentWait,0)<>1 AND ISNULL(a.Del,0)<>1 AND ISNULL(b.DocumentWait,0)<>1 AND ISNULL(b.Del,0)<>1",
                    New List(Of SqlParameter) From {New SqlParameter("@nativeOpeningStockTree", SqlDbType.BigInt) With {.Value = ReadTreeInt("TreeID_MakhzonFirst")}}, logContext)
            End If
        Else
            ' Unfiltered branch. Opening stock comes from document type 6 sheets only when
            ' TreeType is 1. Otherwise it stays zero here, and the trading query picks up the
            ' opening account through the TreeID_4 clause in BuildTradingWhere.
            If treeType = 1 Then
                inventoryFirst = ExecuteDecimal("SELECT SUM(ISNULL(a.KmiaShra, 0) * ISNULL(i.ItemCost, 0)) - SUM(ISNULL(a.KmiaPay, 0) * ISNULL(i.ItemCost, 0)) AS Amount " &
                                                "FROM TblFatoraHaraka a " &
                                                "JOIN TblFatora b ON a.FatoraID = b.FatoraID AND a.DocumentType = b.DocumentType " &
                                                "JOIN TblSheet s ON a.DocumentType = s.SheetID " &
                                                "JOIN TblItem i ON a.ItemID = i.ItemID " &
                                                "WHERE s.DocumentType = 6 AND ISNULL(b.DocumentWait, 0) <> 1 AND ISNULL(b.Del, 0) <> 1" &
                                                If(capturedFinal Is Nothing, "", CapturedInventoryPredicate()),
                                                New List(Of SqlParameter), logContext)
            End If
            If capturedFinal Is Nothing Then
                ' With no filter and no captured scope, closing stock is the live ItemMelsavel
                ' balance of every item times its cost. That matches the unscoped journal totals.
                inventoryLast = ExecuteDecimal("SELECT SUM(ISNULL(ItemMelsavel, 0) * ISNULL(ItemCost, 0)) AS Amount FROM TblItem", New List(Of SqlParameter), logContext)
            Else
                ' A captured read recomputes closing stock from movements under the captured
                ' branch predicate instead of reading ItemMelsavel.
                inventoryLast = ExecuteDecimal(
                    "SELECT SUM((ISNULL(a.KmiaShra,0)-ISNULL(a.KmiaPay,0))*ISNULL(i.ItemCost,0)) Amount " &
                    "FROM TblFatoraHaraka a JOIN TblFatora b ON a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType JOIN TblSheet s ON a.DocumentType=s.SheetID JOIN TblItem i ON a.ItemID=i.ItemID WHERE ISNULL(i.Del,0)<>1 AND ISNULL(i.ItemType,0)<>1" & CapturedInventoryPredicate() & " AND s.DocumentType NOT IN(5,13,17,18) AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(b.DocumentWait,0)<>1 AND ISNULL(b.Del,0)<>1", New List(Of SqlParameter), logContext)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each account's TreeMelsavel is the net debit (ma - da) of its journal lines under
    ''' periodPredicate. Positive nets go to the debit columns, negative nets go to the credit
    ''' columns as absolute values, and zero nets are dropped. Rows follow the CreateFinalTable
    ''' layout: TreeID, Ma, MaAlbayan, Da, DaAlbayan.
    ''' </summary>
    Private Shared Sub BuildTradingTable(dt As DataTable,
                                         draft As SilaFinalReportDraft,
                                         treeType As Integer,
                                         treeJardType As Integer,
                                         inventoryFirst As Decimal,
                                         inventoryLast As Decimal,
                                         periodPredicate As String,
                                         hasPeriod As Boolean,
                                         hasFilter As Boolean,
                                         ByRef debitTotal As Decimal,
                                         ByRef creditTotal As Decimal,
                                         ByRef grossIncome As Decimal,
                                         logContext As SilaAiLogContext)
        debitTotal = 0D
        creditTotal = 0D
        grossIncome = 0D
        Dim makhzonFirstId = ReadTreeInt("TreeID_MakhzonFirst")

        Dim whereText = BuildTradingWhere(treeType, treeJardType, hasFilter, makhzonFirstId)
        Dim sql = "SELECT c.TreeID, c.TreeName, " &
                  " (SELECT SUM(ISNULL(a.ma, 0) - ISNULL(a.da, 0)) FROM TblQaid a JOIN TblQaidNo b ON a.QaidID = b.QaidID  " &
                  " WHERE a.TreeID = c.TreeID AND ISNULL(a.DocumentWait, 0) <> 1 AND ISNULL(a.Del, 0) <> 1 " & periodPredicate & ") AS TreeMelsavel " &
                  "FROM ViewTree c WHERE " & whereText

        Dim result = ReadFinalTable(sql, BuildDateCostParams(draft, True, True), logContext)
        ' The opening-stock row is added to the query result so it goes through the same sign
        ' split as the accounts. With a period or filter it uses the TreeID_MakhzonFirst id and
        ' name, but only with TreeJardType 0 and when a captured read is active or the query found
        ' accounts. Unfiltered with TreeType 1, it gets id 0.
        If hasPeriod OrElse hasFilter Then
            Dim openingName = LookupTreeName(makhzonFirstId, "مخزون أول المدة", logContext)
            If (capturedFinal IsNot Nothing OrElse result.Rows.Count > 0) AndAlso treeJardType = 0 Then result.Rows.Add(makhzonFirstId, openingName, inventoryFirst)
        ElseIf treeType = 1 AndAlso treeJardType = 0 Then
            result.Rows.Add(0, "مخزون أول المدة", inventoryFirst)
        End If

        For Each row As DataRow In result.Rows
            Dim melsavel = SafeDecimal(row, "TreeMelsavel")
            If melsavel = 0D Then Continue For

            If melsavel < 0D Then
                Dim value = Math.Abs(melsavel)
                creditTotal += value
                dt.Rows.Add(SafeString(row, "TreeID"), "", "", FormatMoney(value), SafeString(row, "TreeName"))
            Else
                Dim value = Math.Abs(melsavel)
                debitTotal += value
                dt.Rows.Add(SafeString(row, "TreeID"), FormatMoney(value), SafeString(row, "TreeName"), "", "")
            End If
        Next

        ' Closing stock goes on the credit side with id 999999999. It is added even when zero,
        ' because this row bypasses the zero check in the loop above.
        If treeJardType = 0 Then
            dt.Rows.Add("999999999", "", "", FormatMoney(inventoryLast), "مخزون أخر المدة")
            creditTotal += inventoryLast
        End If

        ' Sorting is on the string columns. Rows with an empty Da, which are the debit rows, sort
        ' before credit rows, then order by the formatted Ma text. Gross income is appended after
        ' the sort, so it stays the last data row.
        SortFinalTable(dt, "MotajaraDa ASC, MotajaraMa ASC")
        ' Gross income balances the table. Debits of 1,000 and credits of 1,500 (closing stock
        ' included) give 500, written on the debit side so both totals become 1,500. Credits of
        ' 800 against debits of 1,000 give -200, shown as -200.000 on the debit side, which brings
        ' the debit total down to 800.
        grossIncome = creditTotal - debitTotal

        ' Id 88888888 marks this row, and CopyRowsForIncomeSummary skips rows with that id.
        dt.Rows.Add("88888888", FormatMoney(grossIncome), "مجمل الدخل", "", "")
        debitTotal += grossIncome

        LogTotalsBalanced("trading", debitTotal, creditTotal, logContext)
    End Sub

    Private Shared Sub BuildProfitLossTable(dt As DataTable,
                                            draft As SilaFinalReportDraft,
                                            treeType As Integer,
                                            grossIncome As Decimal,
                                            periodPredicate As String,
                                            ByRef debitTotal As Decimal,
                                            ByRef creditTotal As Decimal,
                                            ByRef netIncome As Decimal,
                                            logContext As SilaAiLogContext)
        debitTotal = 0D
        creditTotal = 0D
        netIncome = 0D

        ' With TreeType 1 and TreeID_Masrof configured, the accounts are that account's direct
        ' children. Otherwise they are every account whose TreeType holds the profit-and-loss
        ' text. @masrof_tree_id is bound only when the chosen clause uses it.
        Dim treeWhere = If(treeType = 1 AndAlso ReadTreeInt("TreeID_Masrof") > 0,
                           "c.TreeParentID = @masrof_tree_id",
                           "c.TreeType = N'أرباح وخسائر'")

        Dim params = BuildDateCostParams(draft, True, True)
        If treeWhere.Contains("@masrof_tree_id") Then
            params.Add(New SqlParameter("@masrof_tree_id", SqlDbType.Int) With {.Value = ReadTreeInt("TreeID_Masrof")})
        End If

        Dim result = ReadFinalTable("SELECT c.TreeID, c.TreeName, " &
                                    " (SELECT SUM(ISNULL(a.ma, 0) - ISNULL(a.da, 0)) FROM TblQaid a JOIN TblQaidNo b ON a.QaidID = b.QaidID  " &
                                    " WHERE a.TreeID = c.TreeID AND ISNULL(a.DocumentWait, 0) <> 1 AND ISNULL(a.Del, 0) <> 1 " & periodPredicate & ") AS TreeMelsavel " &
                                    "FROM TblTree c WHERE " & treeWhere,
                                    params, logContext)

        For Each row As DataRow In result.Rows
            Dim melsavel = SafeDecimal(row, "TreeMelsavel")
            If melsavel = 0D Then Continue For

            If melsavel < 0D Then
                Dim value = Math.Abs(melsavel)
                creditTotal += value
                dt.Rows.Add(SafeString(row, "TreeID"), "", "", FormatMoney(value), SafeString(row, "TreeName"))
            Else
                Dim value = Math.Abs(melsavel)
                debitTotal += value
                dt.Rows.Add(SafeString(row, "TreeID"), FormatMoney(value), SafeString(row, "TreeName"), "", "")
            End If
        Next

        ' Gross income from trading enters on the credit side under the same 88888888 id, opposite
        ' its debit placement in trading.
        dt.Rows.Add("88888888", "", "", FormatMoney(grossIncome), "مجمل الدخل")
        creditTotal += grossIncome

        SortFinalTable(dt, "ArbahDa ASC, ArbahMa ASC")
        ' netIncome is debits minus credits, so a negative value is a profit. Expenses of 300
        ' against gross income of 500 give -200, written as 200 on the debit side under the
        ' net-income label, and both totals reach 500. A positive value goes to the credit side
        ' under the net-loss label, and zero goes there as 0.000.
        netIncome = debitTotal - creditTotal
        If netIncome < 0D Then
            dt.Rows.Add("0", FormatMoney(Math.Abs(netIncome)), "صافي الدخل", "", "")
            debitTotal += Math.Abs(netIncome)
        Else
            dt.Rows.Add("0", "", "", FormatMoney(Math.Abs(netIncome)), "صافي الخسارة")
            creditTotal += Math.Abs(netIncome)
        End If

        LogTotalsBalanced("profit_loss", debitTotal, creditTotal, logContext)
    End Sub

    ''' <summary>
    ''' Balance-sheet accounts are grouped by TreeID_3, or by their own id when TreeID_3 is NULL.
    ''' Each group's figure is the net of all accounts in the group under balancePredicate, which is
    ''' cumulative to the end date. The debit and credit sign split is the same as in the other
    ''' statements.
    ''' </summary>
    Private Shared Sub BuildBalanceTable(dt As DataTable,
                                         draft As SilaFinalReportDraft,
                                         treeJardType As Integer,
                                         inventoryLast As Decimal,
                                         netIncome As Decimal,
                                         balancePredicate As String,
                                         ByRef debitTotal As Decimal,
                                         ByRef creditTotal As Decimal,
                                         logContext As SilaAiLogContext)
        debitTotal = 0D
        creditTotal = 0D
        Dim makhzonFirstId = ReadTreeInt("TreeID_MakhzonFirst")
        Dim excludeOpening = ""
        Dim params = BuildDateCostParams(draft, False, True)
        ' With TreeJardType 0, the group that equals the parent of the TreeID_MakhzonFirst account
        ' is left out, because stock appears through the closing-stock row below. The opening
        ' account itself is excluded by @balance_makhzon_first_id in every case; when that id is
        ' 0, the clause excludes only a TreeID of 0.
        If treeJardType = 0 AndAlso makhzonFirstId > 0 Then
            excludeOpening = " AND ISNULL(c.TreeID_3, c.TreeID) <> (SELECT TreeParentID FROM TblTree WHERE TreeID = @makhzon_first_id)"
            params.Add(New SqlParameter("@makhzon_first_id", SqlDbType.Int) With {.Value = makhzonFirstId})
        End If

        Dim sql = "SELECT g.TreeID_3, g.TreeName_3, " &
                  " (SELECT SUM(ISNULL(a.ma, 0) - ISNULL(a.da, 0)) FROM TblQaid a JOIN TblQaidNo b ON a.QaidID = b.QaidID  " &
                  " WHERE a.TreeID IN (SELECT TreeID FROM ViewTree WHERE ISNULL(TreeID_3, TreeID) = g.TreeID_3) " &
                  "AND ISNULL(a.DocumentWait, 0) <> 1 AND ISNULL(a.Del, 0) <> 1 " & balancePredicate & ") AS TreeMelsavel " &
                  "FROM (SELECT ISNULL(c.TreeID_3, c.TreeID) AS TreeID_3, ISNULL(c.TreeName_3, c.TreeName) AS TreeName_3 " &
                  "FROM ViewTree c WHERE c.TreeType = N'ميزانية' " & excludeOpening & " AND c.TreeID <> @balance_makhzon_first_id) g " &
                  "GROUP BY g.TreeID_3, g.TreeName_3"
        ' Bound regardless of configuration, because the clause that uses it is always part of the
        ' SQL.
        params.Add(New SqlParameter("@balance_makhzon_first_id", SqlDbType.Int) With {.Value = makhzonFirstId})

        Dim result = ReadFinalTable(sql, params, logContext)
        For Each row As DataRow In result.Rows
            Dim melsavel = SafeDecimal(row, "TreeMelsavel")
            If melsavel = 0D Then Continue For

            If melsavel < 0D Then
                Dim value = Math.Abs(melsavel)
                creditTotal += value
                dt.Rows.Add(SafeString(row, "TreeID_3"), "", "", FormatMoney(value), SafeString(row, "TreeName_3"))
            Else
                Dim value = Math.Abs(melsavel)
                debitTotal += value
                dt.Rows.Add(SafeString(row, "TreeID_3"), FormatMoney(value), SafeString(row, "TreeName_3"), "", "")
            End If
        Next

        ' Closing stock goes on the debit side here, the opposite side from trading.
        If treeJardType = 0 Then
            dt.Rows.Add("999999999", FormatMoney(inventoryLast), "مخزون أخر المدة", "", "")
            debitTotal += inventoryLast
        End If

        ' When WIP is available, the WIP account's balance, cumulative to the end date, is added
        ' as a debit row even when zero.
        If IsWipReportAvailable() Then
            Dim wipTreeId = ReadTreeInt("TreeID_TahtAltashgelCost")
            Dim wipPredicate = BuildJournalPeriodPredicate("a", draft, True)
            Dim wipLastAmount = ExecuteDecimal("SELECT SUM(ISNULL(b.ma, 0) - ISNULL(b.da, 0)) AS Amount FROM TblQaidNo a JOIN TblQaid b ON a.QaidID = b.QaidID " &
                                               "WHERE ISNULL(b.Del, 0) <> 1 AND b.TreeID = @tree_id AND ISNULL(b.DocumentWait, 0) <> 1 " & wipPredicate,
                                               AddTreeIdParam(BuildDateCostParams(draft, False, True), wipTreeId), logContext)
            dt.Rows.Add(wipTreeId.ToString(CultureInfo.InvariantCulture), FormatMoney(wipLastAmount), "إنتاج تحت التشغيل أخر المدة", "", "")
            debitTotal += wipLastAmount
        End If

        ' Same sort rule as trading, with debit rows first. The balancing row is added after
        ' sorting.
        SortFinalTable(dt, "MezaniaDa ASC, MezaniaMa ASC")
        ' net is credits minus debits. A positive value becomes a debit row under the net-loss
        ' label. Zero or a negative value becomes a credit row of its absolute value under the
        ' profit label. For example, credits of 900 and debits of 1,000 give -100, a credit row of
        ' 100, and both totals become 1,000.
        Dim net = creditTotal - debitTotal
        If net > 0D Then
            dt.Rows.Add("0", FormatMoney(net), "صافي الخسارة", "", "")
            debitTotal += net
        Else
            dt.Rows.Add("0", "", "", FormatMoney(Math.Abs(net)), "صافي أرباح العام")
            creditTotal += Math.Abs(net)
        End If

        LogTotalsBalanced("balance_sheet", debitTotal, creditTotal, logContext)
    End Sub

    ''' <summary>
    ''' Reads lines on the TreeID_TahtAltashgelCost account grouped by GarmetraAmalHarakaType, each
    ''' group netted under the period predicate. NULL types count as -1 and are excluded by the
    ''' &gt;= 0 test. When the account is not configured, the method returns with an empty table and
    ''' zero totals.
    ''' </summary>
    Private Shared Sub BuildWipTable(dt As DataTable,
                                     draft As SilaFinalReportDraft,
                                     periodPredicate As String,
                                     ByRef debitTotal As Decimal,
                                     ByRef creditTotal As Decimal,
                                     logContext As SilaAiLogContext)
        debitTotal = 0D
        creditTotal = 0D

        Dim wipTreeId = ReadTreeInt("TreeID_TahtAltashgelCost")
        If wipTreeId <= 0 Then
            Return
        End If

        Dim params = BuildDateCostParams(draft, True, True)

        Dim result = ReadFinalTable("SELECT @tree_id AS TreeID, N'' AS TreeName, b.GarmetraAmalHarakaType, SUM(ISNULL(b.ma, 0) - ISNULL(b.da, 0)) AS TreeMelsavel " &
                                    "FROM TblQaidNo a " &
                                    "JOIN TblQaid b ON a.QaidID = b.QaidID " &
                                    "WHERE ISNULL(b.Del, 0) <> 1 AND b.TreeID = @tree_id AND ISNULL(b.DocumentWait, 0) <> 1 " &
                                    "AND ISNULL(b.GarmetraAmalHarakaType, -1) >= 0 " & periodPredicate & " " &
                                    "GROUP BY b.GarmetraAmalHarakaType",
                                    AddTreeIdParam(params, wipTreeId), logContext)

        ' With a start date, the balance before it is added as movement type 3 when non-zero. A
        ' captured read also applies its dimensions to this sum and drops IsQaidLast entries.
        If IsValidDate(draft.FromDate) Then
            Dim openingBalance = ExecuteDecimal("SELECT SUM(ISNULL(b.ma, 0) - ISNULL(b.da, 0)) AS Amount FROM TblQaidNo a JOIN TblQaid b ON a.QaidID = b.QaidID " &
                                                "WHERE a.DocumentDate < @from_date AND ISNULL(b.Del, 0) <> 1 AND b.TreeID = @tree_id AND ISNULL(b.DocumentWait, 0) <> 1" &
                                                If(capturedFinal Is Nothing, "", CapturedDimensions("b", "b") & " AND ISNULL(a.IsQaidLast,0)<>1"),
                                                AddTreeIdParam(BuildDateCostParams(draft, True, False), wipTreeId), logContext)
            If openingBalance <> 0D Then
                result.Rows.Add(wipTreeId, "", 3, openingBalance)
            End If
        End If

        ' The closing balance is cumulative to the end date and is negated, so a positive balance
        ' lands on the credit side. Its row has type -1 with a non-empty name, and WipMovementName
        ' keeps that name.
        Dim lastBalance = ExecuteDecimal("SELECT SUM(ISNULL(b.ma, 0) - ISNULL(b.da, 0)) AS Amount FROM TblQaidNo a JOIN TblQaid b ON a.QaidID = b.QaidID " &
                                         "WHERE ISNULL(b.Del, 0) <> 1 AND b.TreeID = @tree_id AND ISNULL(b.DocumentWait, 0) <> 1 " & BuildJournalPeriodPredicate("a", draft, True),
                                         AddTreeIdParam(BuildDateCostParams(draft, True, True), wipTreeId), logContext)
        result.Rows.Add(wipTreeId, "إنتاج تحت التشغيل أخر المدة", -1, lastBalance * -1D)

        For Each row As DataRow In result.Rows
            Dim name = WipMovementName(SafeInt(row, "GarmetraAmalHarakaType"), SafeString(row, "TreeName"))
            Dim melsavel = SafeDecimal(row, "TreeMelsavel")
            If melsavel = 0D Then Continue For

            If melsavel < 0D Then
                Dim value = Math.Abs(melsavel)
                creditTotal += value
                dt.Rows.Add(SafeString(row, "TreeID"), "", "", FormatMoney(value), name)
            Else
                Dim value = Math.Abs(melsavel)
                debitTotal += value
                dt.Rows.Add(SafeString(row, "TreeID"), FormatMoney(value), name, "", "")
            End If
        Next

        ' Completion cost is whatever balances the table, placed on the credit side. Types 0, 1
        ' and 3 netting 600, 300 and 100 give debits of 1,000, and a closing balance of 250
        ' becomes a credit of 250. Completion is then 750, and both totals are 1,000.
        Dim completionCost = debitTotal - creditTotal
        dt.Rows.Add(ReadTreeInt("TreeID_AltamCost").ToString(CultureInfo.InvariantCulture), "", "", FormatMoney(completionCost), "تكلفة الإنتاج التام خلال الفترة")
        creditTotal += completionCost
    End Sub

    ''' <summary>
    ''' Copies trading rows, then profit rows, skipping the 88888888 gross-income rows in both.
    ''' Gross income sits on the debit side of one table and the credit side of the other, so
    ''' dropping both leaves the combined totals balanced.
    ''' </summary>
    Private Shared Sub BuildIncomeSummaryTable(dt As DataTable,
                                               tradingDt As DataTable,
                                               profitDt As DataTable,
                                               ByRef debitTotal As Decimal,
                                               ByRef creditTotal As Decimal)
        debitTotal = 0D
        creditTotal = 0D

        CopyRowsForIncomeSummary(dt, tradingDt, debitTotal, creditTotal)
        CopyRowsForIncomeSummary(dt, profitDt, debitTotal, creditTotal)
    End Sub

    ''' <summary>
    ''' Copies by column position, up to the smaller column count, as invariant strings, because the
    ''' tables use different column-name prefixes. Totals are re-read from the formatted amount text
    ''' in columns 1 and 3 through ParseMoney, which removes the grouping separators FormatMoney
    ''' inserts.
    ''' </summary>
    Private Shared Sub CopyRowsForIncomeSummary(target As DataTable,
                                                source As DataTable,
                                                ByRef debitTotal As Decimal,
                                                ByRef creditTotal As Decimal)
        If source Is Nothing Then Return

        For Each row As DataRow In source.Rows
            If Convert.ToString(row(0), CultureInfo.InvariantCulture) = "88888888" Then Continue For

            Dim newRow = target.NewRow()
            For i As Integer = 0 To Math.Min(target.Columns.Count, source.Columns.Count) - 1
                newRow(i) = Convert.ToString(row(i), CultureInfo.InvariantCulture)
            Next
            target.Rows.Add(newRow)
            debitTotal += ParseMoney(Convert.ToString(newRow(1), CultureInfo.InvariantCulture))
            creditTotal += ParseMoney(Convert.ToString(newRow(3), CultureInfo.InvariantCulture))
        Next
    End Sub

    Private Shared Sub LogTotalsBalanced(reportType As String,
                                         debitTotal As Decimal,
                                         creditTotal As Decimal,
                                         logContext As SilaAiLogContext)
        Dim diff = Math.Round(debitTotal - creditTotal, 3, MidpointRounding.AwayFromZero)
    End Sub

    ''' <summary>
    ''' Five string columns: id, debit amount, debit label, credit amount and credit label. Amounts
    ''' are stored as formatted text. The positional Rows.Add calls and ExactFinalTable (columns 1
    ''' and 3) depend on this order.
    ''' </summary>
    Private Shared Function CreateFinalTable(tableName As String, prefix As String) As DataTable
        Dim dt = New DataTable(tableName)
        dt.Columns.Add(prefix & "TreeID", GetType(String))
        dt.Columns.Add(prefix & "Ma", GetType(String))
        dt.Columns.Add(prefix & "MaAlbayan", GetType(String))
        dt.Columns.Add(prefix & "Da", GetType(String))
        dt.Columns.Add(prefix & "DaAlbayan", GetType(String))
        Return dt
    End Function


    ''' <summary>
    ''' Maps the four visible columns by prefix, leaving out the id column, and copies rows in table
    ''' order. A placeholder row replaces an empty table. A totals row from SelectTotals is appended
    ''' last; it uses the builders' running sums, not a fresh sum of the rows.
    ''' </summary>
    Private Shared Function BuildPdfReport(draft As SilaFinalReportDraft, dt As DataTable, tables As SilaFinalReportTables, logContext As SilaAiLogContext) As SilaGenericTableReport
        Dim prefix = ColumnPrefixForReport(draft.ReportType)
        Dim title = BuildReportTitle(draft)

        Dim report = New SilaGenericTableReport With {
            .Title = title,
            .Subtitle = "",
            .Caption = GetReportArabicName(draft.ReportType),
            .FileName = BuildFileName(draft.ReportType),
            .SourceRowCount = If(dt Is Nothing, 0, dt.Rows.Count),
            .FooterTitle = "",
            .SuppressFooter = True,
            .EmphasizeLastRow = True,
            .UseGrayHeader = True
        }
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = prefix & "Ma", .Caption = "الـقـيـمـة - مـدين", .Alignment = "right", .Width = 140})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = prefix & "MaAlbayan", .Caption = "الـبـيـان - مـدين", .Alignment = "right", .Width = 310})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = prefix & "Da", .Caption = "الـقـيـمـة - دائـن", .Alignment = "right", .Width = 140})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = prefix & "DaAlbayan", .Caption = "الـبـيـان - دائـن", .Alignment = "right", .Width = 310})

        If dt IsNot Nothing Then
            For Each row As DataRow In dt.Rows
                report.Rows.Add(New SilaGenericTableRow With {
                    .Cells = New List(Of String) From {
                        SafeString(row, prefix & "Ma"),
                        SafeString(row, prefix & "MaAlbayan"),
                        SafeString(row, prefix & "Da"),
                        SafeString(row, prefix & "DaAlbayan")
                    }
                })
            Next
        End If

        If report.Rows.Count = 0 Then
            report.Rows.Add(New SilaGenericTableRow With {
                .Cells = New List(Of String) From {"", "لا توجد بيانات مطابقة", "", ""}
            })
        End If

        Dim totals = SelectTotals(tables, draft.ReportType)
        report.Rows.Add(New SilaGenericTableRow With {
            .Cells = New List(Of String) From {
                FormatMoney(totals.Item1),
                "المجموع",
                FormatMoney(totals.Item2),
                "المجموع"
            }
        })

        Return report
    End Function

    ''' <summary>
    ''' Keys are the table names given in BuildTables. DataTableCollection's string indexer returns
    ''' Nothing for an absent name, which is the case for TashgeelDt when WIP is unavailable.
    ''' </summary>
    Private Shared Function SelectReportTable(tables As SilaFinalReportTables, reportType As String) As DataTable
        If tables Is Nothing OrElse tables.Tables Is Nothing Then Return Nothing

        Select Case reportType
            Case "final_trading_account"
                Return tables.Tables.Tables("MotajaraDt")
            Case "final_profit_loss"
                Return tables.Tables.Tables("ArbahDt")
            Case "final_balance_sheet"
                Return tables.Tables.Tables("MezaniaDt")
            Case "final_income_summary"
                Return tables.Tables.Tables("AldakhlDt")
            Case "final_wip_production"
                Return tables.Tables.Tables("TashgeelDt")
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Returns the pair as (debit, credit). Unknown types and a missing tables object give zeros.
    ''' </summary>
    Private Shared Function SelectTotals(tables As SilaFinalReportTables, reportType As String) As Tuple(Of Decimal, Decimal)
        If tables Is Nothing Then Return Tuple.Create(0D, 0D)

        Select Case reportType
            Case "final_trading_account"
                Return Tuple.Create(tables.TradingTotalDebit, tables.TradingTotalCredit)
            Case "final_profit_loss"
                Return Tuple.Create(tables.ProfitLossTotalDebit, tables.ProfitLossTotalCredit)
            Case "final_balance_sheet"
                Return Tuple.Create(tables.BalanceTotalDebit, tables.BalanceTotalCredit)
            Case "final_income_summary"
                Return Tuple.Create(tables.IncomeSummaryTotalDebit, tables.IncomeSummaryTotalCredit)
            Case "final_wip_production"
                Return Tuple.Create(tables.WipTotalDebit, tables.WipTotalCredit)
            Case Else
                Return Tuple.Create(0D, 0D)
        End Select
    End Function

    ''' <summary>
    ''' Starts with the company title from TblInfo (a lookup error gives empty text), a blank line
    ''' and the report heading. A balance sheet is dated as at the end date, or today when there is
    ''' none. Other types show a range only when both dates are valid. A cost center adds a line
    ''' with its name, or its id when the name is blank.
    ''' </summary>
    Private Shared Function BuildReportTitle(draft As SilaFinalReportDraft) As String
        Dim companyTitle = LookupScalarText("SELECT TOP 1 Titel FROM TblInfo", "Titel")
        Dim reportHeader = ""
        Select Case draft.ReportType
            Case "final_trading_account"
                reportHeader = "حساب المتاجرة عن الفترة"
            Case "final_profit_loss"
                reportHeader = "حساب الأرباح والخسائر عن الفترة"
            Case "final_balance_sheet"
                reportHeader = "الـمـيزانيــة العمومية"
            Case "final_income_summary"
                reportHeader = "حساب ملخص الدخل عن الفترة"
            Case "final_wip_production"
                reportHeader = "حساب التشغيل عن الفترة"
            Case Else
                reportHeader = GetReportArabicName(draft.ReportType)
        End Select

        Dim result = If(companyTitle, "").Trim()
        If result <> "" Then result &= vbCrLf & vbCrLf
        result &= reportHeader

        If draft.ReportType = "final_balance_sheet" Then
            result &= " في تاريخ: " & If(IsValidDate(draft.ToDate), draft.ToDate, Date.Today.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
        ElseIf IsValidDate(draft.FromDate) AndAlso IsValidDate(draft.ToDate) Then
            result &= " من تاريخ: " & draft.FromDate & " إلى تاريخ: " & draft.ToDate
        End If

        If draft.CostCenterId > 0 Then
            result &= vbCrLf & vbCrLf & "مركز التكلفة: " & If(String.IsNullOrWhiteSpace(draft.CostCenterName), draft.CostCenterId.ToString(CultureInfo.InvariantCulture), draft.CostCenterName)
        End If

        Return result
    End Function

    ''' <summary>
    ''' TreeType 1 selects a fixed set of configured accounts. Unset ids (0) are dropped, and if
    ''' none remain the clause is 1 = 0, so the query returns no accounts. The ids are integers
    ''' formatted invariantly before being joined into the IN list.
    ''' </summary>
    Private Shared Function BuildTradingWhere(treeType As Integer,
                                              treeJardType As Integer,
                                              hasFilter As Boolean,
                                              makhzonFirstId As Integer) As String
        Dim primaryFilter = ""
        If treeType = 1 Then
            Dim ids As New List(Of Integer) From {
                ReadTreeInt("TreeID_TotalPay"),
                ReadTreeInt("TreeID_MardodPay"),
                ReadTreeInt("TreeID_TotalShra"),
                ReadTreeInt("TreeID_MardodShra"),
                ReadTreeInt("TreeID_AlKhasmAlMasmoh"),
                ReadTreeInt("TreeID_AlKhasmAlMoktasab")
            }
            Dim values As New List(Of String)
            For Each id In ids
                If id > 0 Then values.Add(id.ToString(CultureInfo.InvariantCulture))
            Next
            primaryFilter = If(values.Count = 0, "1 = 0", "c.TreeID IN (" & String.Join(",", values.ToArray()) & ")")
        Else
            primaryFilter = "c.TreeType = N'متاجرة'"
        End If

        ' Unfiltered installations that are not TreeType 1, with TreeJardType 0, also include
        ' accounts whose TreeID_4 equals the opening-stock account. Opening stock then comes from
        ' the ledger instead of from an added row.
        If treeType <> 1 AndAlso treeJardType = 0 AndAlso Not hasFilter AndAlso makhzonFirstId > 0 Then
            Return "(" & primaryFilter & " OR c.TreeID_4 = " & makhzonFirstId.ToString(CultureInfo.InvariantCulture) & ")"
        End If

        Return primaryFilter
    End Function

    ''' <summary>
    ''' Returns text appended after other conditions, so it starts with " AND " or is empty.
    ''' aliasQaidNo names the journal header, the table holding DocumentDate, and the cost-center
    ''' clause goes on the other alias, the lines. Balance mode filters by end date only. Period
    ''' mode needs both dates and uses BETWEEN, which includes both ends. A captured read hands off
    ''' to CapturedJournalPredicate.
    ''' </summary>
    Private Shared Function BuildJournalPeriodPredicate(aliasQaidNo As String,
                                                        draft As SilaFinalReportDraft,
                                                        balanceMode As Boolean) As String
        If capturedFinal IsNot Nothing Then Return CapturedJournalPredicate(aliasQaidNo, balanceMode)

        Dim [alias] = If(aliasQaidNo, "b").Trim()
        Dim result = ""

        If draft IsNot Nothing AndAlso draft.CostCenterId > 0 Then
            result &= " AND " & If([alias] = "a", "b", "a") & ".TreeCostID = @tree_cost_id"
        End If

        If draft IsNot Nothing Then
            If balanceMode Then
                If IsValidDate(draft.ToDate) Then
                    result &= " AND " & [alias] & ".DocumentDate <= @to_date"
                End If
            ElseIf IsValidDate(draft.FromDate) AndAlso IsValidDate(draft.ToDate) Then
                result &= " AND " & [alias] & ".DocumentDate BETWEEN @from_date AND @to_date"
            End If
        End If

        Return result
    End Function

    Private Shared Function BuildInvoiceToDatePredicate(draft As SilaFinalReportDraft) As String
        If capturedFinal IsNot Nothing Then
            Return If(capturedFinal.ToDate.HasValue, " AND b.DocumentDate < DATEADD(day,1,@nativeFinalTo) ", "")
        End If
        Return If(draft IsNot Nothing AndAlso IsValidDate(draft.ToDate), " AND b.DocumentDate <= @to_date ", "")
    End Function

    ''' <summary>
    ''' Cost-center filter on invoice lines (alias a). In a captured read it becomes the full
    ''' captured scope.
    ''' </summary>
    Private Shared Function BuildInventoryCostCenterPredicate(draft As SilaFinalReportDraft) As String
        If capturedFinal IsNot Nothing Then Return CapturedInventoryPredicate()
        Return If(draft IsNot Nothing AndAlso draft.CostCenterId > 0, " AND a.TreeCostID = @tree_cost_id ", "")
    End Function

    Private Shared Function BuildDateCostParams(draft As SilaFinalReportDraft, includeFrom As Boolean, includeTo As Boolean) As List(Of SqlParameter)
        Dim result As New List(Of SqlParameter)
        If draft Is Nothing Then Return result

        If draft.CostCenterId > 0 Then
            result.Add(New SqlParameter("@tree_cost_id", SqlDbType.Int) With {.Value = draft.CostCenterId})
        End If

        If includeFrom AndAlso IsValidDate(draft.FromDate) Then
            result.Add(New SqlParameter("@from_date", SqlDbType.Date) With {.Value = Date.ParseExact(draft.FromDate, "yyyy-MM-dd", CultureInfo.InvariantCulture)})
        End If

        If includeTo AndAlso IsValidDate(draft.ToDate) Then
            result.Add(New SqlParameter("@to_date", SqlDbType.Date) With {.Value = Date.ParseExact(draft.ToDate, "yyyy-MM-dd", CultureInfo.InvariantCulture)})
        End If

        Return result
    End Function

    Private Shared Function BuildCostCenterParams(draft As SilaFinalReportDraft) As List(Of SqlParameter)
        Dim result As New List(Of SqlParameter)
        If draft IsNot Nothing AndAlso draft.CostCenterId > 0 Then
            result.Add(New SqlParameter("@tree_cost_id", SqlDbType.Int) With {.Value = draft.CostCenterId})
        End If
        If draft IsNot Nothing AndAlso IsValidDate(draft.ToDate) Then
            result.Add(New SqlParameter("@to_date", SqlDbType.Date) With {.Value = Date.ParseExact(draft.ToDate, "yyyy-MM-dd", CultureInfo.InvariantCulture)})
        End If
        Return result
    End Function

    Private Shared Function AddTreeIdParam(parameters As List(Of SqlParameter), treeId As Integer) As List(Of SqlParameter)
        Dim result As New List(Of SqlParameter)
        If parameters IsNot Nothing Then
            For Each item In parameters
                If item IsNot Nothing Then
                    result.Add(New SqlParameter(item.ParameterName, item.SqlDbType) With {.Value = item.Value})
                End If
            Next
        End If

        result.Add(New SqlParameter("@tree_id", SqlDbType.Int) With {.Value = treeId})
        Return result
    End Function

    ''' <summary>
    ''' Reads the first column of the first row through SafeDecimal. No rows, no columns or a NULL
    ''' SUM all give 0.
    ''' </summary>
    Private Shared Function ExecuteDecimal(sql As String,
                                           parameters As IEnumerable(Of SqlParameter),
                                           logContext As SilaAiLogContext) As Decimal
        Dim dt = ReadFinalTable(sql, parameters, logContext)
        If dt Is Nothing OrElse dt.Rows.Count = 0 OrElse dt.Columns.Count = 0 Then Return 0D
        Return SafeDecimal(dt.Rows(0), dt.Columns(0).ColumnName)
    End Function

    ''' <summary>
    ''' DemandWritesAllowed is called before a connection is opened. Each call uses one connection
    ''' and one command with a 60-second timeout. The multi-statement SQL from
    ''' RefreshAccountBalances runs as a single batch.
    ''' </summary>
    Private Shared Sub ExecuteNonQuery(sql As String,
                                       parameters As IEnumerable(Of SqlParameter),
                                       logContext As SilaAiLogContext)
        SilaCapturedFinancialRead.DemandWritesAllowed()

        Dim connectionString = SilaSqlExecutor.GetConnectionString()
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand(sql, cn)
                cmd.CommandTimeout = 60
                If parameters IsNot Nothing Then
                    For Each p In parameters
                        If p IsNot Nothing Then cmd.Parameters.Add(p)
                    Next
                End If
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Date expressions are stripped first, so a trailing date is not read as part of the name. The
    ''' capture is everything after the cost-center phrase up to the end of the text. Report-type
    ''' phrases inside it are blanked, runs of spaces collapsed, and outer colons, hyphens and
    ''' commas (Latin and Arabic) trimmed. Returns empty when the phrase is absent.
    ''' </summary>
    Private Shared Function ExtractCostCenterText(text As String) As String
        Dim textWithoutDates = SilaDateRangeResolver.StripDateExpressions(If(text, ""))
        Dim match = Regex.Match(textWithoutDates, "(?:مركز\s+تكلفة|لمركز\s+تكلفة)\s+(.+)$", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If Not match.Success Then Return ""

        Dim result = match.Groups(1).Value.Trim()
        Dim reportTermsPattern = "(حساب\s+المتاجرة|حساب\s+الأرباح\s+والخسائر|حساب\s+الارباح\s+والخسائر|الميزانية|ملخص\s+الدخل|حساب\s+التشغيل|إنتاج\s+تحت\s+التشغيل|انتاج\s+تحت\s+التشغيل)"
        result = Regex.Replace(result, reportTermsPattern, " ", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        result = Regex.Replace(result, "\s+", " ").Trim().Trim(":"c, "-"c, ","c, "،"c)
        Return result
    End Function

    ''' <summary>
    ''' Digits are converted to Western form first. A date after one of four "until/to" words is
    ''' captured in year-first or year-last form, with -, / or . as separators, all turned into /.
    ''' Formats are tried in listed order, so year-last dates read day-first: 3/4/yyyy is day 3,
    ''' month 4, while 4/25/yyyy fails the day-first formats and reads month-first. Output uses
    ''' yyyy-MM-dd, the form IsValidDate accepts, and unparsable text gives empty.
    ''' </summary>
    Private Shared Function ExtractUntilDate(text As String) As String
        Dim normalized = VelratoCanonicalTerms.NormalizeDigitsToWestern(If(text, ""))
        Dim pattern As String = "(?:حتى|لغاية|الى|إلى)\s+([0-9]{4}[-/\.][0-9]{1,2}[-/\.][0-9]{1,2}|[0-9]{1,2}[-/\.][0-9]{1,2}[-/\.][0-9]{4})"
        Dim match = Regex.Match(normalized, pattern, RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If Not match.Success Then Return ""

        Dim raw = match.Groups(1).Value.Replace("."c, "/"c).Replace("-"c, "/"c)
        Dim parsed As Date
        Dim formats = New String() {"yyyy/M/d", "yyyy/MM/dd", "d/M/yyyy", "dd/MM/yyyy", "M/d/yyyy", "MM/dd/yyyy"}
        If Date.TryParseExact(raw, formats, CultureInfo.InvariantCulture, DateTimeStyles.None, parsed) Then
            Return parsed.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Inverse of the option ids used in BuildReportTypePicker.
    ''' </summary>
    Private Shared Function ReportTypeFromOption(entityId As Integer) As String
        Select Case entityId
            Case 1 : Return "final_trading_account"
            Case 2 : Return "final_profit_loss"
            Case 3 : Return "final_balance_sheet"
            Case 4 : Return "final_income_summary"
            Case 5 : Return "final_wip_production"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Input is trimmed and lowercased. Unknown or empty types get the generic label.
    ''' </summary>
    Private Shared Function GetReportArabicName(reportType As String) As String
        Select Case If(reportType, "").Trim().ToLowerInvariant()
            Case "final_trading_account" : Return "حساب المتاجرة"
            Case "final_profit_loss" : Return "حساب الأرباح والخسائر"
            Case "final_balance_sheet" : Return "الميزانية"
            Case "final_income_summary" : Return "ملخص الدخل"
            Case "final_wip_production" : Return "إنتاج تحت التشغيل"
            Case Else : Return "التقرير الختامي"
        End Select
    End Function

    ''' <summary>
    ''' These must match the prefixes passed to CreateFinalTable in BuildTables, because
    ''' BuildPdfReport reads columns by prefix plus suffix.
    ''' </summary>
    Private Shared Function ColumnPrefixForReport(reportType As String) As String
        Select Case If(reportType, "").Trim().ToLowerInvariant()
            Case "final_trading_account" : Return "Motajara"
            Case "final_profit_loss" : Return "Arbah"
            Case "final_balance_sheet" : Return "Mezania"
            Case "final_income_summary" : Return "Aldakhl"
            Case "final_wip_production" : Return "Tashgeel"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' final_profit_loss gives profit_loss_&lt;yyyyMMdd_HHmmss&gt;.pdf, using local time. A null
    ''' type gives report_&lt;timestamp&gt;.pdf, because "final_report" loses its "final_" part.
    ''' </summary>
    Private Shared Function BuildFileName(reportType As String) As String
        Return If(reportType, "final_report").Replace("final_", "") & "_" & DateTime.Now.ToString("yyyyMMdd_HHmmss", CultureInfo.InvariantCulture) & ".pdf"
    End Function

    ''' <summary>
    ''' WIP is offered only for SystemType 2 or 3. A missing setting reads as 0 and turns it off.
    ''' </summary>
    Private Shared Function IsWipReportAvailable() As Boolean
        Dim systemType = ReadProgInt("SystemType")
        Return systemType = 2 OrElse systemType = 3
    End Function

    ''' <summary>
    ''' Types 0 to 3 get fixed labels. Type -1 and any other type use the row's own name when it is
    ''' present.
    ''' </summary>
    Private Shared Function WipMovementName(movementType As Integer, fallback As String) As String
        Select Case movementType
            Case 0 : Return "مواد مباشرة"
            Case 1 : Return "عمل مباشر"
            Case 2 : Return "تكاليف صنع إضافية"
            Case 3 : Return "رصيد أول المدة"
            Case -1
                Return If(fallback <> "", fallback, "إنتاج تحت التشغيل أخر المدة")
            Case Else
                Return If(fallback <> "", fallback, "إنتاج تحت التشغيل")
        End Select
    End Function

    ''' <summary>
    ''' Shows "TreeNum - TreeName". When both are empty the trimmed text is just "-", which falls
    ''' back to the given text, as do an empty result and a non-positive id.
    ''' </summary>
    Private Shared Function LookupTreeName(treeId As Integer, fallback As String, logContext As SilaAiLogContext) As String
        If treeId <= 0 Then Return fallback

        Dim dt = ReadFinalTable("SELECT TOP 1 LTRIM(RTRIM(ISNULL(TreeNum, N'') + N' - ' + ISNULL(TreeName, N''))) AS TreeName FROM TblTree WHERE TreeID = @tree_id",
                                New SqlParameter() {New SqlParameter("@tree_id", SqlDbType.Int) With {.Value = treeId}},
                                logContext)
        If dt.Rows.Count = 0 Then Return fallback

        Dim name = SafeString(dt.Rows(0), "TreeName").Trim()
        Return If(name = "" OrElse name = "-", fallback, name)
    End Function

    ''' <summary>
    ''' Any error, including a missing table, gives an empty string.
    ''' </summary>
    Private Shared Function LookupScalarText(sql As String, columnName As String) As String
        Try
            Dim dt = ReadFinalTable(sql, New List(Of SqlParameter), Nothing)
            If dt.Rows.Count = 0 Then Return ""
            Return SafeString(dt.Rows(0), columnName)
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Captured reads use the settings row read at the start of the capture and throw if the column
    ''' is missing. Otherwise the in-memory ProgDr row is used. A missing row or column, a NULL or a
    ''' conversion error gives 0.
    ''' </summary>
    Private Shared Function ReadProgInt(columnName As String) As Integer
        If capturedFinal IsNot Nothing Then Return CapturedSetting(capturedFinal.ProgramRow, columnName)

        Try
            If TelvaBexModule.ProgDr IsNot Nothing AndAlso TelvaBexModule.ProgDr.Table IsNot Nothing AndAlso TelvaBexModule.ProgDr.Table.Columns.Contains(columnName) Then
                Return Convert.ToInt32(TelvaBexModule.ProgDr(columnName), CultureInfo.InvariantCulture)
            End If
        Catch
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Tries three sources in order: the captured TreeRow (which throws on a missing column), the
    ''' in-memory TreeDr row, then the newest TblTreeStatic row by IDNumber. The column name is put
    ''' into SQL only after HasDatabaseColumn reports it on that table. Every other failure ends in
    ''' 0, which callers treat as not configured.
    ''' </summary>
    Private Shared Function ReadTreeInt(columnName As String) As Integer
        If capturedFinal IsNot Nothing Then Return CapturedSetting(capturedFinal.TreeRow, columnName)

        Try
            If TelvaBexModule.TreeDr IsNot Nothing AndAlso TelvaBexModule.TreeDr.Table IsNot Nothing AndAlso TelvaBexModule.TreeDr.Table.Columns.Contains(columnName) Then
                Return Convert.ToInt32(TelvaBexModule.TreeDr(columnName), CultureInfo.InvariantCulture)
            End If
        Catch
        End Try

        Try
            If SilaRuntimeSchemaInspector.HasDatabaseColumn("TblTreeStatic", columnName) Then
                Dim dt = ReadFinalTable("SELECT TOP 1 " & columnName & " AS Value FROM TblTreeStatic ORDER BY IDNumber DESC", New List(Of SqlParameter), Nothing)
                If dt.Rows.Count > 0 Then Return SafeInt(dt.Rows(0), "Value")
            End If
        Catch
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' DefaultView.ToTable yields a sorted copy, and its rows are imported back in that order, so
    ''' callers keep the same DataTable object. Errors are ignored.
    ''' </summary>
    Private Shared Sub SortFinalTable(dt As DataTable, sortExpression As String)
        If dt Is Nothing OrElse dt.Rows.Count = 0 OrElse String.IsNullOrWhiteSpace(sortExpression) Then Return

        Try
            dt.DefaultView.Sort = sortExpression
            Dim sortedTable As DataTable = dt.DefaultView.ToTable()
            dt.Rows.Clear()
            For Each row As DataRow In sortedTable.Rows
                dt.ImportRow(row)
            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Ordinal, case-insensitive substring test. Blank candidates are skipped, and blank text gives
    ''' False.
    ''' </summary>
    Private Shared Function ContainsAny(text As String, values As IEnumerable(Of String)) As Boolean
        If String.IsNullOrWhiteSpace(text) OrElse values Is Nothing Then Return False
        For Each value In values
            If Not String.IsNullOrWhiteSpace(value) AndAlso text.IndexOf(value, StringComparison.OrdinalIgnoreCase) >= 0 Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Only exact yyyy-MM-dd after trimming counts, which is the form BuildDraft, ExtractUntilDate
    ''' and ReadCapturedCore write.
    ''' </summary>
    Private Shared Function IsValidDate(value As String) As Boolean
        If String.IsNullOrWhiteSpace(value) Then Return False
        Dim parsed As Date
        Return Date.TryParseExact(value.Trim(), "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, parsed)
    End Function

    Private Shared Function SafeString(row As DataRow, columnName As String) As String
        If row Is Nothing OrElse String.IsNullOrWhiteSpace(columnName) OrElse Not row.Table.Columns.Contains(columnName) OrElse row(columnName) Is DBNull.Value Then
            Return ""
        End If
        Return Convert.ToString(row(columnName), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Goes through SafeDecimal, so missing, NULL or unparsable values become 0 and text like
    ''' "12.000" converts. Convert.ToInt32 on a Decimal rounds half to even.
    ''' </summary>
    Private Shared Function SafeInt(row As DataRow, columnName As String) As Integer
        Return Convert.ToInt32(CObj(SafeDecimal(row, columnName)), CultureInfo.InvariantCulture)
    End Function

    Private Shared Function SafeDecimal(row As DataRow, columnName As String) As Decimal
        If row Is Nothing OrElse String.IsNullOrWhiteSpace(columnName) OrElse Not row.Table.Columns.Contains(columnName) OrElse row(columnName) Is DBNull.Value Then
            Return 0D
        End If
        Return ParseMoney(Convert.ToString(row(columnName), CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' Converts digits to Western form, then removes Arabic and Latin grouping separators, so
    ''' "1,234.500" parses as 1234.5. Tries the invariant culture before the current culture, and
    ''' anything else gives 0.
    ''' </summary>
    Private Shared Function ParseMoney(value As String) As Decimal
        Dim normalized = VelratoCanonicalTerms.NormalizeDigitsToWestern(If(value, "")).Trim()
        If normalized = "" Then Return 0D

        normalized = normalized.Replace("٬", "").Replace(",", "")

        Dim parsed As Decimal
        If Decimal.TryParse(normalized, NumberStyles.Any, CultureInfo.InvariantCulture, parsed) Then Return parsed
        If Decimal.TryParse(normalized, NumberStyles.Any, CultureInfo.CurrentCulture, parsed) Then Return parsed
        Return 0D
    End Function

    ''' <summary>
    ''' Captured reads keep the exact value with G29 and no grouping, so ExactFinalTable and the
    ''' reformatting loop in ReadCapturedCore can parse it back invariantly. Otherwise the value
    ''' gets three decimals with grouping, so 1234.5 becomes 1,234.500.
    ''' </summary>
    Private Shared Function FormatMoney(value As Decimal) As String
        If capturedFinal IsNot Nothing Then
            Return value.ToString("G29", CultureInfo.InvariantCulture)
        End If
        If value = 0D Then Return "0.000"
        Return value.ToString("N3", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Line breaks become spaces. With maxLength 180, a longer text keeps its first 179 characters,
    ''' with trailing spaces trimmed, plus an ellipsis, 180 characters in all.
    ''' </summary>
    Private Shared Function Shorten(value As String, maxLength As Integer) As String
        Dim text = If(value, "").Replace(vbCr, " ").Replace(vbLf, " ").Trim()
        If text.Length <= maxLength Then Return text
        Return text.Substring(0, Math.Max(1, maxLength - 1)).TrimEnd() & "…"
    End Function

    ''' <summary>
    ''' Fixed-period read: the signature requires both dates, and a new captured read is opened.
    ''' </summary>
    Friend Shared Function ReadCaptured(context As VelratoReportStudioContext, reportType As String, fromDate As Date, toDate As Date, cost As Long, project As Long, branchID As Long, logContext As SilaAiLogContext) As VelratoNativeFinalReportResult
        Return ReadCapturedCore(context, reportType, fromDate, toDate, cost, project, branchID, logContext, False)
    End Function

    ''' <summary>
    ''' Same as ReadCaptured, but for use inside a captured read already open for this context. That
    ''' read is reused instead of opening another, and its completion is left to the code that
    ''' opened it.
    ''' </summary>
    Friend Shared Function ReadCapturedWithinRun(context As VelratoReportStudioContext, reportType As String, fromDate As Date, toDate As Date, cost As Long, project As Long, branchID As Long, logContext As SilaAiLogContext) As VelratoNativeFinalReportResult
        If Not SilaCapturedFinancialRead.IsForContext(context) Then
            Throw New InvalidOperationException("لا توجد قراءة موحدة لهذا التقرير.")
        End If
        Return ReadCapturedCore(context, reportType, fromDate, toDate, cost, project, branchID, logContext, True)
    End Function

    ''' <summary>
    ''' Both dates empty reads the whole ledger. Exactly one date given is rejected before any other
    ''' check.
    ''' </summary>
    Friend Shared Function ReadCapturedSelection(context As VelratoReportStudioContext, reportType As String, fromDate As Date?, toDate As Date?, cost As Long, project As Long, branchID As Long, logContext As SilaAiLogContext) As VelratoNativeFinalReportResult
        If fromDate.HasValue <> toDate.HasValue Then
            Throw New ArgumentException("حدد تاريخ البداية والنهاية معاً، أو اتركهما لعرض كامل الحركة.")
        End If
        Return ReadCapturedCore(context, reportType, fromDate, toDate, cost, project, branchID, logContext, False)
    End Function

    ''' <summary>
    ''' Shared core of the captured reads. It validates input, applies the caller's authority and
    ''' dimension rules, captures the branch scope, then runs the chat builders with capturedFinal
    ''' set. The PDF cells are reformatted with the captured number format, and a typed copy of the
    ''' table is returned.
    ''' </summary>
    Private Shared Function ReadCapturedCore(context As VelratoReportStudioContext, reportType As String, fromDate As Date?, toDate As Date?, cost As Long, project As Long, branchID As Long, logContext As SilaAiLogContext, reuseRead As Boolean) As VelratoNativeFinalReportResult
        If capturedFinal IsNot Nothing Then Throw New InvalidOperationException("A final report read is already active.")
        ' Rejects a start after the end, an end in year 9999 (the captured predicates add a day to
        ' it with DATEADD), negative ids, and a report type outside the five known ones.
        If fromDate.HasValue <> toDate.HasValue OrElse (fromDate.HasValue AndAlso (fromDate.Value.Date > toDate.Value.Date OrElse toDate.Value.Year = 9999)) OrElse cost < 0 OrElse project < 0 OrElse branchID < 0 Then
            Throw New ArgumentException("فترة أو نطاق التقرير غير صالح.")
        End If
        If Not (New String() {"final_trading_account", "final_profit_loss", "final_balance_sheet", "final_income_summary", "final_wip_production"}).Contains(reportType) Then
            Throw New ArgumentException("نوع التقرير غير معروف.")
        End If

        Dim result As VelratoNativeFinalReportResult
        ' Everything up to the End Using runs under the caller's actor. Authority is checked on
        ' entry and again after the actor scope closes.
        Using SilaReportStudioService.EnterActor(context)
            SilaReportStudioService.DemandCurrentAuthority(context)
            If Not context.ReportAllowed("BarFinalReport") OrElse Not VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts() Then
                Throw New UnauthorizedAccessException("لا توجد صلاحية الحسابات الختامية والمبالغ.")
            End If
            ' A user locked to a cost center is always read under it. A different non-zero request
            ' is refused, and zero is replaced by the locked id. For other users, a cost center
            ' requires cost centers to be visible, and a project requires projects to be visible.
            If SilaReportDimensions.UserLockedToCostCenter() Then
                Dim locked = Convert.ToInt64(context.UserRow("TreeCostID"), CultureInfo.InvariantCulture)
                If cost <> 0 AndAlso cost <> locked Then Throw New UnauthorizedAccessException("مركز التكلفة مقيد ببطاقة المستخدم.")
                cost = locked
            ElseIf cost > 0 AndAlso Not SilaReportDimensions.CostCentersVisible() Then
                Throw New UnauthorizedAccessException("مراكز التكلفة غير متاحة.")
            End If
            If project > 0 AndAlso Not SilaReportDimensions.ProjectsVisible() Then Throw New UnauthorizedAccessException("المشاريع غير متاحة.")
            SilaReportStudioDimensionValidation.Demand(context, If(cost <= 0, CType(Nothing, Long?), cost), If(project <= 0, CType(Nothing, Long?), project))
            ' A zero branch becomes the work branch for users who cannot see all branches. For the
            ' rest it goes to CaptureScope as zero.
            If branchID = 0 AndAlso Not context.SeeAllBranches Then branchID = context.WorkBranch
            Dim scope = SilaFinancialStatementsScopedRead.CaptureScope(context.Source, branchID)
            If scope.Denied Then Throw New UnauthorizedAccessException(scope.UnavailableReason)
            If scope.UnavailableReason <> "" Then Throw New InvalidOperationException(scope.UnavailableReason)
            Dim numberFormat = VelratoNumberFormat.Capture(context.Source)

            ' A new captured read begins only when one is not being reused. Using on Nothing is
            ' allowed in VB and disposes nothing.
            Using captureRead = If(reuseRead, Nothing, SilaCapturedFinancialRead.Begin(context))
                Dim state As New CapturedFinalState With {.Context = context, .Branch = scope, .Cost = cost, .Project = project, .FromDate = If(Not fromDate.HasValue, CType(Nothing, Date?), fromDate.Value.Date), .ToDate = If(Not toDate.HasValue, CType(Nothing, Date?), toDate.Value.Date)}
                ' From this assignment until the Finally clears it, every helper takes its
                ' captured path.
                capturedFinal = state
                Try
                    Dim programRows = ReadFinalTable("SELECT TOP(1) * FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber", Nothing, logContext)
                    Dim treeRows = ReadFinalTable("SELECT * FROM dbo.TblTreeStatic", Nothing, logContext)
                    ' Exactly one row from each settings table is required. The rows are kept for
                    ' ReadProgInt and ReadTreeInt, which throw if called before these two
                    ' assignments.
                    If programRows.Rows.Count <> 1 OrElse treeRows.Rows.Count <> 1 Then Throw New InvalidOperationException("إعدادات الحسابات الأصلية مفقودة أو غير محددة بشكل وحيد.")
                    state.ProgramRow = programRows.Rows(0)
                    state.TreeRow = treeRows.Rows(0)
                    ' Runs before any figure is computed, so an unmatched journal line stops the
                    ' read with no partial numbers.
                    DemandCompleteFinalLedger()
                    ' The draft reuses the chat builders. UntilOnly is set for a branch or project
                    ' scope, so hasFilter is true and the filtered inventory branch and the
                    ' opening-stock row apply.
                    Dim draft As New SilaFinalReportDraft With {.ReportType = reportType, .FromDate = If(state.FromDate.HasValue, state.FromDate.Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture), ""), .ToDate = If(state.ToDate.HasValue, state.ToDate.Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture), ""), .CostCenterId = CInt(cost), .UntilOnly = branchID > 0 OrElse project > 0}
                    If reportType = "final_wip_production" AndAlso Not IsWipReportAvailable() Then Throw New InvalidOperationException("الإنتاج تحت التشغيل غير مفعل في إعدادات النظام.")
                    ' @nativeFinalCost is not passed here. ReadFinalTable adds it because the SQL
                    ' mentions it, and the project name query below works the same way.
                    If cost > 0 Then draft.CostCenterName = Convert.ToString(ReadFinalTable("SELECT TreeCostName FROM dbo.TblTreeCost WHERE TreeCostID=@nativeFinalCost", Nothing, logContext).Rows(0)(0), CultureInfo.InvariantCulture)
                    Dim tables = BuildTables(draft, logContext)
                    Dim source = SelectReportTable(tables, reportType)
                    If source Is Nothing Then Throw New InvalidOperationException("مصدر التقرير غير متاح.")
                    Dim title = scope.Label
                    If cost > 0 Then title &= " — مركز التكلفة: " & draft.CostCenterName
                    If project > 0 Then title &= " — المشروع: " & Convert.ToString(ReadFinalTable("SELECT ProjectName FROM dbo.TblProject WHERE ProjectID=@nativeFinalProject", Nothing, logContext).Rows(0)(0), CultureInfo.InvariantCulture)
                    Dim report = BuildPdfReport(draft, source, tables, logContext)
                    report.Title &= vbCrLf & title & vbCrLf & "القيم بعملة الشركة الأساسية"
                    ' Amount cells 0 and 2 of every report row, the totals row included, are
                    ' reformatted through the captured number format, falling back to three
                    ' decimals. Cells that do not parse, such as empty ones, are left as they are.
                    For Each ledgerRow In report.Rows
                        For Each index In {0, 2}
                            Dim amount As Decimal
                            If Decimal.TryParse(ledgerRow.Cells(index), NumberStyles.Number Or NumberStyles.AllowExponent, CultureInfo.InvariantCulture, amount) Then
                                Dim formatted As String = Nothing
                                If numberFormat IsNot Nothing AndAlso numberFormat.TryFormatValue(VelratoNumberKind.Amount, amount, formatted) Then
                                    ledgerRow.Cells(index) = formatted
                                Else
                                    ledgerRow.Cells(index) = amount.ToString("N3", CultureInfo.InvariantCulture)
                                End If
                            End If
                        Next
                    Next
                    ' Table is a typed copy of the source with decimal amounts. HasOpeningStockRow
                    ' repeats the period-or-filter test that BuildTradingTable uses before adding
                    ' the opening-stock row.
                    result = New VelratoNativeFinalReportResult With {
                        .Table = ExactFinalTable(source),
                        .Report = report,
                        .ScopeLabel = title,
                        .GrossIncome = tables.GrossIncome,
                        .NetIncome = tables.NetIncome,
                        .OpeningStockAccountID = ReadTreeInt("TreeID_MakhzonFirst"),
                        .HasOpeningStockRow = state.FromDate.HasValue OrElse cost > 0 OrElse draft.UntilOnly
                    }
                    ' Only a read opened here is completed here. If an exception leaves the block
                    ' first, CompleteRead is not reached.
                    If captureRead IsNot Nothing Then captureRead.CompleteRead()
                Finally
                    capturedFinal = Nothing
                End Try
            End Using
        End Using
        SilaReportStudioService.DemandCurrentAuthority(context)
        Return result
    End Function

    ''' <summary>
    ''' Columns 1 and 3, the debit and credit amounts, become Decimal. They are parsed invariantly
    ''' from the G29 text FormatMoney writes in captured mode, and empty amounts become DBNull.
    ''' Other columns stay strings.
    ''' </summary>
    Private Shared Function ExactFinalTable(source As DataTable) As DataTable
        Dim exact As New DataTable(source.TableName)
        For i As Integer = 0 To source.Columns.Count - 1
            exact.Columns.Add(source.Columns(i).ColumnName, If(i = 1 OrElse i = 3, GetType(Decimal), GetType(String)))
        Next
        For Each row As DataRow In source.Rows
            Dim values(source.Columns.Count - 1) As Object
            For i As Integer = 0 To source.Columns.Count - 1
                Dim text = Convert.ToString(row(i), CultureInfo.InvariantCulture)
                If i = 1 OrElse i = 3 Then
                    values(i) = If(text = "", DBNull.Value, CObj(Decimal.Parse(text, NumberStyles.Number Or NumberStyles.AllowExponent, CultureInfo.InvariantCulture)))
                Else
                    values(i) = text
                End If
            Next
            exact.Rows.Add(values)
        Next
        Return exact
    End Function

    ''' <summary>
    ''' Strict counterpart of the fallback lookups: a missing column throws with the field name, and
    ''' NULL counts as 0.
    ''' </summary>
    Private Shared Function CapturedSetting(row As DataRow, name As String) As Integer
        If row Is Nothing OrElse Not row.Table.Columns.Contains(name) Then
            Throw New InvalidOperationException("حقل إعداد الحسابات غير متاح: " & name)
        End If
        Return If(Convert.IsDBNull(row(name)), 0, Convert.ToInt32(row(name), CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' Builds the branch filter on branchAlias.BranchID through the captured scope, then adds cost
    ''' center and project on the line alias when set. The parameters BuildFilter returns are
    ''' dropped here. ReadFinalTable calls BuildFilter again with the same parameter name and binds
    ''' those the SQL mentions.
    ''' </summary>
    Private Shared Function CapturedDimensions(lineAlias As String, branchAlias As String) As String
        With capturedFinal
            Dim branchParameters As List(Of SqlParameter) = Nothing
            Dim result = .Branch.BuildFilter(branchAlias & ".BranchID", "@nativeFinalBranch", branchParameters)
            If .Cost > 0 Then result &= " AND " & lineAlias & ".TreeCostID=@nativeFinalCost"
            If .Project > 0 Then result &= " AND " & lineAlias & ".ProjectID=@nativeFinalProject"
            Return result
        End With
    End Function

    Private Shared Function CapturedJournalPredicate(headerAlias As String, balance As Boolean) As String
        Dim lineAlias = If(headerAlias = "a", "b", "a")
        Dim result = CapturedDimensions(lineAlias, lineAlias)
        If Not capturedFinal.ToDate.HasValue Then Return result
        result &= " AND " & headerAlias & ".DocumentDate < DATEADD(day,1,@nativeFinalTo)"
        If balance AndAlso headerAlias <> "a" Then
            result &= " AND (ISNULL(" & headerAlias & ".IsQaidLast,0)<>1 OR " & headerAlias & ".DocumentDate<@nativeFinalFrom)"
        ElseIf balance Then
            result &= " AND ISNULL(" & headerAlias & ".IsQaidLast,0)<>1"
        Else
            result &= " AND " & headerAlias & ".DocumentDate>=@nativeFinalFrom AND ISNULL(" & headerAlias & ".IsQaidLast,0)<>1"
        End If
        Return result
    End Function

    ''' <summary>
    ''' Inventory scope: branch and project go on the invoice header b, and cost center goes on the
    ''' line a.
    ''' </summary>
    Private Shared Function CapturedInventoryPredicate() As String
        Dim branchParameters As List(Of SqlParameter) = Nothing
        Dim result = capturedFinal.Branch.BuildFilter("b.BranchID", "@nativeFinalBranch", branchParameters)
        If capturedFinal.Cost > 0 Then result &= " AND a.TreeCostID=@nativeFinalCost"
        If capturedFinal.Project > 0 Then result &= " AND b.ProjectID=@nativeFinalProject"
        Return result
    End Function

    ''' <summary>
    ''' Outside a capture this is a plain lookup. Inside one, the caller's parameters come first.
    ''' The branch, date, cost and project parameters are then added only when the SQL text contains
    ''' their name and no parameter of that name is already present. A missing date is bound as
    ''' DBNull.
    ''' </summary>
    Private Shared Function ReadFinalTable(sql As String,
                                           parameters As IEnumerable(Of SqlParameter),
                                           logContext As SilaAiLogContext) As DataTable
        If capturedFinal Is Nothing Then Return SilaSqlExecutor.ExecuteLookup(sql, parameters, logContext)

        With capturedFinal
            Dim all As New List(Of SqlParameter)
            If parameters IsNot Nothing Then all.AddRange(parameters)
            Dim scopeParameters As List(Of SqlParameter) = Nothing
            ' Called here for the parameter list it fills. The returned filter text is not used.
            .Branch.BuildFilter("q.BranchID", "@nativeFinalBranch", scopeParameters)
            Dim finalParameters As New List(Of SqlParameter)(scopeParameters)
            finalParameters.AddRange({
                New SqlParameter("@nativeFinalFrom", SqlDbType.Date) With {.Value = If(capturedFinal.FromDate.HasValue, CObj(capturedFinal.FromDate.Value), DBNull.Value)},
                New SqlParameter("@nativeFinalTo", SqlDbType.Date) With {.Value = If(capturedFinal.ToDate.HasValue, CObj(capturedFinal.ToDate.Value), DBNull.Value)},
                New SqlParameter("@nativeFinalCost", SqlDbType.BigInt) With {.Value = capturedFinal.Cost},
                New SqlParameter("@nativeFinalProject", SqlDbType.BigInt) With {.Value = capturedFinal.Project}
            })
            For Each parameter In finalParameters
                If sql.Contains(parameter.ParameterName) AndAlso Not all.Any(Function(existing) existing.ParameterName = parameter.ParameterName) Then all.Add(parameter)
            Next
            Return SilaCapturedFinancialRead.Table(.Context.Source, sql, all.ToArray(), True)
        End With
    End Function

    ''' <summary>
    ''' Looks for one in-scope journal line, not waiting and not deleted, whose header is missing or
    ''' undated. For headers up to the end date, it also catches a waiting or deleted header,
    ''' non-positive or missing ids or types, or a DocumentID or DocumentType that differs from the
    ''' line. Any such line aborts the read.
    ''' </summary>
    Private Shared Sub DemandCompleteFinalLedger()
        Dim scope = CapturedDimensions("q", "q")
        Dim dateFilter = If(capturedFinal.ToDate.HasValue, "n.DocumentDate<DATEADD(day,1,@nativeFinalTo)", "1=1")
        Dim invalid = ReadFinalTable("SELECT TOP(1) q.IDNumber FROM dbo.TblQaid q LEFT JOIN dbo.TblQaidNo n ON q.QaidID=n.QaidID WHERE ISNULL(q.DocumentWait,0)<>1 AND ISNULL(q.Del,0)<>1" & scope & " AND (n.QaidID IS NULL OR n.DocumentDate IS NULL OR (" & dateFilter & " AND (q.QaidID<=0 OR n.QaidID<=0 OR ISNULL(n.DocumentWait,0)=1 OR ISNULL(n.Del,0)=1 OR q.DocumentID IS NULL OR n.DocumentID IS NULL OR q.DocumentID<=0 OR n.DocumentID<=0 OR q.DocumentType IS NULL OR n.DocumentType IS NULL OR q.DocumentType<=0 OR n.DocumentType<=0 OR q.DocumentID<>n.DocumentID OR q.DocumentType<>n.DocumentType)))", Nothing, Nothing)
        If invalid.Rows.Count > 0 Then Throw New InvalidOperationException("توجد حركة قيد لا يمكن مطابقتها مع مستند مرحل صحيح؛ لم تصدر أرقام جزئية.")
    End Sub

End Class
