' Answers chat requests for two read-only accounting analyses: the movement of one ledger account
' over a period, and a comparison between the value of stock movements and the postings on an
' inventory account. TryProcessMessage classifies the normalized text with keyword tests. The
' chosen analyzer then resolves the account, runs a fixed set of parameterized SELECT queries
' through SilaReadOnlySqlGuard, and reduces the results to decimals and DataTables. Each analyzer
' builds a ten-column table report, tries to export it to PDF, and writes a short text answer that
' mentions the attachment only when the export produced an existing file. In the account movement
' queries, BuildPeriodPredicate and AddDateParameters both act only when the range has both ends,
' so the @from_date and @to_date placeholders appear exactly when those parameters are added.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Public NotInheritable Class SilaAccountingInventoryInsightService

    ''' <summary>
    ''' Private constructor: the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns True once a message is routed to either analyzer, even when that analyzer returns a
    ''' failure result such as an unresolved account. It returns False with result left as Nothing
    ''' when the text is blank or matches neither pattern. The trimmed source text, not the
    ''' normalized one, is passed on, so extraction sees the user's own wording.
    ''' </summary>
    Public Shared Function TryProcessMessage(chatId As Long, userText As String, logContext As SilaAiLogContext, ByRef result As SilaProcessResult) As Boolean
        result = Nothing
        Dim source = If(userText, "").Trim()
        If source = "" Then Return False

        ' Keyword checks run on the normalized form, while account extraction later works on the
        ' source text.
        Dim normalized = SilaAccountingInsightService.Normalize(source)
        ' LooksLikeDeepInsight adds a general accounting-request check on top of the two tests
        ' below, so a message must pass that check as well as one specific pattern.
        If Not LooksLikeDeepInsight(normalized) Then Return False

        ' Reconciliation is tested first, so it wins whenever both patterns return True.
        If LooksLikeInventoryAccountReconciliation(normalized) Then
            result = AnalyzeInventoryAccountReconciliation(chatId, source, logContext)
            Return True
        End If

        If LooksLikeAccountMovementAnalysis(normalized) Then
            result = AnalyzeAccountMovement(chatId, source, logContext)
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Combines the broader accounting-request test with the two specific patterns. An empty or
    ''' Nothing input returns False before any keyword lookup.
    ''' </summary>
    Private Shared Function LooksLikeDeepInsight(normalized As String) As Boolean
        Dim n = If(normalized, "")
        If n = "" Then Return False

        If Not SilaAccountingInsightService.LooksLikeAccountingInsightRequest(n) Then Return False
        If LooksLikeInventoryAccountReconciliation(n) Then Return True
        If LooksLikeAccountMovementAnalysis(n) Then Return True

        Return False
    End Function

    ''' <summary>
    ''' Requires a word from the analysis list and one from the account list, and none from the item
    ''' and stock list. Any mention of stock therefore moves the message away from this analysis: a
    ''' request naming the cash box with an analysis word passes, but the same request that also
    ''' names an item fails.
    ''' </summary>
    Private Shared Function LooksLikeAccountMovementAnalysis(normalized As String) As Boolean
        Dim n = If(normalized, "")
        Dim hasAnalysis = VelratoCanonicalTerms.ContainsAny(n, New String() {"حلل", "تحليل", "راجع", "مراجعة", "لماذا", "سبب", "اسباب", "أسباب", "عجز", "زيادة", "زاد", "ناقص", "نقص"})
        Dim hasAccount = VelratoCanonicalTerms.ContainsAny(n, New String() {"حساب", "كشف حساب", "رصيد", "الخزينة", "خزينة", "الصندوق", "عميل", "مورد"})
        Dim hasInventory = VelratoCanonicalTerms.ContainsAny(n, New String() {"صنف", "الصنف", "مخزون", "المخزون", "مخزن", "المخزن"})
        If hasAnalysis AndAlso hasAccount AndAlso Not hasInventory Then Return True
        Return False
    End Function

    ''' <summary>
    ''' All three keyword groups must be present: a stock word, an account or journal word, and a
    ''' compare or analysis word. Missing any one of them returns False.
    ''' </summary>
    Private Shared Function LooksLikeInventoryAccountReconciliation(normalized As String) As Boolean
        Dim n = If(normalized, "")
        Dim hasInventory = VelratoCanonicalTerms.ContainsAny(n, New String() {"مخزون", "المخزون", "جرد مستمر", "الجرد المستمر"})
        Dim hasAccounts = VelratoCanonicalTerms.ContainsAny(n, New String() {"حساب", "قيود", "قيد", "القيد", "القيود"})
        Dim hasCompare = VelratoCanonicalTerms.ContainsAny(n, New String() {"طابق", "مطابقة", "يطابق", "فرق", "فروقات", "راجع", "حلل", "تحليل", "عجز", "زيادة"})
        Return hasInventory AndAlso hasAccounts AndAlso hasCompare
    End Function

    ''' <summary>
    ''' Extracts the account words and resolves them against the chart of accounts, stopping on a
    ''' parent account unless the user asked for the aggregate. It then runs four queries that share
    ''' one parameter list and one scope: balance components, top movements, source categories and
    ''' journal warnings. The period figures and warnings feed both the PDF report and the short
    ''' answer.
    ''' </summary>
    Private Shared Function AnalyzeAccountMovement(chatId As Long, userText As String, logContext As SilaAiLogContext) As SilaProcessResult
        Dim accountText = ExtractAccountText(userText)
        ' An empty extraction means only stop words and date words were given, so the user is
        ' asked for the account and shown an example request.
        If accountText = "" Then
            Return SilaProcessResult.CreateFailure("حدد الحساب المطلوب تحليله. مثال: حلل حركة حساب الخزينة الرئيسية شهر 4.", "")
        End If

        ' On failure, the message includes any suggestions the resolver returned.
        Dim resolution = SilaTreeResolver.Resolve(New VelratoEntityRef("account") With {.Text = accountText}, "account", logContext)
        If resolution Is Nothing OrElse Not resolution.IsResolved Then
            Return SilaProcessResult.CreateFailure(BuildAccountResolutionMessage(accountText, resolution), "")
        End If

        ' account.Id is a nullable value, and .Value throws if the resolved entity has no Id; that
        ' id keys every query below.
        Dim account = resolution.ResolvedEntity
        ' One extra query probes for any child account. A parent account without the aggregate
        ' wording gets a message listing some of its children instead of an analysis.
        Dim hasChildren = HasChildAccounts(account.Id.Value, logContext)
        Dim wantsAggregate = WantsAggregateChildren(userText)
        If hasChildren AndAlso Not wantsAggregate Then
            Return SilaProcessResult.CreateFailure(BuildParentAccountMessage(account, logContext), "")
        End If

        ' The range may be Nothing or lack an end. Every date-dependent piece below handles that
        ' case by dropping the date filter.
        Dim range = SilaAccountingInsightService.ResolveDateRange(userText, logContext)
        ' The aggregate scope adds a recursive CTE and filters on leaf descendants. Otherwise the
        ' CTE is empty and the condition is a direct TreeID match.
        Dim scope = BuildAccountScopeSql(hasChildren AndAlso wantsAggregate)
        Dim parameters = New List(Of SqlParameter) From {
            New SqlParameter("@tree_id", SqlDbType.Int) With {.Value = account.Id.Value}
        }
        ' Date parameters are added only when both ends exist, which is the same rule used by
        ' BuildPeriodPredicate and the opening predicate.
        AddDateParameters(parameters, range)

        ' Optional soft-delete predicates are built for the aliases q and n. Every query below
        ' uses these aliases for the journal line table and the journal header table.
        Dim qSoft = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaid", "q", "Del")
        Dim nSoft = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaidNo", "n", "Del")
        Dim periodPredicate = BuildPeriodPredicate("n.DocumentDate", range)
        ' The opening balance sums every line dated before @from_date. When the range lacks either end,
        ' this becomes 1 = 0, so the opening is zero. The period predicate then matches all dates,
        ' so the whole history counts as period movement.
        Dim openingPredicate = If(range IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(range.From) AndAlso Not String.IsNullOrWhiteSpace(range.To), "CONVERT(date, n.DocumentDate) < @from_date", "1 = 0")

        ' Every sum treats q.ma as debit and q.da as credit, so a positive net is debit-heavy.
        ' Lines marked DocumentWait = 1 on either the line or the header are excluded from all
        ' figures. ISNULL around each SUM turns an empty match into 0 rather than NULL.
        Dim balanceSql = scope.Cte & vbCrLf & _
                         "SELECT" & vbCrLf & _
                         "  CAST(ISNULL(SUM(CASE WHEN " & openingPredicate & " THEN ISNULL(q.ma,0)-ISNULL(q.da,0) ELSE 0 END), 0) AS decimal(18,3)) AS OpeningBalance," & vbCrLf & _
                         "  CAST(ISNULL(SUM(CASE WHEN " & periodPredicate & " THEN ISNULL(q.ma,0) ELSE 0 END), 0) AS decimal(18,3)) AS PeriodDebit," & vbCrLf & _
                         "  CAST(ISNULL(SUM(CASE WHEN " & periodPredicate & " THEN ISNULL(q.da,0) ELSE 0 END), 0) AS decimal(18,3)) AS PeriodCredit," & vbCrLf & _
                         "  CAST(ISNULL(SUM(CASE WHEN " & periodPredicate & " THEN ISNULL(q.ma,0)-ISNULL(q.da,0) ELSE 0 END), 0) AS decimal(18,3)) AS PeriodNet," & vbCrLf & _
                         "  COUNT(CASE WHEN " & periodPredicate & " THEN 1 END) AS PeriodLineCount" & vbCrLf & _
                         "FROM TblQaid q WITH (NOLOCK)" & vbCrLf & _
                         "JOIN TblQaidNo n WITH (NOLOCK) ON n.QaidID = q.QaidID" & vbCrLf & _
                         "WHERE " & scope.Condition & vbCrLf & _
                         "  AND " & qSoft & vbCrLf & _
                         "  AND " & nSoft & vbCrLf & _
                         "  AND ISNULL(q.DocumentWait,0) <> 1" & vbCrLf & _
                         "  AND ISNULL(n.DocumentWait,0) <> 1"
        ' The last argument labels the query for the guard. An empty or Nothing table leaves
        ' balanceRow as Nothing, and SafeDecimal then yields zero for every figure.
        Dim balanceDt = SilaReadOnlySqlGuard.ExecuteSelect(balanceSql, parameters, logContext, "account_balance_components")
        Dim balanceRow = If(balanceDt IsNot Nothing AndAlso balanceDt.Rows.Count > 0, balanceDt.Rows(0), Nothing)
        Dim opening = SafeDecimal(balanceRow, "OpeningBalance")
        Dim debit = SafeDecimal(balanceRow, "PeriodDebit")
        Dim credit = SafeDecimal(balanceRow, "PeriodCredit")
        Dim net = SafeDecimal(balanceRow, "PeriodNet")
        ' Closing is computed here rather than in SQL. Example: opening 1,000.000, period debit
        ' 500.000 and credit 200.000 give a net of 300.000 and a closing balance of 1,300.000.
        Dim closing = opening + net

        ' Returns the ten lines with the largest absolute net effect, with ties broken by newest
        ' date and then by highest journal id. The OUTER APPLY picks the counterparty: within the
        ' same journal, the line on a different account with the largest absolute amount. It
        ' yields an empty name when the journal touches no other account. The line note is used
        ' when it is non-empty; otherwise the journal header note is used.
        Dim topSql = scope.Cte & vbLf & _
                     "SELECT TOP 10" & vbLf & _
                     "  q.QaidID," & vbCrLf & _
                     "  CONVERT(NVARCHAR(100), n.DocumentNo) AS DocumentNo," & vbCrLf & _
                     "  CONVERT(date, n.DocumentDate) AS DocumentDate," & vbCrLf & _
                     "  ISNULL(t.TreeNum,N'') + N' - ' + ISNULL(t.TreeName,N'') AS AccountName," & vbCrLf & _
                     "  CAST(ISNULL(q.ma,0) AS decimal(18,3)) AS Debit," & vbCrLf & _
                     "  CAST(ISNULL(q.da,0) AS decimal(18,3)) AS Credit," & vbCrLf & _
                     "  CAST(ISNULL(q.ma,0)-ISNULL(q.da,0) AS decimal(18,3)) AS NetAmount," & vbCrLf & _
                     "  ISNULL(NULLIF(q.Note,N''), ISNULL(n.QaidNote,N'')) AS Note," & vbCrLf & _
                     "  ISNULL(cp.CounterpartyName,N'') AS CounterpartyName" & vbCrLf & _
                     "FROM TblQaid q WITH (NOLOCK)" & vbCrLf & _
                     "JOIN TblQaidNo n WITH (NOLOCK) ON n.QaidID = q.QaidID" & vbCrLf & _
                     "JOIN TblTree t WITH (NOLOCK) ON t.TreeID = q.TreeID" & vbCrLf & _
                     "OUTER APPLY (" & vbCrLf & _
                     "    SELECT TOP 1 ISNULL(ct.TreeNum,N'') + N' - ' + ISNULL(ct.TreeName,N'') AS CounterpartyName" & vbCrLf & _
                     "    FROM TblQaid q2 WITH (NOLOCK)" & vbCrLf & _
                     "    JOIN TblTree ct WITH (NOLOCK) ON ct.TreeID = q2.TreeID" & vbCrLf & _
                     "    WHERE q2.QaidID = q.QaidID AND q2.TreeID <> q.TreeID" & vbCrLf & _
                     "    ORDER BY ABS(ISNULL(q2.ma,0)-ISNULL(q2.da,0)) DESC" & vbCrLf & _
                     ") cp" & vbCrLf & _
                     "WHERE " & scope.Condition & vbCrLf & _
                     "  AND " & qSoft & vbCrLf & _
                     "  AND " & nSoft & vbCrLf & _
                     "  AND ISNULL(q.DocumentWait,0) <> 1" & vbCrLf & _
                     "  AND ISNULL(n.DocumentWait,0) <> 1" & vbCrLf & _
                     "  AND " & periodPredicate & vbCrLf & _
                     "ORDER BY ABS(ISNULL(q.ma,0)-ISNULL(q.da,0)) DESC, n.DocumentDate DESC, q.QaidID DESC"
        ' The success result reports topSql as its query and this table's row count as its row
        ' count.
        Dim movementsDt = SilaReadOnlySqlGuard.ExecuteSelect(topSql, parameters, logContext, "account_top_impact_movements")

        ' Groups the period's lines by the sheet name matched to the header's DocumentType, and
        ' headers with no matching sheet fall under one fallback label. Returns up to twenty
        ' groups ordered by absolute net, each with its count of distinct journals.
        Dim categorySql = scope.Cte & vbLf & _
                          "SELECT TOP 20" & vbLf & _
                          "  ISNULL(s.SheetName, N'قيود مالية / غير مصنف') AS SourceName," & vbCrLf & _
                          "  COUNT(DISTINCT q.QaidID) AS JournalCount," & vbCrLf & _
                          "  CAST(SUM(ISNULL(q.ma,0)) AS decimal(18,3)) AS Debit," & vbCrLf & _
                          "  CAST(SUM(ISNULL(q.da,0)) AS decimal(18,3)) AS Credit," & vbCrLf & _
                          "  CAST(SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)) AS decimal(18,3)) AS NetAmount" & vbCrLf & _
                          "FROM TblQaid q WITH (NOLOCK)" & vbCrLf & _
                          "JOIN TblQaidNo n WITH (NOLOCK) ON n.QaidID = q.QaidID" & vbCrLf & _
                          "LEFT JOIN TblSheet s WITH (NOLOCK) ON s.SheetID = n.DocumentType" & vbCrLf & _
                          "WHERE " & scope.Condition & vbCrLf & _
                          "  AND " & qSoft & vbCrLf & _
                          "  AND " & nSoft & vbCrLf & _
                          "  AND ISNULL(q.DocumentWait,0) <> 1" & vbCrLf & _
                          "  AND ISNULL(n.DocumentWait,0) <> 1" & vbCrLf & _
                          "  AND " & periodPredicate & vbCrLf & _
                          "GROUP BY ISNULL(s.SheetName, N'قيود مالية / غير مصنف')" & vbCrLf & _
                          "ORDER BY ABS(SUM(ISNULL(q.ma,0)-ISNULL(q.da,0))) DESC"
        Dim categoryDt = SilaReadOnlySqlGuard.ExecuteSelect(categorySql, parameters, logContext, "account_source_categories")

        ' The inner subquery picks journals that have at least one line on the account scope
        ' within the period. The balance and note checks then run over every line of each picked
        ' journal, so "unbalanced" refers to the whole journal, not only the analysed account. If
        ' a journal is both unbalanced and missing a note, only the unbalanced label is shown. The
        ' HAVING clause repeats both tests so that only flagged journals are returned. The qx./nx.
        ' aliases are produced by plain text replacement of "q." and "n.", so the scope condition,
        ' the soft-delete predicates and the period predicate must not contain those character
        ' pairs anywhere else.
        Dim warningSql = scope.Cte & vbLf & _
                         "SELECT TOP 20" & vbLf & _
                         "  q.QaidID," & vbCrLf & _
                         "  CONVERT(NVARCHAR(100), n.DocumentNo) AS DocumentNo," & vbCrLf & _
                         "  CONVERT(date, n.DocumentDate) AS DocumentDate," & vbCrLf & _
                         "  CAST(SUM(ISNULL(q.ma,0)) AS decimal(18,3)) AS TotalDebit," & vbCrLf & _
                         "  CAST(SUM(ISNULL(q.da,0)) AS decimal(18,3)) AS TotalCredit," & vbCrLf & _
                         "  CASE" & vbCrLf & _
                         "    WHEN ABS(SUM(ISNULL(q.ma,0)-ISNULL(q.da,0))) > 0.001 THEN N'قيد غير متوازن'" & vbCrLf & _
                         "    WHEN MAX(CASE WHEN LTRIM(RTRIM(ISNULL(q.Note,N''))) = N'' AND LTRIM(RTRIM(ISNULL(n.QaidNote,N''))) = N'' THEN 1 ELSE 0 END) = 1 THEN N'قيد بدون بيان'" & vbCrLf & _
                         "    ELSE N''" & vbCrLf & _
                         "  END AS WarningType" & vbCrLf & _
                         "FROM TblQaid q WITH (NOLOCK)" & vbCrLf & _
                         "JOIN TblQaidNo n WITH (NOLOCK) ON n.QaidID = q.QaidID" & vbCrLf & _
                         "WHERE q.QaidID IN (" & vbCrLf & _
                         "    SELECT DISTINCT qx.QaidID" & vbCrLf & _
                         "    FROM TblQaid qx WITH (NOLOCK)" & vbCrLf & _
                         "    JOIN TblQaidNo nx WITH (NOLOCK) ON nx.QaidID = qx.QaidID" & vbCrLf & _
                         "    WHERE " & scope.Condition.Replace("q.", "qx.").Replace("n.", "nx.") & vbCrLf & _
                         "      AND " & qSoft.Replace("q.", "qx.") & vbCrLf & _
                         "      AND " & nSoft.Replace("n.", "nx.") & vbCrLf & _
                         "      AND ISNULL(qx.DocumentWait,0) <> 1" & vbCrLf & _
                         "      AND ISNULL(nx.DocumentWait,0) <> 1" & vbCrLf & _
                         "      AND " & periodPredicate.Replace("n.", "nx.") & vbCrLf & _
                         ")" & vbCrLf & _
                         "  AND " & qSoft & vbCrLf & _
                         "  AND " & nSoft & vbCrLf & _
                         "  AND ISNULL(q.DocumentWait,0) <> 1" & vbCrLf & _
                         "  AND ISNULL(n.DocumentWait,0) <> 1" & vbCrLf & _
                         "GROUP BY q.QaidID, n.DocumentNo, n.DocumentDate" & vbCrLf & _
                         "HAVING ABS(SUM(ISNULL(q.ma,0)-ISNULL(q.da,0))) > 0.001" & vbCrLf & _
                         "    OR MAX(CASE WHEN LTRIM(RTRIM(ISNULL(q.Note,N''))) = N'' AND LTRIM(RTRIM(ISNULL(n.QaidNote,N''))) = N'' THEN 1 ELSE 0 END) = 1" & vbCrLf & _
                         "ORDER BY n.DocumentDate DESC, q.QaidID DESC"
        ' The unbalanced test uses 0.001 written as a SQL literal, the same value as
        ' AmountTolerance. Results come newest first, at most twenty.
        Dim warningDt = SilaReadOnlySqlGuard.ExecuteSelect(warningSql, parameters, logContext, "account_movement_warnings")

        ' The explanation sentence depends only on the sign and size of the period net.
        Dim explanation = BuildBalanceExplanation(debit, credit, net, closing)
        ' The aggregate flag is True only when the account has children and the user asked for the
        ' aggregate. By the check above, that is the only way a parent account reaches this line.
        Dim report = BuildAccountPdfReport("تحليل حركة الحساب", account, hasChildren AndAlso wantsAggregate, range, opening, debit, credit, closing, explanation, movementsDt, categoryDt, warningDt)
        ' Nothing here means the report had no rows or no PDF file was written, and the answer
        ' then leaves out the attachment line.
        Dim exportResult = ExportInsightReport(report, logContext)
        Dim answer = BuildAccountShortMessage(account, range, opening, debit, credit, closing, explanation, movementsDt, warningDt, exportResult IsNot Nothing)

        ' The file is checked again just before attaching. Without it, the success result carries
        ' empty document fields and only the answer text.
        If exportResult IsNot Nothing AndAlso IO.File.Exists(exportResult.DocumentPath) Then
            Return SilaProcessResult.CreateSuccess(answer, topSql, If(movementsDt Is Nothing, 0, movementsDt.Rows.Count), "accounting_inventory_insight", exportResult.DocumentPath, exportResult.DocumentCaption, exportResult.DocumentFileName, "application/pdf")
        End If

        Return SilaProcessResult.CreateSuccess(answer, topSql, If(movementsDt Is Nothing, 0, movementsDt.Rows.Count), "accounting_inventory_insight", "", "", "", "application/pdf")
    End Function

    ''' <summary>
    ''' Resolves the inventory account, values the stock movements in the period, and sums the
    ''' account's journal postings in the same period. It then lists mismatches per invoice. The
    ''' stock side uses conditions and date parameters from VelratoInventoryMovementAnalyzer, while
    ''' the journal side uses the local parameter list.
    ''' </summary>
    Private Shared Function AnalyzeInventoryAccountReconciliation(chatId As Long, userText As String, logContext As SilaAiLogContext) As SilaProcessResult
        Dim range = SilaAccountingInsightService.ResolveDateRange(userText, logContext)
        Dim accountText = ExtractInventoryAccountText(userText)
        If accountText = "" Then accountText = "المخزون"

        ' A failed resolution returns a fixed message; unlike the movement analysis, no
        ' suggestions are shown.
        Dim resolution = SilaTreeResolver.Resolve(New VelratoEntityRef("account") With {.Text = accountText}, "account", logContext)
        If resolution Is Nothing OrElse Not resolution.IsResolved Then
            Return SilaProcessResult.CreateFailure("لم أستطع تحديد حساب المخزون المطلوب. اكتب اسم الحساب مثل: حساب مخزون البضاعة، أو اختر حساب المخزون من دليل الحسابات.", "")
        End If

        Dim account = resolution.ResolvedEntity
        ' Apart from the dates, the account id is the only parameter bound on the journal side.
        Dim parameters = New List(Of SqlParameter) From {
            New SqlParameter("@inventory_account_id", SqlDbType.Int) With {.Value = account.Id.Value}
        }
        AddDateParameters(parameters, range)

        ' The same condition list filters both the summary and the per-invoice CTE below, so their
        ' totals cover the same movement lines.
        Dim stockConditions = VelratoInventoryMovementAnalyzer.BuildInventoryMovementConditions(range, logContext)
        ' Signed quantity expression over the sheet alias s and the line alias h; its sign rules
        ' come from VelratoInventoryMovementSemantics.
        Dim qtySql = VelratoInventoryMovementSemantics.BuildSignedQuantitySql("s", "h")
        ' Each line's value is its signed quantity times the line cost, falling back to the item's
        ' cost when the line cost is zero or NULL. Example: quantity 4 with h.ItemCost 0 and
        ' i.ItemCost 2.5 gives 10.
        Dim stockValueSql = "(" & qtySql & ") * ISNULL(NULLIF(h.ItemCost,0), ISNULL(i.ItemCost,0))"
        ' The inner join to TblItem keeps only movement lines whose ItemID matches an item row,
        ' both in this summary and in the detail CTE.
        Dim stockSummarySql = "SELECT" & vbCrLf & _
                              "  COUNT(*) AS MovementLines," & vbCrLf & _
                              "  COUNT(DISTINCT h.ItemID) AS ItemCount," & vbCrLf & _
                              "  CAST(ISNULL(SUM(" & qtySql & "),0) AS decimal(18,3)) AS NetQty," & vbCrLf & _
                              "  CAST(ISNULL(SUM(" & stockValueSql & "),0) AS decimal(18,3)) AS StockMovementValue" & vbCrLf & _
                              "FROM TblFatoraHaraka h WITH (NOLOCK)" & vbCrLf & _
                              "JOIN TblFatora f WITH (NOLOCK) ON f.FatoraID = h.FatoraID AND f.DocumentType = h.DocumentType" & vbCrLf & _
                              "JOIN TblSheet s WITH (NOLOCK) ON s.SheetID = f.DocumentType" & vbCrLf & _
                              "JOIN TblItem i WITH (NOLOCK) ON i.ItemID = h.ItemID" & vbCrLf & _
                              "WHERE " & String.Join(" AND ", stockConditions.ToArray())
        ' This query gets the analyzer's own date parameters, which pair with the analyzer's
        ' conditions, not the local list.
        Dim stockSummaryDt = SilaReadOnlySqlGuard.ExecuteSelect(stockSummarySql, VelratoInventoryMovementAnalyzer.BuildDateParameters(range), logContext, "inventory_stock_value_summary")
        Dim stockSummaryRow = If(stockSummaryDt IsNot Nothing AndAlso stockSummaryDt.Rows.Count > 0, stockSummaryDt.Rows(0), Nothing)
        Dim stockValue = SafeDecimal(stockSummaryRow, "StockMovementValue")

        ' Only lines posted directly on the resolved account count here; unlike the movement
        ' analysis, child accounts are not aggregated.
        Dim qaidSourceConditions = New List(Of String) From {
            "q.TreeID = @inventory_account_id",
            SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaid", "q", "Del"),
            SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaidNo", "n", "Del"),
            "ISNULL(q.DocumentWait,0) <> 1",
            "ISNULL(n.DocumentWait,0) <> 1"
        }
        ' The journal-side date filter is added only when both ends are non-empty strings.
        If range IsNot Nothing AndAlso range.From <> "" AndAlso range.To <> "" Then
            qaidSourceConditions.Add("CONVERT(date, n.DocumentDate) BETWEEN @from_date AND @to_date")
        End If
        Dim qaidSummarySql = "SELECT" & vbCrLf & _
                             "  COUNT(*) AS QaidLines," & vbCrLf & _
                             "  COUNT(DISTINCT q.QaidID) AS QaidCount," & vbCrLf & _
                             "  CAST(ISNULL(SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)),0) AS decimal(18,3)) AS InventoryQaidValue" & vbCrLf & _
                             "FROM TblQaid q WITH (NOLOCK)" & vbCrLf & _
                             "JOIN TblQaidNo n WITH (NOLOCK) ON n.QaidID = q.QaidID" & vbCrLf & _
                             "WHERE " & String.Join(" AND ", qaidSourceConditions.ToArray())
        Dim qaidSummaryDt = SilaReadOnlySqlGuard.ExecuteSelect(qaidSummarySql, parameters, logContext, "inventory_qaid_value_summary")
        Dim qaidSummaryRow = If(qaidSummaryDt IsNot Nothing AndAlso qaidSummaryDt.Rows.Count > 0, qaidSummaryDt.Rows(0), Nothing)
        Dim qaidValue = SafeDecimal(qaidSummaryRow, "InventoryQaidValue")
        ' A positive value means the stock movement value exceeds the net journal posting on the
        ' account. Example: stock 12,000.000 and journal 11,500.000 give 500.000, which exceeds
        ' AmountTolerance and is reported as needing review.
        Dim difference = stockValue - qaidValue

        ' StockMovement rolls lines up to one row per invoice and document type, keeping the
        ' linked journal id. QaidAccount nets the inventory-account lines per journal, and the
        ' LEFT JOIN matches the two by journal id. Invoices that share a journal are each compared
        ' with that whole journal's net. Journals on the account with no stock movement never
        ' appear, because rows start from StockMovement. Only three kinds of row are returned: no
        ' journal id, no inventory-account line in the journal, or a gap above 0.001. They come
        ' largest gap first, at most a hundred.
        Dim differenceSql = "WITH StockMovement AS (" & vbLf & _
                            "    SELECT" & vbCrLf & _
                            "      f.FatoraID," & vbCrLf & _
                            "      f.DocumentType," & vbCrLf & _
                            "      f.QaidID," & vbCrLf & _
                            "      CONVERT(NVARCHAR(100), f.DocumentNo) AS DocumentNo," & vbCrLf & _
                            "      CONVERT(date, f.DocumentDate) AS DocumentDate," & vbCrLf & _
                            "      ISNULL(s.SheetName,N'') AS SheetName," & vbCrLf & _
                            "      CAST(SUM(" & qtySql & ") AS decimal(18,3)) AS NetQty," & vbCrLf & _
                            "      CAST(SUM(" & stockValueSql & ") AS decimal(18,3)) AS StockValue" & vbCrLf & _
                            "    FROM TblFatoraHaraka h WITH (NOLOCK)" & vbCrLf & _
                            "    JOIN TblFatora f WITH (NOLOCK) ON f.FatoraID = h.FatoraID AND f.DocumentType = h.DocumentType" & vbCrLf & _
                            "    JOIN TblSheet s WITH (NOLOCK) ON s.SheetID = f.DocumentType" & vbCrLf & _
                            "    JOIN TblItem i WITH (NOLOCK) ON i.ItemID = h.ItemID" & vbCrLf & _
                            "    WHERE " & String.Join(" AND ", stockConditions.ToArray()) & vbCrLf & _
                            "    GROUP BY f.FatoraID, f.DocumentType, f.QaidID, f.DocumentNo, f.DocumentDate, s.SheetName" & vbCrLf & _
                            ")," & vbCrLf & _
                            "QaidAccount AS (" & vbCrLf & _
                            "    SELECT q.QaidID," & vbCrLf & _
                            "           CAST(SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)) AS decimal(18,3)) AS QaidValue" & vbCrLf & _
                            "    FROM TblQaid q WITH (NOLOCK)" & vbCrLf & _
                            "    JOIN TblQaidNo n WITH (NOLOCK) ON n.QaidID = q.QaidID" & vbCrLf & _
                            "    WHERE " & String.Join(" AND ", qaidSourceConditions.ToArray()) & vbCrLf & _
                            "    GROUP BY q.QaidID" & vbCrLf & _
                            ")" & vbCrLf & _
                            "SELECT TOP 100" & vbCrLf & _
                            "  sm.FatoraID," & vbCrLf & _
                            "  sm.DocumentNo," & vbCrLf & _
                            "  sm.DocumentDate," & vbCrLf & _
                            "  sm.SheetName," & vbCrLf & _
                            "  sm.QaidID," & vbCrLf & _
                            "  sm.NetQty," & vbCrLf & _
                            "  sm.StockValue," & vbCrLf & _
                            "  ISNULL(qa.QaidValue,0) AS QaidValue," & vbCrLf & _
                            "  CAST(sm.StockValue - ISNULL(qa.QaidValue,0) AS decimal(18,3)) AS Difference," & vbCrLf & _
                            "  CASE" & vbCrLf & _
                            "    WHEN ISNULL(sm.QaidID,0) = 0 THEN N'حركة مخزون بلا قيد'" & vbCrLf & _
                            "    WHEN qa.QaidID IS NULL THEN N'لا توجد حركة على حساب المخزون داخل القيد'" & vbCrLf & _
                            "    WHEN ABS(sm.StockValue - ISNULL(qa.QaidValue,0)) > 0.001 THEN N'فرق بين قيمة المخزون والقيد'" & vbCrLf & _
                            "    ELSE N'مطابق'" & vbCrLf & _
                            "  END AS IssueType" & vbCrLf & _
                            "FROM StockMovement sm" & vbCrLf & _
                            "LEFT JOIN QaidAccount qa ON qa.QaidID = sm.QaidID" & vbCrLf & _
                            "WHERE ISNULL(sm.QaidID,0) = 0" & vbCrLf & _
                            "   OR qa.QaidID IS NULL" & vbCrLf & _
                            "   OR ABS(sm.StockValue - ISNULL(qa.QaidValue,0)) > 0.001" & vbCrLf & _
                            "ORDER BY ABS(sm.StockValue - ISNULL(qa.QaidValue,0)) DESC, sm.DocumentDate DESC, sm.FatoraID DESC"
        ' This query combines the analyzer's date parameters with the inventory account id used in
        ' QaidAccount.
        Dim differenceParams = New List(Of SqlParameter)
        differenceParams.AddRange(VelratoInventoryMovementAnalyzer.BuildDateParameters(range))
        differenceParams.Add(New SqlParameter("@inventory_account_id", SqlDbType.Int) With {.Value = account.Id.Value})
        Dim differencesDt = SilaReadOnlySqlGuard.ExecuteSelect(differenceSql, differenceParams, logContext, "inventory_recon_differences")

        ' Both the report and the answer read the summary rows directly, so a missing row shows
        ' empty counts through SafeString.
        Dim report = BuildInventoryReconPdfReport(account, range, stockSummaryRow, qaidSummaryRow, differencesDt, stockValue, qaidValue, difference)
        Dim exportResult = ExportInsightReport(report, logContext)
        Dim answer = BuildInventoryReconMessage(account, range, stockSummaryRow, qaidSummaryRow, stockValue, qaidValue, difference, differencesDt, exportResult IsNot Nothing)

        ' Uses the same attach-only-if-the-file-exists rule as the movement analysis, with the
        ' difference query and its row count reported.
        If exportResult IsNot Nothing AndAlso IO.File.Exists(exportResult.DocumentPath) Then
            Return SilaProcessResult.CreateSuccess(answer, differenceSql, If(differencesDt Is Nothing, 0, differencesDt.Rows.Count), "inventory_account_reconciliation", exportResult.DocumentPath, exportResult.DocumentCaption, exportResult.DocumentFileName, "application/pdf")
        End If

        Return SilaProcessResult.CreateSuccess(answer, differenceSql, If(differencesDt Is Nothing, 0, differencesDt.Rows.Count), "inventory_account_reconciliation", "", "", "", "application/pdf")
    End Function

    ''' <summary>
    ''' Lays out the table as metadata lines, four summary rows, the source categories, the top
    ''' movements, the warnings or a no-warning row, and a closing read-only recommendation. Every
    ''' row goes through AddInsightRow with positional cells, so argument order must match the
    ''' column order in AddInsightColumns. The file name carries a millisecond timestamp so
    ''' successive exports get distinct names.
    ''' </summary>
    Private Shared Function BuildAccountPdfReport(title As String, account As VelratoEntityRef, aggregateChildren As Boolean, range As VelratoPlanDateRange, opening As Decimal, debit As Decimal, credit As Decimal, closing As Decimal, explanation As String, topDt As DataTable, categoryDt As DataTable, warningDt As DataTable) As SilaGenericTableReport
        Dim report = New SilaGenericTableReport() With {
            .Title = title,
            .Caption = title,
            .FileName = "account_insight_" & DateTime.Now.ToString("yyyyMMdd_HHmmssfff", CultureInfo.InvariantCulture) & ".pdf",
            .ExecutedAt = DateTime.Now,
            .SourceRowCount = 4 + If(topDt Is Nothing, 0, topDt.Rows.Count) + If(categoryDt Is Nothing, 0, categoryDt.Rows.Count) + If(warningDt Is Nothing, 0, warningDt.Rows.Count),
            .SuppressFooter = True,
            .UseGrayHeader = True
        }
        report.MetadataLines.Add("الحساب: " & BuildEntityLabel(account))
        report.MetadataLines.Add("النطاق: " & If(aggregateChildren, "مجمع مع الحسابات التابعة", "حساب تحليلي/محدد"))
        report.MetadataLines.Add("الفترة: " & SilaAccountingInsightService.FormatDateRange(range))
        AddInsightColumns(report)

        AddInsightRow(report, "ملخص", "الرصيد الافتتاحي", "", "", BuildEntityLabel(account), "", "", "", FormatAmount(opening), "")
        AddInsightRow(report, "ملخص", "إجمالي المدين", "", "", "", FormatAmount(debit), "", "", "", "")
        AddInsightRow(report, "ملخص", "إجمالي الدائن", "", "", "", "", FormatAmount(credit), "", "", "")
        AddInsightRow(report, "ملخص", "الرصيد النهائي", "", "", "", "", "", "", FormatAmount(closing), explanation)

        If categoryDt IsNot Nothing Then
            For Each row As DataRow In categoryDt.Rows
                AddInsightRow(report, "مصادر الحركة", SafeString(row, "SourceName"), "", "", "", FormatAmount(SafeDecimal(row, "Debit")), FormatAmount(SafeDecimal(row, "Credit")), "", FormatAmount(SafeDecimal(row, "NetAmount")), "عدد القيود: " & SafeString(row, "JournalCount"))
            Next
        End If

        If topDt IsNot Nothing Then
            For Each row As DataRow In topDt.Rows
                ' Top movement rows put the counterparty in the account column and the journal id
                ' in the item column.
                AddInsightRow(report, "أكبر الحركات المؤثرة", "قيد " & SafeString(row, "QaidID"), SafeString(row, "DocumentDate"), SafeString(row, "DocumentNo"), SafeString(row, "CounterpartyName"), FormatAmount(SafeDecimal(row, "Debit")), FormatAmount(SafeDecimal(row, "Credit")), "", FormatAmount(SafeDecimal(row, "NetAmount")), SafeString(row, "Note"))
            Next
        End If

        ' When no warnings are found, a single placeholder row keeps the warnings section visible.
        If warningDt IsNot Nothing AndAlso warningDt.Rows.Count > 0 Then
            For Each row As DataRow In warningDt.Rows
                AddInsightRow(report, "تحذيرات", "قيد " & SafeString(row, "QaidID"), SafeString(row, "DocumentDate"), SafeString(row, "DocumentNo"), "", FormatAmount(SafeDecimal(row, "TotalDebit")), FormatAmount(SafeDecimal(row, "TotalCredit")), "", "", SafeString(row, "WarningType"))
            Next
        Else
            AddInsightRow(report, "تحذيرات", "لا توجد تحذيرات واضحة", "", "", "", "", "", "", "", "لم تظهر قيود غير متوازنة أو بدون بيان ضمن النطاق.")
        End If

        AddInsightRow(report, "توصية", "قراءة فقط", "", "", "", "", "", "", "", "راجع الحركات الأعلى تأثيراً قبل أي تعديل. هذا التقرير لم يغيّر أي بيانات.")
        Return report
    End Function

    ''' <summary>
    ''' Uses the same table layout as the movement report: five summary rows, the mismatch rows or a
    ''' placeholder row, and a recommendation. SourceRowCount counts the five summary rows plus the
    ''' mismatch rows.
    ''' </summary>
    Private Shared Function BuildInventoryReconPdfReport(account As VelratoEntityRef, range As VelratoPlanDateRange, stockSummary As DataRow, qaidSummary As DataRow, differenceRows As DataTable, stockValue As Decimal, qaidValue As Decimal, difference As Decimal) As SilaGenericTableReport
        Dim title = "مطابقة حساب المخزون مع حركة المخزون"
        Dim report = New SilaGenericTableReport() With {
            .Title = title,
            .Caption = title,
            .FileName = "inventory_account_reconciliation_" & DateTime.Now.ToString("yyyyMMdd_HHmmssfff", CultureInfo.InvariantCulture) & ".pdf",
            .ExecutedAt = DateTime.Now,
            .SourceRowCount = 5 + If(differenceRows Is Nothing, 0, differenceRows.Rows.Count),
            .SuppressFooter = True,
            .UseGrayHeader = True
        }
        report.MetadataLines.Add("حساب المخزون: " & BuildEntityLabel(account))
        report.MetadataLines.Add("الفترة: " & SilaAccountingInsightService.FormatDateRange(range))
        AddInsightColumns(report)

        AddInsightRow(report, "ملخص", "عدد حركات المخزون", "", "", "", "", "", SafeString(stockSummary, "MovementLines"), "", "")
        AddInsightRow(report, "ملخص", "عدد الأصناف المتحركة", "", "", "", "", "", SafeString(stockSummary, "ItemCount"), "", "")
        AddInsightRow(report, "ملخص", "قيمة حركة المخزون بالدينار", "", "", "", "", "", "", FormatAmount(stockValue), "")
        AddInsightRow(report, "ملخص", "حركة حساب المخزون بالدينار", "", "", BuildEntityLabel(account), "", "", "", FormatAmount(qaidValue), "")
        ' A difference within AmountTolerance in either direction is labelled as matching.
        ' Example: 0.0008 matches, while -0.002 needs review.
        AddInsightRow(report, "ملخص", "الفرق", "", "", "", "", "", "", FormatAmount(difference), If(Math.Abs(difference) <= AmountTolerance, "مطابق", "فرق يحتاج مراجعة"))

        If differenceRows IsNot Nothing AndAlso differenceRows.Rows.Count > 0 Then
            For Each row As DataRow In differenceRows.Rows
                ' The net quantity goes in the quantity column, and the sheet name and journal id
                ' share the account column.
                AddInsightRow(report, "فروقات تفصيلية", "فاتورة/حركة " & SafeString(row, "FatoraID"), SafeString(row, "DocumentDate"), SafeString(row, "DocumentNo"), SafeString(row, "SheetName") & " | قيد " & SafeString(row, "QaidID"), "", "", SafeString(row, "NetQty"), FormatAmount(SafeDecimal(row, "Difference")), SafeString(row, "IssueType"))
            Next
        Else
            AddInsightRow(report, "فروقات تفصيلية", "لا توجد فروقات تفصيلية واضحة", "", "", "", "", "", "", "", "القيمة المخزنية والقيود متقاربتان ضمن الفلتر.")
        End If

        AddInsightRow(report, "توصية", "قراءة فقط", "", "", "", "", "", "", "", "إذا ظهر فرق، راجع الفواتير التي لا تحمل قيداً أو القيود التي لا تحتوي حساب المخزون. لا يوجد أي تعديل بيانات من هذا التحليل.")
        Return report
    End Function

    ''' <summary>
    ''' Defines the ten columns in display order. AddInsightRow fills cells by the same positions,
    ''' so adding or reordering a column means updating every call.
    ''' </summary>
    Private Shared Sub AddInsightColumns(report As SilaGenericTableReport)
        report.Columns.Add(New SilaGenericTableColumn() With {.FieldName = "SectionName", .Caption = "القسم", .Alignment = "right", .Width = 150})
        report.Columns.Add(New SilaGenericTableColumn() With {.FieldName = "ItemName", .Caption = "البند", .Alignment = "right", .Width = 170})
        report.Columns.Add(New SilaGenericTableColumn() With {.FieldName = "DocumentDate", .Caption = "التاريخ", .Alignment = "center", .Width = 90})
        report.Columns.Add(New SilaGenericTableColumn() With {.FieldName = "DocumentNo", .Caption = "المستند", .Alignment = "center", .Width = 80})
        report.Columns.Add(New SilaGenericTableColumn() With {.FieldName = "AccountOrSource", .Caption = "الحساب / المصدر", .Alignment = "right", .Width = 190})
        report.Columns.Add(New SilaGenericTableColumn() With {.FieldName = "Debit", .Caption = "مدين", .Alignment = "right", .Width = 90})
        report.Columns.Add(New SilaGenericTableColumn() With {.FieldName = "Credit", .Caption = "دائن", .Alignment = "right", .Width = 90})
        report.Columns.Add(New SilaGenericTableColumn() With {.FieldName = "Quantity", .Caption = "كمية/عدد", .Alignment = "right", .Width = 85})
        report.Columns.Add(New SilaGenericTableColumn() With {.FieldName = "Amount", .Caption = "قيمة/رصيد", .Alignment = "right", .Width = 105})
        report.Columns.Add(New SilaGenericTableColumn() With {.FieldName = "Note", .Caption = "ملاحظة / توصية", .Alignment = "right", .Width = 240})
    End Sub

    ''' <summary>
    ''' Nothing arguments become empty strings, so every row always has exactly ten cells.
    ''' </summary>
    Private Shared Sub AddInsightRow(report As SilaGenericTableReport, sectionName As String, itemName As String, documentDate As String, documentNo As String, accountOrSource As String, debit As String, credit As String, quantity As String, amount As String, note As String)
        report.Rows.Add(New SilaGenericTableRow() With {
            .Cells = New List(Of String) From {If(sectionName, ""), If(itemName, ""), If(documentDate, ""), If(documentNo, ""), If(accountOrSource, ""), If(debit, ""), If(credit, ""), If(quantity, ""), If(amount, ""), If(note, "")}
        })
    End Sub

    ''' <summary>
    ''' Returns the export only when the report has rows and the exporter produced a path to an
    ''' existing file. Every other outcome returns Nothing, which callers treat as no attachment.
    ''' </summary>
    Private Shared Function ExportInsightReport(report As SilaGenericTableReport, logContext As SilaAiLogContext) As SilaPdfExportResult
        If report Is Nothing OrElse report.Rows Is Nothing OrElse report.Rows.Count = 0 Then Return Nothing

        Dim pdf = SilaPdfResultExporter.Export(report, logContext)
        If pdf Is Nothing OrElse String.IsNullOrWhiteSpace(pdf.DocumentPath) OrElse Not IO.File.Exists(pdf.DocumentPath) Then Return Nothing
        Return pdf
    End Function

    ''' <summary>
    ''' Builds the chat answer: a header, the period balance figures and the explanation, then
    ''' counts of top movements and warnings only when there are any, and the attachment line only
    ''' when pdfAttached is True.
    ''' </summary>
    Private Shared Function BuildAccountShortMessage(account As VelratoEntityRef, range As VelratoPlanDateRange, opening As Decimal, debit As Decimal, credit As Decimal, closing As Decimal, explanation As String, topDt As DataTable, warningDt As DataTable, pdfAttached As Boolean) As String
        Dim sb = New StringBuilder()
        sb.AppendLine("تحليل حركة الحساب")
        sb.AppendLine("الحساب: " & BuildEntityLabel(account))
        sb.AppendLine("الفترة: " & SilaAccountingInsightService.FormatDateRange(range))
        sb.AppendLine()
        sb.AppendLine("الرصيد الافتتاحي: " & FormatAmount(opening))
        sb.AppendLine("إجمالي المدين: " & FormatAmount(debit))
        sb.AppendLine("إجمالي الدائن: " & FormatAmount(credit))
        sb.AppendLine("الرصيد النهائي: " & FormatAmount(closing))
        sb.AppendLine("الاستنتاج: " & explanation)
        sb.AppendLine()
        If topDt IsNot Nothing AndAlso topDt.Rows.Count > 0 Then
            ' The query returns at most ten rows, and Math.Min keeps the shown count within that
            ' limit.
            sb.AppendLine("أكبر الحركات المؤثرة: " & Math.Min(10, topDt.Rows.Count).ToString(CultureInfo.InvariantCulture))
        End If
        If warningDt IsNot Nothing AndAlso warningDt.Rows.Count > 0 Then
            sb.AppendLine("تحذيرات تحتاج مراجعة: " & warningDt.Rows.Count.ToString(CultureInfo.InvariantCulture))
        End If
        If pdfAttached Then
            sb.AppendLine("تم إرفاق تقرير PDF بالتفاصيل.")
        End If
        sb.AppendLine("هذا تحليل قراءة فقط ولم يتم تعديل أي بيانات.")
        Return sb.ToString().Trim()
    End Function

    ''' <summary>
    ''' The mismatch count line appears whenever the table exists, including a count of zero. The
    ''' query caps that count at a hundred.
    ''' </summary>
    Private Shared Function BuildInventoryReconMessage(account As VelratoEntityRef, range As VelratoPlanDateRange, stockSummary As DataRow, qaidSummary As DataRow, stockValue As Decimal, qaidValue As Decimal, difference As Decimal, differenceRows As DataTable, pdfAttached As Boolean) As String
        Dim sb = New StringBuilder()
        sb.AppendLine("مطابقة حساب المخزون مع حركة المخزون")
        sb.AppendLine("حساب المخزون: " & BuildEntityLabel(account))
        sb.AppendLine("الفترة: " & SilaAccountingInsightService.FormatDateRange(range))
        sb.AppendLine()
        sb.AppendLine("عدد حركات المخزون: " & SafeString(stockSummary, "MovementLines"))
        sb.AppendLine("عدد الأصناف المتحركة: " & SafeString(stockSummary, "ItemCount"))
        sb.AppendLine("قيمة حركة المخزون بالدينار: " & FormatAmount(stockValue))
        sb.AppendLine("حركة حساب المخزون بالدينار: " & FormatAmount(qaidValue))
        sb.AppendLine("الفرق: " & FormatAmount(difference))
        ' Uses the same tolerance test as the PDF summary row, so the two outputs agree.
        sb.AppendLine("النتيجة: " & If(Math.Abs(difference) <= AmountTolerance, "لا يوجد فرق جوهري.", "يوجد فرق يحتاج مراجعة."))
        sb.AppendLine()
        If differenceRows IsNot Nothing Then
            sb.AppendLine("عدد الحركات/القيود التي تحتاج مراجعة: " & differenceRows.Rows.Count.ToString(CultureInfo.InvariantCulture))
        End If
        If pdfAttached Then
            sb.AppendLine("تم إرفاق تقرير PDF بالتفاصيل.")
        End If
        sb.AppendLine("هذا تحليل قراءة فقط ولم يتم تعديل أي بيانات.")
        Return sb.ToString().Trim()
    End Function

    ''' <summary>
    ''' Chooses one of three sentences from the sign of the period net. Examples: a net of 0.0005
    ''' gives the no-change sentence, a net of 300 says the balance rose by 300.000, and a net of
    ''' -250 says it fell by 250.000.
    ''' </summary>
    Private Shared Function BuildBalanceExplanation(debit As Decimal, credit As Decimal, periodNet As Decimal, closing As Decimal) As String
        If Math.Abs(periodNet) <= AmountTolerance Then
            Return "لا توجد زيادة أو عجز جوهري خلال الفترة؛ المدين والدائن متقاربان."
        End If
        If periodNet > Decimal.Zero Then
            Return "الرصيد زاد لأن حركة المدين خلال الفترة أكبر من حركة الدائن بمقدار " & FormatAmount(periodNet) & "."
        End If
        Return "الرصيد نقص لأن حركة الدائن خلال الفترة أكبر من حركة المدين بمقدار " & FormatAmount(Math.Abs(periodNet)) & "."
    End Function

    Private Shared Function BuildAccountScopeSql(aggregateChildren As Boolean) As AccountScopeSql
        If Not aggregateChildren Then
            Return New AccountScopeSql("", "q.TreeID = @tree_id")
        End If

        Dim cte = "WITH Descendants AS (" & vbCrLf & _
                  "    SELECT TreeID" & vbCrLf & _
                  "    FROM TblTree WITH (NOLOCK)" & vbCrLf & _
                  "    WHERE TreeID = @tree_id" & vbCrLf & _
                  "    UNION ALL" & vbCrLf & _
                  "    SELECT child.TreeID" & vbCrLf & _
                  "    FROM TblTree child WITH (NOLOCK)" & vbCrLf & _
                  "    INNER JOIN Descendants parent ON child.TreeParentID = parent.TreeID" & vbCrLf & _
                  ")," & vbCrLf & _
                  "AccountScope AS (" & vbCrLf & _
                  "    SELECT d.TreeID" & vbCrLf & _
                  "    FROM Descendants d" & vbCrLf & _
                  "    WHERE NOT EXISTS (" & vbCrLf & _
                  "        SELECT 1" & vbCrLf & _
                  "        FROM TblTree c WITH (NOLOCK)" & vbCrLf & _
                  "        WHERE c.TreeParentID = d.TreeID" & vbCrLf & _
                  "    )" & vbCrLf & _
                  ")"
        Return New AccountScopeSql(cte, "q.TreeID IN (SELECT TreeID FROM AccountScope)")
    End Function

    ''' <summary>
    ''' Existence probe: TOP 1 stops at the first child row.
    ''' </summary>
    Private Shared Function HasChildAccounts(treeId As Integer, logContext As SilaAiLogContext) As Boolean
        Dim dt = SilaReadOnlySqlGuard.ExecuteSelect(
            "SELECT TOP 1 TreeID" & vbLf & _
            "FROM TblTree WITH (NOLOCK)" & vbLf & _
            "WHERE TreeParentID = @tree_id",
            New SqlParameter() {
                New SqlParameter("@tree_id", SqlDbType.Int) With {.Value = treeId}
            },
            logContext,
            "account_child_probe")
        Return dt IsNot Nothing AndAlso dt.Rows.Count > 0
    End Function

    ''' <summary>
    ''' Fetches up to twenty children ordered by number and then name, but lists at most ten. Before
    ''' the list it shows a sample request that adds the aggregate word to the account's Name.
    ''' </summary>
    Private Shared Function BuildParentAccountMessage(account As VelratoEntityRef, logContext As SilaAiLogContext) As String
        Dim dt = SilaReadOnlySqlGuard.ExecuteSelect(
            "SELECT TOP 20" & vbLf & _
            "  ISNULL(t.TreeNum,N'') AS TreeNum," & vbLf & _
            "  ISNULL(t.TreeName,N'') AS TreeName," & vbCrLf & _
            "  t.TreeID" & vbCrLf & _
            "FROM TblTree t WITH (NOLOCK)" & vbCrLf & _
            "WHERE t.TreeParentID = @tree_id" & vbCrLf & _
            "ORDER BY t.TreeNum, t.TreeName",
            New SqlParameter() {
                New SqlParameter("@tree_id", SqlDbType.Int) With {.Value = account.Id.Value}
            },
            logContext,
            "account_parent_children_preview")

        Dim sb = New StringBuilder()
        sb.AppendLine("الحساب المحدد حساب رئيسي:")
        sb.AppendLine(BuildEntityLabel(account))
        sb.AppendLine()
        sb.AppendLine("هل تريد تحليل الحساب مجمعاً مع كل الحسابات التابعة؟")
        sb.AppendLine("اكتب مثلاً: حلل حساب " & account.Name & " مجمع شهر 4")

        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            sb.AppendLine()
            sb.AppendLine("بعض الحسابات التابعة:")
            Dim i = 0
            For Each row As DataRow In dt.Rows
                sb.AppendLine("- " & SafeString(row, "TreeNum") & " - " & SafeString(row, "TreeName"))
                i += 1
                If i >= 10 Then Exit For
            Next
        End If

        Return sb.ToString().Trim()
    End Function

    ''' <summary>
    ''' Any of these words switches a parent account to the aggregated analysis. The test runs on
    ''' normalized text, like the routing checks.
    ''' </summary>
    Private Shared Function WantsAggregateChildren(userText As String) As Boolean
        Return VelratoCanonicalTerms.ContainsAny(SilaAccountingInsightService.Normalize(userText), New String() {
            "مجمع", "تجميعي", "التابعة", "كل الحسابات", "مع الفروع", "مع الابناء", "مع الأبناء"
        })
    End Function

    ''' <summary>
    ''' Reduces the request to the account words. It strips date expressions, drops the English
    ''' account tokens, and cuts everything from the first month, from or to word onward. It then
    ''' removes the analysis stop words as whole tokens, collapses spaces, and trims spaces, colons
    ''' and dashes. Example: 'حلل حركة حساب الخزينة الرئيسية' loses its three leading stop words and
    ''' yields 'الخزينة الرئيسية'.
    ''' </summary>
    Private Shared Function ExtractAccountText(userText As String) As String
        Dim cleaned = SilaDateRangeResolver.StripDateExpressions(If(userText, ""))
        cleaned = Regex.Replace(cleaned, "(?i)\b(t-account|account)\b", " ")
        ' Because the match runs to the end of the string, an account name that contains one of
        ' these words as a whole word is cut off at that point.
        cleaned = Regex.Replace(cleaned, "\b(شهر|من|الى|إلى)\b.*$", " ", RegexOptions.IgnoreCase)

        Dim stopWords = New String() {"حلل", "تحليل", "راجع", "مراجعة", "لماذا", "سبب", "اسباب", "أسباب", "حركة", "كشف", "حساب", "رصيد", "زاد", "زادت", "ناقص", "نقص", "عجز", "زيادة", "في"}
        For Each word In stopWords
            ' The (^|\s) and (\s|$) groups make each stop word match only as a separate token, so
            ' a name that merely contains one of these words keeps it.
            cleaned = Regex.Replace(cleaned, "(^|\s)" & Regex.Escape(word) & "(\s|$)", " ", RegexOptions.IgnoreCase)
        Next

        cleaned = Regex.Replace(cleaned, "\s+", " ").Trim()
        Return cleaned.Trim(" "c, ":"c, "-"c)
    End Function

    ''' <summary>
    ''' Takes the text after the word for account, up to a connecting word, a month word, a from
    ''' word or the end. Example: 'طابق حساب مخزون البضاعة مع حركة المخزون' yields 'مخزون البضاعة'.
    ''' Without a non-blank match it returns one of two generic inventory words, so the result is
    ''' never empty.
    ''' </summary>
    Private Shared Function ExtractInventoryAccountText(userText As String) As String
        Dim cleaned = SilaDateRangeResolver.StripDateExpressions(If(userText, ""))
        Dim match = Regex.Match(cleaned, "(?:حساب)\s+(.+?)(?:\s+مع|\s+يطابق|\s+مقابل|\s+شهر|\s+من\s+|$)", RegexOptions.IgnoreCase)
        If match.Success Then
            Dim value = match.Groups(1).Value.Trim()
            If value <> "" Then Return value
        End If

        Dim normalized = SilaAccountingInsightService.Normalize(cleaned)
        If normalized.Contains("المخزون") Then Return "المخزون"
        Return "مخزون"
    End Function

    ''' <summary>
    ''' Lists up to eight non-null suggestions, each with its secondary label before its main label,
    ''' then asks for a more exact name or the account number.
    ''' </summary>
    Private Shared Function BuildAccountResolutionMessage(accountText As String, resolution As SilaEntityResolutionResult) As String
        Dim sb = New StringBuilder()
        sb.AppendLine("لم أستطع تحديد الحساب للتحليل:")
        sb.AppendLine("«" & accountText & "»")
        If resolution IsNot Nothing AndAlso resolution.Suggestions IsNot Nothing AndAlso resolution.Suggestions.Count > 0 Then
            sb.AppendLine()
            sb.AppendLine("اقتراحات قريبة:")
            Dim i = 0
            For Each suggestion In resolution.Suggestions
                If suggestion Is Nothing Then Continue For
                sb.AppendLine("- " & suggestion.SecondaryLabel & " - " & suggestion.Label)
                i += 1
                If i >= 8 Then Exit For
            Next
        End If
        sb.AppendLine()
        sb.AppendLine("اكتب اسم الحساب بشكل أدق أو رقم الحساب.")
        Return sb.ToString().Trim()
    End Function

    ''' <summary>
    ''' Returns an always-true predicate when either end is missing. Queries then run without a date
    ''' filter and never refer to parameters that AddDateParameters did not add.
    ''' </summary>
    Private Shared Function BuildPeriodPredicate(dateExpression As String, range As VelratoPlanDateRange) As String
        If range Is Nothing OrElse String.IsNullOrWhiteSpace(range.From) OrElse String.IsNullOrWhiteSpace(range.To) Then
            Return "1 = 1"
        End If
        Return "CONVERT(date, " & dateExpression & ") BETWEEN @from_date AND @to_date"
    End Function

    Private Shared Sub AddDateParameters(parameters As List(Of SqlParameter), range As VelratoPlanDateRange)
        If parameters Is Nothing OrElse range Is Nothing Then Return
        If String.IsNullOrWhiteSpace(range.From) OrElse String.IsNullOrWhiteSpace(range.To) Then Return

        parameters.Add(New SqlParameter("@from_date", SqlDbType.Date) With {.Value = DateTime.Parse(range.From)})
        parameters.Add(New SqlParameter("@to_date", SqlDbType.Date) With {.Value = DateTime.Parse(range.To)})
    End Sub

    ''' <summary>
    ''' Prefers 'code - name', then the name alone, then the numeric id, and otherwise returns an
    ''' empty string.
    ''' </summary>
    Private Shared Function BuildEntityLabel(entity As VelratoEntityRef) As String
        If entity Is Nothing Then Return ""
        Dim code = If(entity.Code, "").Trim()
        Dim name = If(entity.Name, "").Trim()
        If code <> "" AndAlso name <> "" Then Return code & " - " & name
        If name <> "" Then Return name
        If entity.Id.HasValue Then Return entity.Id.Value.ToString(CultureInfo.InvariantCulture)
        Return ""
    End Function

    ''' <summary>
    ''' Returns an empty string for a missing row, a missing column or DBNull. Any other value is
    ''' converted with the invariant culture and trimmed.
    ''' </summary>
    Private Shared Function SafeString(row As DataRow, columnName As String) As String
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then Return ""
        Return Convert.ToString(row(columnName), CultureInfo.InvariantCulture).Trim()
    End Function

    ''' <summary>
    ''' Missing, DBNull or unparseable values give zero. Parsing goes through the invariant-culture
    ''' string form, so decimal points are read the same whatever the machine's culture.
    ''' </summary>
    Private Shared Function SafeDecimal(row As DataRow, columnName As String) As Decimal
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then Return Decimal.Zero
        Dim value = Decimal.Zero
        Decimal.TryParse(Convert.ToString(row(columnName), CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, value)
        Return value
    End Function

    ''' <summary>
    ''' Applies the same guards as SafeDecimal, but for integers. A value with a fractional part
    ''' fails Integer.TryParse and yields 0.
    ''' </summary>
    Private Shared Function SafeInt(row As DataRow, columnName As String) As Integer
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then Return 0
        Dim value = 0
        Integer.TryParse(Convert.ToString(row(columnName), CultureInfo.InvariantCulture), value)
        Return value
    End Function

    ''' <summary>
    ''' Formats with three decimals and invariant group separators. Example: 1234.5 gives
    ''' '1,234.500', and -250 gives '-250.000'.
    ''' </summary>
    Private Shared Function FormatAmount(value As Decimal) As String
        Return value.ToString("#,##0.000", CultureInfo.InvariantCulture)
    End Function

    Private Class AccountScopeSql
        Public ReadOnly Property Cte As String
        Public ReadOnly Property Condition As String

        Public Sub New(cteValue As String, conditionValue As String)
            Cte = If(cteValue, "")
            Condition = If(conditionValue, "")
        End Sub
    End Class

    ''' <summary>
    ''' Tolerance for treating an amount as zero. The SQL queries use the same 0.001 as a literal,
    ''' so both must change together.
    ''' </summary>
    Private Const AmountTolerance As Decimal = 0.001D
End Class
