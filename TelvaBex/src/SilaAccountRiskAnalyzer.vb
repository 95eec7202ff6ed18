' Produces a read-only Arabic summary of three accounting risk indicators for an optional date
' range taken from the user's text. The indicators are unbalanced journals, journal lines with no
' note, and lines posted to accounts that have children. One SELECT returns all three counts. The
' counts are mapped to a risk level, and the message is returned together with the SQL text so the
' caller can show both.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text

Public NotInheritable Class SilaAccountRiskAnalyzer
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The range comes from the request text. When both bounds resolve, every count is limited to
    ''' that period; otherwise all history is counted.
    ''' </summary>
    Public Shared Function Analyze(userText As String, logContext As SilaAiLogContext) As SilaAccountingInsightAnalysisResult
        Dim range = SilaAccountingInsightService.ResolveDateRange(userText, logContext)
        Dim parameters As New List(Of SqlParameter)()
        Dim dateCondition As String = ""
        ' A date filter is added only when both bounds are non-empty. DateTime.Parse throws if a
        ' bound is not a parseable date.
        If range IsNot Nothing AndAlso range.From <> "" AndAlso range.To <> "" Then
            ' CONVERT(date, ...) drops the time part, so lines dated any time on the to_date day
            ' are still included.
            dateCondition = " AND CONVERT(date, n.DocumentDate) BETWEEN @from_date AND @to_date "
            parameters.Add(New SqlParameter("@from_date", SqlDbType.Date) With {.Value = DateTime.Parse(range.From)})
            parameters.Add(New SqlParameter("@to_date", SqlDbType.Date) With {.Value = DateTime.Parse(range.To)})
        End If

        ' Soft-delete predicates are spliced into the SQL as text. They are built once and reused
        ' in every subquery, so all three counts see the same rows.
        Dim qaidDeletePredicate As String = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaid", "q", "Del")
        Dim treeDeletePredicate As String = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "child", "Del")
        ' A line counts as missing a note when q.Note is null or only spaces. If the header table
        ' has a QaidNote column, the header note must be blank too. For example, a blank line note
        ' under a header noted "rent" is not counted.
        Dim missingNoteMissingPredicate = "LTRIM(RTRIM(ISNULL(q.Note, N''))) = N''"
        If SilaRuntimeSchemaInspector.HasDatabaseColumn("TblQaidNo", "QaidNote") Then
            missingNoteMissingPredicate = "(" & missingNoteMissingPredicate & " AND LTRIM(RTRIM(ISNULL(n.QaidNote, N''))) = N'')"
        End If

        ' The CTE sums debit (ma) and credit (da) per journal at three decimals. A journal is
        ' unbalanced when the sides differ by more than 0.001, so debit 100.000 against credit
        ' 99.998 is counted. Lines with DocumentWait = 1 are excluded from every count.
        ' ParentAccountLines counts lines whose account has at least one non-deleted child in
        ' TblTree.
        Dim sql As String = "WITH JournalTotals AS (
    SELECT q.QaidID,
           CAST(SUM(ISNULL(q.ma,0)) AS decimal(18,3)) AS TotalDebit,
           CAST(SUM(ISNULL(q.da,0)) AS decimal(18,3)) AS TotalCredit
    FROM TblQaid q WITH (NOLOCK)
    JOIN TblQaidNo n WITH (NOLOCK) ON n.QaidID = q.QaidID
    WHERE " & qaidDeletePredicate & "
      AND ISNULL(q.DocumentWait,0) <> 1
      " & dateCondition & "
    GROUP BY q.QaidID
)
SELECT
  (SELECT COUNT(*) FROM JournalTotals WHERE ABS(TotalDebit - TotalCredit) > 0.001) AS UnbalancedCount,
  (SELECT COUNT(*)
   FROM TblQaid q WITH (NOLOCK)
   JOIN TblQaidNo n WITH (NOLOCK) ON n.QaidID = q.QaidID
   WHERE " & qaidDeletePredicate & "
     AND ISNULL(q.DocumentWait,0) <> 1
     " & dateCondition & "
     AND " & missingNoteMissingPredicate & ") AS MissingNoteLines,
  (SELECT COUNT(*)
   FROM TblQaid q WITH (NOLOCK)
   JOIN TblQaidNo n WITH (NOLOCK) ON n.QaidID = q.QaidID
   WHERE " & qaidDeletePredicate & "
     AND ISNULL(q.DocumentWait,0) <> 1
     " & dateCondition & "
     AND EXISTS (
         SELECT 1
         FROM TblTree child WITH (NOLOCK)
         WHERE child.TreeParentID = q.TreeID
           AND " & treeDeletePredicate & "
     )) AS ParentAccountLines"

        ' The outer SELECT has no FROM, so a successful call yields exactly one row holding the
        ' three counts.
        Dim dt As DataTable = SilaReadOnlySqlGuard.ExecuteSelect(sql, parameters, logContext, "accounting_risk_summary")
        ' A missing table or an empty result leaves row as Nothing. ToInt then returns 0 for every
        ' count, and the risk stays low.
        Dim row As DataRow = If(dt IsNot Nothing AndAlso dt.Rows.Count > 0, dt.Rows(0), Nothing)
        Dim unbalanced As Integer = ToInt(row, "UnbalancedCount")
        Dim missingNote As Integer = ToInt(row, "MissingNoteLines")
        Dim parentLines As Integer = ToInt(row, "ParentAccountLines")

        ' Unbalanced journals or parent-account lines make the risk high. Missing notes alone make
        ' it medium. Otherwise it stays low.
        Dim risk As String = "منخفضة"
        If unbalanced > 0 OrElse parentLines > 0 Then
            risk = "عالية"
        ElseIf missingNote > 0 Then
            risk = "متوسطة"
        End If

        Dim sb As New StringBuilder()
        sb.AppendLine("مراجعة مؤشرات الخطر المحاسبية")
        sb.AppendLine("الفترة: " & SilaAccountingInsightService.FormatDateRange(range))
        sb.AppendLine()
        sb.AppendLine("قيود غير متوازنة: " & unbalanced.ToString(CultureInfo.InvariantCulture))
        sb.AppendLine("سطور قيود بدون بيان: " & missingNote.ToString(CultureInfo.InvariantCulture))
        sb.AppendLine("سطور على حسابات رئيسية: " & parentLines.ToString(CultureInfo.InvariantCulture))
        sb.AppendLine()
        sb.AppendLine("درجة الخطورة: " & risk)
        sb.AppendLine("التفسير: هذه مؤشرات خطر وليست حكماً نهائياً. الأرقام مقروءة من القيود فقط.")
        sb.AppendLine("التوصية: اطلب تفصيلاً مثل: راجع القيود غير المتوازنة، أو القيود بدون بيان.")
        sb.AppendLine("ملاحظة: هذا تحليل قراءة فقط.")

        ' RowsCount is the number of result rows, normally 1, not the number of problems found.
        Return New SilaAccountingInsightAnalysisResult() With {
            .Handled = True,
            .MessageText = sb.ToString().Trim(),
            .SqlPreview = sql,
            .RowsCount = If(dt Is Nothing, 0, dt.Rows.Count)
        }
    End Function

    ''' <summary>
    ''' Returns 0 for a missing row, a missing column, DBNull, or text that does not parse as an
    ''' integer. The value is read through invariant-culture text.
    ''' </summary>
    Private Shared Function ToInt(row As DataRow, columnName As String) As Integer
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then Return 0
        Dim value As Integer = 0
        Integer.TryParse(Convert.ToString(row(columnName), CultureInfo.InvariantCulture), value)
        Return value
    End Function
End Class
