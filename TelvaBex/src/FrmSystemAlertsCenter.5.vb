' Loads alerts for a date range on a background task and caches them in _allAlerts, which
' ApplyFilters then narrows for display. Refreshes start from the refresh button, the filter
' combos, the F5 and F11 keys, and after a reminder is completed. Each refresh raises a version
' counter and cancels the previous token source, so only the newest load may overwrite _allAlerts
' and _loadedWithDone. Status index 4 decides whether done items are fetched, so moving into or
' out of it forces a reload rather than a local filter.
Imports System.Threading 
Imports System.Collections.Concurrent
Imports Newtonsoft.Json.Linq
Imports Telegram.Bot.Types.Enums
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Partial Public Class FrmSystemAlertsCenter
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Normalizes the date range, runs LoadAlerts off the UI thread, and publishes the table only
    ''' if no newer refresh has started and the form is still open.
    ''' </summary>
    Private Async Function RefreshAlertsAsync(userAction As Boolean) As Task
        ' An empty editor defaults to today, and the time part is dropped so the range covers
        ' whole days.
        Dim fromDate As Date = If(Me.FromDate.EditValue Is Nothing, Date.Today, CDate(Me.FromDate.EditValue).Date)
        Dim toDate As Date = If(Me.ToDate.EditValue Is Nothing, Date.Today, CDate(Me.ToDate.EditValue).Date)

        ' A reversed range is swapped and written back to the editors, so picking the 10th to the
        ' 3rd loads the 3rd to the 10th and shows that range.
        If toDate < fromDate Then
            Dim t As Date = fromDate
            fromDate = toDate
            toDate = t

            Me.FromDate.EditValue = fromDate
            Me.ToDate.EditValue = toDate
        End If

        ' The version taken here is compared after the await; a load tagged 3 that finishes after
        ' load 4 has started is discarded.
        _fillGridRequestVersion += 1
        Dim requestVersion As Integer = _fillGridRequestVersion

        ' Cancelling the older source makes its task throw OperationCanceledException at a
        ' checkpoint, which the catch below ignores.
        If _fillGridCts IsNot Nothing Then
            _fillGridCts.Cancel()
            _fillGridCts.Dispose()
        End If
        _fillGridCts = New CancellationTokenSource()
        Dim fillToken As CancellationToken = _fillGridCts.Token

        Me.BtnRefresh.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        Try
            ' This is read on the UI thread before the task starts, so the flag stored with the
            ' table matches what was actually loaded.
            Dim loadedWithDone As Boolean = Me.StatusFilter.SelectedIndex = 4
            Dim alertsTable As DataTable = Await Task.Run(
                Function()
                    ' The token is checked before and after the call only, because LoadAlerts
                    ' itself is not given the token.
                    fillToken.ThrowIfCancellationRequested()
                    Dim result As DataTable = TelvaBexAlertCenterService.LoadAlerts(
                        fromDate,
                        toDate,
                        loadedWithDone)
                    fillToken.ThrowIfCancellationRequested()
                    Return result
                End Function,
                fillToken
            )

            If fillToken.IsCancellationRequested OrElse requestVersion <> _fillGridRequestVersion OrElse Me.IsDisposed Then
                Return
            End If

            _allAlerts = alertsTable
            _loadedWithDone = loadedWithDone
            ApplyFilters()

            ' Only user-started refreshes write history, and a failure there is swallowed so it
            ' cannot turn a good load into an error.
            If userAction Then
                Try
                    SetUserHistory(0, 0, "عرض تقرير", "عرض [ " & Me.Text & " ] عند الساعة: " & Now() & " ")
                Catch
                End Try
            End If

        Catch cancel As OperationCanceledException
            ' Cancellation is expected when a newer refresh starts.
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "خطأ أثناء تحميل مركز التنبيهات.",
                ex,
                "FrmSystemAlertsCenter.RefreshAlertsAsync",
                Me,
                "خطأ أثناء تحميل مركز التنبيهات: " & ex.Message,
                MessageBoxIcon.Exclamation,
                "")
        Finally
            ' The form may close while the load is awaited, so its controls are touched only if it
            ' still exists.
            If Not Me.IsDisposed Then
                Me.BtnRefresh.Enabled = True
                Me.Cursor = Cursors.Default
            End If
        End Try
    End Function


    Private Async Sub BtnRefresh_Click(sender As Object, e As EventArgs) Handles BtnRefresh.Click
        Await RefreshAlertsAsync(userAction:=True)
    End Sub

    Private Async Sub Filter_EditValueChanged(sender As Object, e As EventArgs) Handles StatusFilter.SelectedIndexChanged, SeverityFilter.SelectedIndexChanged, AlertKindFilter.SelectedIndexChanged
        ' Nothing happens before the first load or while _isBinding is set.
        If _allAlerts Is Nothing OrElse _isBinding Then Return

        ' This compares (index = 4) with _loadedWithDone: if index 2 was loaded (False) and 4 is
        ' now chosen (True), the cached table lacks done rows and must be reloaded.
        If StatusFilter.SelectedIndex = 4 <> _loadedWithDone Then
            Await RefreshAlertsAsync(userAction:=False)
            Return
        End If

        ApplyFilters()
    End Sub

    ''' <summary>
    ''' Acts only on the reminders tab and picks one handler by row kind: manufacturing review, then
    ''' backdated cost replay, then personal reminder.
    ''' </summary>
    Private Async Sub CompleteReview_Click(sender As Object, e As EventArgs) Handles BtnCompleteReview.Click
        If XtraTabControl1.SelectedTabPage Is TabReminders Then
            Dim reminderRow = GridViewReminders.GetFocusedDataRow()
            If reminderRow Is Nothing Then Return

            ' An empty or non-numeric ReviewReminderID makes CLng throw, and the catch shows that
            ' error instead of refreshing.
            If SafeString(reminderRow, "ActionType", "") = "mfgreview" Then
                If XtraMessageBox.Show(
                    Me,
                    "هل انتهيت من مراجعة هذا الطلب؟ هذا الإجراء ينجز طلبك الشخصي فقط " &
                    "ولا يعتمد التصنيع ولا يغير المستند أو بيانات كلفته.",
                    "تمت مراجعة الطلب",
                    MessageBoxButtons.YesNo,
                    MessageBoxIcon.Question) <> DialogResult.Yes Then Return

                Try
                    SilaManufacturingReviewService.ReadTask(
                        OBJ.SQLconn.ConnectionString,
                        CLng(SafeString(reminderRow, "ReviewReminderID", "")),
                        True)
                    Await RefreshAlertsAsync(userAction:=True)
                Catch ex As Exception
                    XtraMessageBox.Show(
                        Me,
                        ex.GetBaseException().Message,
                        "تعذر تسجيل انتهاء المراجعة",
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Exclamation)
                End Try
                Return
            End If

            If SafeString(reminderRow, "CategoryKey", "") = "BackdatedCostReplay" Then
                Dim taskId As Long
                ' A missing or non-positive id returns silently without prompting, because AndAlso
                ' stops before the message box.
                If Long.TryParse(SafeString(reminderRow, "BackdatedReminderID", ""), taskId) AndAlso
                    taskId > 0 AndAlso
                    XtraMessageBox.Show(
                        Me,
                        "هل انتهيت من معالجة هذا التنبيه؟ يخص الإجراء مستلمك الحالي فقط ولا يغير المستند.",
                        "تم",
                        MessageBoxButtons.YesNo,
                        MessageBoxIcon.Question) = DialogResult.Yes Then
                    Try
                        SilaBackdatedCostReplay.CompleteTask(OBJ.SQLconn.ConnectionString, taskId)
                        Await RefreshAlertsAsync(userAction:=True)
                    Catch ex As Exception
                        XtraMessageBox.Show(
                            Me,
                            ex.GetBaseException().Message,
                            "تعذر تسجيل انتهاء التنبيه",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Exclamation)
                    End Try
                End If
                Return
            End If

            Dim reminderId As Long
            ' The checks short-circuit, so the question is shown only after the id parses as
            ' positive and the reminder's context is current.
            If Not Long.TryParse(SafeString(reminderRow, "PersonalReminderID", ""), reminderId) OrElse reminderId <= 0 OrElse
                Not SilaReminderService.IsCurrentContext(OBJ.SQLconn.ConnectionString, SafeString(reminderRow, "PersonalContextKey", "")) OrElse
                XtraMessageBox.Show(
                    Me,
                    "هل أتممت هذا التذكير؟ يخص الإجراء مستلمك الحالي فقط ولا يعتمد أو يعدل المستند.",
                    "تم",
                    MessageBoxButtons.YesNo,
                    MessageBoxIcon.Question) <> DialogResult.Yes Then Return

            ' A False result leaves the grid unrefreshed so the user can reload and retry.
            If Not SilaReminderService.Dismiss(OBJ.SQLconn.ConnectionString, PersonalReminderWitness(reminderRow)) Then
                XtraMessageBox.Show(
                    Me,
                    "تعذر تسجيل الإنجاز؛ أعد قراءة التذكير وصلاحية مصدره.",
                    "التذكير",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Exclamation)
                Return
            End If

            Await RefreshAlertsAsync(userAction:=True)
            Return
        End If
    End Sub


    Private Async Sub FrmSystemAlertsCenter_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F11 OrElse e.KeyCode = Keys.F5 Then
            ' Handled is set before the await because the event returns to its caller at the first
            ' await, and a later assignment would come too late.
            e.Handled = True
            Await RefreshAlertsAsync(userAction:=True)
        ElseIf e.KeyCode = Keys.F12 Then
            ' F12 prints and F1 clears by calling the button handlers directly with no sender.
            BtnPrint_Click(Nothing, Nothing)
            e.Handled = True
        ElseIf e.KeyCode = Keys.F1 Then
            BtnClear_Click(Nothing, Nothing)
            e.Handled = True
        End If
    End Sub

End Class
