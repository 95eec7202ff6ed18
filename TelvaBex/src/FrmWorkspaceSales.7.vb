' Reloads the sales workspace dashboards and the personal work panel in response to workspace
' events. A change of analysis dimension refreshes analytics and then movement data, both from one
' authorized context. When the form is shown, orders access is checked off the UI thread before
' the orders tab is set up. Orders activation and reload requests go through
' LoadOrdersDashboardAsync. Both the orders load and the my-work load raise a version counter and
' replace their cancellation source, so only the newest request binds its results or clears the
' loading state.
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors
Imports System.Threading
Imports System.Drawing.Drawing2D
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraBars
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraTreeList

Partial Public Class FrmWorkspaceSales
    Inherits XtraForm
    Implements ISilaWorkspaceModuleRoot, ISilaWorkspaceRefreshableModule, ISilaWorkspaceActivatableModule, ISilaWorkspaceModuleLifecycle, ISilaWorkspacePersistentViewModule


    Private Async Sub dashboard_AnalysisDimensionChanged() Handles dashboard.AnalysisDimensionChanged
        ' Dimension changes are ignored until auto-load has started; after that, the change turns
        ' the pending load into an explicit one.
        If Not _autoLoadEligibility.LoadStarted Then Return
        BeginExplicitLoad()
        ' If the workspace isn't ready yet, the request is queued and nothing runs now.
        If QueueDashboardRequestUntilReady(True) Then Return
        If Not _canViewDashboard OrElse _activeDocumentType = 0 Then Return

        Dim context = CreateAuthorizedDashboardContext(_activeDocumentType, 1)
        Await RefreshAnalyticsAsync(context)
        ' Movement data is skipped if the form closed while analytics was being awaited.
        If IsDisposed OrElse Disposing Then Return
        Await RefreshMovementAsync(context)
    End Sub

    Private Async Sub ConfigureOrdersTab() Handles Me.Shown
        If Not OrdersTabApplies OrElse IsDisposed Then Return
        Dim hasOrdersAccess As Boolean
        Dim isPurchases = String.Equals(InvoiceProfile.ModuleKey, "Purchases", StringComparison.OrdinalIgnoreCase)
        Try
            ' The access check runs on a worker thread, and any exception counts as no access, so
            ' the tab is hidden instead of the exception escaping an Async Sub.
            hasOrdersAccess = Await Task.Run(Function() CanUserOpenOrders(isPurchases))
        Catch
            hasOrdersAccess = False
        End Try
        If Not IsDisposed AndAlso Not Disposing Then ApplyOrdersTab(hasOrdersAccess)
    End Sub

    Private Async Sub Shell_OrdersActivated(ByVal firstTime As Boolean) Handles _shell.OrdersActivated
        If _closing OrElse IsDisposed OrElse Disposing Then Return
        CancelIdleAutoLoad()
        ' Idle auto-load is cancelled first so it can't compete with this load. Only the first
        ' successful load happens on activation; later activations keep the bound snapshot until a
        ' reload is requested.
        If EnsureOrdersDashboard() Is Nothing OrElse _ordersLoaded Then Return
        Await LoadOrdersDashboardAsync()
    End Sub

    Private Async Sub ordersDashboard_ReloadRequested() Handles ordersDashboard.ReloadRequested
        Await LoadOrdersDashboardAsync()
    End Sub

    Friend Async Function LoadOrdersDashboardAsync() As Task
        If _ordersProvider Is Nothing OrElse IsDisposed OrElse Disposing Then Return

        Dim ordersModule = EnsureOrdersDashboard()
        If ordersModule Is Nothing Then Return

        ' For example, load A takes version 3, then reload B takes version 4 and cancels A's
        ' token. If A still finishes, 3 <> 4, so its snapshot is discarded.
        _ordersVersion += 1
        Dim version = _ordersVersion
        CancelAndDispose(_ordersCancellation)
        _ordersCancellation = New CancellationTokenSource()
        Dim token = _ordersCancellation.Token
        Dim context = ordersModule.CreateContext(_ordersModule)
        ordersModule.SetLoading(True)
        ordersModule.ClearError()

        Try
            Dim snapshot = Await _ordersProvider.LoadAsync(context, token)
            If IsDisposed OrElse Disposing OrElse version <> _ordersVersion Then Return
            ordersModule.BindSnapshot(snapshot)
            _ordersLoaded = True
            _ordersSnapshot = snapshot
            RefreshMyWorkOrderQueues()
        Catch canceled As OperationCanceledException
        Catch ex As Exception
            If IsDisposed OrElse version <> _ordersVersion Then Return
            ordersModule.ShowError("تعذر تحميل لوحة الأوامر: " & VelratoFailureDiagnostics.CustomerMessage(ex.Message, "أعد المحاولة."))
        Finally
            ' Only the current request turns loading off, so a stale finish can't hide the
            ' indicator of a newer load.
            If Not IsDisposed AndAlso version = _ordersVersion Then ordersModule.SetLoading(False)
        End Try
    End Function

    Private Async Sub BeginMyWorkLoad()
        If _closing OrElse IsDisposed OrElse Disposing OrElse Not _workspaceReady OrElse myWork Is Nothing OrElse _lifetimeCancellation Is Nothing OrElse _lifetimeCancellation.IsCancellationRequested OrElse InvoiceProfile Is Nothing Then Return

        CancelAndDispose(_myWorkCancellation)

        ' The token is linked to the lifetime token, so closing the workspace also cancels an
        ' in-flight my-work load.
        Dim myWorkCancellationSource = CancellationTokenSource.CreateLinkedTokenSource(_lifetimeCancellation.Token)
        _myWorkCancellation = myWorkCancellationSource
        Dim token = myWorkCancellationSource.Token
        _myWorkVersion += 1
        Dim version = _myWorkVersion
        Dim documentType = MyWorkDocumentType()
        ' KPIs are requested only when the dashboard is viewable and a document type is selected;
        ' otherwise periodContext is Nothing.
        Dim loadKpis = _canViewDashboard AndAlso documentType > 0
        Dim periodContext = If(loadKpis, CreateMyWorkKpiContext(documentType), Nothing)
        ' Amount visibility is captured before the await, so the request uses the permission that
        ' held when it started.
        Dim amountsVisible = CanViewAmounts

        _myWorkLoading = True
        myWork.SetLoading(True)

        Try
            Dim result = Await SilaWorkspaceMyWorkDataService.LoadInvoiceMyWorkAsync(InvoiceProfile.DocumentTypes, loadKpis, amountsVisible, token, periodContext)
            If Not IsMyWorkRequestCurrent(version) Then Return
            myWork.ClearNotice()
            myWork.SetAccountCaption(MyWorkAccountCaption())
            myWork.BindDocuments(result.Documents)
            ' A missing or empty KPI list resets the stored KPI type to 0 and hides the KPI area.
            If result.Kpis IsNot Nothing AndAlso result.Kpis.Count > 0 Then
                _myWorkKpiDocumentType = result.KpiDocumentType
                myWork.BindKpis(result.Kpis, GetDocumentCaption(result.KpiDocumentType) & " — هذا الأسبوع")
            Else
                _myWorkKpiDocumentType = 0
                myWork.HideKpis()
            End If
            _myWorkLoadedAtUtc = DateTime.UtcNow
        Catch canceled As OperationCanceledException
        Catch ex As Exception
            ' Failures from superseded or cancelled requests are dropped without a notice.
            If Not IsMyWorkRequestCurrent(version) OrElse token.IsCancellationRequested Then Return
            myWork.ShowNotice("تعذر تحميل مستنداتك الآن. " & VelratoFailureDiagnostics.CustomerMessage(ex.Message, "أعد المحاولة."), True)
        Finally
            ' Only the latest request clears _myWorkLoading, so a stale finish leaves the flag set
            ' for the load still running.
            If version = _myWorkVersion Then
                _myWorkLoading = False
                If Not _closing AndAlso Not IsDisposed AndAlso Not Disposing Then myWork.SetLoading(False)
            End If
        End Try
    End Sub


End Class
