Imports DevExpress.XtraBars

' The receipts workspace's own events, handled as the sibling workspace forms handle theirs.
Partial Public Class FrmWorkspaceReceipts

    Private Sub FrmWorkspaceReceipts_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' An MDI child is activated through the lifecycle interface; this covers a standalone form.
        If MdiParent Is Nothing Then ActivateWorkspaceView()
    End Sub

    Private Sub Shell_IndicatorsActivated(firstTime As Boolean) Handles _shell.IndicatorsActivated
        If _closing OrElse IsDisposed OrElse Disposing OrElse Not _canViewDashboard Then Return
        If EnsureDashboard() Is Nothing Then Return
        ScheduleIdleAutoLoad()
    End Sub

    Private Sub Shell_MyWorkActivated(firstTime As Boolean) Handles _shell.MyWorkActivated
        If _closing OrElse IsDisposed OrElse Disposing Then Return
        CancelIdleAutoLoad()
        RefreshMyWorkIfStale()
    End Sub

    Private Sub dashboard_MovementRequested(row As DataRow) Handles dashboard.MovementRequested
        If row Is Nothing OrElse Not _canViewDashboard Then Return
        OpenExistingDocument(ToInteger(row, "BaseDocumentType"), ToInteger(row, "SheetID"), ToLong(row, "RecordID"), Convert.ToString(row("SheetName")))
    End Sub

    Private Sub barReceiptReport_ItemClick(sender As Object, e As ItemClickEventArgs) Handles barReceiptReport.ItemClick
        If CanOpenReport Then RaiseEvent ReportRequested(Me, ModuleType)
    End Sub

    Private Sub barSettlementCash_ItemClick(sender As Object, e As ItemClickEventArgs) Handles barSettlementCash.ItemClick
        RaiseEvent TaswyaRequested(Me, "QaidTaswyaKhazena", GetDocumentCaption(11))
    End Sub

    Private Sub barSettlementCard_ItemClick(sender As Object, e As ItemClickEventArgs) Handles barSettlementCard.ItemClick
        RaiseEvent TaswyaRequested(Me, "QaidTaswyaCard", GetDocumentCaption(1011))
    End Sub

    Private Sub barFinancialVoucher_ItemClick(sender As Object, e As ItemClickEventArgs) Handles barFinancialVoucher.ItemClick
        ' Type 25 with no sheet of its own: the host opens a new financial voucher.
        RaiseEvent EsalRequested(Me, 25, barFinancialVoucher.Caption, 0, 0)
    End Sub

End Class
