' Shows the loaded statement package in the form's grids and passes draft building, preparing,
' approving and revising to the statements service. BindPackage reads _currentPackage and filters
' the position, performance and cash lines through ShownLines. It uses AllZero and Amount to
' decide which comparative and equity columns to show, and keeps those decisions in
' _comparativeEmpty, _equityComparativeEmpty and _equityEmptyComponents. It ends by setting the
' status label's text and colour and calling UpdateButtons. AttachColumnPlans ties each of the
' four statement views to a column plan under ColumnPlanVersion.
Imports DevExpress.XtraGrid.Columns

Partial Public Class FrmFinancialStatements

    ''' <summary>Keeps each statement grid's column order and widths between sessions.</summary>
    Private Sub AttachColumnPlans()
        ' The list is emptied first so that calling this again replaces the plans instead of
        ' adding a second set.
        _columnPlans.Clear()
        _columnPlans.Add(VelratoReportColumnPlan.Attach(Me, ViewPosition, ColumnPlanVersion, Function() New GridColumn() {PosLine, PosNote, PosCurrent, PosComparative}, Nothing))
        _columnPlans.Add(VelratoReportColumnPlan.Attach(Me, ViewPerformance, ColumnPlanVersion, Function() New GridColumn() {PerfLine, PerfNote, PerfCurrent, PerfComparative}, Nothing))
        _columnPlans.Add(VelratoReportColumnPlan.Attach(Me, ViewEquity, ColumnPlanVersion, Function() New GridColumn() {EqLine, EqCapital, EqReserves, EqRetained, EqPartners, EqOther, EqTotal,
                                                                                                                         EqComparativeCapital, EqComparativeReserves, EqComparativeRetained, EqComparativePartners, EqComparativeOther, EqComparativeTotal}, Nothing))
        _columnPlans.Add(VelratoReportColumnPlan.Attach(Me, ViewCash, ColumnPlanVersion, Function() New GridColumn() {CashLine, CashNote, CashCurrent, CashComparative}, Nothing))
    End Sub

    ''' <summary>
    ''' Shows the loaded package: the statements (without all-zero lines while HideZeroLines is
    ''' on), the notes and the diagnostics. Comparative columns and equity components that hold
    ''' nothing but zeros are hidden.
    ''' </summary>
    Private Sub BindPackage()
        Dim package = _currentPackage
        If package Is Nothing Then Return
        Dim position = ShownLines(package.FinancialPosition)
        Dim performance = ShownLines(package.ProfitLossAndOci)
        GridPosition.DataSource = position
        GridPerformance.DataSource = performance
        GridCash.DataSource = ShownLines(package.CashFlows)
        GridEquity.DataSource = package.ChangesInEquity
        GridNotes.DataSource = package.Notes
        GridDiagnostics.DataSource = package.Diagnostics

        ' The comparative columns stay visible if either position or performance holds a non-zero
        ' comparative amount. The cash flow's own comparative amounts are not checked here.
        _comparativeEmpty = AllZero(package.FinancialPosition, "ComparativeAmount") AndAlso AllZero(package.ProfitLossAndOci, "ComparativeAmount")
        For Each column In {PosComparative, PerfComparative, CashComparative}
            column.Visible = Not _comparativeEmpty
        Next
        _equityComparativeEmpty = AllZero(package.ChangesInEquity, "ComparativeTotal")
        ' A new set is made on each bind, so a component found empty in an earlier package is not
        ' carried over.
        _equityEmptyComponents = New HashSet(Of String)
        For Each pair In {Tuple.Create(EqCapital, EqComparativeCapital), Tuple.Create(EqReserves, EqComparativeReserves), Tuple.Create(EqRetained, EqComparativeRetained),
                          Tuple.Create(EqPartners, EqComparativePartners), Tuple.Create(EqOther, EqComparativeOther)}
            ' A component is hidden only when both its current and its comparative columns are all
            ' zero. Its comparative column is also hidden whenever the comparative total is all
            ' zero.
            Dim empty = AllZero(package.ChangesInEquity, pair.Item1.FieldName) AndAlso AllZero(package.ChangesInEquity, pair.Item2.FieldName)
            If empty Then _equityEmptyComponents.Add(pair.Item1.FieldName)
            pair.Item1.Visible = Not empty
            pair.Item2.Visible = Not empty AndAlso Not _equityComparativeEmpty
        Next
        EqComparativeTotal.Visible = Not _equityComparativeEmpty

        ' An IssueID of 0 gives the draft caption. Any other issue shows its status, then its
        ' version number.
        Dim state = If(package.IssueID = 0, DraftCaption, package.IssueStatus.ToString() & " - " & package.VersionNo.ToString())
        StatusLabel.Text = If(String.IsNullOrWhiteSpace(package.ValidationMessage), state, state & " - " & package.ValidationMessage)
        ' Hard errors win over accounting exceptions. A package with both is shown in maroon.
        VelratoWorkspaceThemeHelper.ApplySemanticForeground(StatusLabel, If(package.HasHardErrors, Color.Maroon, If(package.HasAccountingExceptions, Color.DarkOrange, Color.DarkGreen)))
        UpdateButtons()
    End Sub

    ' A statement's lines, leaving out lines whose amounts are all zero while HideZeroLines is on.
    ' Header lines always stay.
    Private Function ShownLines(table As DataTable) As DataTable
        ' With the switch off, the caller gets the same table instance back, not a copy.
        If table Is Nothing OrElse Not HideZeroLines.Checked Then Return table
        ' Clone copies only the columns, so rows are added one by one with ImportRow. For example,
        ' a line with a current amount of 0 and a comparative amount of 150 is kept.
        Dim shown = table.Clone()
        For Each row As DataRow In table.Rows
            If Convert.ToString(row("RowKind")) = "Header" OrElse Amount(row, "CurrentAmount") <> 0D OrElse Amount(row, "ComparativeAmount") <> 0D Then shown.ImportRow(row)
        Next
        Return shown
    End Function

    Private Shared Function AllZero(table As DataTable, column As String) As Boolean
        ' A missing table, a missing column or a table with no rows all count as all zero, so
        ' their columns are hidden.
        Return table Is Nothing OrElse Not table.Columns.Contains(column) OrElse table.Rows.Cast(Of DataRow)().All(Function(row) Amount(row, column) = 0D)
    End Function

    Private Shared Function Amount(row As DataRow, column As String) As Decimal
        ' DBNull counts as zero, so a null amount neither keeps a line nor shows a column.
        Return If(row.IsNull(column), 0D, Convert.ToDecimal(row(column)))
    End Function

    ' The live statements of the current request.
    Private Function GetStatementPackage() As SilaFinancialStatementPackageResult
        Return SilaFinancialStatementsService.BuildDraft(_currentRequest)
    End Function

    ' Saves a fixed issue of the selected period's statements.
    Private Function PrepareSelectedStatements() As SilaFinancialOperationResult
        Return SilaFinancialStatementsService.Prepare(CurrentPeriodID())
    End Function

    Private Function ApprovePreparedIssue(issueID As Long, overrideReason As String) As SilaFinancialOperationResult
        Return SilaFinancialStatementsService.Approve(issueID, overrideReason)
    End Function

    ' A new prepared issue of the selected issue's period.
    Private Function CreateNewRevision() As SilaFinancialOperationResult
        Return SilaFinancialStatementsService.CreateRevision(CurrentIssueID())
    End Function

End Class
