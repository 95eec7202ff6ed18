''' <summary>
''' The expiry-balance refresh the report command calls, run on BackgroundWorker3 as the item
''' screen runs the same refresh.
''' </summary>
Partial Public Class FrmMakhzonMelsavel

    Private Sub BtnRefreshSlahiaMelsavel_Click(sender As Object, e As EventArgs) Handles BtnRefreshSlahiaMelsavel.Click
        If Not AllowInventoryMaintenance() Then Exit Sub
        If Not BackgroundWorker3.IsBusy Then
            BackgroundWorker3.RunWorkerAsync(OBJ.SQLconn.ConnectionString)
            BtnRefreshSlahiaMelsavel.Enabled = False
        End If
    End Sub

    Private Sub BackgroundWorker3_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker3.DoWork
        e.Result = VelratoServiceJobCalls.RebuildStockBalances(CStr(e.Argument), 0, Nothing, Nothing)
    End Sub

    Private Sub BackgroundWorker3_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker3.RunWorkerCompleted
        ' The form may have closed while the rebuild ran.
        If IsDisposed Then Return
        BtnRefreshSlahiaMelsavel.Enabled = True
        If e.Error IsNot Nothing Then
            DevExpress.XtraEditors.XtraMessageBox.Show("تعذر تحديث أرصدة الصلاحية: " & e.Error.Message, "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        If Not e.Cancelled Then
            DevExpress.XtraEditors.XtraMessageBox.Show("تم تحديث أرصدة الصلاحية بنجاح.", "رسالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>Called on a new instance with the window of this report already open: that window searches again so it shows current records.</summary>
    Public Sub RefreshCurrentRecordOpen(openForm As Form)
        Dim target = TryCast(openForm, FrmMakhzonMelsavel)
        If target Is Nothing OrElse target.IsDisposed Then Return
        target.BtnSearch.PerformClick()
    End Sub
End Class
