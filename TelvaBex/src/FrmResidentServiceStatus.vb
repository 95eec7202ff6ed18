' Shows the resident service host's status text when the form appears, on each timer tick, and
' again right after a manual retry.
Imports DevExpress.XtraEditors

Public Class FrmResidentServiceStatus

    Private Sub RefreshStatus(sender As Object, e As EventArgs) Handles MyBase.Shown, StatusTimer.Tick
        StatusMemo.Text = SilaResidentServiceHost.StatusText()
    End Sub

    Private Sub RetryStatus(sender As Object, e As EventArgs) Handles BtnRetry.Click
        SilaResidentServiceHost.RetryNow()
        RefreshStatus(sender, e)
    End Sub

End Class
