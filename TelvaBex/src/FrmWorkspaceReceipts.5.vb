' Loads and refreshes the receipts dashboard's paged movement data and the "my work" panel, and
' turns dashboard events (reload, paging, drilldown, analysis dimension) into fresh loads. Each
' movement load cancels the previous one and takes a new version number, so only the newest
' request on a live form with an unchanged date selection hands back a result. Until the workspace
' is ready, the handlers can stop early through QueueDashboardRequestUntilReady. Analytics is
' always awaited before movement whenever both are refreshed.
Imports System.Data.SqlClient
Imports System.Text.Json
Imports System.Threading
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraLayout.Utils
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraTab

Partial Public Class FrmWorkspaceReceipts
    Inherits XtraForm
    Implements ISilaWorkspaceModuleLifecycle
    Implements ISilaWorkspacePersistentViewModule

    ''' <summary>
    ''' Returns Nothing when the dashboard can't be viewed, the request is superseded or cancelled,
    ''' the form is closing, the date selection changed during the await, or the load failed.
    ''' </summary>
    Private Async Function PrepareMovementAsync(context As SilaWorkspaceDashboardContext, externalToken As CancellationToken) As Task(Of VelratoWorkspaceMovementPage)
        Dim dashboardData = Me.dashboard
        If Not Me._canViewDashboard OrElse dashboardData Is Nothing Then Return Nothing

        CancelAndDispose(Me._movementCancellation)
        Me._movementCancellation = CreateLinkedLoadTokenSource(externalToken)
        Dim cancellationToken = Me._movementCancellation.Token
        ' The version guards against stale results: if call A gets 5 and call B then gets 6, A
        ' finds 5 <> 6 after its await and returns Nothing.
        Dim version = Interlocked.Increment(Me._movementVersion)
        BeginLoading()
        Try
            dashboardData.ClearError()
            Dim result As VelratoWorkspaceMovementPage = Await SilaWorkspaceAnalyticsExecutionGate.RunAsync(
                Me.SchedulerModuleKey,
                Function(token) Me._dashboardProvider.LoadMovementPageAsync(context, token),
                cancellationToken,
                SilaWorkspaceAnalyticsSnapshotCache.BuildKey(Me.SchedulerModuleKey, "movement", context),
                False,
                "movement")
            ' Rechecked after the await, because another call, disposal or a date change may have
            ' happened while the provider ran.
            If cancellationToken.IsCancellationRequested OrElse version <> Me._movementVersion OrElse Me.IsDisposed OrElse Me.Disposing OrElse Not Me.MatchesCurrentDateSelection(context) Then Return Nothing
            Return result
        Catch ex As OperationCanceledException
            Return Nothing
        Catch ex As Exception
            ' Errors are shown only for the current request on a live form, so a superseded load
            ' can't overwrite the screen with its error.
            If Not cancellationToken.IsCancellationRequested AndAlso version = Me._movementVersion AndAlso Not Me.IsDisposed AndAlso Not Me.Disposing Then
                ShowLoadError(ex)
            End If
            Return Nothing
        Finally
            ' Runs on every exit path, including cancellation and errors, so it always pairs with
            ' the BeginLoading above.
            EndLoading()
        End Try
    End Function
    Private Async Sub dashboard_ReloadRequested(resetPage As Boolean) Handles dashboard.ReloadRequested
        BeginExplicitLoad()
        If QueueDashboardRequestUntilReady(resetPage) OrElse Not Me._canViewDashboard Then Return

        ' A reset goes back to page 1; otherwise the dashboard's current page is reloaded.
        Dim dateContext = CreateDashboardContext(Me._activeDocumentType, If(resetPage, 1, Me.dashboard.CurrentPage))
        Await RefreshAnalyticsAsync(dateContext)
        Await RefreshMovementAsync(dateContext)
    End Sub
    Private Async Sub dashboard_PageRequested(pageIndex As Integer) Handles dashboard.PageRequested
        ' Paging is ignored until an auto-load has started.
        If Not Me._autoLoadEligibility.LoadStarted Then Return

        BeginExplicitLoad()
        If QueueDashboardRequestUntilReady(False) OrElse Not Me._canViewDashboard Then Return

        Await RefreshMovementAsync(CreateDashboardContext(Me._activeDocumentType, pageIndex))
    End Sub
    Private Async Sub dashboard_MovementReloadRequested() Handles dashboard.MovementReloadRequested
        If Not Me._autoLoadEligibility.LoadStarted Then Return
        BeginExplicitLoad()
        If QueueDashboardRequestUntilReady(True) Then Return

        ' A document type of 0 means nothing is selected, so no movement load is made.
        If Not Me._canViewDashboard OrElse Me._activeDocumentType = 0 Then Return

        Await RefreshMovementAsync(CreateDashboardContext(Me._activeDocumentType, 1))
    End Sub
    Private Async Sub dashboard_DrilldownChanged() Handles dashboard.DrilldownChanged
        If Not Me._autoLoadEligibility.LoadStarted Then Return

        BeginExplicitLoad()
        ' Drilldown changes invalidate the current paging, so the reload starts at page 1.
        If QueueDashboardRequestUntilReady(True) Then Return

        If Not Me._canViewDashboard OrElse Me._activeDocumentType = 0 Then Return

        Await RefreshMovementAsync(CreateDashboardContext(Me._activeDocumentType, 1))
    End Sub
    Private Async Sub dashboard_AnalysisDimensionChanged() Handles dashboard.AnalysisDimensionChanged
        If Not Me._autoLoadEligibility.LoadStarted Then Return

        BeginExplicitLoad()
        If QueueDashboardRequestUntilReady(True) Then Return

        If Not Me._canViewDashboard OrElse Me._activeDocumentType = 0 Then Return

        Dim dateContext = CreateDashboardContext(Me._activeDocumentType, 1)
        Await RefreshAnalyticsAsync(dateContext)
        Await RefreshMovementAsync(dateContext)
    End Sub
    Private Async Sub BeginMyWorkLoad()
        ' Skips the load once closing or disposal has begun, before the workspace is ready, or
        ' after the lifetime token is cancelled.
        If Me._closing OrElse Me.IsDisposed OrElse Me.Disposing OrElse Not Me._workspaceReady OrElse Me.myWork Is Nothing OrElse Me._lifetimeCancellation Is Nothing OrElse Me._lifetimeCancellation.IsCancellationRequested Then Return

        ' These values are captured before the await, so the loader works on a fixed snapshot even
        ' if the selection changes meanwhile.
        Dim documentTypes = MyWorkDocumentTypes()
        Dim documentTypeId = Me._activeDocumentType
        Dim hasDashboardContext = Me._canViewDashboard AndAlso documentTypeId > 0
        ' The KPI context exists only when the dashboard is viewable and a document type is
        ' chosen; otherwise the service gets Nothing.
        Dim kpiContext = If(hasDashboardContext, CreateMyWorkKpiContext(documentTypeId), Nothing)
        Dim showSharedAmounts = Me.CanViewAmounts
        Await Me.MyWorkLoads.LoadAsync(
            Me._lifetimeCancellation.Token,
            Function(token) SilaWorkspaceMyWorkDataService.LoadReceiptMyWorkAsync(documentTypes, hasDashboardContext, showSharedAmounts, token, kpiContext))
    End Sub
End Class
