' Answers a chat request for the leaf sub-accounts under a parent account that had, or had no,
' journal movement in a period. TryProcessMessage runs the whole flow. It classifies the
' normalized text by phrase lists and strips the raw text down to a parent account name. It then
' resolves that name and the period, builds one recursive SQL query over the account tree, runs it
' through the read-only guard and formats an Arabic text reply. The remaining shared helpers only
' format parts of that reply. No state is kept between calls.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text

Public NotInheritable Class VelratoInactiveAccountsReportService
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns False only for empty text or text matching neither request kind, which leaves the
    ''' message to other handlers. Once the request is recognised it returns True with result set,
    ''' stopping at the first step that fails in this order: parent text, parent resolution, then
    ''' period.
    ''' </summary>
    Public Shared Function TryProcessMessage(chatId As Long, userText As String, logContext As SilaAiLogContext, ByRef result As SilaProcessResult) As Boolean
        result = Nothing

        Dim q As String = If(userText, "").Trim()
        If q = "" Then Return False

        Dim normalized As String = SilaAccountingInsightService.Normalize(q)
        Dim isInactive As Boolean = LooksLikeInactiveAccountsRequest(normalized)
        ' The inactive check wins. Some active phrases are substrings of inactive ones, such as
        ' the "has movement" phrase inside the "has no movement" phrase, so the active check runs
        ' only when the inactive one failed.
        Dim isActive As Boolean = Not isInactive AndAlso LooksLikeActiveAccountsRequest(normalized)
        If Not isInactive AndAlso Not isActive Then Return False

        ' Extraction works on the trimmed raw text rather than the normalized form, so the
        ' resolver receives the user's own spelling.
        Dim parentText As String = ExtractParentAccountText(q, isInactive)
        If String.IsNullOrWhiteSpace(parentText) Then
            result = SilaProcessResult.CreateFailure("حدد الحساب الأب المطلوب، مثل: حسابات مدينون النشاط التي لم تتحرك في شهر 4.", "")
            Return True
        End If

        Dim parentResolution As SilaEntityResolutionResult = SilaTreeResolver.Resolve(New VelratoEntityRef("account") With {.Text = parentText}, "account", logContext)
        If parentResolution Is Nothing OrElse Not parentResolution.IsResolved Then
            ' An unresolved parent goes back through CreateSuccess with a row count of 0, and the
            ' message carries any suggestions.
            result = SilaProcessResult.CreateSuccess(BuildParentNotResolvedMessage(parentText, parentResolution), "", 0, "inactive_accounts", "", "", "", "application/pdf")
            Return True
        End If

        Dim parentRef As VelratoEntityRef = parentResolution.ResolvedEntity
        Dim range As VelratoPlanDateRange = SilaAccountingInsightService.ResolveDateRange(q, logContext)
        ' Both ends must be non-blank because BuildInactiveAccountsResult feeds them to
        ' Date.Parse, which throws on text it cannot read in the current culture.
        If range Is Nothing OrElse String.IsNullOrWhiteSpace(range.From) OrElse String.IsNullOrWhiteSpace(range.To) Then
            result = SilaProcessResult.CreateFailure("ما الفترة المطلوبة؟ اكتب مثلاً: حسابات " & parentText & " التي لم تتحرك في شهر 4.", "")
            Return True
        End If

        result = BuildInactiveAccountsResult(parentRef, range, isActive, logContext)
        Return True
    End Function

    ''' <summary>
    ''' Needs both a group word (accounts, customers, suppliers or employees) and one of the
    ''' no-movement phrases. Either one alone returns False.
    ''' </summary>
    Private Shared Function LooksLikeInactiveAccountsRequest(normalized As String) As Boolean
        Dim text As String = If(normalized, "")
        If text = "" Then Return False

        If Not VelratoCanonicalTerms.ContainsAny(text, "حسابات", "الحسابات", "العملاء", "الموردين", "الموظفين") Then Return False
        Return VelratoCanonicalTerms.ContainsAny(text, "لم تتحرك", "لم يتحرك", "بدون حركة", "بلا حركة", "لا توجد حركة", "ليس عليها حركة", "ليس عليهم حركة", "ما عليها حركة", "ما عندها حركة")
    End Function

    Private Shared Function LooksLikeActiveAccountsRequest(normalized As String) As Boolean
        Dim text As String = If(normalized, "")
        If text = "" Then Return False

        If Not VelratoCanonicalTerms.ContainsAny(text, "حسابات", "الحسابات", "العملاء", "الموردين", "الموظفين") Then Return False
        ' Repeats the caller's exclusion so that this function alone never accepts a text the
        ' inactive check also accepts.
        If LooksLikeInactiveAccountsRequest(text) Then Return False
        Return VelratoCanonicalTerms.ContainsAny(text, "التي تحركت", "التى تحركت", "الذين تحركوا", "النشطة", "عليها حركة", "لها حركة")
    End Function

    ''' <summary>
    ''' Each regex either anchors at the start or runs to the end of the string. The steps strip a
    ''' leading command verb, everything from the movement phrase onward, a "month N" tail, a
    ''' relative-period tail, an explicit from-to date tail and finally a leading accounts word. For
    ''' "تقرير حسابات العملاء التي لم تتحرك في شهر 4", the verb goes first. The cut then removes "
    ''' التي لم تتحرك في شهر 4", and the accounts word goes last, leaving "العملاء".
    ''' </summary>
    Private Shared Function ExtractParentAccountText(userText As String, inactive As Boolean) As String
        Dim text As String = If(userText, "").Trim()
        If text = "" Then Return ""

        text = System.Text.RegularExpressions.Regex.Replace(text, "^\s*(تقرير|اعطني|أعطني|اظهر|أظهر|اعرض|عرض)\s+", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.CultureInvariant)
        ' Its optional relative pronoun is consumed together with the phrase, so no dangling
        ' pronoun is left before the cut.
        Dim cutPattern As String = "\s*(التي|التى|الذين|اللي)?\s*(لم\s+تتحرك|لم\s+يتحرك|بدون\s+حركة|بلا\s+حركة|لا\s+توجد\s+حركة|ليس\s+عليها\s+حركة|ليس\s+عليهم\s+حركة|ما\s+عليها\s+حركة|ما\s+عندها\s+حركة|التي\s+تحركت|التى\s+تحركت|الذين\s+تحركوا|النشطة|عليها\s+حركة|لها\s+حركة).*$"
        text = System.Text.RegularExpressions.Regex.Replace(text, cutPattern, "", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.CultureInvariant)
        text = System.Text.RegularExpressions.Regex.Replace(text, "\s*(في\s+)?شهر\s+\d+.*$", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.CultureInvariant)
        text = System.Text.RegularExpressions.Regex.Replace(text, "\s*(الشهر\s+الماضي|الشهر\s+الحالي|السنة\s+الحالية).*$", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.CultureInvariant)
        text = System.Text.RegularExpressions.Regex.Replace(text, "\s*من\s+\d{1,4}[-/]\d{1,2}[-/]\d{1,4}\s+إلى\s+\d{1,4}[-/]\d{1,2}[-/]\d{1,4}.*$", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.CultureInvariant)
        text = System.Text.RegularExpressions.Regex.Replace(text, "^\s*(حسابات|الحسابات|حسابات\s+ال|الحسابات\s+ال)\s+", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.CultureInvariant)
        ' Trims stray punctuation, including the Arabic comma, left at either end after the cuts.
        text = text.Trim(" "c, ":"c, "-"c, "،"c, ","c, "."c)

        ' Bare group words are compared in normalized form and swapped for fixed parent names. The
        ' customer word maps to a differently named account, and the other two map to their forms
        ' with the article. Any other text is returned unchanged.
        Dim norm As String = SilaAccountingInsightService.Normalize(text)
        If norm = "العملاء" OrElse norm = "عملاء" Then Return "مدينون النشاط"
        If norm = "الموردين" OrElse norm = "موردين" Then Return "الموردين"
        If norm = "الموظفين" OrElse norm = "موظفين" Then Return "الموظفين"
        Return text
    End Function

    Private Shared Function BuildInactiveAccountsResult(parent As VelratoEntityRef, range As VelratoPlanDateRange, active As Boolean, logContext As SilaAiLogContext) As SilaProcessResult
        ' A parent without an Id becomes 0, so the tree query then looks for children whose
        ' TreeParentID is 0.
        Dim parentId As Integer = parent.Id.GetValueOrDefault()
        Dim parentName As String = If(parent.Name, "").Trim()
        Dim parentCode As String = If(parent.Code, "").Trim()

        ' The same tables appear in several scopes under different aliases. The q and n aliases
        ' are used in the movement CTEs, qi and ni inside the EXISTS subquery, and t, c and ch in
        ' the tree anchor, the recursive step and the leaf check. Each call therefore produces the
        ' soft-delete text for one alias.
        Dim qaidNotDeletedJoined As String = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaid", "q", "Del")
        Dim noNotDeletedJoined As String = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaidNo", "n", "Del")
        Dim qaidNotDeletedInner As String = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaid", "qi", "Del")
        Dim noNotDeletedInner As String = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaidNo", "ni", "Del")
        Dim treeNotDeleted As String = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "t", "Del")
        Dim treeNotDeletedChild As String = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "c", "Del")
        Dim treeNotDeletedChildCheck As String = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "ch", "Del")
        ' The condition is built for alias la, so it can only apply in the final SELECT over
        ' LeafAccounts. A blank condition adds no line at all.
        Dim visibilityCondition As String = SilaPermissionService.BuildCurrentTreeVisibilityCondition("la", logContext)
        Dim visibilitySql As String = If(String.IsNullOrWhiteSpace(visibilityCondition), "", "  AND " & visibilityCondition & Environment.NewLine)

        ' The branches differ only in EXISTS versus NOT EXISTS. Both use the same filters as
        ' MovementInPeriod: both lines non-deleted, DocumentWait not 1, and the date inside the
        ' inclusive range. The reported count therefore agrees with the filter.
        Dim movementCondition As String = If(
            active,
            "EXISTS (" & Environment.NewLine &
            "      SELECT 1" & Environment.NewLine &
            "      FROM TblQaid qi WITH (NOLOCK)" & Environment.NewLine &
            "      INNER JOIN TblQaidNo ni WITH (NOLOCK) ON ni.QaidID = qi.QaidID" & Environment.NewLine &
            "      WHERE qi.TreeID = la.TreeID" & Environment.NewLine &
            "        AND " & qaidNotDeletedInner & Environment.NewLine &
            "        AND " & noNotDeletedInner & Environment.NewLine &
            "        AND ISNULL(qi.DocumentWait, 0) <> 1" & Environment.NewLine &
            "        AND CONVERT(date, ni.DocumentDate) BETWEEN @from_date AND @to_date" & Environment.NewLine &
            "  )",
            "NOT EXISTS (" & Environment.NewLine &
            "      SELECT 1" & Environment.NewLine &
            "      FROM TblQaid qi WITH (NOLOCK)" & Environment.NewLine &
            "      INNER JOIN TblQaidNo ni WITH (NOLOCK) ON ni.QaidID = qi.QaidID" & Environment.NewLine &
            "      WHERE qi.TreeID = la.TreeID" & Environment.NewLine &
            "        AND " & qaidNotDeletedInner & Environment.NewLine &
            "        AND " & noNotDeletedInner & Environment.NewLine &
            "        AND ISNULL(qi.DocumentWait, 0) <> 1" & Environment.NewLine &
            "        AND CONVERT(date, ni.DocumentDate) BETWEEN @from_date AND @to_date" & Environment.NewLine &
            "  )")
        ' User-derived values travel only as parameters; the SQL text takes only the fragments
        ' built above. The parent name is echoed back into every row as ParentAccountName.
        Dim parameters As New List(Of SqlParameter) From {
            New SqlParameter("@parent_tree_id", SqlDbType.Int) With {.Value = parentId},
            New SqlParameter("@parent_name", SqlDbType.NVarChar, 300) With {.Value = parentName},
            New SqlParameter("@from_date", SqlDbType.Date) With {.Value = Date.Parse(range.From)},
            New SqlParameter("@to_date", SqlDbType.Date) With {.Value = Date.Parse(range.To)}
        }

        ' Descendants starts from the direct children of the parent, which excludes the parent
        ' itself, and recurses downward. LeafAccounts keeps nodes with no non-deleted child.
        ' MovementInPeriod counts lines inside the period, and LastMovement takes the latest date
        ' strictly before from_date. For example, an account last posted in month 3 and untouched
        ' in month 4 appears with count 0 and that month-3 date. MAXRECURSION 32 makes SQL Server
        ' fail the statement on a deeper tree. TOP 200 cuts after ordering by number, then name.
        Dim sql As String = "WITH Descendants AS (
  SELECT
    t.TreeID,
    t.TreeName,
    t.TreeNum,
    t.TreeParentID,
    t.TreeMelsavel,
    t.HideTree
  FROM TblTree t WITH (NOLOCK)
  WHERE " & treeNotDeleted & "
    AND t.TreeParentID = @parent_tree_id
  UNION ALL
  SELECT
    c.TreeID,
    c.TreeName,
    c.TreeNum,
    c.TreeParentID,
    c.TreeMelsavel,
    c.HideTree
  FROM TblTree c WITH (NOLOCK)
  INNER JOIN Descendants d ON d.TreeID = c.TreeParentID
  WHERE " & treeNotDeletedChild & "
),
LeafAccounts AS (
  SELECT d.*
  FROM Descendants d
  WHERE NOT EXISTS (
      SELECT 1
      FROM TblTree ch WITH (NOLOCK)
      WHERE " & treeNotDeletedChildCheck & "
        AND ch.TreeParentID = d.TreeID
  )
),
MovementInPeriod AS (
  SELECT
    q.TreeID,
    COUNT(*) AS MovementCount
  FROM TblQaid q WITH (NOLOCK)
  INNER JOIN TblQaidNo n WITH (NOLOCK) ON n.QaidID = q.QaidID
  WHERE " & qaidNotDeletedJoined & "
    AND " & noNotDeletedJoined & "
    AND ISNULL(q.DocumentWait, 0) <> 1
    AND CONVERT(date, n.DocumentDate) BETWEEN @from_date AND @to_date
  GROUP BY q.TreeID
),
LastMovement AS (
  SELECT
    q.TreeID,
    MAX(CONVERT(date, n.DocumentDate)) AS LastMovementDate
  FROM TblQaid q WITH (NOLOCK)
  INNER JOIN TblQaidNo n WITH (NOLOCK) ON n.QaidID = q.QaidID
  WHERE " & qaidNotDeletedJoined & "
    AND " & noNotDeletedJoined & "
    AND ISNULL(q.DocumentWait, 0) <> 1
    AND CONVERT(date, n.DocumentDate) < @from_date
  GROUP BY q.TreeID
)
SELECT TOP 200
  la.TreeID,
  ISNULL(la.TreeNum, N'') AS TreeNum,
  ISNULL(la.TreeName, N'') AS TreeName,
  @parent_name AS ParentAccountName,
  CAST(ISNULL(la.TreeMelsavel, 0) AS decimal(18,3)) AS CurrentBalance,
  lm.LastMovementDate,
  CAST(ISNULL(mp.MovementCount, 0) AS int) AS PeriodMovementCount
FROM LeafAccounts la
LEFT JOIN MovementInPeriod mp ON mp.TreeID = la.TreeID
LEFT JOIN LastMovement lm ON lm.TreeID = la.TreeID
WHERE " & movementCondition & "
" & visibilitySql & "ORDER BY ISNULL(la.TreeNum, N''), ISNULL(la.TreeName, N'')
OPTION (MAXRECURSION 32)"

        ' The same label serves as the guard's query tag and as the result's report label. The row
        ' count is what the query returned, at most 200.
        Dim dt As DataTable = SilaReadOnlySqlGuard.ExecuteSelect(sql, parameters, logContext, If(active, "accounts_with_movement", "inactive_accounts"))
        Return SilaProcessResult.CreateSuccess(BuildMessage(parentCode, parentName, range, dt, active), sql, If(dt Is Nothing, 0, dt.Rows.Count), If(active, "accounts_with_movement", "inactive_accounts"), "", "", "", "application/pdf")
    End Function

    ''' <summary>
    ''' Writes the title, the parent, the period and a blank line, then either an explanation of the
    ''' empty result or a count line and a pipe-separated table.
    ''' </summary>
    Private Shared Function BuildMessage(parentCode As String, parentName As String, range As VelratoPlanDateRange, dt As DataTable, active As Boolean) As String
        Dim sb As New StringBuilder()
        Dim reportTitle As String = If(active, "تقرير الحسابات التابعة التي تحركت", "تقرير الحسابات التابعة بدون حركة")
        sb.AppendLine(reportTitle)
        sb.AppendLine("الحساب الأب: " & FormatAccount(parentCode, parentName))
        sb.AppendLine("الفترة: " & range.From & " إلى " & range.To)
        sb.AppendLine()

        Dim count As Integer = If(dt Is Nothing, 0, dt.Rows.Count)
        If count = 0 Then
            If active Then
                sb.AppendLine("لا توجد حسابات تحليلية تابعة لـ " & parentName & " عليها حركة في الفترة المحددة.")
            Else
                ' The empty inactive case cannot tell "every child moved" from "no leaf children",
                ' so the message names both possibilities.
                sb.AppendLine("كل الحسابات التابعة لـ " & parentName & " لديها حركة في الفترة، أو لا توجد حسابات تحليلية تابعة لهذا الحساب.")
            End If
            Return sb.ToString().Trim()
        End If

        sb.AppendLine("عدد النتائج: " & count.ToString(CultureInfo.InvariantCulture))
        sb.AppendLine()
        sb.AppendLine("رقم الحساب | اسم الحساب | الرصيد الحالي | آخر حركة قبل الفترة")

        ' The counter rises before the test, so the 26th row exits the loop and exactly 25 lines
        ' print. With 200 rows, the count line says 200 and the note below is added.
        Dim shown As Integer = 0
        For Each row As DataRow In dt.Rows
            shown += 1
            If shown > 25 Then Exit For
            sb.AppendLine(ValueText(row, "TreeNum") & " | " & ValueText(row, "TreeName") & " | " & Money(row, "CurrentBalance") & " | " & DateText(row, "LastMovementDate"))
        Next

        If count > 25 Then
            sb.AppendLine("تم عرض أول 25 نتيجة فقط. ضيق الفترة أو الحساب الأب لنتائج أقل.")
        End If

        Return sb.ToString().Trim()
    End Function

    ''' <summary>
    ''' Lists at most 8 suggestions as "secondary - label". Nothing entries are skipped before
    ''' counting, so they do not use up the 8 places. The example request is always appended.
    ''' </summary>
    Private Shared Function BuildParentNotResolvedMessage(parentText As String, resolution As SilaEntityResolutionResult) As String
        Dim sb As New StringBuilder()
        sb.AppendLine("لم أجد الحساب الأب:")
        sb.AppendLine("«" & parentText & "»")
        sb.AppendLine()

        If resolution IsNot Nothing AndAlso resolution.Suggestions IsNot Nothing AndAlso resolution.Suggestions.Count > 0 Then
            sb.AppendLine("هل تقصد أحد هذه الحسابات؟")
            Dim count As Integer = 0
            For Each opt As VelratoSuggestionOption In resolution.Suggestions
                If opt Is Nothing Then Continue For
                count += 1
                If count > 8 Then Exit For
                sb.AppendLine("- " & opt.SecondaryLabel & " - " & opt.Label)
            Next
            sb.AppendLine()
        End If

        sb.AppendLine("اكتب التقرير مثل: حسابات مدينون النشاط التي لم تتحرك في شهر 4.")
        Return sb.ToString().Trim()
    End Function

    ''' <summary>
    ''' Returns "code - name" when both are present, otherwise whichever one is non-empty. When both
    ''' are empty it returns "".
    ''' </summary>
    Private Shared Function FormatAccount(code As String, name As String) As String
        Dim c As String = If(code, "").Trim()
        Dim n As String = If(name, "").Trim()
        If c <> "" AndAlso n <> "" Then Return c & " - " & n
        If n <> "" Then Return n
        Return c
    End Function

    Private Shared Function ValueText(row As DataRow, columnName As String) As String
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then Return ""
        Return Convert.ToString(row(columnName)).Trim()
    End Function

    ''' <summary>
    ''' A missing column or a null value gives "0.000". A value TryParse rejects leaves value at 0,
    ''' which also prints as "0.000". A balance of 1234.5 prints as "1234.500", with no group
    ''' separators.
    ''' </summary>
    Private Shared Function Money(row As DataRow, columnName As String) As String
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then Return "0.000"
        Dim value As Decimal = 0D
        Decimal.TryParse(Convert.ToString(row(columnName), CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, value)
        Return value.ToString("0.000", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' A null LastMovementDate, meaning no qualifying line before the period, shows as "-". A
    ''' parsable value is reformatted as yyyy-MM-dd, and anything else falls back to its raw trimmed
    ''' text.
    ''' </summary>
    Private Shared Function DateText(row As DataRow, columnName As String) As String
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then Return "-"
        Dim value As Date
        If Date.TryParse(Convert.ToString(row(columnName), CultureInfo.InvariantCulture), CultureInfo.InvariantCulture, DateTimeStyles.None, value) Then Return value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        Return Convert.ToString(row(columnName)).Trim()
    End Function
End Class
