' Builds T-SQL SELECT text for three reports: per-line journal movements, journal movements
' totalled per account with opening balances, and receipts. It also holds helpers for inventory
' analytics: filter-presence checks, numeric filter conditions and ORDER BY choices. Each report
' gathers WHERE conditions as a list of strings, then hands them to
' SilaSqlFilterBuilder.RenderWhereClause. The SELECT head comes from
' SilaReportOutputPolicy.BuildSelectPrefix. Both journal reports share BuildJournalMovementWhere
' under different table aliases. The debit and credit helpers switch to currency-amount columns
' whenever the plan filters by currency.
Imports System.Globalization
Imports System.Text

Partial Public NotInheritable Class SilaSqlSelectBuilder

    ''' <summary>
    ''' Returns True when any non-null filter's field equals fieldName, ignoring case. A null plan
    ''' or a null filter list gives False, and null entries in the list are skipped.
    ''' </summary>
    Private Shared Function HasInventoryAnalyticsFilter(plan As SilaQueryPlan, fieldName As String) As Boolean
        If plan Is Nothing OrElse plan.Filters Is Nothing Then Return False

        For Each filterItem In plan.Filters
            If filterItem Is Nothing Then Continue For
            If String.Equals(If(filterItem.Field, ""), fieldName, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Field names are trimmed and lower-cased before the comparison, so " Stock_Qty " counts as a
    ''' balance filter. Any one of the four balance aliases is enough to return True.
    ''' </summary>
    Private Shared Function HasInventoryAnalyticsBalanceFilter(plan As SilaQueryPlan) As Boolean
        If plan Is Nothing OrElse plan.Filters Is Nothing Then Return False

        For Each filterItem In plan.Filters
            If filterItem Is Nothing Then Continue For
            Dim fieldName = If(filterItem.Field, "").Trim().ToLowerInvariant()
            If fieldName = "item_balance" OrElse
               fieldName = "item_melsavel" OrElse
               fieldName = "stock_qty" OrElse
               fieldName = "stock_balance" Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Returns a SQL comparison fragment, or "" whenever one cannot be built, so callers must treat
    ''' "" as "no condition". The value is parsed into a Decimal and written back from that Decimal,
    ''' so only the parsed number reaches the SQL, never the raw text. For example, operator "&gt;="
    ''' with value "10" gives "col &gt;= 10".
    ''' </summary>
    Private Shared Function BuildInventoryAnalyticsNumericCondition(columnExpression As String, filterItem As VelratoPlanFilter) As String
        If filterItem Is Nothing OrElse String.IsNullOrWhiteSpace(columnExpression) Then Return ""

        ' Maps word synonyms onto "=" and "<>". Any other operator is kept as typed and only
        ' produces output if it is one of the checks below; for example, "gte" falls through to
        ' "".
        Dim op = If(filterItem.Operator, "").Trim().ToLowerInvariant()
        Select Case op
            Case "equals", "equal", "eq", "is"
                op = "="
            Case "not_equals", "not equals", "not_equal", "not equal", "neq", "ne", "is_not", "is not", "!="
                op = "<>"
        End Select

        Dim amount As Decimal
        ' NumberStyles.Any with the invariant culture accepts group separators and signs, so
        ' "1,500.5" parses as 1500.5. Unparsable or missing text drops the whole condition.
        If Not Decimal.TryParse(If(filterItem.Value, "").Trim(), NumberStyles.Any, CultureInfo.InvariantCulture, amount) Then
            Return ""
        End If

        ' Between needs both bounds to parse. The bounds are emitted in the given order, so "5"
        ' and "20" give "col BETWEEN 5 AND 20", and the code never swaps them.
        If op = "between" Then
            Dim amountTo As Decimal
            If Not Decimal.TryParse(If(filterItem.ValueTo, "").Trim(), NumberStyles.Any, CultureInfo.InvariantCulture, amountTo) Then
                Return ""
            End If

            Return columnExpression & " BETWEEN " & amount.ToString(CultureInfo.InvariantCulture) & " AND " & amountTo.ToString(CultureInfo.InvariantCulture)
        End If

        If op = ">" OrElse op = ">=" OrElse op = "<" OrElse op = "<=" OrElse op = "=" OrElse op = "<>" Then
            Return columnExpression & " " & op & " " & amount.ToString(CultureInfo.InvariantCulture)
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Chooses an ORDER BY body for an analytics measure. The text refers to aliases sa and i,
    ''' which the caller's query must define. Every branch ends on i.ItemName ASC, so rows that tie
    ''' on the main key still come out in a fixed order.
    ''' </summary>
    Private Shared Function BuildInventoryAnalyticsOrderBy(plan As SilaQueryPlan, measure As String) As String
        ' The user text is normalised and lower-cased here but read only by the profitability
        ' branch.
        Dim normalizedText = VelratoCanonicalTerms.NormalizeArabic(If(plan Is Nothing, "", plan.UserText)).ToLowerInvariant()
        Dim op = If(measure, "").Trim().ToLowerInvariant()

        Select Case op
            Case "most_sold_items"
                Return "ISNULL(sa.SoldQty, 0) DESC, ISNULL(sa.SalesValue, 0) DESC, i.ItemName ASC"

            Case "least_sold_items"
                Return "ISNULL(sa.SoldQty, 0) ASC, ISNULL(sa.SalesValue, 0) ASC, i.ItemName ASC"

            Case "unsold_items", "slow_moving_items", "stagnant_items", "overstock_slow_moving"
                Return "ISNULL(i.ItemMelsavel, 0) DESC, i.ItemName ASC"

            Case "low_stock_items", "out_of_stock_items"
                Return "ISNULL(i.ItemMelsavel, 0) ASC, i.ItemName ASC"

            Case "item_profitability"
                ' Sorts profitability ascending when the user's text contains one of these Arabic
                ' "least profit" phrasings, written with or without the hamza. Otherwise it sorts
                ' descending.
                If VelratoCanonicalTerms.ContainsAny(normalizedText, New String() {"الأقل ربحا", "الاقل ربحا", "أقل ربحا", "اقل ربحا"}) Then
                    Return "ISNULL(sa.ProfitValue, 0) ASC, i.ItemName ASC"
                End If

                Return "ISNULL(sa.ProfitValue, 0) DESC, i.ItemName ASC"

            ' Unknown or blank measures fall back to plain item-name order.
            Case Else
                Return "i.ItemName ASC"
        End Select
    End Function

    ''' <summary>
    ''' Lists journal lines with header alias a (TblQaidNo) and line alias b (TblQaid), applying the
    ''' date range. The debit and credit columns read currency amounts only when a currency filter
    ''' is present.
    ''' </summary>
    Public Shared Function BuildJournalMovementReport(plan As SilaQueryPlan, Optional logContext As SilaAiLogContext = Nothing) As String
        Dim conditions = BuildJournalMovementWhere(plan, "a", "b", True)
        Dim debitExpression = BuildJournalDebitExpression(plan, "b")
        Dim creditExpression = BuildJournalCreditExpression(plan, "b")
        ' The deleted flag is tested before the waiting flag, so a line flagged as both shows the
        ' deleted label. A line with neither flag gets the third label.
        Dim statusExpression = "CASE WHEN ISNULL(b.Del, 0) = 1 THEN N'" & U("محذوف") & "' WHEN ISNULL(b.DocumentWait, 0) = 1 THEN N'" & U("قيد انتظار") & "' ELSE N'" & U("مرحل") & "' END AS [" & U("الحالة") & "]"

        ' All lookups are LEFT JOINs, so COALESCE/NULLIF turns a missing or empty lookup into an
        ' empty string. The document number falls back to b.DocumentID when a.DocumentNo is null
        ' or empty.
        Dim selectColumns As New List(Of String) From {
            "b.QaidID AS [" & U("الرقم الآلي") & "]",
            "COALESCE(NULLIF(CONVERT(NVARCHAR(100), a.DocumentNo), N''), CONVERT(NVARCHAR(100), b.DocumentID), N'') AS [" & U("رقم السند") & "]",
            "CAST(a.DocumentDate AS date) AS [" & U("التاريخ") & "]",
            "COALESCE(NULLIF(CONVERT(NVARCHAR(200), s.SheetName), N''), CONVERT(NVARCHAR(20), b.DocumentType), N'') AS [" & U("اسم الدفتر") & "]",
            "COALESCE(NULLIF(CONVERT(NVARCHAR(300), t.TreeNum + N'-' + t.TreeName), N''), N'') AS [" & U("اسم الحساب") & "]",
            "COALESCE(NULLIF(CONVERT(NVARCHAR(300), pt.TreeNum + N'-' + pt.TreeName), N''), N'') AS [" & U("اسم الأب") & "]",
            "COALESCE(NULLIF(CONVERT(NVARCHAR(200), tc.TreeCostName), N''), N'') AS [" & U("اسم مركز التكلفة") & "]",
            "COALESCE(NULLIF(CONVERT(NVARCHAR(200), cur.CurrName), N''), N'') AS [" & U("العملة") & "]",
            "CAST(ISNULL(" & debitExpression & ", 0) AS DECIMAL(38,6)) AS [" & U("مدين") & "]",
            "CAST(ISNULL(" & creditExpression & ", 0) AS DECIMAL(38,6)) AS [" & U("دائن") & "]",
            "COALESCE(NULLIF(CONVERT(NVARCHAR(MAX), b.Note), N''), NULLIF(CONVERT(NVARCHAR(MAX), b.RecNote), N''), N'') AS [" & U("البيان") & "]",
            statusExpression
        }

        Dim joins As New List(Of String) From {
            "LEFT JOIN TblTree t ON t.TreeID = b.TreeID",
            "LEFT JOIN TblTree pt ON pt.TreeID = t.TreeParentID",
            "LEFT JOIN TblTreeCost tc ON tc.TreeCostID = b.TreeCostID",
            "LEFT JOIN TblCurrency cur ON cur.CurrID = b.CurrID",
            "LEFT JOIN TblSheet s ON s.SheetID = b.DocumentType"
        }

        ' Adds the user column only if the live schema has TblQaidNo.SaveUser, and adds its join
        ' at the same time, so alias u exists only when it is used. Inserting at Count - 2 puts it
        ' before the note and status columns: with 12 columns it lands at index 10, right after
        ' the credit column.
        If HasRuntimeColumn("TblQaidNo", "SaveUser") Then
            Dim saveUserExpression = "COALESCE(NULLIF(CONVERT(NVARCHAR(200), u.UserName), N''), CONVERT(NVARCHAR(50), a.SaveUser), N'') AS [" & U("اسم المستخدم") & "]"
            selectColumns.Insert(selectColumns.Count - 2, saveUserExpression)
            joins.Add("LEFT JOIN TblUser u ON u.UserNo = a.SaveUser")
        End If

        Dim sql As New StringBuilder()
        sql.AppendLine(SilaReportOutputPolicy.BuildSelectPrefix(plan, 100))
        ' Every column line except the last gets a trailing comma.
        For i = 0 To selectColumns.Count - 1
            sql.AppendLine("  " & selectColumns(i) & If(i = selectColumns.Count - 1, "", ","))
        Next
        sql.AppendLine("FROM TblQaidNo a")
        ' This inner join pairs header and line by QaidID. The WHERE list also requires matching
        ' DocumentType and DocumentID.
        sql.AppendLine("JOIN TblQaid b ON a.QaidID = b.QaidID")
        For Each joinClause In joins
            sql.AppendLine(joinClause)
        Next
        sql.AppendLine(SilaSqlFilterBuilder.RenderWhereClause(conditions))
        ' Sorts chronologically, then by entry, then by line number, which gives a stable order
        ' within one entry.
        sql.AppendLine("ORDER BY a.DocumentDate ASC, b.QaidID ASC, b.IDNumber ASC")
        Return sql.ToString().Trim()
    End Function

    ''' <summary>
    ''' Builds two CTEs. MovementRows holds filtered lines inside the date range. OpeningBalances
    ''' applies the same filters under aliases z/y, with no range, but keeps only entries dated
    ''' before the range start, and sums debit minus credit per account. The outer query totals
    ''' movements per account and attaches that opening figure.
    ''' </summary>
    Public Shared Function BuildJournalMovementGroupReport(plan As SilaQueryPlan, Optional logContext As SilaAiLogContext = Nothing) As String
        Dim outerConditions = BuildJournalMovementWhere(plan, "a", "b", True)
        Dim openingConditions = BuildJournalMovementWhere(plan, "z", "y", False)
        ' The opening cutoff applies only when both ends of the range are set, matching when
        ' BuildJournalMovementWhere applies the range. Otherwise "1 = 0" empties OpeningBalances,
        ' and ISNULL then shows every opening balance as 0.
        If plan IsNot Nothing AndAlso plan.DateRange IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(plan.DateRange.From) AndAlso Not String.IsNullOrWhiteSpace(plan.DateRange.To) Then
            openingConditions.Add("CAST(z.DocumentDate AS date) < CAST(N'" & VelratoCanonicalTerms.EscapeSqlLikeValue(plan.DateRange.From.Trim()) & "' AS date)")
        Else
            openingConditions.Add("1 = 0")
        End If
        Dim debitExpression = BuildJournalDebitExpression(plan, "b")
        Dim creditExpression = BuildJournalCreditExpression(plan, "b")
        Dim openingDebitExpression = BuildJournalDebitExpression(plan, "y")
        Dim openingCreditExpression = BuildJournalCreditExpression(plan, "y")
        Dim sql As New StringBuilder()
        sql.AppendLine("WITH MovementRows AS (")
        sql.AppendLine("  SELECT")
        sql.AppendLine("    b.TreeID,")
        sql.AppendLine("    COALESCE(NULLIF(CONVERT(NVARCHAR(100), t.TreeNum), N''), N'') AS TreeNum,")
        sql.AppendLine("    COALESCE(NULLIF(CONVERT(NVARCHAR(300), t.TreeName), N''), N'') AS TreeName,")
        sql.AppendLine("    CAST(ISNULL(p.TreeID, 0) AS INT) AS ParentTreeID,")
        sql.AppendLine("    COALESCE(NULLIF(CONVERT(NVARCHAR(100), p.TreeNum), N''), N'') AS ParentTreeNum,")
        sql.AppendLine("    COALESCE(NULLIF(CONVERT(NVARCHAR(300), p.TreeName), N''), N'') AS ParentTreeName,")
        sql.AppendLine("    ISNULL(" & debitExpression & ", 0) AS DebitValue,")
        sql.AppendLine("    ISNULL(" & creditExpression & ", 0) AS CreditValue")
        sql.AppendLine("  FROM TblQaidNo a")
        sql.AppendLine("  JOIN TblQaid b ON a.QaidID = b.QaidID")
        sql.AppendLine("  LEFT JOIN TblTree t ON t.TreeID = b.TreeID")
        sql.AppendLine("  LEFT JOIN TblTree p ON p.TreeID = t.TreeParentID")
        ' Replace indents each line of the rendered WHERE clause so it sits inside the CTE. This
        ' affects layout only.
        sql.AppendLine("  " & SilaSqlFilterBuilder.RenderWhereClause(outerConditions).Replace(vbCrLf, vbCrLf & "  "))
        sql.AppendLine("), OpeningBalances AS (")
        sql.AppendLine("  SELECT")
        sql.AppendLine("    y.TreeID,")
        ' Opening balance per account is the sum of debit minus credit over the earlier entries.
        ' Nulls count as 0 both per line and for the total.
        sql.AppendLine("    CAST(ISNULL(SUM(ISNULL(" & openingDebitExpression & ", 0) - ISNULL(" & openingCreditExpression & ", 0)), 0) AS DECIMAL(38,6)) AS OpeningBalance")
        sql.AppendLine("  FROM TblQaidNo z")
        sql.AppendLine("  JOIN TblQaid y ON z.QaidID = y.QaidID")
        sql.AppendLine("  " & SilaSqlFilterBuilder.RenderWhereClause(openingConditions).Replace(vbCrLf, vbCrLf & "  "))
        sql.AppendLine("  GROUP BY y.TreeID")
        sql.AppendLine(")")
        sql.AppendLine(SilaReportOutputPolicy.BuildSelectPrefix(plan, 100))
        ' The double-underscore columns carry the parent account's id, number and name alongside
        ' the display columns.
        sql.AppendLine("  CAST(ISNULL(r.ParentTreeID, 0) AS INT) AS [__ParentTreeID],")
        sql.AppendLine("  r.ParentTreeNum AS [__ParentTreeNum],")
        sql.AppendLine("  r.ParentTreeName AS [__ParentTreeName],")
        sql.AppendLine("  r.TreeNum AS [" & U("رقم الحساب") & "],")
        sql.AppendLine("  r.TreeName AS [" & U("اسم الحساب") & "],")
        sql.AppendLine("  CAST(ISNULL(ob.OpeningBalance, 0) AS DECIMAL(38,6)) AS [" & U("رصيد بداية الفترة") & "],")
        sql.AppendLine("  CAST(SUM(r.DebitValue) AS DECIMAL(38,6)) AS [" & U("مدين") & "],")
        sql.AppendLine("  CAST(SUM(r.CreditValue) AS DECIMAL(38,6)) AS [" & U("دائن") & "],")
        ' The carried balance is the period's debit minus credit. The last column adds the opening
        ' balance to it: opening 100, debit 50 and credit 20 give 30 and then 130.
        sql.AppendLine("  CAST(SUM(r.DebitValue - r.CreditValue) AS DECIMAL(38,6)) AS [" & U("رصيد مدور") & "],")
        sql.AppendLine("  ISNULL(ob.OpeningBalance,0)+SUM(r.DebitValue-r.CreditValue) AS [رصيد نهاية الفترة ضمن نطاق الحركة]")
        sql.AppendLine("FROM MovementRows r")
        sql.AppendLine("LEFT JOIN OpeningBalances ob ON ob.TreeID = r.TreeID")
        ' ob.OpeningBalance appears in the GROUP BY so it can be selected. OpeningBalances has one
        ' row per TreeID, so grouping on it never splits an account's rows.
        sql.AppendLine("GROUP BY r.TreeID, r.TreeNum, r.TreeName, r.ParentTreeID, r.ParentTreeNum, r.ParentTreeName, ob.OpeningBalance")
        sql.AppendLine("ORDER BY r.ParentTreeNum ASC, r.ParentTreeName ASC, r.TreeNum ASC, r.TreeName ASC")
        Return sql.ToString().Trim()
    End Function

    ''' <summary>
    ''' Returns the shared journal WHERE conditions. A blank alias defaults to a for the header and
    ''' b for the line. The first condition ties each line to its header by document type and id.
    ''' </summary>
    Private Shared Function BuildJournalMovementWhere(plan As SilaQueryPlan, qaidNoAlias As String, qaidAlias As String, includeDateRange As Boolean) As List(Of String)
        Dim conditions As New List(Of String)
        Dim qaidNoValue = If(qaidNoAlias, "").Trim()
        Dim qaidValue = If(qaidAlias, "").Trim()
        If qaidNoValue = "" Then qaidNoValue = "a"
        If qaidValue = "" Then qaidValue = "b"

        conditions.Add(qaidNoValue & ".DocumentType=" & qaidValue & ".DocumentType AND " & qaidNoValue & ".DocumentID=" & qaidValue & ".DocumentID")
        ' The last argument is False only when the plan's measure is
        ' journal_movement_group_report, ignoring case; in every other case, including a null
        ' plan, it is True.
        conditions.Add(SilaAiFinancialReadPolicy.CurrentJournalScope(qaidNoValue, qaidValue, Not String.Equals(If(plan Is Nothing, "", plan.Measure), "journal_movement_group_report", StringComparison.OrdinalIgnoreCase)))

        ' Only the exact value "1" selects deleted lines, while any other value, or no filter at
        ' all, excludes them. Deleted and live lines therefore never appear together. The
        ' document_wait filter below follows the same rule.
        Dim deletedValue = SilaSqlFilterBuilder.GetFilterValue(plan, "deleted")
        If String.Equals(deletedValue, "1", StringComparison.OrdinalIgnoreCase) Then
            conditions.Add("ISNULL(" & qaidValue & ".Del, 0) = 1")
        Else
            conditions.Add("ISNULL(" & qaidValue & ".Del, 0) <> 1")
        End If

        Dim documentWaitValue = SilaSqlFilterBuilder.GetFilterValue(plan, "document_wait")
        If String.Equals(documentWaitValue, "1", StringComparison.OrdinalIgnoreCase) Then
            conditions.Add("ISNULL(" & qaidValue & ".DocumentWait, 0) = 1")
        Else
            conditions.Add("ISNULL(" & qaidValue & ".DocumentWait, 0) <> 1")
        End If

        ' The range is applied only when requested and when both bounds are non-blank; a single
        ' bound is ignored. Casting to date drops the time part, so the To day is included in
        ' full.
        If includeDateRange AndAlso plan IsNot Nothing AndAlso plan.DateRange IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(plan.DateRange.From) AndAlso Not String.IsNullOrWhiteSpace(plan.DateRange.To) Then
            Dim analyticsDateExpression = "CAST(" & qaidNoValue & ".DocumentDate AS date)"
            conditions.Add(analyticsDateExpression & " BETWEEN CAST(N'" & VelratoCanonicalTerms.EscapeSqlLikeValue(plan.DateRange.From.Trim()) & "' AS date) AND CAST(N'" & VelratoCanonicalTerms.EscapeSqlLikeValue(plan.DateRange.To.Trim()) & "' AS date)")
        End If

        ' Filter values are matched as whole numbers against the line columns. work_order_id maps
        ' to GarmetraAmalID.
        AppendJournalIntegerFilter(conditions, qaidValue & ".DocumentType", SilaSqlFilterBuilder.GetFilterValue(plan, "document_type"))
        AppendJournalIntegerFilter(conditions, qaidValue & ".TreeCostID", SilaSqlFilterBuilder.GetFilterValue(plan, "tree_cost_id"))
        AppendJournalIntegerFilter(conditions, qaidValue & ".GarmetraAmalID", SilaSqlFilterBuilder.GetFilterValue(plan, "work_order_id"))
        AppendJournalIntegerFilter(conditions, qaidValue & ".CurrID", SilaSqlFilterBuilder.GetFilterValue(plan, "currency_id"))

        ' Name filters match as substrings through subqueries on the lookup tables, so one name
        ' can select several ids.
        Dim treeCostNameValue = SilaSqlFilterBuilder.GetFilterValue(plan, "tree_cost_name")
        If treeCostNameValue <> "" Then
            conditions.Add(qaidValue & ".TreeCostID IN (SELECT TreeCostID FROM TblTreeCost WHERE TreeCostName LIKE N'%" & VelratoCanonicalTerms.EscapeSqlLikeValue(treeCostNameValue) & "%')")
        End If

        Dim currencyNameValue = SilaSqlFilterBuilder.GetFilterValue(plan, "currency_name")
        If currencyNameValue <> "" Then
            conditions.Add(qaidValue & ".CurrID IN (SELECT CurrID FROM TblCurrency WHERE CurrName LIKE N'%" & VelratoCanonicalTerms.EscapeSqlLikeValue(currencyNameValue) & "%')")
        End If

        ' A positive account id takes precedence over account_name. The name matches either the
        ' account name or the account number as a substring.
        If plan IsNot Nothing AndAlso plan.Entities IsNot Nothing AndAlso plan.Entities.Account IsNot Nothing AndAlso plan.Entities.Account.Id.HasValue AndAlso plan.Entities.Account.Id.Value > 0 Then
            conditions.Add(qaidValue & ".TreeID = " & plan.Entities.Account.Id.Value.ToString(CultureInfo.InvariantCulture))
        Else
            Dim accountNameValue = SilaSqlFilterBuilder.GetFilterValue(plan, "account_name")
            If accountNameValue <> "" Then
                conditions.Add(qaidValue & ".TreeID IN (SELECT TreeID FROM TblTree WHERE TreeName LIKE N'%" & VelratoCanonicalTerms.EscapeSqlLikeValue(accountNameValue) & "%' OR TreeNum LIKE N'%" & VelratoCanonicalTerms.EscapeSqlLikeValue(accountNameValue) & "%')")
            End If
        End If

        ' The sheet-permission condition is added last, and only when it is not blank.
        Dim permissionCondition = SilaPermissionService.BuildCurrentSheetPermissionCondition(qaidValue & ".DocumentType", Nothing, "journal_movement")
        If Not String.IsNullOrWhiteSpace(permissionCondition) Then conditions.Add(permissionCondition.Trim())
        Return conditions
    End Function

    ''' <summary>
    ''' Blank or unparsable values are skipped silently, so a bad filter widens the result instead
    ''' of raising an error. Decimal.Truncate rounds toward zero: "12.9" becomes 12 and "-3.7"
    ''' becomes -3.
    ''' </summary>
    Private Shared Sub AppendJournalIntegerFilter(conditions As List(Of String), sqlExpression As String, rawValue As String)
        If conditions Is Nothing OrElse String.IsNullOrWhiteSpace(sqlExpression) Then Return
        Dim valueText = If(rawValue, "").Trim()
        If valueText = "" Then Return
        Dim numericValue As Decimal
        If Decimal.TryParse(valueText, NumberStyles.Any, CultureInfo.InvariantCulture, numericValue) Then
            conditions.Add(sqlExpression & " = " & Decimal.Truncate(numericValue).ToString(CultureInfo.InvariantCulture))
        End If
    End Sub

    ''' <summary>
    ''' Either currency filter, by id or by name, switches the amounts to their currency columns.
    ''' </summary>
    Private Shared Function IsJournalCurrencyScoped(plan As SilaQueryPlan) As Boolean
        Return SilaSqlFilterBuilder.GetFilterValue(plan, "currency_id") <> "" OrElse
               SilaSqlFilterBuilder.GetFilterValue(plan, "currency_name") <> ""
    End Function

    ''' <summary>
    ''' Uses the same test as the credit helper, so debit and credit always switch between ma/da and
    ''' Currma/Currda together.
    ''' </summary>
    Private Shared Function BuildJournalDebitExpression(plan As SilaQueryPlan, aliasName As String) As String
        Dim qaidAlias = If(aliasName, "").Trim()
        If qaidAlias = "" Then qaidAlias = "b"
        Dim amountColumn = If(IsJournalCurrencyScoped(plan), "Currma", "ma")
        Return qaidAlias & "." & amountColumn
    End Function

    Private Shared Function BuildJournalCreditExpression(plan As SilaQueryPlan, aliasName As String) As String
        Dim qaidAlias = If(aliasName, "").Trim()
        If qaidAlias = "" Then qaidAlias = "b"
        Dim amountColumn = If(IsJournalCurrencyScoped(plan), "Currda", "da")
        Return qaidAlias & "." & amountColumn
    End Function

    ''' <summary>
    ''' Lists receipts from TblEsal. Here ma and da are aliases of TblTree for the debit and credit
    ''' accounts, not amount columns.
    ''' </summary>
    Public Shared Function BuildReceiptsReport(plan As SilaQueryPlan, Optional logContext As SilaAiLogContext = Nothing) As String
        Dim conditions = SilaSqlFilterBuilder.BuildReceiptsWhere(plan, "a")
        Dim sql As New StringBuilder()

        Dim selectColumns As New List(Of String) From {
            "a.EsalID AS [الرقم الآلي]",
            "a.DocumentNo AS [رقم الإيصال]",
            "CAST(a.DocumentDate AS date) AS [التاريخ]",
            "COALESCE(NULLIF(CONVERT(NVARCHAR(200), s.SheetName), N''), CONVERT(NVARCHAR(20), a.DocumentType), N'') AS [نوع الدفتر]",
            "COALESCE(NULLIF(CONVERT(NVARCHAR(300), ma.TreeNum + N'-' + ma.TreeName), N''), N'') AS [اسم الحساب المدين]",
            "COALESCE(NULLIF(CONVERT(NVARCHAR(300), da.TreeNum + N'-' + da.TreeName), N''), N'') AS [اسم الحساب الدائن]",
            "ISNULL(a.EsalAlQema, 0) AS [القيمة]",
            "ISNULL(a.EsalAlkhasm, 0) AS [الخصم]",
            "COALESCE(NULLIF(CONVERT(NVARCHAR(200), u.UserName), N''), CONVERT(NVARCHAR(50), a.SaveUser), N'') AS [اسم المستخدم]",
            "COALESCE(NULLIF(CONVERT(NVARCHAR(MAX), a.EsalNote), N''), N'') AS [البيان]"
        }

        Dim extraJoins As New List(Of String)
        ' Gets both lists before the SQL is assembled, so anything added to them appears in the
        ' column list and the join section.
        AddReceiptWelvezoColumns(selectColumns, extraJoins, logContext)

        sql.AppendLine(SilaReportOutputPolicy.BuildSelectPrefix(plan, 50))
        For i = 0 To selectColumns.Count - 1
            sql.AppendLine("  " & selectColumns(i) & If(i = selectColumns.Count - 1, "", ","))
        Next

        sql.AppendLine("FROM TblEsal a")
        sql.AppendLine("LEFT JOIN TblTree ma ON ma.TreeID = a.TreeID_ma")
        sql.AppendLine("LEFT JOIN TblTree da ON da.TreeID = a.TreeID_da")
        sql.AppendLine("LEFT JOIN TblSheet s ON s.SheetID = a.DocumentType")
        sql.AppendLine("LEFT JOIN TblUser u ON u.UserNo = a.SaveUser")

        ' Blank join entries are skipped.
        For Each joinClause In extraJoins
            If Not String.IsNullOrWhiteSpace(joinClause) Then sql.AppendLine(joinClause)
        Next

        sql.AppendLine(SilaSqlFilterBuilder.RenderWhereClause(conditions))
        ' Sorts by date, then by receipt id, then by document number.
        sql.AppendLine("ORDER BY a.DocumentDate ASC, a.EsalID ASC, a.DocumentNo ASC")
        Return sql.ToString().Trim()
    End Function

End Class
