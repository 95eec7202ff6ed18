' Runs the form's first load: service and reference-data calls go to a background thread, and the
' results are then applied to the filters, preferences and board on the UI thread. A busy flag
' stops a second load from overlapping this one. The snapshot field is set before ShowSnapshot is
' called. The other two methods pass their actions through SafeRun.
Imports DevExpress.XtraCharts
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports ZaldaTor.Core

Partial Public Class FrmCrmDeals
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub RunOpenCustomerFile()
        SafeRun(AddressOf OpenCustomerFile)
    End Sub

    Private Sub RunNewQuotation()
        SafeRun(AddressOf NewQuotation)
    End Sub

    Private Async Sub FirstLoadAsync(sender As Object, e As EventArgs)
        Dim fromUtc As DateTime
        Dim toExclusiveUtc As DateTime
        Dim search As String

        ' Re-entry guard: a call made while a load is running returns at once, and busy is cleared
        ' only in Finally, so a failed load still releases it.
        If busy Then Return

        busy = True
        UseWaitCursor = True
        StatusLabel.Text = "يُجهّز الفرص..."

        ' The range ends exclusively at the next local midnight. For example, a To date of 5 March
        ' becomes the UTC instant of 6 March 00:00 local, so all of 5 March is included.
        fromUtc = FromDate.DateTime.Date.ToUniversalTime()
        toExclusiveUtc = ToDate.DateTime.Date.AddDays(1).ToUniversalTime()
        ' The control values are read here, on the UI thread, so the background lambda only uses
        ' captured locals.
        search = SearchEdit.Text

        Try
            Dim owners As Object = Nothing
            Dim sources As Object = Nothing
            Dim tags As Object = Nothing
            Dim prefs As DataTable = Nothing
            Dim flts As DataTable = Nothing
            Dim rpt As DataTable = Nothing
            Dim data As DataSet = Nothing

            ' The service calls run on a thread-pool thread and fill the outer locals. After the
            ' Await, the code continues on the UI context.
            Await Task.Run(Sub()
                               owners = SilaCrmDesktop.ReferenceData(service, "OwnerUser", 0L)
                               sources = SilaCrmDesktop.ReferenceData(service, "SourceId", 0L)
                               tags = SilaCrmDesktop.ReferenceData(service, "TagId", 0L)
                               prefs = service.Preferences("Board")
                               flts = service.Preferences("Filter")
                               data = service.Dashboard(fromUtc, toExclusiveUtc, search, -1L, 0L, False, 0L)
                               rpt = service.Report("Due", fromUtc, toExclusiveUtc)
                           End Sub)

            ' The form may close during the await, and returning here avoids touching disposed
            ' controls. Finally still runs.
            If IsDisposed Then Return

            OwnerFilter.Properties.DataSource = owners
            SourceFilter.Properties.DataSource = sources
            TagFilter.Properties.DataSource = tags

            ApplyPreferences(prefs)
            ApplySavedFilters(flts)
            snapshot = data
            ShowSnapshot(fromUtc, toExclusiveUtc, rpt)
            Board.Focus()
        Catch ex As Exception
            If IsDisposed Then Return

            StatusLabel.Text = ex.Message
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                ex, "FrmCrmDeals", Me, ex.Message, MessageBoxIcon.Hand, "")
        Finally
            busy = False
            UseWaitCursor = False
        End Try
    End Sub
End Class
