' Handles three actions on the financial statements form: running the fiscal-year closing wizard,
' importing comparative figures, and drilling into a statement line. Each action opens a modal
' dialog. Data is refreshed asynchronously only when that dialog returns OK or reports a change.
' The drill-down reads the shared _currentRequest, _currentScope and _currentScopeSource fields,
' so it does nothing until a request has been loaded.
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Partial Public Class FrmFinancialStatements
    Inherits DevExpress.XtraEditors.XtraForm


    Private Async Sub BtnFiscalYearClose_Click(sender As Object, e As EventArgs) Handles BtnFiscalYearClose.Click
        Using wizard As New FrmFiscalYearClosingWizard() With {
            .InitialPeriodID = CurrentPeriodID(),
            .InitialMode = SilaFiscalYearClosingMode.SeparateDatabase
        }
            If wizard.ShowDialog(Me) = DialogResult.OK Then
                ' Unlike the import handler, this reloads with 0 rather than the current period
                ' ID.
                Await ReloadPeriodsAsync(0)
            End If
        End Using
    End Sub


    Private Async Sub BtnImport_Click(sender As Object, e As EventArgs) Handles BtnImport.Click
        Using dialog As New FrmFinancialComparativeImport() With {
            .TargetPeriodID = CurrentPeriodID()
        }
            If dialog.ShowDialog(Me) = DialogResult.OK Then
                Await ReloadPeriodsAsync(CurrentPeriodID())
            End If
        End Using
    End Sub


    Private Async Sub StatementView_DoubleClick(sender As Object, e As EventArgs) Handles ViewPosition.DoubleClick, ViewPerformance.DoubleClick, ViewEquity.DoubleClick, ViewCash.DoubleClick
        Dim view = TryCast(sender, GridView)

        If view Is Nothing OrElse view.FocusedRowHandle < 0 OrElse _currentRequest Is Nothing Then Exit Sub

        ' A double-click can land on a header or an empty area, so the mouse position is
        ' hit-tested to confirm a row was clicked before the focused row is read.
        Dim hitInfo As GridHitInfo = view.CalcHitInfo(view.GridControl.PointToClient(Control.MousePosition))
        If hitInfo Is Nothing OrElse Not hitInfo.InRow Then Exit Sub

        ' This handler serves only four views, so the final CASHFLOW fallback is reached only by
        ' ViewCash.
        Dim statementCode = If(view Is ViewPosition, "POSITION", If(view Is ViewPerformance, "PERFORMANCE", If(view Is ViewEquity, "EQUITY", "CASHFLOW")))
        ' Equity rows are identified by MovementCode and pass an empty LineKey, while the other
        ' statements use LineCode and LineKey.
        Dim lineCode = If(view Is ViewEquity, Convert.ToString(view.GetRowCellValue(view.FocusedRowHandle, "MovementCode")), Convert.ToString(view.GetRowCellValue(view.FocusedRowHandle, "LineCode")))
        Dim lineKey = If(view Is ViewEquity, "", Convert.ToString(view.GetRowCellValue(view.FocusedRowHandle, "LineKey")))
        Dim lineName = Convert.ToString(view.GetRowCellValue(view.FocusedRowHandle, "StatementLine"))

        If view Is ViewCash Then
            Dim cashFlow As VelratoCashFlowBuildResult
            ' The cash flow is rebuilt on every double-click. The branch-scoped build is used only
            ' when the scope is branch-scoped and a scope source is set; otherwise only the
            ' request dates are passed.
            If _currentScope IsNot Nothing AndAlso _currentScope.IsBranchScoped AndAlso Not String.IsNullOrWhiteSpace(_currentScopeSource) Then
                cashFlow = VelratoCashFlowService.Build(_currentRequest.FromDate, _currentRequest.ToDate, _currentScopeSource, _currentScope)
            Else
                cashFlow = VelratoCashFlowService.Build(_currentRequest.FromDate, _currentRequest.ToDate)
            End If
            Dim cashDetails = cashFlow.GetDetails(lineKey)
            ' If the line has no detail rows, no dialog opens.
            If cashDetails.Rows.Count = 0 Then Exit Sub

            Using detailsDialog As New FrmCashFlowDetails() With {
                .Details = cashDetails,
                .DetailsTitle = lineName
            }
                detailsDialog.ShowDialog(Me)
            End Using
            Exit Sub
        End If

        Dim details As DataTable = SilaFinancialStatementsService.GetLineDetails(_currentRequest, statementCode, lineCode, lineKey, _currentScope)
        Using statementDetailsDialog As New FrmFinancialStatementDetails() With {
            .Details = details,
            .DetailsTitle = lineName
        }
            ' Classification editing is offered only for equity lines, only when CurrentIssueID()
            ' is 0, and only when the permission check passes.
            statementDetailsDialog.EnableEquityClassification = view Is ViewEquity AndAlso CurrentIssueID() = 0 AndAlso VelratoFinancialStatementsSchemaService.HasPermission("AllowPrepareFinancialStatements", Nothing)
            statementDetailsDialog.ShowDialog(Me)
            ' The package is reloaded only if classifications were changed in the dialog.
            If statementDetailsDialog.ClassificationChanged Then
                Await ShowSelectedPackageAsync()
            End If
        End Using
    End Sub

End Class
