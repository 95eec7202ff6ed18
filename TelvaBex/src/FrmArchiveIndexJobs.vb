' Lists archive index jobs and lets the user pause, resume or cancel the focused job, reloading
' the grid after each action or refresh. Reload replaces each raw State value with its display
' caption before binding.
Imports DevExpress.XtraEditors

Partial Public Class FrmArchiveIndexJobs
  Private ReadOnly store As VelratoArchiveCenterStore

  Public Sub New(source As VelratoArchiveCenterStore)
    InitializeComponent()
    store = source
    Reload()
  End Sub

  Private Sub Reload()
    Dim jobs = store.ReadIndexJobs()
    For Each row As DataRow In jobs.Rows
      row("State") = VelratoArchiveCenterStore.SearchStateCaption(CStr(row("State")))
    Next
    JobsGrid.DataSource = jobs
  End Sub

  Private Sub ActionClicked(sender As Object, e As EventArgs) Handles PauseJob.Click, ResumeJob.Click, CancelJob.Click, RefreshJobs.Click
    Try
      If sender IsNot RefreshJobs Then
        Dim row = JobsView.GetFocusedDataRow()
        ' With no focused row the handler leaves without changing state or reloading.
        If row Is Nothing Then Return
        ' Any sender other than Pause or Resume reaches this line only as Cancel.
        store.SetIndexState(CType(row("JobID"), Guid), If(sender Is PauseJob, "Paused", If(sender Is ResumeJob, "Queued", "Cancelled")))
        ' Resume only re-queues the job, so the runtime is started to pick it up.
        If sender Is ResumeJob Then SilaArchiveIndexRuntime.Start(store)
      End If
      Reload()
    Catch ex As Exception
      FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmArchiveIndexJobs.ActionClicked", Me, ex.Message, System.Windows.Forms.MessageBoxIcon.Error, "")
    End Try
  End Sub
End Class
