' Loads the form's data sets (today's data, open customer dues, one user's route for today and the
' supervisor's team) on a background call and applies the results on the UI thread. Each loader
' returns early if its own loaded flag is set or a shared busy flag is raised, so repeated calls
' do nothing while a fetch runs or after it succeeds. Failures put the exception message in
' StatusLabel.
Partial Public Class FrmCrmToday
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub LoadData()
        ' ManagerMode is read once, before the background work, and the error handler uses this
        ' value. When it is true, a failure stops RefreshTimer instead of showing the error
        ' dialog.
        Dim token As Boolean = ManagerMode()
        Async(
        Sub()
            Try
                Dim data As DataSet = SilaCrmCustomerFileData.TodayData(service)
                OnUi(Sub() ApplyData(data))
            Catch exp As Exception
                OnUi(
                Sub()
                    ' Clears the shared loading flag on failure. LoadCollections and LoadTeam
                    ' return early while it is set.
                    loading = False
                    StatusLabel.Text = exp.Message
                    If token Then
                        RefreshTimer.Stop()
                    Else
                        FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", exp, "FrmCrmToday.LoadData", Me, exp.Message, MessageBoxIcon.Error, "")
                    End If
                End Sub)
            End Try
        End Sub)
    End Sub

    Private Sub LoadCollections()
        ' Also skips the fetch when ServerHasRows returns zero for crm_settings.
        If collectionsLoaded OrElse loading OrElse ServerHasRows("crm_settings") = 0 Then Return
        ' Raised before the async call and cleared in both the success and failure callbacks, so
        ' other loaders wait until this finishes.
        loading = True
        Async(
            Function() SilaCrmCustomerFileData.OpenDues(service),
            Sub(rows)
                collectionsLoaded = True
                loading = False
                CollectionsGrid.DataSource = rows
                FormatExtraGrid(CollectionsView)
                StatusLabel.Text = $"استحقاقات العملاء: {rows.Rows.Count:n0} رصيدًا مستحقًا — آخر تحديث {DateTime.Now:HH:mm}"
                UpdateActions()
            End Sub,
            Sub(exp)
                loading = False
                StatusLabel.Text = exp.Message
            End Sub)
    End Sub

    Private Sub LoadRoute()
        If routeLoaded OrElse routeBusy OrElse loading Then Return
        routeBusy = True
        ' These values are captured on the UI thread before going async. The users list is fetched
        ' only until one load has succeeded.
        Dim loadUsers As Boolean = Not routeUsersLoaded
        Dim userNo As Long = SelectedRouteUserNumber()
        Dim routeDate As Date = Date.Today
        Async(
        Sub()
            Try
                Dim users As DataTable = Nothing
                If loadUsers Then users = service.RouteUsers()
                ' Falls back to the first listed user when none is selected or the selected one is
                ' absent. For example, selected 7 with users 3 and 5 gives 3.
                If users IsNot Nothing AndAlso users.Rows.Count > 0 AndAlso (userNo <= 0 OrElse Not users.AsEnumerable().Any(Function(r) CLng(r("ID")) = userNo)) Then userNo = CLng(users.Rows(0)("ID"))
                ' Used only when no users came back and nothing was selected.
                If userNo <= 0 Then userNo = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
                Dim rows As DataTable = service.Route(userNo, routeDate)
                OnUi(
                Sub()
                    If loadUsers AndAlso users IsNot Nothing Then
                        routeUsersLoaded = True
                        ConfigureRouteLookup()
                        RouteUserEdit.Properties.DataSource = users
                        RouteUserEdit.Enabled = users.Rows.Count > 1
                        If users.Rows.Count > 0 AndAlso Not users.AsEnumerable().Any(Function(r) CLng(r("ID")) = userNo) Then userNo = CLng(users.Rows(0)("ID"))
                    End If
                    RouteUserEdit.EditValue = userNo
                    routeLoaded = True
                    RouteGrid.DataSource = rows
                    FormatExtraGrid(RouteView)
                    RouteSummary.Text = RouteSummaryText(rows)
                    StatusLabel.Text = $"خط سير {RouteUserName()} — {routeDate:yyyy/MM/dd}"
                    UpdateActions()
                End Sub)
            Catch exp As Exception
                OnUi(Sub() StatusLabel.Text = exp.Message)
            Finally
                ' Cleared even after a failure. routeLoaded then stays false, so the next call
                ' retries.
                OnUi(Sub() routeBusy = False)
            End Try
        End Sub)
    End Sub

    Private Sub LoadTeam()
        If teamLoaded OrElse loading Then Return
        loading = True
        Async(
            Function() SilaCrmCustomerFileData.SupervisorTeam(service),
            Sub(rows)
                teamLoaded = True
                loading = False
                TeamGrid.DataSource = rows
                FormatExtraGrid(TeamView)
                StatusLabel.Text = $"فريقك اليوم: {rows.Rows.Count:n0} مندوبًا — آخر تحديث {DateTime.Now:HH:mm}"
                UpdateActions()
            End Sub,
            Sub(exp)
                loading = False
                StatusLabel.Text = exp.Message
            End Sub)
    End Sub
End Class
