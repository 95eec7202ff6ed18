' Routes a Telegram chat message to the accounting and inventory analyzers that can explain it,
' and turns the chosen analysis into a chat reply. TryProcessMessage first offers the raw text to
' three analyzers that recognise their own phrasing, including a resumable pending item analysis.
' Only then does it run its own Arabic keyword checks for analysis intent and the reader-secrecy
' refusal. After that it tries the specific-item, orchestrator and reconciliation paths, and
' finally picks one of three analyzers by keyword. The Friend helpers (Normalize, date range
' resolution, formatting and SQL date filtering) are shared with those analyzers so they treat
' text and periods the same way.
Option Strict On
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient
Imports System.Text

''' <summary>
''' Telegram AI facade for explainable accounting analysis.
''' It verifies intent first, then delegates to the ledger/risk analyzer.
''' </summary>
Public NotInheritable Class SilaAccountingInsightService

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns False only when the text is blank or is not judged an analysis request, so the
    ''' caller can pass the message on to other handlers. Once intent is accepted, every path
    ''' returns True with result set, even when the analysis fails.
    ''' </summary>
    Public Shared Function TryProcessMessage(chatId As Long, userText As String, logContext As SilaAiLogContext, ByRef result As SilaProcessResult) As Boolean
        result = Nothing

        Dim cleanText As String = If(userText, "").Trim()
        If cleanText = "" Then Return False

        ' These three checks run on the raw trimmed text before any intent filtering. A pending
        ' item analysis or a reconciliation conversation can therefore continue with replies that
        ' contain none of the keywords below.
        If VelratoInventoryMovementAnalyzer.TryResumePendingItemAnalysis(chatId, cleanText, logContext, result) Then
            Return True
        End If

        If VelratoInventoryAccountValueReconciliationAnalyzer.TryProcessMessage(chatId, cleanText, logContext, result) Then
            Return True
        End If

        If SilaSalesReconciliationAnalyzer.TryProcessMessage(chatId, cleanText, logContext, result) Then
            Return True
        End If

        Dim normalized As String = Normalize(cleanText)
        ' The already-normalized text is passed in and normalized again inside
        ' LooksLikeAccountingInsightRequest.
        If Not LooksLikeAccountingInsightRequest(normalized) Then Return False

        ' A non-Nothing refusal means the current reader may not see analysis output. It is
        ' returned as a handled result so that no analyzer runs.
        Dim secrecyRefusal As SilaProcessResult = SilaTelegramSecrecy.RestrictedReaderRefusal()
        If secrecyRefusal IsNot Nothing Then
            result = secrecyRefusal
            Return True
        End If

        Dim analysis As SilaAccountingInsightAnalysisResult = Nothing
        Dim specificItemResult As SilaProcessResult = Nothing
        If VelratoInventoryMovementAnalyzer.TryAnalyzeSpecificItemRequest(chatId, cleanText, logContext, specificItemResult) Then
            result = specificItemResult
            Return True
        End If

        Dim orchestratorResult As SilaProcessResult = Nothing
        If SilaAccountingInventoryInsightService.TryProcessMessage(chatId, cleanText, logContext, orchestratorResult) Then
            result = orchestratorResult
            Return True
        End If

        ' analysis is filled in by the advisor when it takes the request; otherwise the keyword
        ' routing below assigns it.
        If SilaReconciliationAdvisorService.TryAnalyze(cleanText, logContext, analysis) Then
            result = BuildProcessResult(analysis)
            Return True
        End If

        ' Order decides overlaps: text naming both inventory words and a financial-risk phrase
        ' goes to the inventory analyzer. Text matching neither falls to the journal movement
        ' analyzer.
        If LooksLikeInventoryInsight(normalized) Then
            analysis = VelratoInventoryMovementAnalyzer.Analyze(cleanText, logContext)
        ElseIf LooksLikeFinancialRiskInsight(normalized) Then
            analysis = SilaAccountRiskAnalyzer.Analyze(cleanText, logContext)
        Else
            analysis = SilaJournalMovementAnalyzer.Analyze(cleanText, logContext)
        End If
        ' A missing or unhandled analysis still counts as handled. The user gets a failure reply
        ' asking for a period, account, warehouse or item.
        If analysis Is Nothing OrElse Not analysis.Handled Then
            result = SilaProcessResult.CreateFailure("لا أملك بيانات كافية للتحليل. حدد الفترة أو الحساب أو المخزن أو الصنف.", "")
            Return True
        End If

        result = BuildProcessResult(analysis)
        Return True
    End Function

    ''' <summary>
    ''' Exclusions run first, then acceptance rules. Text for an existing report, an execution
    ''' command or an actual stock count is rejected, unless it looks like specific-item analysis.
    ''' For example, "حلل القيود" passes every exclusion, has the verb "حلل" and the object "قيود",
    ''' and returns True.
    ''' </summary>
    Public Shared Function LooksLikeAccountingInsightRequest(text As String) As Boolean
        Dim normalized As String = Normalize(text)
        If normalized = "" Then Return False
        If IsProtectedExistingReportRequest(normalized) Then Return False
        If IsExplicitExecutionRequest(normalized) Then Return False
        If IsActualInventoryCountRequest(normalized) Then Return False
        If VelratoInventoryMovementAnalyzer.LooksLikeSpecificItemAnalysis(normalized) Then Return True
        If IsPlainMovementReportRequest(normalized) Then Return False

        ' Phrases that name a concrete anomaly or a draft-only settlement are accepted on their
        ' own, without needing a separate verb.
        If VelratoCanonicalTerms.ContainsAny(normalized, New String() {
           "قيود غير متوازنة", "قيد غير متوازن", "مدين بدون دائن",
           "دائن بدون مدين", "قيود بدون بيان", "قيد بدون بيان",
           "حسابات رئيسية", "حساب رئيسي", "رصيدها بالسالب", "رصيد بالسالب",
           "تكلفة صفر", "بدون تكلفة", "حركات مخزون بدون مخزن", "حركة بدون مخزن",
           "عجز وفائض", "فروقات خزينة", "رصيدها الفعلي", "الرصيد الفعلي",
           "حلل الفرق", "اقترح تسوية", "اقتراح تسوية", "اقترح قيود تسوية", "اقترح قيد تسوية",
           "بدون تنفيذ", "كنص فقط", "مسودة فقط"}) Then
            Return True
        End If

        ' A question or difference word (why, increase, shortage, match, compare) counts only when
        ' paired with an account, cash or stock noun. For example, "لماذا زاد رصيد الخزينة"
        ' matches both lists.
        If VelratoCanonicalTerms.ContainsAny(normalized, New String() {
           "لماذا", "سبب", "اسباب", "أسباب", "زاد", "زادت", "نقص", "ناقص",
           "عجز", "زيادة", "فرق", "فروقات", "طابق", "مطابقة", "يطابق", "قارن", "مقارنة"}) AndAlso
           VelratoCanonicalTerms.ContainsAny(normalized, New String() {
           "حساب", "حسابات", "رصيد", "كشف حساب", "خزينة", "الخزينة", "الصندوق",
           "مخزون", "المخزون", "مخزن", "المخزن", "صنف", "اصناف", "أصناف", "جرد"}) Then
            Return True
        End If

        ' Otherwise, text must contain an analysis verb and one of the object nouns below.
        If Not VelratoCanonicalTerms.ContainsAny(normalized, New String() {
           "حلل", "تحليل", "راجع", "مراجعة", "اكتشف", "افحص", "فحص",
           "اخطاء", "أخطاء", "مخاطر", "مؤشر", "مؤشرات", "هل يوجد", "هل توجد"}) Then
            Return False
        End If

        Return VelratoCanonicalTerms.ContainsAny(normalized, New String() {
           "قيود", "قيد", "حساب", "حسابات", "خزينة", "الخزينة", "الصندوق",
           "مخزون", "المخزون", "مخزن", "المخزن", "صنف", "اصناف", "أصناف",
           "تكلفة", "حركة"})
    End Function

    ''' <summary>
    ''' Never returns Nothing: an unresolved range becomes an empty VelratoPlanDateRange. Callers
    ''' then see blank From/To, which the two helpers below treat as "all periods".
    ''' </summary>
    Friend Shared Function ResolveDateRange(userText As String, logContext As SilaAiLogContext) As VelratoPlanDateRange
        Dim range As VelratoPlanDateRange = SilaDateRangeResolver.Resolve(userText, New VelratoPlanDateRange(), logContext)
        If range Is Nothing Then range = New VelratoPlanDateRange()
        Return range
    End Function

    Friend Shared Function FormatDateRange(range As VelratoPlanDateRange) As String
        ' A range missing either end is reported as all available periods instead of a half-open
        ' range.
        If range Is Nothing OrElse String.IsNullOrWhiteSpace(range.From) OrElse String.IsNullOrWhiteSpace(range.To) Then
            Return "كل الفترات المتاحة"
        End If

        Return range.From & " إلى " & range.To
    End Function

    ''' <summary>
    ''' Adds nothing when the range is incomplete, so the query stays unfiltered. The dates go in as
    ''' typed parameters, while dateExpression is spliced into the SQL text as is. The parameter
    ''' names are fixed, so each query list should receive this condition only once.
    ''' </summary>
    Friend Shared Sub AppendDateCondition(conditions As List(Of String), parameters As List(Of SqlParameter), dateExpression As String, range As VelratoPlanDateRange)
        If conditions Is Nothing OrElse parameters Is Nothing OrElse range Is Nothing Then Return
        If String.IsNullOrWhiteSpace(range.From) OrElse String.IsNullOrWhiteSpace(range.To) Then Return

        ' CONVERT to date drops the time part, so both end days are included in full.
        conditions.Add("CONVERT(date, " & dateExpression & ") BETWEEN @from_date AND @to_date")
        ' DateTime.Parse throws if From or To is not a parseable date in the current culture.
        parameters.Add(New SqlParameter("@from_date", SqlDbType.Date) With {.Value = DateTime.Parse(range.From)})
        parameters.Add(New SqlParameter("@to_date", SqlDbType.Date) With {.Value = DateTime.Parse(range.To)})
    End Sub

    ''' <summary>
    ''' Converts digits to Western form, then normalizes Arabic letters, trims and lowercases Latin
    ''' letters. All keyword lists in this class are compared against text in this form.
    ''' </summary>
    Friend Shared Function Normalize(text As String) As String
        Return VelratoCanonicalTerms.NormalizeArabic(VelratoCanonicalTerms.NormalizeDigitsToWestern(If(text, ""))).Trim().ToLowerInvariant()
    End Function

    Private Shared Function BuildProcessResult(analysis As SilaAccountingInsightAnalysisResult) As SilaProcessResult
        If analysis Is Nothing Then
            Return SilaProcessResult.CreateFailure("لا أملك بيانات كافية للتحليل.", "")
        End If

        ' A blank message is replaced with a "no matching analytical results" text, so the reply
        ' is never empty.
        Dim messageText As String = If(analysis.MessageText, "").Trim()
        If messageText = "" Then
            messageText = "لا توجد نتائج تحليلية مطابقة للطلب."
        End If

        ' RowsCount is clamped, so -3 is reported as 0. A missing SqlPreview becomes an empty
        ' string.
        Return SilaProcessResult.CreateSuccess(
            messageText,
            If(analysis.SqlPreview, ""),
            Math.Max(0, analysis.RowsCount),
            "accounting_insight",
            "",
            "",
            "",
            "application/pdf")
    End Function

    Private Shared Function LooksLikeInventoryInsight(normalized As String) As Boolean
        Return VelratoCanonicalTerms.ContainsAny(If(normalized, ""), New String() {
           "مخزون", "المخزون", "مخزن", "المخزن", "صنف", "اصناف", "أصناف",
           "تكلفة", "رصيدها بالسالب", "بدون تكلفة"})
    End Function

    Private Shared Function LooksLikeFinancialRiskInsight(normalized As String) As Boolean
        Return VelratoCanonicalTerms.ContainsAny(If(normalized, ""), New String() {
           "اخطاء مالية", "أخطاء مالية", "مخاطر مالية",
           "اكتشف اخطاء", "اكتشف أخطاء", "مؤشرات خطر",
           "راجع النظام", "راجع القيود"})
    End Function

    ''' <summary>
    ''' Requests for the trial balance, final reports, account statements, trading or
    ''' profit-and-loss accounts, the balance sheet, invoice reports or receipts are left to their
    ''' existing report handlers.
    ''' </summary>
    Private Shared Function IsProtectedExistingReportRequest(normalized As String) As Boolean
        Dim text As String = If(normalized, "")

        If SilaTrialBalanceReportService.LooksLikeTrialBalanceRequest(text) Then Return True
        If SilaFinalReportService.LooksLikeFinalReportRequest(text) Then Return True
        If text.Contains("كشف حساب") Then Return True
        If text.Contains("حساب المتاجرة") OrElse text.Contains("الارباح والخسائر") OrElse text.Contains("الأرباح والخسائر") OrElse text.Contains("الميزانية") Then Return True
        If text.Contains("تقرير فواتير") OrElse text.Contains("حركة فواتير") OrElse text.Contains("ايصال") OrElse text.Contains("إيصال") Then Return True

        Return False
    End Function

    ''' <summary>
    ''' Rejects commands that would create, post or save records. A bare verb counts when it is
    ''' paired with an entry, count, invoice or receipt noun; for example, "سجل فاتورة" returns
    ''' True.
    ''' </summary>
    Private Shared Function IsExplicitExecutionRequest(normalized As String) As Boolean
        Dim text As String = If(normalized, "")
        If VelratoCanonicalTerms.ContainsAny(text, New String() {
           "انشئ قيد", "أنشئ قيد", "إنشاء قيد", "اعمل قيد", "سجل قيد",
           "رحل قيد", "رحّل قيد", "ترحيل قيد", "احفظ قيد", "حفظ قيد",
           "انشاء قيد مالي", "إنشاء قيد مالي", "أنشئ قيد مالي"}) Then
            Return True
        End If

        Return VelratoCanonicalTerms.ContainsAny(text, New String() {"انشئ", "أنشئ", "إنشاء", "اعمل", "سجل", "احفظ", "نفذ", "نفّذ"}) AndAlso
               VelratoCanonicalTerms.ContainsAny(text, New String() {"قيد", "قيود", "جرد", "فاتورة", "ايصال", "إيصال"})
    End Function

    ''' <summary>
    ''' A count request is text with "جرد" plus an item, warehouse or quantity word and no analysis
    ''' or difference word. "جرد المخزن" is rejected as a count, while "حلل جرد المخزن" is allowed
    ''' through.
    ''' </summary>
    Private Shared Function IsActualInventoryCountRequest(normalized As String) As Boolean
        Dim text As String = If(normalized, "")
        If Not text.Contains("جرد") Then Return False

        If VelratoCanonicalTerms.ContainsAny(text, New String() {"حلل", "تحليل", "راجع", "اقترح", "اقتراح", "فرق", "عجز", "فائض"}) Then Return False
        Return VelratoCanonicalTerms.ContainsAny(text, New String() {"صنف", "اصناف", "أصناف", "مخزن", "المخزن", "كمية", "الكميه", "الكمية"})
    End Function

    ''' <summary>
    ''' Asking for "حركة المخزون" without any review word is treated as a plain movement report, not
    ''' an analysis.
    ''' </summary>
    Private Shared Function IsPlainMovementReportRequest(normalized As String) As Boolean
        Dim text As String = If(normalized, "")
        If VelratoCanonicalTerms.ContainsAny(text, New String() {"حلل", "تحليل", "راجع", "مراجعة", "اكتشف", "اخطاء", "أخطاء", "مخاطر"}) Then
            Return False
        End If

        Return text.Contains("حركة المخزون")
    End Function
End Class

''' <summary>
''' Carries one analyzer's outcome. Handled left False makes TryProcessMessage reply with the
''' insufficient-data failure, and RowsCount is clamped to zero when it is converted.
''' </summary>
Public Class SilaAccountingInsightAnalysisResult
    Public Property Handled As Boolean = False
    Public Property MessageText As String = ""
    Public Property SqlPreview As String = ""
    Public Property RowsCount As Integer = 0
End Class

Friend NotInheritable Class SilaReadOnlySqlGuard
    Private Sub New()
    End Sub

    Public Shared Function ExecuteSelect(
        sql As String,
        parameters As IEnumerable(Of SqlParameter),
        logContext As SilaAiLogContext,
        source As String) As DataTable
        Throw New InvalidOperationException("لم يكتمل ربط هذا التحليل بالتقرير الأصلي؛ لا يمكن إصدار أرقام موثوقة منه حاليًا. استخدم التقرير الأصلي من قائمة التقارير.")
    End Function

    Private Shared Function IsReadOnlySelect(sql As String) As Boolean
        Dim text As String = If(sql, "").Trim()
        If text = "" Then Return False

        Dim upper As String = text.ToUpperInvariant()
        If Not upper.StartsWith("SELECT", StringComparison.Ordinal) AndAlso
           Not upper.StartsWith("WITH", StringComparison.Ordinal) Then
            Return False
        End If

        If System.Text.RegularExpressions.Regex.IsMatch(upper, "\b(INSERT|UPDATE|DELETE|MERGE|EXEC|EXECUTE|ALTER|DROP|CREATE|TRUNCATE|GRANT|REVOKE|BACKUP|RESTORE)\b", System.Text.RegularExpressions.RegexOptions.CultureInvariant) Then
            Return False
        End If

        If System.Text.RegularExpressions.Regex.IsMatch(upper, ";\s*\S", System.Text.RegularExpressions.RegexOptions.CultureInvariant) Then
            Return False
        End If

        Return True
    End Function

    Private Shared Function LeftSafe(value As String, maxLength As Integer) As String
        Dim text As String = If(value, "")
        If maxLength <= 0 OrElse text.Length <= maxLength Then Return text
        Return text.Substring(0, maxLength)
    End Function
End Class
