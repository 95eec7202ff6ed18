''' <summary>Builds the single row contract for the embedded final-account report.</summary>
Friend NotInheritable Class SilaFinalAccountsOutputService

    ''' <summary>
    ''' This name and the statement together select the saved layout that CreateReport loads.
    ''' </summary>
    Friend Const ReportName As String = "RptFinalAccountsStatement"
    ''' <summary>
    ''' Integer codes written into the DebitStyle and CreditStyle columns by LineStyle and by the
    ''' grand-total row.
    ''' </summary>
    Friend Const StyleNormal As Integer = 0
    Friend Const StyleNegative As Integer = 1
    Friend Const StyleSubtotal As Integer = 2
    Friend Const StyleGrandTotal As Integer = 3
    Friend Const StyleResult As Integer = 4

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Turns an "N&lt;digits&gt;" format into a custom pattern that shows negatives in parentheses.
    ''' For example, "n2" gives "#,##0.00;(#,##0.00)" and "N0" gives "#,##0;(#,##0)". Null, a lone
    ''' "N", a non-numeric suffix or a negative count all return the input unchanged and untrimmed.
    ''' </summary>
    Friend Shared Function AccountingAmountFormat(amountFormat As String) As String
        Dim normalized = If(amountFormat, String.Empty).Trim()
        If normalized.Length < 2 OrElse Not normalized.StartsWith("n", StringComparison.OrdinalIgnoreCase) Then
            Return amountFormat
        End If

        Dim decimals As Integer
        If Not Integer.TryParse(normalized.Substring(1), decimals) OrElse decimals < 0 Then Return amountFormat

        Dim body As String = If(decimals = 0, "#,##0", "#,##0." & New String("0"c, decimals))
        Return body & ";(" & body & ")"
    End Function

    ''' <summary>
    ''' Places debit and credit lines side by side by index, then appends one grand-total row. With
    ''' 3 debit and 5 credit lines, the table has 5 rows plus the total, and rows at indexes 3 and 4
    ''' hold only credit values.
    ''' </summary>
    Friend Shared Function RowsForOutput(debit As IReadOnlyList(Of VelratoFinalAccountsLine),
                                        credit As IReadOnlyList(Of VelratoFinalAccountsLine)) As DataTable
        Dim rows As New DataTable("StatementRows")
        For Each prefix In {"Debit", "Credit"}
            rows.Columns.Add(prefix & "Caption", GetType(String))
            rows.Columns.Add(prefix & "Partial", GetType(Decimal))
            rows.Columns.Add(prefix & "Total", GetType(Decimal))
        Next
        ' These defaults cover the side with no line in a row, so it reads as a normal,
        ' non-summary, non-root line at depth 0.
        rows.Columns.Add("DebitStyle", GetType(Integer)).DefaultValue = StyleNormal
        rows.Columns.Add("CreditStyle", GetType(Integer)).DefaultValue = StyleNormal
        rows.Columns.Add("IsTotal", GetType(Boolean))
        rows.Columns.Add("DebitIsSummary", GetType(Boolean)).DefaultValue = False
        rows.Columns.Add("CreditIsSummary", GetType(Boolean)).DefaultValue = False
        rows.Columns.Add("DebitDepth", GetType(Integer)).DefaultValue = 0
        rows.Columns.Add("CreditDepth", GetType(Integer)).DefaultValue = 0
        rows.Columns.Add("DebitIsRoot", GetType(Boolean)).DefaultValue = False
        rows.Columns.Add("CreditIsRoot", GetType(Boolean)).DefaultValue = False

        ' Parent ids are collected once per side, so SetLine can tell whether a line has children
        ' without rescanning the list.
        Dim debitParents = ParentIds(debit)
        Dim creditParents = ParentIds(credit)
        For index = 0 To Math.Max(debit.Count, credit.Count) - 1
            Dim row = rows.NewRow()
            row("IsTotal") = False

            If index < debit.Count Then SetLine(row, "Debit", debit(index), debitParents)
            If index < credit.Count Then SetLine(row, "Credit", credit(index), creditParents)

            rows.Rows.Add(row)
        Next

        Dim total = rows.NewRow()
        total("DebitCaption") = "المجموع الكلي"
        total("CreditCaption") = "المجموع الكلي"
        ' Only root lines (ParentNodeId 0) are summed, so nested lines add nothing to the grand
        ' total.
        total("DebitTotal") = debit.Where(Function(line) line.ParentNodeId = 0).Sum(Function(line) line.TotalAmount)
        total("CreditTotal") = credit.Where(Function(line) line.ParentNodeId = 0).Sum(Function(line) line.TotalAmount)
        total("DebitStyle") = StyleGrandTotal
        total("CreditStyle") = StyleGrandTotal
        total("IsTotal") = True
        rows.Rows.Add(total)

        Return rows
    End Function

    ''' <summary>
    ''' Zero marks a root line, so it is never stored as a parent id.
    ''' </summary>
    Private Shared Function ParentIds(lines As IReadOnlyList(Of VelratoFinalAccountsLine)) As HashSet(Of Integer)
        Dim result As New HashSet(Of Integer)()
        For Each line In lines
            If line.ParentNodeId <> 0 Then result.Add(line.ParentNodeId)
        Next
        Return result
    End Function

    Private Shared Sub SetLine(row As DataRow, prefix As String,
                               line As VelratoFinalAccountsLine, parentIds As HashSet(Of Integer))
        row(prefix & "IsSummary") = line.IsSummary
        row(prefix & "IsRoot") = (line.ParentNodeId = 0)
        row(prefix & "Depth") = line.Depth
        ' Indents with three non-breaking spaces for each level past the first. Level 3 gets 6
        ' characters, and level 0 or 1 gets none.
        row(prefix & "Caption") = New String(ChrW(160), Math.Max(0, line.Level - 1) * 3) & line.Caption
        ' The placement decides the column. The amount goes into exactly one of Partial or Total,
        ' and the other gets DBNull.
        Dim placement = SilaFinalAccountsTreeProjection.Placement(line, parentIds.Contains(line.NodeId))
        row(prefix & "Partial") = If(placement.InPartial, CType(placement.Amount, Object), DBNull.Value)
        row(prefix & "Total") = If(placement.InPartial, DBNull.Value, CType(placement.Amount, Object))
        row(prefix & "Style") = LineStyle(line, placement)
    End Sub

    ''' <summary>
    ''' The checks run in order: profit lines first, then balance difference as normal, then
    ''' summaries as subtotal. Only an ordinary line is styled by the sign of its placed amount.
    ''' </summary>
    Private Shared Function LineStyle(line As VelratoFinalAccountsLine, placement As VelratoFinalAccountsPlacement) As Integer
        If line.Kind = SilaFinalAccountsLineKind.GrossProfit OrElse line.Kind = SilaFinalAccountsLineKind.NetProfit Then
            Return StyleResult
        End If
        If line.Kind = SilaFinalAccountsLineKind.BalanceDifference Then Return StyleNormal
        If line.IsSummary Then Return StyleSubtotal
        Return If(placement.Amount < 0D, StyleNegative, StyleNormal)
    End Function

    Private Shared Function ShownAmount(line As VelratoFinalAccountsLine) As Decimal
        ' Uses the partial amount only when the line shows it and has a value. Otherwise it uses
        ' the total.
        Return If(line.ShowsPartial AndAlso line.PartialAmount.HasValue, line.PartialAmount.Value, line.TotalAmount)
    End Function

    Friend Shared Function StatementTitle(statement As SilaFinalAccountsStatement) As String
        Select Case statement
            Case SilaFinalAccountsStatement.Trading : Return "حساب المتاجرة"
            Case SilaFinalAccountsStatement.ProfitAndLoss : Return "حساب الأرباح والخسائر"
            Case SilaFinalAccountsStatement.BalanceSheet : Return "الميزانية العمومية"
            Case SilaFinalAccountsStatement.Operating : Return "حساب التشغيل"
            Case SilaFinalAccountsStatement.IncomeSummary : Return "حساب ملخص الدخل"
            ' Any value not listed throws, so a new statement kind needs a title here.
            Case Else : Throw New ArgumentOutOfRangeException(NameOf(statement))
        End Select
    End Function

    ''' <summary>
    ''' Applies the saved layout only when one exists, otherwise the report keeps its default
    ''' layout. On any failure the report is disposed and the same exception is rethrown, so the
    ''' caller owns a report only when this returns.
    ''' </summary>
    Friend Shared Function CreateReport(rows As DataTable, statement As SilaFinalAccountsStatement,
                                        context As SilaFinalAccountsOutputContext,
                                        debitCaption As String, creditCaption As String,
                                        amountFormat As String) As RptFinalAccountsStatement
        Dim report = New RptFinalAccountsStatement()
        Try
            Dim layoutXml = My.Forms.FrmReportsDesigner.LoadLayoutXmlBytesReadOnly(ReportName, statement)
            If layoutXml IsNot Nothing Then My.Forms.FrmReportsDesigner.ApplyLayoutFromXmlBytes(report, layoutXml)
            report.BindRows(rows, StatementTitle(statement), context.Company, context.Subtitle(statement),
                            debitCaption, creditCaption, amountFormat)
            Return report
        Catch
            report.Dispose()
            Throw
        End Try
    End Function

End Class
