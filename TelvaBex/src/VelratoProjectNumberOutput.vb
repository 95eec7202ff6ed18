' Rewrites a project report's already-formatted number text using the active number-format
' snapshot, for both the six on-screen summary cells and the sectioned print table. Each value is
' recomputed from the raw figures on a VelratoProjectStatement and formatted as an amount or a
' percent. When the snapshot does not format a value, the existing cell text is kept. Print rows
' are located by exact section, kind and caption text, and row counts are checked against the
' statement. Any mismatch throws rather than writing into the wrong cell.
Imports System.Globalization

''' <summary>
''' Project-report projection for summary cells, with a matching print-model projection.
''' Legacy strings are only fallbacks when the selected scope has no override for that kind.
''' </summary>
Public NotInheritable Class VelratoProjectNumberOutput
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns legacy when no amount format applies. A negative result is prefixed with a
    ''' left-to-right mark (U+200E), so the minus sign stays at the front in right-to-left text.
    ''' </summary>
    Private Shared Function Amount(formats As VelratoNumberFormat.Snapshot, value As Decimal, legacy As String) As String
        Dim f As String = Nothing
        If Not formats.TryFormatValue(VelratoNumberKind.Amount, value, f) Then Return legacy
        Return If(value < 0D, ChrW(&H200E) & f, f)
    End Function

    ''' <summary>
    ''' A missing value keeps legacy; otherwise the formatted number and " %" are wrapped in
    ''' left-to-right marks.
    ''' </summary>
    Private Shared Function Percent(formats As VelratoNumberFormat.Snapshot, raw As Decimal?, legacy As String) As String
        If Not raw.HasValue Then Return legacy
        Dim f As String = Nothing
        If Not formats.TryFormatValue(VelratoNumberKind.Percent, raw.Value, f) Then Return legacy
        Return ChrW(&H200E) & f & " %" & ChrW(&H200E)
    End Function

    ''' <summary>
    ''' Margin is undefined at zero revenue; otherwise, for example, profit 25 on revenue 200 gives
    ''' 12.5.
    ''' </summary>
    Private Shared Function Margin(statement As VelratoProjectStatement) As Decimal?
        If statement.NetRevenue = 0D Then Return Nothing
        Return statement.NetProfit / statement.NetRevenue * 100D
    End Function

    ''' <summary>
    ''' The cells are fixed by position: 0 revenue, 1 cost, 2 profit, 3 margin, 4 receipts, 5
    ''' payments. The 0 at index 3 of raw is never used, because the margin cell is filled from
    ''' Margin. A clone is edited and assigned back whole.
    ''' </summary>
    Public Shared Sub ApplySummary(values As RptProjectStatement.ProjectStatementValues,
                                   statement As VelratoProjectStatement,
                                   formats As VelratoNumberFormat.Snapshot)
        If values Is Nothing OrElse statement Is Nothing OrElse formats Is Nothing Then Throw New ArgumentNullException()
        If values.SummaryCells Is Nothing OrElse values.SummaryCells.Length <> 6 Then Throw New InvalidOperationException("Project summary contract changed")
        Dim cells = CType(values.SummaryCells.Clone(), String())
        Dim raw() As Decimal = {statement.NetRevenue, statement.TotalCost, statement.NetProfit, 0D,
                                statement.Receipts, statement.Payments}
        For Each index In {0, 1, 2, 4, 5}
            cells(index) = Amount(formats, raw(index), cells(index))
        Next
        cells(3) = Percent(formats, Margin(statement), cells(3))
        values.SummaryCells = cells
    End Sub

    ''' <summary>
    ''' Zero or several matches throw, so a change to the legacy layout fails loudly instead of
    ''' formatting the wrong row.
    ''' </summary>
    Private Shared Function Row(table As DataTable, section As String, kind As String, caption As String) As DataRow
        Dim matches = table.AsEnumerable().Where(
            Function(r) CStr(r("SectionTitle")) = section AndAlso CStr(r("RowKind")) = kind AndAlso CStr(r("C0")) = caption).ToArray()
        If matches.Length <> 1 Then Throw New InvalidOperationException("Project print row contract changed: " & section & "/" & caption)
        Return matches(0)
    End Function

    ''' <summary>
    ''' Column n maps to the text column "Cn", whose current text serves as the fallback.
    ''' </summary>
    Private Shared Sub Money(target As DataRow, column As Integer, raw As Decimal, formats As VelratoNumberFormat.Snapshot)
        Dim legacyCell = "C" & column.ToString(CultureInfo.InvariantCulture)
        target(legacyCell) = Amount(formats, raw, CStr(target(legacyCell)))
    End Sub

    Public Shared Function ApplySections(legacy As DataTable, statement As VelratoProjectStatement, today As Date,
                                         formats As VelratoNumberFormat.Snapshot) As DataTable
        If legacy Is Nothing OrElse statement Is Nothing OrElse formats Is Nothing Then Throw New ArgumentNullException()
        Dim output = legacy.Copy()
        ' With neither an amount nor a percent override, the copy is returned untouched and no row
        ' lookup can throw.
        If Not formats.GetOverride(VelratoNumberKind.Amount).HasValue AndAlso Not formats.GetOverride(VelratoNumberKind.Percent).HasValue Then Return output
        Money(Row(output, "1. الإيرادات والتكاليف", "Row", "مبيعات وخدمات"), 1, statement.Sales, formats)
        ' Deductions are passed negated so they print as negatives; for example, returns of 150
        ' show as -150.
        Money(Row(output, "1. الإيرادات والتكاليف", "Row", "مردودات المبيعات"), 1, -statement.SalesReturns, formats)
        Money(Row(output, "1. الإيرادات والتكاليف", "Total", "صافي الإيرادات"), 1, statement.NetRevenue, formats)
        Money(Row(output, "1. الإيرادات والتكاليف", "Row", "تكلفة البضاعة المباعة"), 1, -statement.NetCostOfSales, formats)
        Money(Row(output, "1. الإيرادات والتكاليف", "Row", "مواد مصروفة على المشروع"), 1, -statement.NetMaterials, formats)
        Money(Row(output, "1. الإيرادات والتكاليف", "Total", "مجمل الربح"), 1, statement.GrossProfit, formats)
        Money(Row(output, "1. الإيرادات والتكاليف", "Row", "مصروفات المشروع"), 1, -statement.Expenses, formats)
        Dim net = Row(output, "1. الإيرادات والتكاليف", "Total", "صافي ربح المشروع (الهامش)")
        Money(net, 1, statement.NetProfit, formats)
        net("C2") = Percent(formats, Margin(statement), CStr(net("C2")))
        Money(Row(output, "2. المقبوضات والمدفوعات", "Row", "إيصالات القبض"), 1, statement.Receipts, formats)
        Money(Row(output, "2. المقبوضات والمدفوعات", "Row", "إيصالات الدفع"), 1, statement.Payments, formats)
        Money(Row(output, "2. المقبوضات والمدفوعات", "Total", "صافي التدفق"), 1, statement.Receipts - statement.Payments, formats)
        Money(Row(output, "2. المقبوضات والمدفوعات", "Row", "مشتريات للمشروع"), 1, statement.Purchases - statement.PurchaseReturns, formats)
        Dim contract = Row(output, "3. الموازنة مقابل الفعلي", "Row", "قيمة العقد / الإيرادات")
        Money(contract, 1, statement.ContractValue, formats)
        Money(contract, 2, statement.NetRevenue, formats)
        Money(contract, 3, statement.ContractValue - statement.NetRevenue, formats)
        Dim estimate = Row(output, "3. الموازنة مقابل الفعلي", "Row", "التكلفة التقديرية / الفعلية")
        Money(estimate, 1, statement.EstimatedCost, formats)
        Money(estimate, 2, statement.TotalCost, formats)
        Money(estimate, 3, statement.EstimatedCost - statement.TotalCost, formats)
        Dim consumption = Row(output, "3. الموازنة مقابل الفعلي", "Row", "استهلاك الموازنة")
        ' Budget use is undefined when the estimate is zero or below; for example, cost 80 against
        ' an estimate of 200 gives 40.
        consumption("C2") = Percent(formats,
            If(statement.EstimatedCost <= 0D, CType(Nothing, Decimal?), statement.TotalCost / statement.EstimatedCost * 100D),
            CStr(consumption("C2")))
        Dim time = Row(output, "3. الموازنة مقابل الفعلي", "Row", "الإنجاز الزمني")
        Dim pct As Decimal? = Nothing
        ' The start and finish check compares full date-times, but the span uses whole days, so a
        ' same-day pair can still give a zero span, which the guard below skips. For example, a
        ' 10-day span with 4 days elapsed gives 40, and the result is clamped to 0 before the
        ' start and to 100 after the finish.
        If statement.DateStart.HasValue AndAlso statement.DateFinish.HasValue AndAlso
           statement.DateFinish.Value > statement.DateStart.Value Then
            Dim total = (statement.DateFinish.Value.Date - statement.DateStart.Value.Date).TotalDays
            If total > 0 Then pct = CDec(Math.Max(0R, Math.Min(100R, (today.Date - statement.DateStart.Value.Date).TotalDays / total * 100R)))
        End If
        time("C2") = Percent(formats, pct, CStr(time("C2")))

        ' Item rows pair with statement.Items by position, and the counts must match. The total's
        ' variance is planned total minus actual total rather than a sum of each item's Variance.
        If statement.Items IsNot Nothing AndAlso statement.Items.Count > 0 Then
            Dim itemRows = output.AsEnumerable().Where(
                Function(r) CStr(r("SectionTitle")) = "3-ب. بنود المشروع مقابل الفعلي" AndAlso CStr(r("RowKind")) = "Row").ToArray()
            If itemRows.Length <> statement.Items.Count Then Throw New InvalidOperationException("Project item print rows changed")
            Dim plannedTotal = 0D, actualTotal = 0D
            For i = 0 To itemRows.Length - 1
                Dim item = statement.Items(i)
                plannedTotal += item.Planned : actualTotal += item.Actual
                Money(itemRows(i), 1, item.Planned, formats)
                Money(itemRows(i), 2, item.Actual, formats)
                Money(itemRows(i), 3, item.Variance, formats)
                itemRows(i)("C4") = Percent(formats, If(item.Planned <= 0D, CType(Nothing, Decimal?), item.Actual / item.Planned * 100D), CStr(itemRows(i)("C4")))
            Next
            Dim total = Row(output, "3-ب. بنود المشروع مقابل الفعلي", "Total", "الإجمالي")
            Money(total, 1, plannedTotal, formats)
            Money(total, 2, actualTotal, formats)
            Money(total, 3, plannedTotal - actualTotal, formats)
            total("C4") = Percent(formats, If(plannedTotal <= 0D, CType(Nothing, Decimal?), actualTotal / plannedTotal * 100D), CStr(total("C4")))
        End If

        Dim accountRows = output.AsEnumerable().Where(
            Function(r) CStr(r("SectionTitle")) = "4. الحركة حسب الحساب" AndAlso CStr(r("RowKind")) = "Row").ToArray()
        ' With no account table, zero print rows are expected. A null Debit or Credit counts as 0,
        ' and the total row must exist even when there are no accounts.
        Dim accountCount = If(statement.Accounts Is Nothing, 0, statement.Accounts.Rows.Count)
        If accountRows.Length <> accountCount Then Throw New InvalidOperationException("Project account print rows changed")
        Dim debit = 0D, credit = 0D
        For i = 0 To accountCount - 1
            Dim account = statement.Accounts.Rows(i)
            Dim d = If(account.IsNull("Debit"), 0D, Convert.ToDecimal(account("Debit"), CultureInfo.InvariantCulture))
            Dim c = If(account.IsNull("Credit"), 0D, Convert.ToDecimal(account("Credit"), CultureInfo.InvariantCulture))
            debit += d : credit += c
            Money(accountRows(i), 1, d, formats)
            Money(accountRows(i), 2, c, formats)
            Money(accountRows(i), 3, d - c, formats)
        Next
        Dim accountTotal = Row(output, "4. الحركة حسب الحساب", "Total", "الإجمالي")
        Money(accountTotal, 1, debit, formats)
        Money(accountTotal, 2, credit, formats)
        Money(accountTotal, 3, debit - credit, formats)
        Return output
    End Function
End Class
