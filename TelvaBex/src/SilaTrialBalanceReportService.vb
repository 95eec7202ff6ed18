' Answers a chat request for a trial balance by turning the message into a report draft (report
' type, period and cost center), querying per-account sums from SQL and returning a PDF.
' TryProcessMessage is the entry point. When the cost center text is ambiguous, it saves the
' serialized draft as a pending session and sends an inline picker. ProcessDraftPick later
' restores that draft and finishes the same export path. BuildAndExport is the shared tail for
' both routes: BuildTrialBalanceData derives the opening, movement and final columns, then the
' designed report is tried first and the generic table report is the fallback.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Newtonsoft.Json
Imports Telegram.Bot.Types.ReplyMarkups

''' <summary>
''' Holds only Shared members; every piece of state a request needs travels in the draft object or
''' the pending session, never in fields.
''' </summary>
Public NotInheritable Class SilaTrialBalanceReportService
    ''' <summary>
    ''' One tag serves three places: the pending session's entity type, the entity type on each
    ''' picker option, and the checks in IsTrialBalancePendingType and ProcessDraftPick. All three
    ''' must carry the same value for a pick to be routed back here.
    ''' </summary>
    Private Const EntityCostCenter As String = "trial_balance_cost_center"

    ''' <summary>
    ''' The private constructor blocks instantiation, so callers reach the class only through its
    ''' Shared methods.
    ''' </summary>
    Private Sub New()
    End Sub


    ''' <summary>
    ''' A False return means the text is not a trial balance request, so the caller can offer it to
    ''' other handlers. A True return means the request is claimed and result holds one of three
    ''' things: a failure message, a picker awaiting the user's choice, or the finished PDF.
    ''' </summary>
    Public Shared Function TryProcessMessage(chatId As Long,
                                             userText As String,
                                             logContext As SilaAiLogContext,
                                             ByRef result As SilaProcessResult) As Boolean

        ' Cleared first so a False return never leaves a stale result in the caller's variable.
        result = Nothing

        ' A null message becomes empty text, and LooksLikeTrialBalanceRequest rejects empty text.
        Dim text As String = If(userText, "").Trim()
        If Not LooksLikeTrialBalanceRequest(text) Then Return False

        Dim permissionReason As String = ""
        ' A permission denial still returns True, because the request is recognised and must not
        ' fall through to another handler. A blank reason is replaced by a fixed message.
        If Not SilaPermissionService.CanUseTrialBalanceReports(logContext, permissionReason) Then
            result = SilaProcessResult.CreateFailure(If(String.IsNullOrWhiteSpace(permissionReason), "لا تملك صلاحية عرض ميزان المراجعة.", permissionReason), "")
            Return True
        End If

        Dim draft As VelratoTrialBalanceReportDraft = BuildDraft(text, logContext)

        ' When a cost center name was typed, BuildDraft skips the user default and leaves the id
        ' unset, so this step resolves the name. The id check means an id that is already set is
        ' never overwritten by resolution.
        If draft.CostCenterText <> "" AndAlso draft.CostCenterId <= 0 Then
            Dim resolved As SilaEntityResolutionResult = VelratoCostCenterResolver.Resolve(New VelratoEntityRef("cost_center") With {
                                                                                        .Text = draft.CostCenterText
                                                                                    }, logContext)

            ' There are three outcomes. An exact match fills the id and name, and export
            ' continues. Suggestions end this call with a picker, and export resumes in
            ' ProcessDraftPick. No match fails and quotes the typed text back to the user.
            If resolved IsNot Nothing AndAlso resolved.IsResolved Then
                draft.CostCenterId = resolved.ResolvedEntity.Id.Value
                draft.CostCenterName = If(resolved.ResolvedEntity.Name, "")
            ElseIf resolved IsNot Nothing AndAlso resolved.Suggestions IsNot Nothing AndAlso resolved.Suggestions.Count > 0 Then
                result = BuildCostCenterPicker(chatId, draft, resolved.Suggestions, logContext)
                Return True
            Else
                result = SilaProcessResult.CreateFailure("لم أجد مركز تكلفة مطابقاً لـ """ & draft.CostCenterText & """." & vbCrLf &
                                                         "اكتب اسم مركز التكلفة بشكل أوضح أو أعد الطلب بدون مركز تكلفة.", "")
                Return True
            End If
        End If

        ' Reached with either no cost center filter, the user's default cost center, or a resolved
        ' one.
        result = BuildAndExport(draft, logContext)
        Return True
    End Function

    ''' <summary>
    ''' Both the message and the listed phrases pass through the same Arabic normalization and
    ''' lowercasing, so any spelling variants the normalizer folds together are matched alike. The
    ''' English phrase is checked directly on the normalized text.
    ''' </summary>
    Public Shared Function LooksLikeTrialBalanceRequest(text As String) As Boolean
        Dim normalized As String = VelratoCanonicalTerms.NormalizeArabic(If(text, "")).ToLowerInvariant()
        ' Empty or null input is never treated as a request.
        If normalized = "" Then Return False
        If normalized.Contains("trial balance") Then Return True
        Return ContainsAny(normalized, New String() {
                           "ميزان المراجعه",
                           "ميزان مراجعه",
                           "تقرير ميزان المراجعه",
                           "تقرير ميزان مراجعه"})
    End Function

    ''' <summary>
    ''' Lets the pick dispatcher recognise pending sessions owned by this service. The comparison
    ''' ignores case and surrounding spaces.
    ''' </summary>
    Public Shared Function IsTrialBalancePendingType(entityType As String) As Boolean
        Return (If(entityType, "").Trim().ToLowerInvariant() = EntityCostCenter)
    End Function

    ''' <summary>
    ''' Second half of the picker flow. It restores the draft serialized by BuildCostCenterPicker,
    ''' applies the chosen cost center and runs the same export as TryProcessMessage. Each failure
    ''' returns a message rather than throwing.
    ''' </summary>
    Public Shared Function ProcessDraftPick(chatId As Long,
                                        pending As SilaPendingPlanSession,
                                        entityType As String,
                                        entityId As Integer,
                                        logContext As SilaAiLogContext) As SilaProcessResult

        If pending Is Nothing Then
            Return SilaProcessResult.CreateFailure("انتهت جلسة اختيار ميزان المراجعة. أرسل الطلب مرة أخرى.", "")
        End If

        Dim draft As VelratoTrialBalanceReportDraft = Nothing
        ' Any deserialization error leaves draft as Nothing, which the check below turns into a
        ' failure.
        Try
            draft = JsonConvert.DeserializeObject(Of VelratoTrialBalanceReportDraft)(pending.PendingPlanJson)
        Catch ex As Exception
        End Try

        ' An unreadable draft cannot be resumed, so its session is removed here to stop later
        ' picks from hitting it again.
        If draft Is Nothing Then
            SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
            Return SilaProcessResult.CreateFailure("تعذر استرجاع مسودة ميزان المراجعة. أرسل الطلب مرة أخرى.", "")
        End If

        ' An unknown entity type fails without removing the session.
        If (If(entityType, "").Trim().ToLowerInvariant() <> EntityCostCenter) Then
            Return SilaProcessResult.CreateFailure("نوع اختيار ميزان المراجعة غير معروف.", "")
        End If

        ' The id is looked up again rather than trusted from the button, so a cost center that no
        ' longer resolves is rejected.
        Dim costCenter As VelratoEntityRef = VelratoCostCenterResolver.LookupById(entityId, logContext)
        If costCenter Is Nothing OrElse Not costCenter.Id.HasValue Then
            Return SilaProcessResult.CreateFailure("مركز التكلفة المحدد لم يعد صالحاً.", "")
        End If

        draft.CostCenterId = costCenter.Id.Value
        draft.CostCenterName = If(costCenter.Name, "")
        ' The session is removed before export, so it is consumed even if the export then fails.
        SilaAiSessionStore.RemovePendingPlan(pending.SessionId)

        Return BuildAndExport(draft, logContext)
    End Function

    ''' <summary>
    ''' Fills the draft in a fixed order: report type, period, typed cost center text, and then the
    ''' user's default cost center only when no text was found.
    ''' </summary>
    Private Shared Function BuildDraft(text As String,
                                   logContext As SilaAiLogContext) As VelratoTrialBalanceReportDraft

        Dim draft As New VelratoTrialBalanceReportDraft With {
        .OriginalText = If(text, "").Trim()
    }

        ' Reads the raw trimmed text; DetectReportType normalizes it itself.
        draft.ReportType = DetectReportType(draft.OriginalText, logContext)

        Dim dateRange As VelratoPlanDateRange =
        SilaDateRangeResolver.Resolve(draft.OriginalText, New VelratoPlanDateRange(), logContext)

        ' A range is accepted only when both bounds are present. A range with one bound is
        ' discarded entirely and the month-to-date default is used instead.
        If dateRange IsNot Nothing AndAlso
       Not String.IsNullOrWhiteSpace(dateRange.From) AndAlso
       Not String.IsNullOrWhiteSpace(dateRange.To) Then

            draft.FromDate = dateRange.From
            draft.ToDate = dateRange.To
        Else
            Dim today As DateTime = DateTime.Today
            ' The default covers the current month up to today; for example, a request on the 17th
            ' yields the 1st through the 17th of that month. The invariant yyyy-MM-dd text is what
            ' ParseDateOrToday reads back first.
            draft.FromDate = New DateTime(today.Year, today.Month, 1).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            draft.ToDate = today.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        End If

        ' Extraction uses the original text, not a normalized copy.
        draft.CostCenterText = ExtractCostCenterText(draft.OriginalText)

        ' With no cost center named, a user whose session carries a cost center gets a filtered
        ' report. Naming another cost center is the only way around that default.
        If draft.CostCenterText = "" Then
            ApplyDefaultUserCostCenter(draft, logContext)
        End If

        Return draft
    End Function
    ''' <summary>
    ''' Order matters here. The combined phrases are tested first because each of them also contains
    ''' a single detail or summary word, and testing the single words first would misclassify them.
    ''' Text with none of the listed words falls through to the combined type.
    ''' </summary>
    Private Shared Function DetectReportType(text As String,
                                             logContext As SilaAiLogContext) As String

        Dim normalized As String = VelratoCanonicalTerms.NormalizeArabic(If(text, "")).ToLowerInvariant()

        If ContainsAny(normalized, New String() {
                   "تجميع تفصيلي",
                   "تجميعي تفصيلي",
                   "تفصيلي تجميعي"}) Then

            Return "detail_summary"
        End If

        If ContainsAny(normalized, New String() {
                   "تفصيلي",
                   "تفصيلى"}) Then

            Return "detail"
        End If

        If ContainsAny(normalized, New String() {
                   "تجميعي",
                   "تجميعى",
                   "اجمالي",
                   "إجمالي",
                   "اجمالى"}) Then

            Return "summary"
        End If

        Return "detail_summary"
    End Function

    ''' <summary>
    ''' Builds the pending session and inline keyboard for an ambiguous cost center. The draft is
    ''' stored as JSON in the session so ProcessDraftPick can resume it without reparsing the
    ''' message.
    ''' </summary>
    Private Shared Function BuildCostCenterPicker(chatId As Long,
                                                  draft As VelratoTrialBalanceReportDraft,
                                                  suggestions As IEnumerable(Of VelratoSuggestionOption),
                                                  logContext As SilaAiLogContext) As SilaProcessResult
        Dim options As New List(Of VelratoSuggestionOption)()
        If suggestions IsNot Nothing Then
            For Each option1 As VelratoSuggestionOption In suggestions
                ' Null suggestions and ids of zero or less are skipped. Each kept option is
                ' re-tagged with EntityCostCenter so the pick routes back to this class.
                If option1 IsNot Nothing AndAlso option1.EntityId > 0 Then
                    options.Add(New VelratoSuggestionOption() With {
                        .EntityType = EntityCostCenter,
                        .EntityId = option1.EntityId,
                        .Label = option1.Label,
                        .SecondaryLabel = option1.SecondaryLabel,
                        .Score = option1.Score,
                        .MatchMode = option1.MatchMode
                    })
                End If
            Next
        End If
        ' When every suggestion was filtered out, no picker is shown.
        If options.Count = 0 Then Return SilaProcessResult.CreateFailure("لم أجد مركز تكلفة مطابقاً.", "")
        ' The session id is the first 16 hex characters of a 32-character "N"-format GUID.
        Dim pending As New SilaPendingPlanSession() With {
            .SessionId = Guid.NewGuid().ToString("N").Substring(0, 16),
            .ChatId = chatId,
            .UserText = draft.OriginalText,
            .PendingPlanJson = JsonConvert.SerializeObject(draft),
            .PendingEntityType = EntityCostCenter,
            .Options = options
        }
        ' Saved before the keyboard is built and sent, so the session exists by the time a button
        ' press can arrive.
        SilaAiSessionStore.SavePendingPlan(pending)
        Dim picker As InlineKeyboardMarkup = VelratoTelegramInlinePicker.BuildPicker(pending.SessionId, EntityCostCenter, options, logContext)
        ' The result carries the pending session along with the picker so the caller can track it.
        Return SilaProcessResult.CreateNeedUserPick("اختر مركز تكلفة ميزان المراجعة:", picker, pending)
    End Function

    ''' <summary>
    ''' Shared tail for both entry routes. It follows the path data, designed PDF, fallback PDF,
    ''' history entry and success result. Any exception along the way becomes a generic failure
    ''' message instead of propagating.
    ''' </summary>
    Private Shared Function BuildAndExport(draft As VelratoTrialBalanceReportDraft,
                                           logContext As SilaAiLogContext) As SilaProcessResult
        Try
            Dim dt As DataTable = BuildTrialBalanceData(draft, logContext)
            ' The count is taken after all-zero accounts were removed, so a period with no
            ' balances at all lands here.
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                Return SilaProcessResult.CreateFailure("لا توجد بيانات مطابقة لميزان المراجعة في الفترة المحددة.", "")
            End If

            Dim pdf As SilaPdfExportResult = ExportOriginalReport(draft, dt, logContext)
            ' A missing result or a blank path from the designed report, including one caused by
            ' an exception on the export thread, switches to the generic table export.
            If pdf Is Nothing OrElse String.IsNullOrWhiteSpace(pdf.DocumentPath) Then
                pdf = ExportFallbackReport(draft, dt, logContext)
            End If

            If pdf Is Nothing OrElse String.IsNullOrWhiteSpace(pdf.DocumentPath) Then
                Return SilaProcessResult.CreateFailure("تم تجهيز بيانات ميزان المراجعة، لكن تعذر توليد ملف PDF.", "")
            End If

            ' History is written only after a PDF exists. The request text is cut to 180
            ' characters by Shorten.
            SilaUserHistoryService.WriteTelegramHistory(0L, 0L,
                "تقرير ميزان مراجعة Telegram AI",
                "طلب تقرير ميزان المراجعة عبر الذكاء الاصطناعي سيلا من Telegram: " & Shorten(draft.OriginalText, 180),
                logContext)

            ' The success payload reports the filtered row count together with the PDF path,
            ' caption, file name and MIME type.
            Return SilaProcessResult.CreateSuccess(
            "تم تجهيز تقرير ميزان المراجعة - " & GetReportTypeArabicName(draft.ReportType) & ".", "",
            dt.Rows.Count,
            "trial_balance_report",
            pdf.DocumentPath,
            pdf.DocumentCaption,
            pdf.DocumentFileName,
            "application/pdf")
        Catch ex As Exception
            Return SilaProcessResult.CreateFailure("تعذر تجهيز ميزان المراجعة. راجع الفترة أو مركز التكلفة ثم أعد المحاولة.", "")
        End Try
    End Function
    ''' <summary>
    ''' Builds one row per account, holding the movement and opening sums from SQL. The four balance
    ''' columns are then computed in code, rows that are all zero are removed, and the table name
    ''' the designed report binds to is kept.
    ''' </summary>
    Private Shared Function BuildTrialBalanceData(draft As VelratoTrialBalanceReportDraft,
                                              logContext As SilaAiLogContext) As DataTable

        ' The predicate is placed straight after WHERE and followed by AND clauses, so it has to
        ' be a complete condition on its own.
        Dim qaidSoftDeletePredicate As String =
        SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaid", "q", "Del")

        Dim treeSoftDeletePredicate As String =
        SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "t", "Del")

        ' The visibility condition is written against the alias t, which the outer query uses for
        ' TblTree.
        Dim treeVisibilityCondition As String =
        SilaPermissionService.BuildCurrentTreeVisibilityCondition("t", logContext)

        Dim costCenterCondition As String = ""

        ' Both bounds are passed as SQL date values. ParseDateOrToday drops any time part, and
        ' text that cannot be parsed becomes today.
        Dim parameters As New List(Of SqlParameter) From {
        New SqlParameter("@from_date", SqlDbType.Date) With {.Value = ParseDateOrToday(draft.FromDate)},
        New SqlParameter("@to_date", SqlDbType.Date) With {.Value = ParseDateOrToday(draft.ToDate)}
    }

        ' ISNULL maps an uncoded journal line to 0, so a positive cost center id never matches it.
        If draft.CostCenterId > 0 Then
            costCenterCondition = " AND ISNULL(q.TreeCostID, 0) = @tree_cost_id "
            parameters.Add(New SqlParameter("@tree_cost_id", SqlDbType.Int) With {.Value = draft.CostCenterId})
        End If

        ' The AND prefix is added only when a condition exists, so an empty condition leaves the
        ' outer WHERE with the soft-delete predicate alone.
        If treeVisibilityCondition <> "" Then
            treeVisibilityCondition = " AND " & treeVisibilityCondition
        End If

        ' Opening balance (melsavel) is debit minus credit of opening entries (IsQaidFirst = 1,
        ' whatever their date) plus every entry dated before @from_date. Movement (ma, da) counts
        ' only non-opening entries dated inside the period. An opening entry dated inside the
        ' period therefore feeds melsavel only and never the movement columns. The cost center filter
        ' sits inside AccountSums, so it narrows opening balance and movement alike.
        Dim sql As String =
        "WITH AccountSums AS (" & vbLf &
        "    SELECT" & vbCrLf &
        "      q.TreeID," & vbCrLf &
        "      CAST(ISNULL(SUM(CASE WHEN (n.IsQaidFirst IS NULL OR n.IsQaidFirst <> 1)" & vbCrLf &
        "                             AND CONVERT(date, n.DocumentDate) >= @from_date" & vbCrLf &
        "                             AND CONVERT(date, n.DocumentDate) <= @to_date" & vbCrLf &
        "                           THEN q.ma ELSE 0 END), 0) AS decimal(18, 3)) AS ma," & vbCrLf &
        "      CAST(ISNULL(SUM(CASE WHEN (n.IsQaidFirst IS NULL OR n.IsQaidFirst <> 1)" & vbCrLf &
        "                             AND CONVERT(date, n.DocumentDate) >= @from_date" & vbCrLf &
        "                             AND CONVERT(date, n.DocumentDate) <= @to_date" & vbCrLf &
        "                           THEN q.da ELSE 0 END), 0) AS decimal(18, 3)) AS da," & vbCrLf &
        "      CAST(ISNULL(SUM(CASE WHEN (n.IsQaidFirst = 1 OR CONVERT(date, n.DocumentDate) < @from_date)" & vbCrLf &
        "                           THEN q.ma - q.da ELSE 0 END), 0) AS decimal(18, 3)) AS melsavel" & vbCrLf &
        "    FROM TblQaid q WITH (NOLOCK)" & vbCrLf &
        "    JOIN TblQaidNo n WITH (NOLOCK) ON q.QaidID = n.QaidID" & vbCrLf &
        "    WHERE " & qaidSoftDeletePredicate & vbCrLf &
        "      AND ISNULL(q.DocumentWait, 0) <> 1" & vbCrLf &
        "      " & costCenterCondition & vbCrLf &
        "    GROUP BY q.TreeID" & vbCrLf &
        ")" & vbCrLf &
        "SELECT" & vbCrLf &
        "  CAST(0.000 AS decimal(18, 3)) AS ma1," & vbCrLf &
        "  CAST(0.000 AS decimal(18, 3)) AS da1," & vbCrLf &
        "  CAST(0.000 AS decimal(18, 3)) AS ma2," & vbCrLf &
        "  CAST(0.000 AS decimal(18, 3)) AS da2," & vbCrLf &
        "  s.TreeID," & vbCrLf &
        "  ISNULL(NULLIF(meta.TreeName, N''), ISNULL(t.TreeName, N'')) AS TreeName," & vbCrLf &
        "  meta.TreeID_3," & vbCrLf &
        "  ISNULL(meta.TreeName_3, N'') AS TreeName_3," & vbCrLf &
        "  s.ma," & vbCrLf &
        "  s.da," & vbCrLf &
        "  s.melsavel," & vbCrLf &
        "  ISNULL(parent.TreeNum, N'') AS TreeNum_3," & vbCrLf &
        "  ISNULL(t.TreeNum, N'') AS TreeNum" & vbCrLf &
        "FROM AccountSums s" & vbCrLf &
        "JOIN TblTree t WITH (NOLOCK) ON t.TreeID = s.TreeID" & vbCrLf &
        "OUTER APPLY (" & vbCrLf &
        "    SELECT TOP(1) v.TreeName, v.TreeID_3, v.TreeName_3" & vbCrLf &
        "    FROM ViewTree v WITH (NOLOCK)" & vbCrLf &
        "    WHERE v.TreeID = s.TreeID" & vbCrLf &
        ") meta" & vbCrLf &
        "LEFT JOIN TblTree parent WITH (NOLOCK) ON parent.TreeID = meta.TreeID_3" & vbCrLf &
        "WHERE " & treeSoftDeletePredicate & treeVisibilityCondition & vbCrLf &
        "ORDER BY meta.TreeID_3, t.TreeNum, s.TreeID"

        ' The query returns ma1, da1, ma2 and da2 as zero placeholders for the loop below to fill.
        ' OUTER APPLY TOP(1) takes a single view row per account, and the name falls back to
        ' TblTree when the view's name is blank. Rows come ordered by level-3 parent, then account
        ' number, then id.
        Dim dt As DataTable = SilaSqlExecutor.ExecuteLookup(sql, parameters, logContext)
        dt.TableName = "MyDT"
        Dim rawRowCount As Integer = dt.Rows.Count

        dt = CollapseDuplicateTreeRows(dt, logContext)
        ' The designed report binds to the member name MyDT, so the name is set on whichever table
        ' ends up being returned.
        dt.TableName = "MyDT"

        ' Iterates from the end so rows removed by Delete (immediately for rows in the Added
        ' state) do not shift the rows still to be visited.
        For i As Integer = dt.Rows.Count - 1 To 0 Step -1
            Dim row As DataRow = dt.Rows(i)

            ' SafeDecimal turns missing, null or unreadable cells into 0, so those accounts count
            ' as having no balance.
            Dim melsavel As Decimal = SafeDecimal(row, "melsavel")
            Dim movementDebit As Decimal = SafeDecimal(row, "ma")
            Dim movementCredit As Decimal = SafeDecimal(row, "da")

            Dim ma1 As Decimal = 0D
            Dim da1 As Decimal = 0D
            Dim ma2 As Decimal = 0D
            Dim da2 As Decimal = 0D

            ' A positive opening balance goes to the debit column and a negative one to credit.
            ' Example: melsavel -250, ma 400, da 100 gives da1 250, and final (0 + 400) - (250 + 100)
            ' = 50 goes to ma2.
            If melsavel > 0D Then
                ma1 = Math.Abs(melsavel)
            ElseIf melsavel < 0D Then
                da1 = Math.Abs(melsavel)
            End If

            Dim finalBalance As Decimal = (ma1 + movementDebit) - (da1 + movementCredit)
            ' A final balance of exactly zero leaves both ma2 and da2 at zero.
            If finalBalance > 0D Then
                ma2 = Math.Abs(finalBalance)
            ElseIf finalBalance < 0D Then
                da2 = Math.Abs(finalBalance)
            End If

            row("ma1") = ma1
            row("da1") = da1
            row("ma2") = ma2
            row("da2") = da2

            ' Only rows with all six values zero are removed. An account with equal movement, such
            ' as opening 0, ma 100 and da 100, ends at a final balance of 0 but still has
            ' movement, so it stays.
            If ma1 = 0D AndAlso da1 = 0D AndAlso
               movementDebit = 0D AndAlso movementCredit = 0D AndAlso
               ma2 = 0D AndAlso da2 = 0D Then
                row.Delete()
            End If
        Next

        ' AcceptChanges commits the deletions, so Rows.Count and any later enumeration see only
        ' the remaining rows.
        dt.AcceptChanges()

        ValidateTrialBalanceTotals(dt, logContext)

        Return dt
    End Function
    ''' <summary>
    ''' Keeps the first row for each positive TreeID in the query's order and drops later repeats;
    ''' for example, ids 5, 5, 7 become 5, 7. Rows whose TreeID is zero, negative or unreadable are
    ''' all kept. Clone copies the schema and table name but no rows.
    ''' </summary>
    Private Shared Function CollapseDuplicateTreeRows(source As DataTable,
                                                  logContext As SilaAiLogContext) As DataTable
        ' A table without a TreeID column is returned as is, since there is nothing to deduplicate
        ' on.
        If source Is Nothing OrElse Not source.Columns.Contains("TreeID") Then
            Return source
        End If

        Dim seenTreeIds As New HashSet(Of Integer)()
        Dim result As DataTable = source.Clone()

        For Each row As DataRow In source.Rows
            Dim treeId As Integer = Convert.ToInt32(SafeDecimal(row, "TreeID"))
            If treeId <= 0 Then
                result.ImportRow(row)
                Continue For
            End If

            ' HashSet.Add returns False for an id already seen, which is what skips the duplicate.
            If seenTreeIds.Add(treeId) Then
                result.ImportRow(row)
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Accumulates the six column totals over the final rows; SafeDecimal counts absent or null
    ''' cells as zero.
    ''' </summary>
    Private Shared Sub ValidateTrialBalanceTotals(source As DataTable,
                                              logContext As SilaAiLogContext)
        If source Is Nothing Then Return

        Dim totalMa1 As Decimal = 0D
        Dim totalDa1 As Decimal = 0D
        Dim totalMa As Decimal = 0D
        Dim totalDa As Decimal = 0D
        Dim totalMa2 As Decimal = 0D
        Dim totalDa2 As Decimal = 0D

        For Each row As DataRow In source.Rows
            totalMa1 += SafeDecimal(row, "ma1")
            totalDa1 += SafeDecimal(row, "da1")
            totalMa += SafeDecimal(row, "ma")
            totalDa += SafeDecimal(row, "da")
            totalMa2 += SafeDecimal(row, "ma2")
            totalDa2 += SafeDecimal(row, "da2")
        Next
    End Sub

    ''' <summary>
    ''' Runs the designed-report export on a dedicated single-threaded-apartment background thread
    ''' and blocks on Join until it finishes. An exception thrown on that thread is captured and
    ''' becomes Nothing, so BuildAndExport moves on to the fallback.
    ''' </summary>
    Private Shared Function ExportOriginalReport(draft As VelratoTrialBalanceReportDraft,
                                             source As DataTable,
                                             logContext As SilaAiLogContext) As SilaPdfExportResult

        ' Both variables are written by the worker and read only after Join, which makes the
        ' worker's writes visible to this thread.
        Dim pdf As SilaPdfExportResult = Nothing
        Dim exportError As Exception = Nothing

        Dim worker As New Thread(
        Sub()
            Try
                pdf = ExportOriginalReportCore(draft, source, logContext)
            Catch ex As Exception
                exportError = ex
            End Try
        End Sub)

        worker.IsBackground = True
        worker.SetApartmentState(ApartmentState.STA)
        worker.Start()
        worker.Join()

        If exportError IsNot Nothing Then Return Nothing

        Return pdf
    End Function
    Private Shared Function ExportOriginalReportCore(draft As VelratoTrialBalanceReportDraft,
                                                     source As DataTable,
                                                     logContext As SilaAiLogContext) As SilaPdfExportResult

        ' Creates the output folder if needed; the call does nothing when the folder already
        ' exists.
        Directory.CreateDirectory(SilaPdfResultExporter.PdfFolderPath)

        ' The name combines the report type with a timestamp to the second, for example
        ' trial_balance_summary_ followed by the date and time digits and .pdf.
        Dim fileName As String = "trial_balance_" & SafeFilePart(draft.ReportType) & "_" &
                                 DateTime.Now.ToString("yyyyMMdd_HHmmss", CultureInfo.InvariantCulture) & ".pdf"

        Dim filePath As String = Path.Combine(SilaPdfResultExporter.PdfFolderPath, fileName)

        ' The report is given its own copy of the table rather than the caller's instance, and the
        ' copy is named MyDT to match DataMember.
        Dim reportData As DataTable = source.Copy()
        reportData.TableName = "MyDT"

        Using report As New RptMezanAlmoraja()
            report.DataSource = reportData
            report.DataMember = "MyDT"
            ' Turning off parameter requests, together with the hidden parameters set below, lets
            ' the document build without prompting for values.
            report.RequestParameters = False
            ApplyReportTypeToOriginalReport(report, draft)
            SetReportParameter(report, "Titel", BuildOriginalReportTitle(draft))
            SetReportParameter(report, "FromDate", ParseDateOrToday(draft.FromDate))
            SetReportParameter(report, "ToDate", ParseDateOrToday(draft.ToDate))
            SetReportParameter(report, "UserName", ResolveCurrentUserName(logContext))
            ApplyNumberFormatting(report)


            ' CreateDocument builds the pages before ExportToPdf writes them. Using disposes the
            ' report once the file is written.
            report.CreateDocument()
            report.ExportToPdf(filePath)
        End Using

        ' A missing or zero-length file counts as a failed export, which sends BuildAndExport to
        ' the fallback.
        If Not File.Exists(filePath) OrElse New FileInfo(filePath).Length <= 0 Then Return Nothing

        Return New SilaPdfExportResult() With {
            .DocumentPath = filePath,
            .DocumentFileName = fileName,
            .DocumentCaption = "ميزان المراجعة - " & GetReportTypeArabicName(draft.ReportType),
            .Title = "ميزان المراجعة"
        }
    End Function
    ''' <summary>
    ''' Renders the same rows as a generic eight-column table with a totals row at the end. This
    ''' path is used only when the designed report produced no file.
    ''' </summary>
    Private Shared Function ExportFallbackReport(draft As VelratoTrialBalanceReportDraft,
                                             source As DataTable,
                                             logContext As SilaAiLogContext) As SilaPdfExportResult

        ' The subtitle adds a cost center line only when the draft carries a positive id.
        Dim report As New SilaGenericTableReport() With {
        .Title = "ميزان المراجعة - " & GetReportTypeArabicName(draft.ReportType),
        .Subtitle = "الفترة: " & draft.FromDate & " إلى " & draft.ToDate &
                    If(draft.CostCenterId > 0, vbCrLf & "مركز التكلفة: " & draft.CostCenterName, ""),
        .Caption = "ميزان المراجعة",
        .FileName = "trial_balance_fallback_" & SafeFilePart(draft.ReportType) & "_" & DateTime.Now.ToString("yyyyMMdd_HHmmss", CultureInfo.InvariantCulture) & ".pdf",
        .SuppressFooter = True,
        .EmphasizeLastRow = True,
        .UseGrayHeader = True,
        .Rows = New List(Of SilaGenericTableRow)(),
        .Columns = New List(Of SilaGenericTableColumn)()
    }

        report.Columns.Add(New SilaGenericTableColumn() With {.FieldName = "TreeNum", .Caption = "رقم الحساب", .Width = 90})
        report.Columns.Add(New SilaGenericTableColumn() With {.FieldName = "TreeName", .Caption = "اسم الحساب", .Width = 210})
        report.Columns.Add(New SilaGenericTableColumn() With {.FieldName = "ma1", .Caption = "رصيد بداية مدين", .Width = 110})
        report.Columns.Add(New SilaGenericTableColumn() With {.FieldName = "da1", .Caption = "رصيد بداية دائن", .Width = 110})
        report.Columns.Add(New SilaGenericTableColumn() With {.FieldName = "ma", .Caption = "حركة مدين", .Width = 110})
        report.Columns.Add(New SilaGenericTableColumn() With {.FieldName = "da", .Caption = "حركة دائن", .Width = 110})
        report.Columns.Add(New SilaGenericTableColumn() With {.FieldName = "ma2", .Caption = "رصيد نهائي مدين", .Width = 110})
        report.Columns.Add(New SilaGenericTableColumn() With {.FieldName = "da2", .Caption = "رصيد نهائي دائن", .Width = 110})

        Dim totalMa1 As Decimal = 0D
        Dim totalDa1 As Decimal = 0D
        Dim totalMa As Decimal = 0D
        Dim totalDa As Decimal = 0D
        Dim totalMa2 As Decimal = 0D
        Dim totalDa2 As Decimal = 0D

        For Each dr As DataRow In source.Rows
            Dim row As New SilaGenericTableRow()
            ' Cells are added in the same order as the eight columns above; the table has no other
            ' field mapping.
            row.Cells.Add(SafeString(dr, "TreeNum"))
            row.Cells.Add(SafeString(dr, "TreeName"))
            row.Cells.Add(FormatMoney(SafeDecimal(dr, "ma1")))
            row.Cells.Add(FormatMoney(SafeDecimal(dr, "da1")))
            row.Cells.Add(FormatMoney(SafeDecimal(dr, "ma")))
            row.Cells.Add(FormatMoney(SafeDecimal(dr, "da")))
            row.Cells.Add(FormatMoney(SafeDecimal(dr, "ma2")))
            row.Cells.Add(FormatMoney(SafeDecimal(dr, "da2")))
            report.Rows.Add(row)

            totalMa1 += SafeDecimal(dr, "ma1")
            totalDa1 += SafeDecimal(dr, "da1")
            totalMa += SafeDecimal(dr, "ma")
            totalDa += SafeDecimal(dr, "da")
            totalMa2 += SafeDecimal(dr, "ma2")
            totalDa2 += SafeDecimal(dr, "da2")
        Next

        Dim totalRow As New SilaGenericTableRow()
        ' The totals row leaves the account number blank, puts its label in the name column, and
        ' then lists the six totals in column order. EmphasizeLastRow highlights it because it is
        ' added last.
        totalRow.Cells.Add("")
        totalRow.Cells.Add("الإجمالي")
        For Each value As Decimal In {totalMa1, totalDa1, totalMa, totalDa, totalMa2, totalDa2}
            totalRow.Cells.Add(FormatMoney(value))
        Next

        report.Rows.Add(totalRow)
        ' Counts only the data rows, not the totals row.
        report.SourceRowCount = source.Rows.Count

        Return SilaPdfResultExporter.Export(report, logContext)
    End Function
    ''' <summary>
    ''' Detail shows only the per-account band and summary only the group band. Any other value,
    ''' including the default combined type, shows both bands and shades the detail rows gray to set
    ''' them apart from group rows.
    ''' </summary>
    Private Shared Sub ApplyReportTypeToOriginalReport(report As RptMezanAlmoraja,
                                                       draft As VelratoTrialBalanceReportDraft)
        Select Case If(draft.ReportType, "").Trim().ToLowerInvariant()
            Case "detail"
                report.mezan_Detail.Visible = True
                report.mezan_group.Visible = False
                report.RowDetails.BackColor = Color.Transparent
            Case "summary"
                report.mezan_Detail.Visible = False
                report.mezan_group.Visible = True
                report.RowDetails.BackColor = Color.Transparent
            Case Else
                report.mezan_Detail.Visible = True
                report.mezan_group.Visible = True
                report.RowDetails.BackColor = Color.Gainsboro
        End Select
    End Sub
    ''' <summary>
    ''' Gives all 18 listed amount cells (per row, group sums and grand sums) a three-decimal format
    ''' with digit grouping, matching the decimal(18, 3) values from SQL. Cells that are Nothing are
    ''' skipped.
    ''' </summary>
    Private Shared Sub ApplyNumberFormatting(report As RptMezanAlmoraja)
        Dim autoCells As DevExpress.XtraReports.UI.XRTableCell() =
        New DevExpress.XtraReports.UI.XRTableCell() {
            report.Xr_ma1,
            report.Xr_da1,
            report.Xr_ma,
            report.Xr_da,
            report.Xr_ma2,
            report.Xr_da2,
            report.Xr_sum_ma1,
            report.Xr_sum_da1,
            report.Xr_sum_ma,
            report.Xr_sum_da,
            report.Xr_sum_ma2,
            report.Xr_sum_da2,
            report.Xr_sum_sum_ma1,
            report.Xr_sum_sum_da1,
            report.Xr_sum_sum_ma,
            report.Xr_sum_sum_da,
            report.Xr_sum_sum_ma2,
            report.Xr_sum_sum_da2
        }

        For Each cell As DevExpress.XtraReports.UI.XRTableCell In autoCells
            If cell IsNot Nothing Then
                cell.TextFormatString = "{0:n3}"
            End If
        Next



    End Sub
    ''' <summary>
    ''' Assigns and hides a parameter only when the report returns one for that name. Any error is
    ''' ignored, so a missing parameter never stops the export.
    ''' </summary>
    Private Shared Sub SetReportParameter(report As RptMezanAlmoraja,
                                          parameterName As String,
                                          value As Object)
        Try
            If report IsNot Nothing AndAlso report.Parameters(parameterName) IsNot Nothing Then
                report.Parameters(parameterName).Value = value
                report.Parameters(parameterName).Visible = False
            End If
        Catch
        End Try
    End Sub
    Private Shared Function BuildOriginalReportTitle(draft As VelratoTrialBalanceReportDraft) As String

        Dim baseTitle As String

        ' Uses the same three-way switch as ApplyReportTypeToOriginalReport, so the title always
        ' matches the bands shown.
        Select Case If(draft.ReportType, "").Trim().ToLowerInvariant()
            Case "detail"
                baseTitle = "مـيـزان مـراجـعـة - تـفـصـيـلـي"

            Case "summary"
                baseTitle = "مـيـزان مـراجـعـة - تـجـمـيـعـي"

            Case Else
                baseTitle = "مـيـزان مـراجـعـة - تـفـصـيـلـي تـجـمـيـعـي"
        End Select

        ' When the cost center name is blank, the title falls back to its numeric id; for example,
        ' id 12 with no name ends the title with 12.
        If draft.CostCenterId > 0 Then
            Dim costCenterName As String =
            If(String.IsNullOrWhiteSpace(draft.CostCenterName),
               draft.CostCenterId.ToString(CultureInfo.InvariantCulture),
               draft.CostCenterName)

            baseTitle &= " - مركز تكلفة: " & costCenterName
        End If

        Return baseTitle
    End Function
    ''' <summary>
    ''' Returns the text after the first cost center keyword with report words removed, or an empty
    ''' string when no keyword appears. The pattern runs on the raw text, not the normalized form
    ''' used for request detection, so only the spellings written in it match.
    ''' </summary>
    Private Shared Function ExtractCostCenterText(text As String) As String
        ' Date expressions are stripped first so a period written after the cost center name is
        ' not captured as part of it.
        Dim source As String = SilaDateRangeResolver.StripDateExpressions(If(text, ""))

        ' The greedy group runs to the end of the text, so everything after the first keyword is
        ' captured.
        Dim match As Match = Regex.Match(source,
                                         "(?:مركز\s+تكلفة|مركز\s+الكلفة|تكلفة)\s+(.+)$",
                                         RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)

        If Not match.Success Then Return ""

        Dim value As String = match.Groups(1).Value.Trim()

        ' Type and report words are replaced with a space anywhere in the capture, so they can sit
        ' before or after the name.
        Dim removePattern As String =
            "(ميزان\s+المراجعة|تقرير|تفصيلي|تفصيلى|تجميعي|تجميعى|تجميع\s+تفصيلي|تجميعي\s+تفصيلي)"

        value = Regex.Replace(value,
                              removePattern,
                              " ",
                              RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)

        ' Collapses repeated whitespace and trims spaces, periods, commas and colons from both
        ' ends.
        value = Regex.Replace(value, "\s+", " ").Trim(" "c, "."c, ","c, ":"c)
        Return value
    End Function

    ''' <summary>
    ''' Applies the cost center from the current session only when that value is positive. The id is
    ''' set even if the lookup finds nothing, in which case the name is left as it was.
    ''' </summary>
    Private Shared Sub ApplyDefaultUserCostCenter(draft As VelratoTrialBalanceReportDraft,
                                              logContext As SilaAiLogContext)
        Dim session As SilaTelegramAuthSession = Nothing

        If SilaPermissionService.TryGetCurrentSession(session, logContext) AndAlso
       session IsNot Nothing AndAlso
       session.TreeCostID > 0 Then

            draft.CostCenterId = session.TreeCostID

            Dim costCenter As VelratoEntityRef = VelratoCostCenterResolver.LookupById(session.TreeCostID, logContext)
            If costCenter IsNot Nothing Then
                draft.CostCenterName = If(costCenter.Name, "")
            End If
        End If
    End Sub

    Private Shared Function ParseDateOrToday(value As String) As DateTime
        Dim result As DateTime
        ' A yyyy-MM-dd value written by BuildDraft parses on the first attempt. The
        ' current-culture attempt covers other formats, and anything still unparseable becomes
        ' today.
        If DateTime.TryParse(If(value, ""), CultureInfo.InvariantCulture, DateTimeStyles.None, result) Then
            Return result.Date
        End If
        If DateTime.TryParse(If(value, ""), CultureInfo.CurrentCulture, DateTimeStyles.None, result) Then
            Return result.Date
        End If
        Return DateTime.Today
    End Function

    Private Shared Function ResolveCurrentUserName(logContext As SilaAiLogContext) As String
        Dim session As SilaTelegramAuthSession = Nothing
        If SilaPermissionService.TryGetCurrentSession(session, logContext) AndAlso session IsNot Nothing Then
            Return If(session.UserName, "")
        End If
        ' With no session, the module caption is used, and an empty string when that is Nothing
        ' too.
        Return If(TelvaBexModule.UserCaption, "")
    End Function

    ''' <summary>
    ''' Returns 0 for a null row, a missing column, DBNull, any exception or text that fails both
    ''' parses. The value goes through a string and parses with invariant culture first, then
    ''' current culture. NumberStyles.Any also accepts group separators and currency symbols.
    ''' </summary>
    Private Shared Function SafeDecimal(row As DataRow, columnName As String) As Decimal
        Try
            If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then Return 0D
            If row(columnName) Is DBNull.Value Then Return 0D

            Dim s As String = Convert.ToString(row(columnName), CultureInfo.InvariantCulture)
            Dim d As Decimal = 0D

            If Decimal.TryParse(s, NumberStyles.Any, CultureInfo.InvariantCulture, d) Then Return d
            If Decimal.TryParse(s, NumberStyles.Any, CultureInfo.CurrentCulture, d) Then Return d
        Catch
        End Try

        Return 0D
    End Function

    ''' <summary>
    ''' Returns the trimmed invariant text of the cell, or an empty string for anything missing,
    ''' null or failing.
    ''' </summary>
    Private Shared Function SafeString(row As DataRow, columnName As String) As String
        Try
            If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then Return ""
            If row(columnName) Is DBNull.Value Then Return ""
            Return Convert.ToString(row(columnName), CultureInfo.InvariantCulture).Trim()
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Fixed three decimals with a period and no digit grouping; for example, 1234.5 becomes
    ''' 1234.500.
    ''' </summary>
    Private Shared Function FormatMoney(value As Decimal) As String
        Return value.ToString("0.000", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Anything other than detail or summary, including null, is named as the combined type.
    ''' </summary>
    Private Shared Function GetReportTypeArabicName(reportType As String) As String
        Select Case If(reportType, "").Trim().ToLowerInvariant()
            Case "detail" : Return "تفصيلي"
            Case "summary" : Return "تجميعي"
            Case Else : Return "تفصيلي تجميعي"
        End Select
    End Function

    ''' <summary>
    ''' Lowercases the value, uses report when it is empty, and replaces each character that is
    ''' invalid in a file name with an underscore.
    ''' </summary>
    Private Shared Function SafeFilePart(value As String) As String
        Dim result As String = If(value, "").Trim().ToLowerInvariant()
        If result = "" Then result = "report"
        For Each invalidChar As Char In Path.GetInvalidFileNameChars()
            result = result.Replace(invalidChar, "_"c)
        Next
        Return result
    End Function

    Private Shared Function Shorten(value As String, maxLen As Integer) As String
        Dim s As String = If(value, "").Trim()
        If maxLen <= 0 OrElse s.Length <= maxLen Then Return s
        ' Keeps maxLen - 1 characters and adds an ellipsis; for example, 200 characters with
        ' maxLen 180 become 179 characters plus the ellipsis. Trimming can make the result shorter
        ' still. A non-positive maxLen returns the whole text.
        Return s.Substring(0, maxLen - 1).Trim() & "…"
    End Function

    ''' <summary>
    ''' Normalizes both the text and every token the same way before comparing them.
    ''' </summary>
    Private Shared Function ContainsAny(text As String, tokens As IEnumerable(Of String)) As Boolean
        Dim source As String = VelratoCanonicalTerms.NormalizeArabic(If(text, "")).ToLowerInvariant()
        If tokens Is Nothing Then Return False
        For Each tokenItem As String In tokens
            Dim token As String = VelratoCanonicalTerms.NormalizeArabic(If(tokenItem, "")).ToLowerInvariant()
            ' Tokens that normalize to empty are skipped, because every string contains the empty
            ' string and such a token would match anything.
            If token <> "" AndAlso source.Contains(token) Then Return True
        Next
        Return False
    End Function
End Class
