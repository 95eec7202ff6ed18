' The workspace host's activation and lifecycle calls, answered as the sibling workspace forms do.
Partial Public Class FrmWorkspaceReceipts

    ''' <summary>
    ''' Runs both when the host activates the module and, for a standalone window, from the
    ''' Activated handler. It shows the ribbon, then restarts the reference load only if the
    ''' workspace is not ready, is not closing, and the gate reports that a restart is needed. It
    ''' then refreshes My Work only if that data is stale.
    ''' </summary>
    Public Sub ActivateWorkspaceView() Implements ISilaWorkspaceActivatableModule.ActivateWorkspaceView
        If IsDisposed OrElse Disposing Then Return
        pnlRibbonHost.Visible = True
        ribbonReceiptCommands.Visible = True
        UpdateSingleSurfaceVisibility()
        If Not _workspaceReady AndAlso Not _closing AndAlso _referenceLoadGate.NeedsRestart Then BeginReferenceLoad()
        RefreshMyWorkIfStale()
    End Sub

    Private Sub LifecycleActivate() Implements ISilaWorkspaceModuleLifecycle.Activate
        ' The module is marked active in the scheduler first, because IsRefreshCurrent also checks
        ' IsActiveModule; a refresh for an inactive module is dropped after its analytics stage.
        SilaWorkspaceActiveLoadScheduler.ActivateModule(SchedulerModuleKey)
        ActivateWorkspaceView()
        ' Idle auto-load is scheduled here only when the indicators view is already showing;
        ' Shell_IndicatorsActivated schedules it when the user switches to that view later.
        If _shell.IsIndicatorsVisibleView Then ScheduleIdleAutoLoad()
    End Sub

    Private Sub LifecycleDeactivate() Implements ISilaWorkspaceModuleLifecycle.Deactivate
        ' The order matters. Idle auto-load is cancelled first so the coordinator cannot start a
        ' new stage. Then in-flight dashboard loads and the My Work load are cancelled, and last
        ' the scheduler drops the module, so IsRefreshCurrent turns false for any stray refresh.
        CancelIdleAutoLoad()
        LifecycleCancelPendingLoads()
        CancelMyWorkLoad()
        SilaWorkspaceActiveLoadScheduler.CancelModule(SchedulerModuleKey)
    End Sub

    Private Sub LifecycleCancelPendingLoads() Implements ISilaWorkspaceModuleLifecycle.CancelPendingLoads
        ' A bumped version discards every refresh already in flight.
        Threading.Interlocked.Increment(_refreshVersion)
        ' Abandons the pending auto-reveal so a half-finished idle stage does not bind its
        ' results.
        _autoReveal.Abandon()
        ' When the idle coordinator is unhealthy, the dashboard switches to its manual first-load
        ' message so the user can still load on demand.
        If dashboard IsNot Nothing AndAlso VelratoWorkspaceIdleAutoLoadCoordinator.HealthState <> VelratoWorkspaceAutoLoadHealthState.Healthy Then
            dashboard.ShowFirstLoadOnDemand("التحميل التلقائي متوقف على هذا الجهاز. اضغط تحديث لعرض بيانات آخر 7 أيام.")
        End If
        ' Cancelling these sources makes PrepareAnalyticsAsync and PrepareMovementAsync return
        ' Nothing, and their Finally blocks still call EndLoading. The idle coordinator also calls
        ' this method through CancelActiveLoads.
        CancelAndDispose(_analyticsCancellation)
        CancelAndDispose(_movementCancellation)
    End Sub

    Private ReadOnly Property CanEvict As Boolean Implements ISilaWorkspaceModuleLifecycle.CanEvict
        Get
            ' The host may evict the module whenever the form is still alive.
            Return Not IsDisposed AndAlso Not Disposing
        End Get
    End Property

    Private ReadOnly Property HasPersistentView As Boolean Implements ISilaWorkspacePersistentViewModule.HasPersistentView
        Get
            ' A persistent view exists only while the dashboard control has been created and not
            ' disposed.
            Return dashboard IsNot Nothing AndAlso Not dashboard.IsDisposed
        End Get
    End Property

    Public Sub New(profile As VelratoWorkspaceReceiptProfile, catalogModule As VelratoWorkspaceModuleDefinition, commands As List(Of SilaWorkspaceRibbonCommand), title As String)
        ' Runs the parameterless constructor first. A Nothing profile leaves ModuleType unchanged,
        ' and a blank title keeps the existing caption.
        Me.New()
        ReceiptProfile = profile
        If profile IsNot Nothing Then ModuleType = profile.ModuleType
        ModuleDefinition = catalogModule
        WorkspaceRibbonCommands = commands
        If Not String.IsNullOrWhiteSpace(title) Then Text = title
    End Sub

    ' The load helpers below follow the sibling sales workspace form.
    Private Sub BeginExplicitLoad()
        ' Every user-driven dashboard handler calls this first, so an explicit request cancels
        ' this module's idle auto-load and is recorded as a manual load.
        VelratoWorkspaceIdleAutoLoadCoordinator.CancelForExplicitRequest(SchedulerModuleKey)
        _autoLoadEligibility.RecordManualLoad()
    End Sub

    Private Sub ScheduleIdleAutoLoad()
        ' If auto-loading is switched off or the coordinator is unhealthy, nothing is scheduled
        ' and the dashboard shows the on-demand message instead.
        If Not VelratoWorkspacePerformanceOptions.AutoLoadAnalytics OrElse
           VelratoWorkspaceIdleAutoLoadCoordinator.HealthState <> VelratoWorkspaceAutoLoadHealthState.Healthy Then
            dashboard.ShowFirstLoadOnDemand("التحميل التلقائي متوقف على هذا الجهاز. اضغط تحديث لعرض بيانات آخر 7 أيام.")
            Return
        End If

        ' CanExecute adds the eligibility check on top of CanContinueIdleAutoLoad, which the
        ' coordinator also rechecks between stages. The context key is built from the module key,
        ' "idle-auto" and a page-1 context, and cancellation reuses LifecycleCancelPendingLoads.
        VelratoWorkspaceIdleAutoLoadCoordinator.Schedule(New VelratoWorkspaceIdleAutoLoadRequest() With {
            .ModuleKey = SchedulerModuleKey,
            .CanExecute = Function() _autoLoadEligibility.CanStartAutomaticLoad() AndAlso CanContinueIdleAutoLoad(),
            .CanContinue = AddressOf CanContinueIdleAutoLoad,
            .ContextKeyFactory = Function() SilaWorkspaceAnalyticsSnapshotCache.BuildKey(SchedulerModuleKey, "idle-auto", CreateDashboardContext(_activeDocumentType, 1)),
            .OnStarting = Sub() _autoLoadEligibility.RecordAutomaticLoadStarting(),
            .LoadSummaryAndVisibleChartAsync = AddressOf RunAutoAnalyticsStageAsync,
            .LoadMovementFirstPageAsync = AddressOf RunAutoMovementStageAsync,
            .CancelActiveLoads = AddressOf LifecycleCancelPendingLoads
        })
    End Sub

    Private Sub CancelIdleAutoLoad()
        VelratoWorkspaceIdleAutoLoadCoordinator.CancelModule(SchedulerModuleKey)
    End Sub

    Private Function CanContinueIdleAutoLoad() As Boolean
        ' All conditions must hold. A document type of 0 means none is selected, and the
        ' indicators view must be visible, so switching to My Work stops the idle stages.
        Return _workspaceReady AndAlso _canViewDashboard AndAlso
               _activeDocumentType > 0 AndAlso dashboard IsNot Nothing AndAlso
               Not IsDisposed AndAlso Not Disposing AndAlso _shell.IsIndicatorsVisibleView
    End Function

    Private Function CanCommitAutoReveal(payload As AutoAnalyticsPayload) As Boolean
        ' Commits only a complete payload whose dates still match. For example, a payload built
        ' for page 1 is rejected if the user has since moved the dashboard to page 3.
        If payload Is Nothing OrElse payload.Snapshot Is Nothing OrElse payload.Context Is Nothing Then Return False
        If Not CanContinueIdleAutoLoad() OrElse Not MatchesCurrentDateSelection(payload.Context) Then Return False
        Return dashboard.CurrentPage = payload.Context.PageIndex
    End Function

    Private Sub CommitAutoReveal(payload As AutoAnalyticsPayload, page As VelratoWorkspaceMovementPage)
        ' Layout is suspended so analytics and movement appear in one repaint, and Finally resumes
        ' layout even if a bind throws.
        dashboard.SuspendLayout()
        Try
            dashboard.BindAnalytics(payload.Snapshot, GetDocumentCaption(payload.Context.DocumentType))
            dashboard.BindMovement(page, GetDocumentCaption(payload.Context.DocumentType))
        Finally
            dashboard.ResumeLayout(True)
        End Try
    End Sub

    Private Function IsRefreshCurrent(refreshVersion As Long) As Boolean
        ' Interlocked.Read gives an atomic 64-bit read. A refresh is current only if no newer
        ' refresh has bumped the version, the form is alive and the module is still active.
        Return Threading.Interlocked.Read(_refreshVersion) = refreshVersion AndAlso Not IsDisposed AndAlso Not Disposing AndAlso
               SilaWorkspaceActiveLoadScheduler.IsActiveModule(SchedulerModuleKey)
    End Function

    Private Function MatchesCurrentDateSelection(context As SilaWorkspaceDashboardContext) As Boolean
        If context Is Nothing OrElse dashboard Is Nothing Then Return False
        Dim selection = dashboard.CurrentDateRangeSelection
        ' With no selection, any context counts as matching. Otherwise dates, period key (ignoring
        ' case) and request version must all agree, so a context with version 4 fails once the
        ' selection has moved to version 5.
        If selection Is Nothing Then Return True
        Return selection.FromDate = context.FromDate AndAlso selection.ToDate = context.ToDate AndAlso
               String.Equals(selection.PeriodKey, context.PeriodKey, StringComparison.OrdinalIgnoreCase) AndAlso
               selection.RequestVersion = context.DateRangeRequestVersion
    End Function

    Private Function CreateLinkedLoadTokenSource(externalToken As Threading.CancellationToken) As Threading.CancellationTokenSource
        ' The source is always linked to the form's lifetime token, so closing the form cancels
        ' the load. The caller's token is added only if it can be cancelled, so
        ' CancellationToken.None gives a lifetime-only source.
        If externalToken.CanBeCanceled Then
            Return Threading.CancellationTokenSource.CreateLinkedTokenSource(_lifetimeCancellation.Token, externalToken)
        End If
        Return Threading.CancellationTokenSource.CreateLinkedTokenSource(_lifetimeCancellation.Token)
    End Function

    ' True when the request was queued until the reference load ends; False when the caller loads now.
    Private Function QueueDashboardRequestUntilReady(resetPage As Boolean) As Boolean
        ' Returns False when the workspace is ready so the caller loads at once. Otherwise it
        ' queues the current selection and page-reset flag, and starts the reference load if it
        ' has not started yet.
        If _deferredLoadCoordinator.IsReady Then Return False
        If dashboard IsNot Nothing Then
            _deferredLoadCoordinator.QueueLatest(dashboard.CurrentDateRangeSelection, resetPage)
        Else
            _deferredLoadCoordinator.QueueLatest(resetPage)
        End If
        If Not _referenceLoadGate.Started Then BeginReferenceLoad()
        Return True
    End Function

    Private Function CreateDashboardContext(documentType As Integer, pageIndex As Integer) As SilaWorkspaceDashboardContext
        ' The dashboard must exist before a context can be built; the idle path guarantees this
        ' through CanContinueIdleAutoLoad.
        If dashboard Is Nothing Then Throw New InvalidOperationException("لم تجهز لوحة التحليلات بعد.")
        Dim context = dashboard.CreateContext(documentType, pageIndex)
        ' Every context carries the current amount permission and, when present, the module's data
        ' scope, so loads respect both.
        context.CanViewAmounts = CanViewAmounts
        If ModuleDefinition IsNot Nothing AndAlso ModuleDefinition.Authorization IsNot Nothing Then context.DataScope = ModuleDefinition.Authorization.Scope
        Return context
    End Function

    Private Sub BeginLoading()
        ' Counts overlapping loads. With analytics and movement both running the count is 2, and
        ' when one ends it is 1, so the dashboard stays in the loading state until both finish.
        _pendingLoads += 1
        If dashboard IsNot Nothing Then dashboard.SetLoading(True)
    End Sub

    Private Sub EndLoading()
        ' Clamped at zero so an unmatched EndLoading cannot make the count negative.
        _pendingLoads = Math.Max(0, _pendingLoads - 1)
        If IsDisposed OrElse Disposing OrElse dashboard Is Nothing Then Return
        dashboard.SetLoading(_pendingLoads > 0)
    End Sub

    Private Sub ShowLoadError(ex As Exception)
        ' Cancellation is never shown as an error, and a missing or disposed form shows nothing.
        If IsDisposed OrElse Disposing OrElse TypeOf ex Is OperationCanceledException OrElse dashboard Is Nothing Then Return
        dashboard.ShowError("تعذر تحميل بيانات " & GetModuleCaption() & ": " & ex.Message)
    End Sub

    Private Sub ApplyRibbonLayout()
        ' Without a profile the ribbon falls back to the single-surface mode.
        Dim mode = If(ReceiptProfile Is Nothing, VelratoWorkspaceRibbonPresentationMode.SingleSurface, ReceiptProfile.RibbonPresentationMode)
        VelratoWorkspaceRibbonLayoutPolicy.Apply(ribbonReceiptCommands, pnlRibbonHost, mode)
    End Sub

    Private Sub ApplyWorkspaceAuthorization()
        ' The configured values are captured once; later calls AND with those originals.
        If Not _authorizationInitialized Then
            _authorizationInitialized = True
            _configuredCanViewAmounts = CanViewAmounts
            _configuredCanOpenReport = CanOpenReport
        End If

        Dim authorization = If(ModuleDefinition Is Nothing, Nothing, ModuleDefinition.Authorization)
        If authorization IsNot Nothing Then authorization = authorization.Refresh()
        ' Each permission needs a live authorization. Missing authorization denies the dashboard,
        ' reports and amounts. Amounts need the configured value, the provider and the
        ' authorization all true, so any one false hides them.
        _canViewDashboard = authorization IsNot Nothing AndAlso authorization.CanViewDashboard
        CanOpenReport = _configuredCanOpenReport AndAlso authorization IsNot Nothing AndAlso authorization.IsCommandAllowed("BarEsalHaraka", True)
        CanViewAmounts = _configuredCanViewAmounts AndAlso _dashboardProvider IsNot Nothing AndAlso _dashboardProvider.CanViewAmounts AndAlso
                         authorization IsNot Nothing AndAlso authorization.CanViewAmounts
        _shell.ApplyAccess(_canViewDashboard, False)
        ' Only the allowed state is pushed to the dashboard here; a denial is applied through the
        ' shell's ApplyAccess call.
        If dashboard IsNot Nothing AndAlso _canViewDashboard Then dashboard.SetAccessState(SilaWorkspaceDashboardAccessState.Allowed, Nothing)
    End Sub

    Private Function IsSheetAllowed(sheetID As Integer) As Boolean
        ' Authorization is refreshed before every check, so a permission changed since the form opened applies.
        Dim authorization = If(ModuleDefinition Is Nothing, Nothing, ModuleDefinition.Authorization)
        If authorization IsNot Nothing Then authorization = authorization.Refresh()
        Return authorization IsNot Nothing AndAlso authorization.IsSheetAllowed(sheetID)
    End Function

    Private Sub ExecuteSheetCommand(command As ReceiptSheetCommand)
        ' Sheet permission is checked again at click time, so a revoked sheet stops opening.
        If command Is Nothing OrElse Not IsSheetAllowed(command.SheetID) Then Return
        ' A record ID of 0 opens a new document.
        RaiseEvent EsalRequested(Me, command.DocumentType, command.SheetName, 0L, command.SheetID)
    End Sub

    Private Sub OpenExistingDocument(documentType As Integer, sheetID As Integer, recordID As Long, sheetTitle As String)
        ' Any zero ID aborts. A blank sheet title falls back to the document-type caption.
        If documentType = 0 OrElse sheetID = 0 OrElse recordID = 0 OrElse Not IsSheetAllowed(sheetID) Then Return
        Dim title = If(String.IsNullOrWhiteSpace(sheetTitle), GetDocumentCaption(documentType), sheetTitle)
        RaiseEvent EsalRequested(Me, documentType, title, recordID, sheetID)
    End Sub

    Private Sub SheetButton_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        ' A tag that is not a ReceiptSheetCommand becomes Nothing, which ExecuteSheetCommand
        ' ignores.
        ExecuteSheetCommand(TryCast(e.Item.Tag, ReceiptSheetCommand))
    End Sub

    Private Sub ClearGeneratedSheetButtons()
        VelratoWorkspaceRibbonReducePolicy.Clear(ribbonReceiptCommands)
        ' Each generated button is unhooked, unlinked from every document group, removed from the
        ' ribbon items and disposed. The list is cleared after the loop, so it is not changed
        ' while it is being iterated.
        For Each button In _generatedSheetButtons
            RemoveHandler button.ItemClick, AddressOf SheetButton_ItemClick
            For Each groupItem In GetDocumentGroups()
                SilaWorkspaceDynamicRibbonManager.RemoveItemLink(groupItem, button)
            Next
            ribbonReceiptCommands.Items.Remove(button)
            button.Dispose()
        Next
        _generatedSheetButtons.Clear()
    End Sub

    Private Sub ClearGeneratedModuleButtons()
        VelratoWorkspaceRibbonReducePolicy.Clear(ribbonReceiptCommands)
        For Each button In _generatedModuleButtons
            For Each groupItem In _generatedModuleGroups
                SilaWorkspaceDynamicRibbonManager.RemoveItemLink(groupItem, button)
            Next
            ribbonReceiptCommands.Items.Remove(button)
            button.Dispose()
        Next
        _generatedModuleButtons.Clear()
        ' Groups are removed from their page and disposed only after their buttons are gone.
        For Each groupItem In _generatedModuleGroups
            If groupItem.Page IsNot Nothing Then groupItem.Page.Groups.Remove(groupItem)
            groupItem.Dispose()
        Next
        _generatedModuleGroups.Clear()
    End Sub

    ' The reference load hands its allowed sheets and type names to these two, inside one ribbon update.
    Private Sub ConfigureLoadedSheets(ownerForm As FrmMain, sheets As DataTable)
        BuildDocumentRibbon(sheets)
        If ownerForm IsNot Nothing Then ownerForm.RefreshWorkspaceShortcutMenuCandidates(Me)
        ApplyRibbonLayout()
    End Sub

    Private Sub ConfigureLoadedTypes(types As DataTable)
        CacheDocumentTypeNames(types)
        ConfigureSharedCommands()
    End Sub

    ' The profile's first type leads; without one, the first type that is not a voucher.
    Private Sub ActivatePrimaryDocumentType()
        Dim primary = If(ReceiptProfile Is Nothing, 0, ReceiptProfile.PrimaryDocumentType)
        ' FirstOrDefault yields 0 when every type is a voucher or the list is empty. An active
        ' type of 0 stops dashboard refreshes and idle auto-load.
        If primary <= 0 Then primary = _documentTypes.FirstOrDefault(Function(value) Not IsVoucherDocumentType(value))
        _activeDocumentType = primary
    End Sub
End Class
