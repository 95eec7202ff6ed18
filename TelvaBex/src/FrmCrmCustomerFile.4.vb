' Loads the customer file off the UI thread, then fills the form, loads the selected tab and
' starts loading counters, showing any failure to the user.
Imports System.Threading.Tasks
Imports DevExpress.Printing.Core
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraLayout
Partial Public Class FrmCrmCustomerFile
    Inherits XtraForm

    Private Async Sub OpenFile()
        StatusLabel.Text = "يُجهّز ملف العميل..."
        Try
            ' Only the fetch runs on a worker thread; after the await, ApplyFile and tab loading
            ' continue on the UI context.
            Await Task.Run(AddressOf FetchFile)
            ' The form may close during the fetch, so a disposed form is left untouched.
            If IsDisposed Then Return
            ApplyFile()
            EnsureTabLoaded(Tabs.SelectedTabPage)

            LoadCountersAsync()
        Catch ex As Exception
            If IsDisposed Then Return
            StatusLabel.Text = ex.Message
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmCrmCustomerFile", Me, ex.Message, MessageBoxIcon.Hand, "")
        Finally
            ' Set on success and failure alike, even after an early Return.
            firstLoadDone = True
        End Try
    End Sub
End Class
