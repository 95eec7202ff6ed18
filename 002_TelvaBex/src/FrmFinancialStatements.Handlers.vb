Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

' The statements' zero-line switch and the position and performance views' display text, shown
' as the cash flow view shows its own.
Partial Public Class FrmFinancialStatements

    Private Sub HideZeroLines_CheckedChanged(sender As Object, e As EventArgs) Handles HideZeroLines.CheckedChanged
        ' The loaded package is bound again; binding leaves out the all-zero lines while the switch is on.
        If Not _loading AndAlso _currentPackage IsNot Nothing Then BindPackage()
    End Sub

    Private Sub StatementView_CustomColumnDisplayText(sender As Object, e As CustomColumnDisplayTextEventArgs) Handles ViewPosition.CustomColumnDisplayText, ViewPerformance.CustomColumnDisplayText
        ' Negative indexes are not data rows and keep their default text.
        If e.ListSourceRowIndex < 0 Then Exit Sub
        Dim view As GridView = DirectCast(sender, GridView)
        If e.Column Is PosLine OrElse e.Column Is PerfLine Then
            e.DisplayText = SilaFinancialStatementsPrintService.PlainCaption(Convert.ToString(e.Value))
        ElseIf (e.Column Is PosCurrent OrElse e.Column Is PosComparative OrElse e.Column Is PerfCurrent OrElse e.Column Is PerfComparative) AndAlso Convert.ToString(view.GetListSourceRowCellValue(e.ListSourceRowIndex, "RowKind")) = "Header" Then
            e.DisplayText = ""
        End If
    End Sub

End Class
