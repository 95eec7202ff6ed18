' Handles the sync center's per-request buttons and the grid double-click. Each handler takes the
' focused row's request id and stops on an empty id. It then opens a modal window (the compare
' dialog, or OpenDetails) or passes a service call to RunAction. Completed paths then await
' RefreshAllAsync so both grids show the change. RunAction runs the call off the UI thread and
' reports the outcome in StatusLabel.
Imports ZaldaTor.Core

Imports Newtonsoft.Json
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmSilaSyncCenter
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Sub CompareDocButton_Click(sender As Object, e As EventArgs) Handles CompareDocButton.Click
        Dim row = FocusedRow()
        Dim reqId = RowId(row)
        If reqId = Guid.Empty OrElse Not CanCompareOf(row) Then Return
        ' When TestOpenCompare is set, it receives the id in place of the dialog, and no refresh
        ' follows.
        If TestOpenCompare IsNot Nothing Then
            TestOpenCompare(reqId)
            Return
        End If
        ' مصدر بيانات الفرع وهوية الموظف في هذه النافذة هما معامل جلسة
        ' البرنامج — لا خادم الويب المعيّن للتكوين؛ لتبقى المقارنة
        ' مطابقة لما يرى الموظف ضدّه ولما ترى شاشة المكتب.
        Dim connString As String
        Dim empNo As Long
        Try
            connString = OBJ.SQLconn.ConnectionString
            empNo = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(
                "تعذر فتح المقارنة: " & ex.Message,
                "تعذر فتح المقارنة. أعد المحاولة.")
            Return
        End Try

        Dim resultLine = ""
        ' Using disposes the dialog after it closes. ResultLine is read only when it returns OK,
        ' so other results leave resultLine empty.
        Using cmp As New FrmBranchDocCompare(
            connString, empNo, reqId,
            SilaWebSyncCenterService.TextOf(row, "Kind"),
            SilaWebSyncCenterService.TextOf(row, "ResultCode"))
            If cmp.ShowDialog(Me) = DialogResult.OK Then resultLine = cmp.ResultLine
        End Using
        ' The form may have closed while the modal dialog was open, so the refresh is skipped
        ' then.
        If IsDisposed Then Return
        Await RefreshAllAsync()
        ' IsDisposed is checked again because the form can close during the awaited refresh.
        If resultLine <> "" AndAlso Not IsDisposed Then StatusLabel.Text = resultLine
    End Sub

    Private Async Sub Grid_DoubleClick(sender As Object, e As EventArgs) Handles RequestsView.DoubleClick, AwaitingView.DoubleClick
        Dim row = FocusedRow()
        If row Is Nothing Then Return
        ' The second argument is True only from the Resubmit button.
        OpenDetails(RowId(row), False)
        Await RefreshAllAsync()
    End Sub

    Private Async Sub RunNowButton_Click(sender As Object, e As EventArgs) Handles RunNowButton.Click
        Await RunAction(Sub() _service.RunNow(), "طُلبت المزامنة الآن؛ يبدأ العامل خلال ثانية.")
    End Sub

    Private Async Sub RetryButton_Click(sender As Object, e As EventArgs) Handles RetryButton.Click
        Dim reqId = RowId(FocusedRow())
        If reqId = Guid.Empty Then Return
        Await RunAction(Sub() _service.Retry(reqId), "أعيد الطلب إلى الطابور؛ يبدأ خلال ثانية.")
    End Sub

    Private Async Sub CancelRequestButton_Click(sender As Object, e As EventArgs) Handles CancelRequestButton.Click
        Dim row = FocusedRow()
        Dim reqId = RowId(row)
        If reqId = Guid.Empty Then Return
        Dim reason = XtraInputBox.Show("سبب الإلغاء (اختياري؛ يُحفظ في السجل):",
                                       "إلغاء طلب " & SilaWebSyncCenterService.TextOf(row, "KindText"), "")
        ' Nothing = ضغط إلغاء: لا تنفيذ. سبب فارغ مقبول.
        If reason Is Nothing Then Return
        Await RunAction(Sub() _service.Cancel(reqId, reason),
                        "أُلغي الطلب؛ يراه مستخدم الويب «ملغى».")
    End Sub

    Private Async Sub DetailsButton_Click(sender As Object, e As EventArgs) Handles DetailsButton.Click
        Dim reqId = RowId(FocusedRow())
        If reqId = Guid.Empty Then Return
        OpenDetails(reqId, False)
        Await RefreshAllAsync()
    End Sub

    Private Async Sub ResubmitButton_Click(sender As Object, e As EventArgs) Handles ResubmitButton.Click
        Dim reqId = RowId(FocusedRow())
        If reqId = Guid.Empty Then Return
        OpenDetails(reqId, True)
        Await RefreshAllAsync()
    End Sub

    ' دالة async واحدة للعمليات: تنفّذ العملية في الخلفية، ثم تحدّث
    '  سطر الحالة ثم كل اللوحة.
    Private Async Function RunAction(action As Action, success As String) As Task
        ' Without a service the action is ignored, and unlike a failure, no refresh happens.
        If _service Is Nothing Then Return
        Try
            ' Task.Run keeps the UI responsive, and the await resumes on the UI thread, so
            ' StatusLabel can be set directly.
            Await Task.Run(action)
            StatusLabel.Text = success
        Catch ex As UnauthorizedAccessException
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmSilaSyncCenter.RunAction", ex.Message)
        Catch ex As InvalidOperationException
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmSilaSyncCenter.RunAction", ex.Message)
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage("تعذر التنفيذ: " & ex.Message,
                "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex,
                "FrmSilaSyncCenter.RunAction", Me,
                ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
        ' This refresh runs after success and after any caught failure.
        Await RefreshAllAsync()
    End Function

End Class
