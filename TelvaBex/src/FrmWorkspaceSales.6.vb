' Loads the sales dashboard's analytics snapshot and its paged movement list, and routes dashboard
' events into those loads. Each Prepare function cancels the previous load of its kind, links a
' new token source to the caller's token and takes a new version number. It then runs the provider
' call through the shared execution gate under a cache key built from the module key, a kind label
' and the context. A finished load is dropped if it was cancelled or superseded, if the form is
' disposing, or if the date selection has changed. Handlers mark an explicit load and may queue
' the request until the form is ready. A full reload awaits analytics before movement.
Imports System.Threading
Imports DevExpress.XtraEditors
Partial Public Class FrmWorkspaceSales
    Inherits XtraForm
    Implements ISilaWorkspaceModuleRoot, ISilaWorkspaceRefreshableModule, ISilaWorkspaceActivatableModule, ISilaWorkspaceModuleLifecycle, ISilaWorkspacePersistentViewModule

    Private Async Function PrepareAnalyticsAsync(context As SilaWorkspaceDashboardContext, externalToken As CancellationToken) As Task(Of VelratoWorkspaceDashboardSnapshot)
        If Not _canViewDashboard OrElse dashboard Is Nothing Then
            Return Nothing
        End If
        If Not IndicatorsViewReady() Then
            Return Nothing
        End If

        ' The old source is cancelled before the field is replaced, so only the newest analytics
        ' load can still pass the token check.
        CancelAndDispose(_analyticsCancellation)
        _analyticsCancellation = CreateLinkedLoadTokenSource(externalToken)
        Dim cancellationToken = _analyticsCancellation.Token
        ' The version guards against a stale finish: if load A takes 1 and load B takes 2, then
        ' when A completes, _analyticsVersion is 2 and A's snapshot is discarded.
        Dim loadVersion = Interlocked.Increment(_analyticsVersion)
        BeginLoading()
        Try
            dashboard.ClearError()
            Dim snapshot = Await SilaWorkspaceAnalyticsExecutionGate.RunAsync(SchedulerModuleKey, Function(token) _dashboardProvider.LoadAnalyticsAsync(context, token), cancellationToken, SilaWorkspaceAnalyticsSnapshotCache.BuildKey(SchedulerModuleKey, "analytics", context), False, "analytics")
            ' The date check stops a slow result for an earlier date range from being returned
            ' after the user has changed the dates.
            If cancellationToken.IsCancellationRequested OrElse loadVersion <> _analyticsVersion OrElse IsDisposed OrElse Disposing OrElse Not MatchesCurrentDateSelection(context) Then
                Return Nothing
            End If

            Return snapshot
        Catch ex As OperationCanceledException
            Return Nothing
        Catch ex As Exception
            ' A failure is shown only when it belongs to the current, uncancelled load on a live
            ' form, so errors from superseded loads stay silent.
            If Not cancellationToken.IsCancellationRequested AndAlso loadVersion = _analyticsVersion AndAlso Not IsDisposed AndAlso Not Disposing Then
                ShowLoadError(ex)
            End If
            Return Nothing
        Finally
            ' Every path after BeginLoading reaches this, including cancellation and errors, which
            ' keeps the loading calls paired.
            EndLoading()
        End Try
    End Function

    Private Async Function RefreshMovementAsync(context As SilaWorkspaceDashboardContext) As Task
        Dim page = Await PrepareMovementAsync(context, CancellationToken.None)
        If page Is Nothing OrElse IsDisposed OrElse Disposing OrElse Not MatchesCurrentDateSelection(context) Then
            Return
        End If

        ' If the requested page lies past the end, the method reloads the last page instead. For
        ' example, page 5 with 3 total pages retries with page 3.
        If page.PageIndex > page.TotalPages Then
            Await RefreshMovementAsync(context.CopyForPage(page.TotalPages))
        Else
            dashboard.BindMovement(page, GetDocumentCaption(context.DocumentType))
        End If
    End Function

    Private Async Function PrepareMovementAsync(context As SilaWorkspaceDashboardContext, externalToken As CancellationToken) As Task(Of VelratoWorkspaceMovementPage)
        If Not _canViewDashboard OrElse dashboard Is Nothing Then
            Return Nothing
        End If
        If Not IndicatorsViewReady() Then
            Return Nothing
        End If

        ' Movement keeps its own source and version, so page loads do not cancel analytics loads.
        CancelAndDispose(_movementCancellation)
        _movementCancellation = CreateLinkedLoadTokenSource(externalToken)
        Dim cancellationToken = _movementCancellation.Token
        Dim loadVersion = Interlocked.Increment(_movementVersion)
        BeginLoading()
        Try
            dashboard.ClearError()
            Dim page = Await SilaWorkspaceAnalyticsExecutionGate.RunAsync(SchedulerModuleKey, Function(token) _dashboardProvider.LoadMovementPageAsync(context, token), cancellationToken, SilaWorkspaceAnalyticsSnapshotCache.BuildKey(SchedulerModuleKey, "movement", context), False, "movement")
            If cancellationToken.IsCancellationRequested OrElse loadVersion <> _movementVersion OrElse IsDisposed OrElse Disposing OrElse Not MatchesCurrentDateSelection(context) Then
                Return Nothing
            End If

            Return page
        Catch ex As OperationCanceledException
            Return Nothing
        Catch ex As Exception
            If Not cancellationToken.IsCancellationRequested AndAlso loadVersion = _movementVersion AndAlso Not IsDisposed AndAlso Not Disposing Then
                ShowLoadError(ex)
            End If
            Return Nothing
        Finally
            EndLoading()
        End Try
    End Function

    Private Async Sub dashboard_ReloadRequested(resetPage As Boolean) Handles dashboard.ReloadRequested
        ' The reload is marked explicit before it may be queued. Unlike the other handlers, it
        ' does not wait for the automatic load to have started.
        BeginExplicitLoad()
        If QueueDashboardRequestUntilReady(resetPage) OrElse Not _canViewDashboard Then
            Return
        End If

        ' A reset starts at page 1; otherwise the dashboard's current page is kept.
        Dim context = CreateAuthorizedDashboardContext(_activeDocumentType, If(resetPage, 1, dashboard.CurrentPage))
        Await RefreshAnalyticsAsync(context)
        ' The form can be closed while analytics are awaited, so this check comes before the
        ' movement load begins.
        If IsDisposed OrElse Disposing Then
            Return
        End If
        Await RefreshMovementAsync(context)
    End Sub

    Private Async Sub dashboard_PageRequested(pageIndex As Integer) Handles dashboard.PageRequested
        ' Page requests are ignored until the automatic load has started.
        If Not _autoLoadEligibility.LoadStarted Then
            Return
        End If
        BeginExplicitLoad()
        If QueueDashboardRequestUntilReady(False) OrElse Not _canViewDashboard Then
            Return
        End If
        Await RefreshMovementAsync(CreateAuthorizedDashboardContext(_activeDocumentType, pageIndex))
    End Sub

    Private Async Sub dashboard_MovementReloadRequested() Handles dashboard.MovementReloadRequested
        If Not _autoLoadEligibility.LoadStarted Then
            Return
        End If
        BeginExplicitLoad()
        ' A document type of 0 means there is nothing to list, so no movement load is made.
        If QueueDashboardRequestUntilReady(True) OrElse Not _canViewDashboard OrElse _activeDocumentType = 0 Then
            Return
        End If
        Await RefreshMovementAsync(CreateAuthorizedDashboardContext(_activeDocumentType, 1))
    End Sub

    Private Async Sub dashboard_DrilldownChanged() Handles dashboard.DrilldownChanged
        If Not _autoLoadEligibility.LoadStarted Then
            Return
        End If
        BeginExplicitLoad()
        ' A drilldown change alters what the list shows, so movement restarts at page 1 and a
        ' queued request is told to reset the page.
        If QueueDashboardRequestUntilReady(True) OrElse Not _canViewDashboard OrElse _activeDocumentType = 0 Then
            Return
        End If
        Await RefreshMovementAsync(CreateAuthorizedDashboardContext(_activeDocumentType, 1))
    End Sub

End Class
