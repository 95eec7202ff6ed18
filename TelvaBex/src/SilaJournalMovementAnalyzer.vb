' Answers Arabic questions about journal entries by running read-only SQL over the journal lines
' table TblQaid, joined to its header table TblQaidNo. Analyze looks for keywords in the
' normalized request and hands it to one check: unbalanced journals, journals with no note,
' postings to accounts that have children, possible duplicates, the movement of a single account,
' or a fallback summary of the period. Each check resolves a date range from the raw request text.
' It then builds a WHERE list of soft-delete, pending-document and date conditions with matching
' SqlParameters, and runs the query through SilaReadOnlySqlGuard.ExecuteSelect under its own tag.
' The row-listing checks share BuildRowsMessage. The summary and account checks build their text
' directly, and every result carries the SQL text and the row count.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Holds only shared members, and the private constructor prevents instances.
''' </summary>
Public NotInheritable Class SilaJournalMovementAnalyzer
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Keyword groups are tested in a fixed order and the first match wins, so a request that
    ''' mentions both imbalance and duplication goes to the imbalance check. Matching runs on the
    ''' normalized text, while each handler receives the original userText so it can parse dates and
    ''' account names itself.
    ''' </summary>
    Public Shared Function Analyze(userText As String, logContext As SilaAiLogContext) As SilaAccountingInsightAnalysisResult
        Dim text = SilaAccountingInsightService.Normalize(userText)

        If VelratoCanonicalTerms.ContainsAny(text, "غير متوازنة", "غير متوازن", "مدين بدون دائن", "دائن بدون مدين") Then
            Return AnalyzeUnbalancedJournals(userText, logContext)
        End If

        If VelratoCanonicalTerms.ContainsAny(text, "بدون بيان", "بلا بيان", "بدون شرح", "بلا شرح") Then
            Return AnalyzeMissingNotes(userText, logContext)
        End If

        If VelratoCanonicalTerms.ContainsAny(text, "حسابات رئيسية", "حساب رئيسي", "ليست تحليلية", "غير تحليلية") Then
            Return AnalyzeParentAccountsUsed(userText, logContext)
        End If

        If VelratoCanonicalTerms.ContainsAny(text, "مكررة", "تكرار", "مكرر") Then
            Return AnalyzePossibleDuplicates(userText, logContext)
        End If

        If VelratoCanonicalTerms.ContainsAny(text, "حركة حساب", "تحليل حساب", "حساب t", "t-account") Then
            Return AnalyzeAccountMovement(userText, logContext)
        End If

        ' A request that matches no keyword group still gets a result: the period-wide totals.
        Return AnalyzeJournalSummary(userText, logContext)
    End Function

    ''' <summary>
    ''' Sums debit (ma) and credit (da) per journal and keeps the journals whose net is off. For
    ''' example, lines of debit 100 and 50 against credit 120 give a Difference of 30, so the
    ''' journal is listed.
    ''' </summary>
    Friend Shared Function AnalyzeUnbalancedJournals(userText As String, logContext As SilaAiLogContext) As SilaAccountingInsightAnalysisResult
        Dim range = SilaAccountingInsightService.ResolveDateRange(userText, logContext)
        ' The list starts with the line-level soft-delete predicate. AppendDateCondition then adds
        ' a date clause and its parameters when the range has one.
        Dim where As New List(Of String) From {SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaid", "q", "Del")}
        Dim parameters As New List(Of SqlParameter)()
        SilaAccountingInsightService.AppendDateCondition(where, parameters, "n.DocumentDate", range)
        Dim headerDel = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaidNo", "n", "Del")
        ' The code treats the literal "1 = 1" as the helper's no-filter result, so it adds only a
        ' real header predicate to the list.
        If headerDel <> "1 = 1" Then
            where.Add(headerDel)
        End If

        ' Only QaidID is grouped, so MIN picks a single DocumentNo and DocumentDate per journal.
        ' Pending documents (DocumentWait = 1) are excluded. The 0.001 threshold matches the
        ' three-decimal scale of the casts, and rows are sorted by the size of the gap, largest
        ' first, with at most 50 returned.
        Dim sql As String = "SELECT TOP 50
  q.QaidID,
  MIN(CONVERT(NVARCHAR(100), n.DocumentNo)) AS DocumentNo,
  MIN(CONVERT(date, n.DocumentDate)) AS DocumentDate,
  CAST(SUM(ISNULL(q.ma, 0)) AS decimal(18,3)) AS TotalDebit,
  CAST(SUM(ISNULL(q.da, 0)) AS decimal(18,3)) AS TotalCredit,
  CAST(SUM(ISNULL(q.ma, 0) - ISNULL(q.da, 0)) AS decimal(18,3)) AS Difference
FROM TblQaid q WITH (NOLOCK)
JOIN TblQaidNo n WITH (NOLOCK) ON n.QaidID = q.QaidID
WHERE " & String.Join(" AND ", where.ToArray()) & "
  AND ISNULL(q.DocumentWait, 0) <> 1
GROUP BY q.QaidID
HAVING ABS(SUM(ISNULL(q.ma, 0) - ISNULL(q.da, 0))) > 0.001
ORDER BY ABS(SUM(ISNULL(q.ma, 0) - ISNULL(q.da, 0))) DESC, q.QaidID DESC"

        Dim dt = SilaReadOnlySqlGuard.ExecuteSelect(sql, parameters, logContext, "journal_unbalanced")
        ' The severity is passed as high, and the formatter prints the journal, the document, both
        ' totals and the difference for each row.
        Return BuildRowsMessage(dt, sql, "مراجعة القيود غير المتوازنة", "الفترة: " & SilaAccountingInsightService.FormatDateRange(range), "لا توجد قيود غير متوازنة ضمن الفلاتر المحددة.", Function(row) "قيد " & ValueText(row, "QaidID") & " | مستند " & ValueText(row, "DocumentNo") & " | مدين " & Money(row, "TotalDebit") & " | دائن " & Money(row, "TotalCredit") & " | الفرق " & Money(row, "Difference"), "عالية", "راجع هذه القيود قبل الإقفال لأنها مؤشر مباشر على خلل في توازن القيد.", logContext)
    End Function

    ''' <summary>
    ''' Produces one totals block for the period: the number of distinct journals, the number of
    ''' lines, and the debit, credit and net figures. Each of these figures is filtered like the
    ''' other checks.
    ''' </summary>
    Friend Shared Function AnalyzeJournalSummary(userText As String, logContext As SilaAiLogContext) As SilaAccountingInsightAnalysisResult
        Dim range = SilaAccountingInsightService.ResolveDateRange(userText, logContext)
        Dim where As New List(Of String) From {SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaid", "q", "Del"), "ISNULL(q.DocumentWait, 0) <> 1"}
        Dim parameters As New List(Of SqlParameter)()
        SilaAccountingInsightService.AppendDateCondition(where, parameters, "n.DocumentDate", range)
        Dim headerDel = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaidNo", "n", "Del")
        If headerDel <> "1 = 1" Then
            where.Add(headerDel)
        End If

        ' An aggregate with no GROUP BY yields a single row. The outer ISNULL turns a SUM over no
        ' matching lines into 0 instead of NULL.
        Dim sql As String = "SELECT
  COUNT(DISTINCT q.QaidID) AS JournalCount,
  COUNT(*) AS LineCount,
  CAST(ISNULL(SUM(ISNULL(q.ma, 0)), 0) AS decimal(18,3)) AS TotalDebit,
  CAST(ISNULL(SUM(ISNULL(q.da, 0)), 0) AS decimal(18,3)) AS TotalCredit,
  CAST(ISNULL(SUM(ISNULL(q.ma, 0) - ISNULL(q.da, 0)), 0) AS decimal(18,3)) AS NetMovement
FROM TblQaid q WITH (NOLOCK)
JOIN TblQaidNo n WITH (NOLOCK) ON n.QaidID = q.QaidID
WHERE " & String.Join(" AND ", where.ToArray())
        Dim dt = SilaReadOnlySqlGuard.ExecuteSelect(sql, parameters, logContext, "journal_summary")
        Dim sb As New StringBuilder()
        sb.AppendLine("تحليل حركة القيود")
        sb.AppendLine("الفترة: " & SilaAccountingInsightService.FormatDateRange(range))
        sb.AppendLine()
        If dt.Rows.Count = 0 Then
            sb.AppendLine("لا توجد بيانات قيود مطابقة.")
        Else
            Dim row = dt.Rows(0)
            sb.AppendLine("عدد القيود: " & ValueText(row, "JournalCount"))
            sb.AppendLine("عدد السطور: " & ValueText(row, "LineCount"))
            sb.AppendLine("إجمالي المدين: " & Money(row, "TotalDebit"))
            sb.AppendLine("إجمالي الدائن: " & Money(row, "TotalCredit"))
            sb.AppendLine("صافي الحركة: " & Money(row, "NetMovement"))
            sb.AppendLine()
            sb.AppendLine("ملاحظات:")
            sb.AppendLine("هذا تحليل قراءة فقط من TblQaid/TblQaidNo. لا يوجد حفظ أو ترحيل.")
            sb.AppendLine()
            sb.AppendLine("التوصية:")
            sb.AppendLine("للمراجعة العميقة اطلب: راجع القيود غير المتوازنة، أو القيود بدون بيان، أو القيود المكررة.")
        End If

        ' RowsCount reports the rows in the result table, not the journal count, so a successful
        ' summary reports 1.
        Return New SilaAccountingInsightAnalysisResult() With {.Handled = True, .MessageText = sb.ToString().Trim(), .SqlPreview = sql, .RowsCount = If(dt Is Nothing, 0, dt.Rows.Count)}
    End Function

    ''' <summary>
    ''' Extracts an account name from the request and resolves it to a tree entity. It then computes
    ''' an opening balance, the period debit and credit, and the closing balance for that account
    ''' alone.
    ''' </summary>
    Friend Shared Function AnalyzeAccountMovement(userText As String, logContext As SilaAiLogContext) As SilaAccountingInsightAnalysisResult
        Dim accountText = ExtractAccountText(userText)
        ' With no account text left after stripping, the method asks for an account, giving a
        ' sample request, and runs no query.
        If accountText = "" Then
            Return New SilaAccountingInsightAnalysisResult() With {.Handled = True, .MessageText = "أحتاج تحديد الحساب للتحليل. مثال: حلل حركة حساب الخزينة الرئيسية شهر 4."}
        End If

        ' An unresolved or missing resolution returns a message listing the resolver's
        ' suggestions, and no SQL is run.
        Dim resolution = SilaTreeResolver.Resolve(New VelratoEntityRef("account") With {.Text = accountText}, "account", logContext)
        If resolution Is Nothing OrElse Not resolution.IsResolved Then
            Return New SilaAccountingInsightAnalysisResult() With {.Handled = True, .MessageText = BuildAccountNotResolvedMessage(accountText, resolution)}
        End If

        Dim account = resolution.ResolvedEntity
        Dim range = SilaAccountingInsightService.ResolveDateRange(userText, logContext)
        ' The resolved account's Id feeds @tree_id, which the WHERE clause uses to restrict lines
        ' to that account.
        Dim parameters As New List(Of SqlParameter)() From {New SqlParameter("@tree_id", SqlDbType.Int) With {.Value = account.Id.Value}}
        Dim dateSql = ""
        ' The date filter and both date parameters are added only when both ends of the range are
        ' non-empty; a half-open range is treated as no range.
        If range IsNot Nothing AndAlso range.From <> "" AndAlso range.To <> "" Then
            dateSql = "AND CONVERT(date, n.DocumentDate) BETWEEN @from_date AND @to_date"
            parameters.Add(New SqlParameter("@from_date", SqlDbType.Date) With {.Value = Date.Parse(range.From)})
            parameters.Add(New SqlParameter("@to_date", SqlDbType.Date) With {.Value = Date.Parse(range.To)})
        End If

        Dim openingSql = "CAST(0 AS decimal(18,3))"
        ' The opening balance is the net (debit minus credit) of this account's lines dated before
        ' the range start. It stays 0 unless both ends are set, as the period then covers all dates.
        If dateSql <> "" Then
            openingSql = "CAST(ISNULL(SUM(CASE WHEN CONVERT(date, n.DocumentDate) < @from_date THEN ISNULL(q.ma,0)-ISNULL(q.da,0) ELSE 0 END), 0) AS decimal(18,3))"
        End If

        ' Each period column uses "CASE WHEN 1=1 <dateSql>". When dateSql is empty the condition
        ' is just 1=1, so every line of the account counts toward the period; otherwise only lines
        ' inside the range count. Without the 1=1 prefix, the leading AND in dateSql would be
        ' invalid SQL.
        Dim sql As String = "SELECT
  " & openingSql & " AS OpeningBalance,
  CAST(ISNULL(SUM(CASE WHEN 1=1 " & dateSql & " THEN ISNULL(q.ma,0) ELSE 0 END), 0) AS decimal(18,3)) AS PeriodDebit,
  CAST(ISNULL(SUM(CASE WHEN 1=1 " & dateSql & " THEN ISNULL(q.da,0) ELSE 0 END), 0) AS decimal(18,3)) AS PeriodCredit,
  CAST(ISNULL(SUM(CASE WHEN 1=1 " & dateSql & " THEN ISNULL(q.ma,0)-ISNULL(q.da,0) ELSE 0 END), 0) AS decimal(18,3)) AS PeriodNet
FROM TblQaid q WITH (NOLOCK)
JOIN TblQaidNo n WITH (NOLOCK) ON n.QaidID = q.QaidID
WHERE q.TreeID = @tree_id
  AND " & SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaid", "q", "Del") & "
  AND ISNULL(q.DocumentWait, 0) <> 1"
        Dim dt = SilaReadOnlySqlGuard.ExecuteSelect(sql, parameters, logContext, "journal_account_movement")
        ' When there is no row, row stays Nothing and DecimalValue yields 0 for each figure, so
        ' the report shows zeros instead of failing.
        Dim row As DataRow = If(dt.Rows.Count > 0, dt.Rows(0), Nothing)
        Dim opening = DecimalValue(row, "OpeningBalance")
        Dim debit = DecimalValue(row, "PeriodDebit")
        Dim credit = DecimalValue(row, "PeriodCredit")
        ' The closing balance is opening plus debit minus credit; for example, 200 + 50 - 80 gives
        ' 170. PeriodNet is selected but not read here.
        Dim final = opening + debit - credit
        Dim sb As New StringBuilder()
        sb.AppendLine("تحليل حركة الحساب")
        sb.AppendLine("الحساب: " & account.Code & " - " & account.Name)
        sb.AppendLine("الفترة: " & SilaAccountingInsightService.FormatDateRange(range))
        sb.AppendLine()
        sb.AppendLine("الرصيد الافتتاحي: " & opening.ToString("0.000", CultureInfo.InvariantCulture))
        sb.AppendLine("إجمالي المدين: " & debit.ToString("0.000", CultureInfo.InvariantCulture))
        sb.AppendLine("إجمالي الدائن: " & credit.ToString("0.000", CultureInfo.InvariantCulture))
        sb.AppendLine("الرصيد النهائي: " & final.ToString("0.000", CultureInfo.InvariantCulture))
        sb.AppendLine()
        ' A negative closing balance (credit exceeding debit overall) is marked medium severity,
        ' and anything else low.
        sb.AppendLine("درجة الخطورة: " & If(final < 0D, "متوسطة", "منخفضة"))
        sb.AppendLine("التوصية: راجع الحركات الكبيرة أو القيود بدون بيان إذا كان الرصيد غير متوقع.")
        Return New SilaAccountingInsightAnalysisResult() With {.Handled = True, .MessageText = sb.ToString().Trim(), .SqlPreview = sql, .RowsCount = If(dt Is Nothing, 0, dt.Rows.Count)}
    End Function

    ''' <summary>
    ''' Lists journals with no note. A line counts as having no note when its trimmed Note is empty,
    ''' and, where the header has a QaidNote column, that must be empty too.
    ''' </summary>
    Private Shared Function AnalyzeMissingNotes(userText As String, logContext As SilaAiLogContext) As SilaAccountingInsightAnalysisResult
        Dim range = SilaAccountingInsightService.ResolveDateRange(userText, logContext)
        Dim where As New List(Of String) From {SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaid", "q", "Del"), "ISNULL(q.DocumentWait, 0) <> 1"}
        Dim parameters As New List(Of SqlParameter)()
        SilaAccountingInsightService.AppendDateCondition(where, parameters, "n.DocumentDate", range)
        Dim noteCondition = "LTRIM(RTRIM(ISNULL(q.Note, N''))) = N''"
        ' The header note condition is added only when the column exists, so the query runs on
        ' schemas without it.
        If SilaRuntimeSchemaInspector.HasDatabaseColumn("TblQaidNo", "QaidNote") Then
            noteCondition = "(" & noteCondition & " AND LTRIM(RTRIM(ISNULL(n.QaidNote, N''))) = N'')"
        End If
        where.Add(noteCondition)

        ' Grouping by document number and date as well as QaidID lets them be selected directly.
        ' The newest documents come first, with at most 50 returned.
        Dim sql As String = "SELECT TOP 50
  q.QaidID,
  CONVERT(NVARCHAR(100), n.DocumentNo) AS DocumentNo,
  CONVERT(date, n.DocumentDate) AS DocumentDate,
  CAST(SUM(ISNULL(q.ma, 0)) AS decimal(18,3)) AS TotalDebit,
  CAST(SUM(ISNULL(q.da, 0)) AS decimal(18,3)) AS TotalCredit
FROM TblQaid q WITH (NOLOCK)
JOIN TblQaidNo n WITH (NOLOCK) ON n.QaidID = q.QaidID
WHERE " & String.Join(" AND ", where.ToArray()) & "
GROUP BY q.QaidID, n.DocumentNo, n.DocumentDate
ORDER BY n.DocumentDate DESC, q.QaidID DESC"
        Dim dt = SilaReadOnlySqlGuard.ExecuteSelect(sql, parameters, logContext, "journal_missing_notes")
        Return BuildRowsMessage(dt, sql, "مراجعة القيود بدون بيان", "الفترة: " & SilaAccountingInsightService.FormatDateRange(range), "لا توجد قيود بدون بيان ضمن الفلاتر المحددة.", Function(row) "قيد " & ValueText(row, "QaidID") & " | مستند " & ValueText(row, "DocumentNo") & " | التاريخ " & ValueText(row, "DocumentDate"), "متوسطة", "أكمل البيان قبل الإقفال حتى تكون الحركة قابلة للمراجعة.", logContext)
    End Function

    ''' <summary>
    ''' Finds accounts that received journal lines even though other accounts list them as parent.
    ''' It groups the lines per account, so the most-used accounts come first.
    ''' </summary>
    Private Shared Function AnalyzeParentAccountsUsed(userText As String, logContext As SilaAiLogContext) As SilaAccountingInsightAnalysisResult
        Dim range = SilaAccountingInsightService.ResolveDateRange(userText, logContext)
        Dim where As New List(Of String) From {SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaid", "q", "Del"), SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "t", "Del"), "ISNULL(q.DocumentWait, 0) <> 1"}
        ' When the permission service returns a condition, it limits the accounts to those the
        ' current user may see; an empty string adds nothing.
        Dim visibility = SilaPermissionService.BuildCurrentTreeVisibilityCondition("t", logContext)
        If visibility <> "" Then
            where.Add(visibility)
        End If
        Dim parameters As New List(Of SqlParameter)()
        SilaAccountingInsightService.AppendDateCondition(where, parameters, "n.DocumentDate", range)
        ' Child accounts are tested with their own soft-delete predicate, so an account whose
        ' children are all deleted is not reported.
        Dim childDel = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "child", "Del")

        ' The EXISTS test marks an account as a parent when at least one non-deleted TblTree row
        ' has TreeParentID equal to that account's TreeID.
        Dim sql As String = "SELECT TOP 50" & vbLf & "  q.TreeID,
  ISNULL(t.TreeNum, N'') AS TreeNum,
  ISNULL(t.TreeName, N'') AS TreeName,
  COUNT(*) AS MovementLines,
  CAST(SUM(ISNULL(q.ma,0)) AS decimal(18,3)) AS TotalDebit,
  CAST(SUM(ISNULL(q.da,0)) AS decimal(18,3)) AS TotalCredit
FROM TblQaid q WITH (NOLOCK)
JOIN TblQaidNo n WITH (NOLOCK) ON n.QaidID = q.QaidID
JOIN TblTree t WITH (NOLOCK) ON t.TreeID = q.TreeID
WHERE " & String.Join(" AND ", where.ToArray()) & "
  AND EXISTS (SELECT 1 FROM TblTree child WITH (NOLOCK) WHERE child.TreeParentID = q.TreeID AND " & childDel & ")
GROUP BY q.TreeID, t.TreeNum, t.TreeName
ORDER BY MovementLines DESC, q.TreeID"
        Dim dt = SilaReadOnlySqlGuard.ExecuteSelect(sql, parameters, logContext, "journal_parent_accounts_used")
        Return BuildRowsMessage(dt, sql, "مراجعة استخدام الحسابات الرئيسية في القيود", "الفترة: " & SilaAccountingInsightService.FormatDateRange(range), "لا توجد حركات على حسابات رئيسية ضمن الفلاتر المحددة.", Function(row) ValueText(row, "TreeNum") & " - " & ValueText(row, "TreeName") & " | عدد السطور " & ValueText(row, "MovementLines") & " | مدين " & Money(row, "TotalDebit") & " | دائن " & Money(row, "TotalCredit"), "عالية", "يفضل استخدام الحسابات التحليلية فقط في القيود.", logContext)
    End Function

    ''' <summary>
    ''' Flags journals as possible duplicates when they share the same date, line count, total debit
    ''' and total credit.
    ''' </summary>
    Private Shared Function AnalyzePossibleDuplicates(userText As String, logContext As SilaAiLogContext) As SilaAccountingInsightAnalysisResult
        Dim range = SilaAccountingInsightService.ResolveDateRange(userText, logContext)
        Dim where As New List(Of String) From {SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaid", "q", "Del"), "ISNULL(q.DocumentWait, 0) <> 1"}
        Dim parameters As New List(Of SqlParameter)()
        SilaAccountingInsightService.AppendDateCondition(where, parameters, "n.DocumentDate", range)

        ' The CTE reduces each journal to one signature row, and the outer query groups equal
        ' signatures. For example, two journals on the same day, each with 2 lines and 500 on each
        ' side, form a group with DuplicateCount 2, with the smaller and larger QaidID shown as
        ' the first and last.
        Dim sql As String = "WITH JournalTotals AS (
    SELECT
      q.QaidID,
      CONVERT(date, n.DocumentDate) AS DocumentDate,
      COUNT(*) AS LineCount,
      CAST(SUM(ISNULL(q.ma,0)) AS decimal(18,3)) AS TotalDebit,
      CAST(SUM(ISNULL(q.da,0)) AS decimal(18,3)) AS TotalCredit
    FROM TblQaid q WITH (NOLOCK)
    JOIN TblQaidNo n WITH (NOLOCK) ON n.QaidID = q.QaidID
    WHERE " & String.Join(" AND ", where.ToArray()) & "
    GROUP BY q.QaidID, CONVERT(date, n.DocumentDate)
)
SELECT TOP 50
  DocumentDate,
  LineCount,
  TotalDebit,
  TotalCredit,
  COUNT(*) AS DuplicateCount,
  MIN(QaidID) AS FirstQaidID,
  MAX(QaidID) AS LastQaidID
FROM JournalTotals
GROUP BY DocumentDate, LineCount, TotalDebit, TotalCredit
HAVING COUNT(*) > 1
ORDER BY DuplicateCount DESC, DocumentDate DESC"
        Dim dt = SilaReadOnlySqlGuard.ExecuteSelect(sql, parameters, logContext, "journal_possible_duplicates")
        Return BuildRowsMessage(dt, sql, "مراجعة القيود المكررة المحتملة", "الفترة: " & SilaAccountingInsightService.FormatDateRange(range), "لا توجد مؤشرات تكرار واضحة حسب التاريخ والإجماليات وعدد السطور.", Function(row) "التاريخ " & ValueText(row, "DocumentDate") & " | التكرار " & ValueText(row, "DuplicateCount") & " | من قيد " & ValueText(row, "FirstQaidID") & " إلى " & ValueText(row, "LastQaidID") & " | الإجمالي " & Money(row, "TotalDebit"), "متوسطة", "هذا مؤشر احتمالي فقط؛ راجع تفاصيل القيود قبل أي إجراء.", logContext)
    End Function

    ''' <summary>
    ''' Builds the message for the row-listing checks: a title, a filter line, then either the empty
    ''' text or up to ten numbered rows drawn by rowFormatter, followed by severity, recommendation
    ''' and a read-only notice.
    ''' </summary>
    Private Shared Function BuildRowsMessage(dt As DataTable, sql As String, title As String, filterLine As String, emptyText As String, rowFormatter As Func(Of DataRow, String), riskLevel As String, recommendation As String, logContext As SilaAiLogContext) As SilaAccountingInsightAnalysisResult
        Dim sb As New StringBuilder()
        sb.AppendLine(title)
        sb.AppendLine(filterLine)
        sb.AppendLine()
        ' A null or empty table always reports low severity, whatever riskLevel the caller passed.
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            sb.AppendLine(emptyText)
            sb.AppendLine()
            sb.AppendLine("درجة الخطورة: منخفضة")
        Else
            sb.AppendLine("النتائج:")
            Dim index = 1
            For Each row As DataRow In dt.Rows
                sb.AppendLine(index.ToString(CultureInfo.InvariantCulture) & ". " & rowFormatter(row))
                index += 1
                ' index starts at 1 and is incremented after each row, so it passes 10 right after
                ' the tenth row. With 25 rows, rows 1 to 10 are printed and the note about hidden
                ' results follows.
                If index > 10 Then Exit For
            Next
            If dt.Rows.Count > 10 Then sb.AppendLine("... وتم إخفاء باقي النتائج من الرسالة المختصرة.")
            sb.AppendLine()
            sb.AppendLine("درجة الخطورة: " & riskLevel)
        End If
        sb.AppendLine("التوصية: " & recommendation)
        sb.AppendLine()
        sb.AppendLine("ملاحظة: هذا تحليل قراءة فقط من قاعدة البيانات، ولم يتم تنفيذ أي حفظ أو ترحيل.")
        Return New SilaAccountingInsightAnalysisResult() With {.Handled = True, .MessageText = sb.ToString().Trim(), .SqlPreview = sql, .RowsCount = If(dt Is Nothing, 0, dt.Rows.Count)}
    End Function

    ''' <summary>
    ''' Isolates the account name by removing date expressions, the English words "account" and
    ''' "t-account", and a fixed set of Arabic command words and prepositions. It then collapses the
    ''' whitespace.
    ''' </summary>
    Private Shared Function ExtractAccountText(userText As String) As String
        Dim value = SilaDateRangeResolver.StripDateExpressions(If(userText, ""))
        value = Regex.Replace(value, "(?i)\b(t-account|account)\b", " ")
        For Each word In {"حلل", "تحليل", "راجع", "مراجعة", "حركة", "حساب", "للحساب", "على", "في"}
            ' Each word is removed only as a whole space-delimited token and replaced with a
            ' space, so the same letters inside a longer account name are kept.
            value = Regex.Replace(value, "(^|\s)" & Regex.Escape(word) & "(\s|$)", " ", RegexOptions.IgnoreCase)
        Next
        value = Regex.Replace(value, "\s+", " ").Trim()
        ' The final trim removes leftover colons, hyphens and spaces at either end, so "حساب:
        ' الخزينة" yields just the name.
        Return value.Trim(" "c, ":"c, "-"c)
    End Function

    ''' <summary>
    ''' Echoes the unresolved text and lists up to five non-null suggestions, each as its secondary
    ''' label followed by its label.
    ''' </summary>
    Private Shared Function BuildAccountNotResolvedMessage(accountText As String, resolution As SilaEntityResolutionResult) As String
        Dim sb As New StringBuilder()
        sb.AppendLine("لم أستطع تحديد الحساب للتحليل:")
        sb.AppendLine("«" & accountText & "»")
        If resolution IsNot Nothing AndAlso resolution.Suggestions IsNot Nothing AndAlso resolution.Suggestions.Count > 0 Then
            sb.AppendLine()
            sb.AppendLine("اقتراحات قريبة:")
            Dim count = 0
            For Each suggestion In resolution.Suggestions
                If suggestion Is Nothing Then Continue For
                sb.AppendLine("- " & suggestion.SecondaryLabel & " - " & suggestion.Label)
                count += 1
                If count >= 5 Then Exit For
            Next
        End If
        sb.AppendLine()
        sb.AppendLine("اكتب اسم الحساب بشكل أدق.")
        Return sb.ToString().Trim()
    End Function

    ''' <summary>
    ''' Reads a column as Decimal by converting the value to an invariant-culture string and parsing
    ''' it. A null row, an absent column, DBNull or unparsable text all give 0.
    ''' </summary>
    Friend Shared Function DecimalValue(row As DataRow, columnName As String) As Decimal
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then Return 0D
        Dim value As Decimal = 0D
        Decimal.TryParse(Convert.ToString(row(columnName), CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, value)
        Return value
    End Function

    ''' <summary>
    ''' Returns the trimmed invariant-culture text of a column; a null row, an absent column or
    ''' DBNull give an empty string.
    ''' </summary>
    Friend Shared Function ValueText(row As DataRow, columnName As String) As String
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then Return ""
        Return Convert.ToString(row(columnName), CultureInfo.InvariantCulture).Trim()
    End Function

    ''' <summary>
    ''' Formats an amount with three decimals and a period separator; a missing value prints as
    ''' 0.000.
    ''' </summary>
    Friend Shared Function Money(row As DataRow, columnName As String) As String
        Return DecimalValue(row, columnName).ToString("0.000", CultureInfo.InvariantCulture)
    End Function
End Class
