' Routes ribbon commands and dashboard drill-downs to document windows, reports and catalog
' commands, and controls when background analytics loads for the workspace may start, continue or
' be discarded. Each document-opening path first refreshes the module's authorization and checks
' the sheet, then hands off to a FrmMain host if one exists or raises an event otherwise.
' Activation, deactivation, idle auto-load scheduling and form closing all work on shared state:
' readiness flags, the cancellation token sources and the _refreshVersion counter, which
' IsRefreshCurrent compares against a captured value so stale results can be recognized. Ribbon
' pages map to document types through _pageDocumentTypes, and the parallel page and group arrays
' let a document type find its group by position.
Imports System.ComponentModel
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraSplashScreen
Imports Npgsql

Partial Public Class FrmWorkspaceSales
    Inherits DevExpress.XtraEditors.XtraForm
    Implements ISilaWorkspaceModuleRoot,
               ISilaWorkspaceRefreshableModule,
               ISilaWorkspaceActivatableModule,
               ISilaWorkspaceModuleLifecycle,
               ISilaWorkspacePersistentViewModule

    ''' <summary>
    ''' Opens a new document (record ID 0) for the command's sheet. A missing module definition or
    ''' authorization blocks the command, and so does a sheet the refreshed authorization rejects.
    ''' Only the FrmMain path passes AllowMultiple; the event path has no such argument.
    ''' </summary>
    Private Sub ExecuteSheetCommand(command As SalesSheetCommand)
        If command Is Nothing Then Return

        ' Authorization is re-fetched through Refresh on every command, so a permission change
        ' takes effect without rebuilding the ribbon.
        Dim authorization = If(ModuleDefinition Is Nothing, Nothing, ModuleDefinition.Authorization)
        If authorization IsNot Nothing Then authorization = authorization.Refresh()
        If authorization Is Nothing OrElse Not authorization.IsSheetAllowed(command.SheetID) Then Return

        ' Only Owner is consulted here. AdditionalCommand_ItemClick tries MdiParent first.
        Dim host = TryCast(Owner, FrmMain)
        If host IsNot Nothing Then
            host.OpenWorkspaceFatoraDocument(Me, command.DocumentType, command.SheetName, 0L, command.SheetID, command.AllowMultiple)
            Return
        End If

        RaiseEvent FatoraRequested(Me, command.DocumentType, command.SheetName, 0L, command.SheetID)
    End Sub

    Private Sub AdditionalCommand_ItemClick(sender As Object, e As ItemClickEventArgs)
        ' Items whose Tag is not a catalog definition, or whose definition is disabled, are
        ' ignored.
        Dim definition = TryCast(e.Item.Tag, VelratoWorkspaceCommandDefinition)
        If definition Is Nothing OrElse Not definition.Enabled Then Return

        ' The MDI parent is preferred, then the owner. With neither, listeners of CommandRequested
        ' must carry out the command.
        Dim host = TryCast(MdiParent, FrmMain)
        If host Is Nothing Then host = TryCast(Owner, FrmMain)
        If host IsNot Nothing Then
            host.ExecuteWorkspaceCatalogCommand(Me, definition)
        Else
            RaiseEvent CommandRequested(Me, definition)
        End If
    End Sub

    Private Sub ribbonSalesCommands_SelectedPageChanged(sender As Object, e As EventArgs) Handles ribbonSalesCommands.SelectedPageChanged
        ' While a page change is flagged as in progress, or before the workspace is ready,
        ' selecting a page has no effect at all, not even updating the active document type.
        If _changingPage OrElse Not _workspaceReady Then Return

        ActivateSelectedPage()

        ' Pages with no entry in _pageDocumentTypes resolve to 0. The active type is still updated
        ' to 0, but the dashboard is left alone.
        If _activeDocumentType = 0 Then Return

        ' The drilldown is cleared and paging reset before MyWorkDocumentTypeChanged, so the new
        ' document type starts from a clean first page.
        If dashboard IsNot Nothing Then
            dashboard.ClearDrilldown(False)
            dashboard.ResetPage()
        End If
        MyWorkDocumentTypeChanged()
    End Sub

    Private Sub ActivateSelectedPage()
        _activeDocumentType = GetDocumentType(ribbonSalesCommands.SelectedPage)
    End Sub

    Public Sub ActivateWorkspaceView() Implements ISilaWorkspaceActivatableModule.ActivateWorkspaceView
        If IsDisposed OrElse Disposing Then Return

        pnlRibbonHost.Visible = True
        ribbonSalesCommands.Visible = True
        ReconcileRibbonVisibility()

        ' An already chosen document type is kept; the ribbon selection is read only when none is
        ' active yet.
        If _activeDocumentType = 0 Then ActivateSelectedPage()

        ' Reference loading is restarted only when the workspace never became ready, the form is
        ' not closing, and the gate reports that a restart is needed.
        If Not _workspaceReady AndAlso Not _closing AndAlso _referenceLoadGate.NeedsRestart Then
            BeginReferenceLoad()
        End If

        RefreshMyWorkIfStale()
    End Sub

    Private Sub LifecycleActivate() Implements ISilaWorkspaceModuleLifecycle.Activate
        ' The module is registered as active before anything else. IsRefreshCurrent requires
        ' IsActiveModule, so loads started before this call would be judged stale.
        SilaWorkspaceActiveLoadScheduler.ActivateModule(SchedulerModuleKey)
        ActivateWorkspaceView()
        ' Idle auto-load is only scheduled while the indicators view is the visible one.
        If _shell.IsIndicatorsVisibleView Then ScheduleIdleAutoLoad()
    End Sub

    Private Sub LifecycleDeactivate() Implements ISilaWorkspaceModuleLifecycle.Deactivate
        ' Teardown mirrors activation: the queued auto-load goes first, then running loads and My
        ' Work, and finally the module's scheduler registration.
        CancelIdleAutoLoad()
        LifecycleCancelPendingLoads()
        CancelMyWorkLoad()
        SilaWorkspaceActiveLoadScheduler.CancelModule(SchedulerModuleKey)
    End Sub

    Private Sub BeginExplicitLoad()
        ' A user-requested load replaces any queued idle auto-load for this module and is recorded
        ' so the eligibility tracker can take it into account.
        VelratoWorkspaceIdleAutoLoadCoordinator.CancelForExplicitRequest(SchedulerModuleKey)
        _autoLoadEligibility.RecordManualLoad()
    End Sub

    Private Sub ScheduleIdleAutoLoad()
        ' When analytics auto-load is switched off or the coordinator is not healthy, nothing is
        ' scheduled and the dashboard shows its on-demand prompt instead.
        If Not VelratoWorkspacePerformanceOptions.AutoLoadAnalytics OrElse
           VelratoWorkspaceIdleAutoLoadCoordinator.HealthState <> VelratoWorkspaceAutoLoadHealthState.Healthy Then
            dashboard.ShowFirstLoadOnDemand("التحميل التلقائي متوقف على هذا الجهاز. اضغط تحديث لعرض بيانات آخر 7 أيام.")
            Return
        End If

        ' The coordinator calls back through these delegates. CanExecute gates the start on both
        ' eligibility and the live form state, CanContinue is re-checked between stages, and
        ' CancelActiveLoads reuses this module's lifecycle cancellation.
        VelratoWorkspaceIdleAutoLoadCoordinator.Schedule(New VelratoWorkspaceIdleAutoLoadRequest() With {
            .ModuleKey = SchedulerModuleKey,
            .CanExecute = Function() _autoLoadEligibility.CanStartAutomaticLoad() AndAlso CanContinueIdleAutoLoad(),
            .CanContinue = AddressOf CanContinueIdleAutoLoad,
            .ContextKeyFactory = Function()
                                      ' The cache key is built from the authorized context for
                                      ' page 1 with an "idle-auto" tag, so it reflects the active
                                      ' document type, date range and permissions at the moment
                                      ' the key is requested.
                                      Dim context = CreateAuthorizedDashboardContext(_activeDocumentType, 1)
                                      Return SilaWorkspaceAnalyticsSnapshotCache.BuildKey(SchedulerModuleKey, "idle-auto", context)
                                  End Function,
            .OnStarting = Sub() _autoLoadEligibility.RecordAutomaticLoadStarting(),
            .LoadSummaryAndVisibleChartAsync = AddressOf RunAutoAnalyticsStageAsync,
            .LoadMovementFirstPageAsync = AddressOf RunAutoMovementStageAsync,
            .CancelActiveLoads = AddressOf LifecycleCancelPendingLoads
        })
    End Sub

    Private Function CanContinueIdleAutoLoad() As Boolean
        ' Every condition must hold at once. Switching away from the indicators view, losing
        ' dashboard permission or disposing the form stops an auto-load between stages.
        Return _workspaceReady AndAlso
               _canViewDashboard AndAlso
               _activeDocumentType > 0 AndAlso dashboard IsNot Nothing AndAlso
               Not IsDisposed AndAlso Not Disposing AndAlso _shell.IsIndicatorsVisibleView
    End Function

    ''' <summary>
    ''' A background result is shown only if it is complete, the module can still continue, the date
    ''' selection is unchanged and the dashboard is still on the payload's page. For example, a
    ''' payload built for page 1 is dropped if the user has moved to page 2.
    ''' </summary>
    Private Function CanCommitAutoReveal(payload As AutoAnalyticsPayload) As Boolean
        If payload Is Nothing OrElse payload.Snapshot Is Nothing OrElse payload.Context Is Nothing Then Return False
        If Not CanContinueIdleAutoLoad() Then Return False
        If Not MatchesCurrentDateSelection(payload.Context) Then Return False
        Return dashboard.CurrentPage = payload.Context.PageIndex
    End Function

    Private Sub CommitAutoReveal(payload As AutoAnalyticsPayload, page As VelratoWorkspaceMovementPage)
        ' Both bindings happen under one suspended layout so the dashboard lays out once, and
        ' Finally resumes layout even if a binding throws.
        dashboard.SuspendLayout()
        Try
            dashboard.BindAnalytics(payload.Snapshot, GetDocumentCaption(payload.Context.DocumentType))
            dashboard.BindMovement(page, GetDocumentCaption(payload.Context.DocumentType))
        Finally
            dashboard.ResumeLayout(True)
        End Try
    End Sub

    Private Sub CancelIdleAutoLoad()
        VelratoWorkspaceIdleAutoLoadCoordinator.CancelModule(SchedulerModuleKey)
    End Sub

    Private Sub LifecycleCancelPendingLoads() Implements ISilaWorkspaceModuleLifecycle.CancelPendingLoads
        ' Raising the version makes every version captured earlier fail IsRefreshCurrent. For
        ' example, a load that captured 5 sees 6 after this call and must discard its result.
        Threading.Interlocked.Increment(_refreshVersion)
        _autoReveal.Abandon()
        ' When the coordinator is not healthy, the on-demand prompt is shown again so the
        ' dashboard is not left waiting on a load that will not come.
        If VelratoWorkspaceIdleAutoLoadCoordinator.HealthState <> VelratoWorkspaceAutoLoadHealthState.Healthy Then
            dashboard.ShowFirstLoadOnDemand("التحميل التلقائي متوقف على هذا الجهاز. اضغط تحديث لعرض بيانات آخر 7 أيام.")
        End If
        ' CancelAndDispose also clears the fields, so later loads create fresh sources.
        CancelAndDispose(_analyticsCancellation)
        CancelAndDispose(_movementCancellation)
    End Sub

    Private ReadOnly Property CanEvict As Boolean Implements ISilaWorkspaceModuleLifecycle.CanEvict
        Get
            ' The module can be evicted at any time until disposal has begun.
            Return Not IsDisposed AndAlso Not Disposing
        End Get
    End Property

    Private ReadOnly Property HasPersistentView As Boolean Implements ISilaWorkspacePersistentViewModule.HasPersistentView
        Get
            ' A persistent view exists only while the dashboard control is alive.
            Return dashboard IsNot Nothing AndAlso Not dashboard.IsDisposed
        End Get
    End Property

    Private Sub ApplyRibbonLayout()
        ' Without an invoice profile the ribbon falls back to one page per document type.
        Dim mode = If(InvoiceProfile Is Nothing, _
                      VelratoWorkspaceRibbonPresentationMode.DocumentTypePages, _
                      InvoiceProfile.RibbonPresentationMode)
        VelratoWorkspaceRibbonLayoutPolicy.Apply(ribbonSalesCommands, pnlRibbonHost, mode)
    End Sub

    Private Sub FrmWorkspaceSales_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' This handler activates the view only when the form has no MdiParent.
        If MdiParent Is Nothing Then ActivateWorkspaceView()
    End Sub

    Private Function IsRefreshCurrent(refreshVersion As Long) As Boolean
        ' Interlocked.Read gives an atomic read of the 64-bit counter. A result counts as current
        ' only if no cancellation has bumped the version since it was captured, the form is still
        ' alive and the module is still the active one.
        Return Threading.Interlocked.Read(_refreshVersion) = refreshVersion _
               AndAlso Not IsDisposed _
               AndAlso Not Disposing _
               AndAlso SilaWorkspaceActiveLoadScheduler.IsActiveModule(SchedulerModuleKey)
    End Function

    Private Function MatchesCurrentDateSelection(context As SilaWorkspaceDashboardContext) As Boolean
        If context Is Nothing OrElse dashboard Is Nothing Then Return False
        Dim selection = dashboard.CurrentDateRangeSelection
        ' With no date selection on the dashboard, any context is accepted.
        If selection Is Nothing Then Return True
        ' Dates, period key (compared case-insensitively) and the selection's request version must
        ' all match. Re-picking the same range under a new request version therefore still makes
        ' the context stale.
        Return selection.FromDate = context.FromDate _
               AndAlso selection.ToDate = context.ToDate _
               AndAlso String.Equals(selection.PeriodKey, context.PeriodKey, StringComparison.OrdinalIgnoreCase) _
               AndAlso selection.RequestVersion = context.DateRangeRequestVersion
    End Function

    Private Function CreateLinkedLoadTokenSource(externalToken As Threading.CancellationToken) As Threading.CancellationTokenSource
        ' The linked source is cancelled when the form's lifetime source or the caller's token is
        ' cancelled. Tokens that can never be cancelled are left out of the link. The caller owns
        ' the returned source and must dispose it.
        If externalToken.CanBeCanceled Then
            Return Threading.CancellationTokenSource.CreateLinkedTokenSource(_lifetimeCancellation.Token, externalToken)
        End If
        Return Threading.CancellationTokenSource.CreateLinkedTokenSource(_lifetimeCancellation.Token)
    End Function

    Private Function QueueDashboardRequestUntilReady(resetPage As Boolean) As Boolean
        ' Returns False when the coordinator is already ready, so the caller loads directly.
        ' Otherwise the request is queued, with the current date selection when a dashboard
        ' exists, and True tells the caller to stop.
        If _deferredLoadCoordinator.IsReady Then Return False

        If dashboard IsNot Nothing Then
            _deferredLoadCoordinator.QueueLatest(dashboard.CurrentDateRangeSelection, resetPage)
        Else
            _deferredLoadCoordinator.QueueLatest(resetPage)
        End If

        ' Queuing alone would wait forever if reference loading never began, so it is started here
        ' when needed.
        If Not _referenceLoadGate.Started Then
            BeginReferenceLoad()
        End If
        Return True
    End Function

    Private Sub dashboard_MovementRequested(row As DataRow) Handles dashboard.MovementRequested
        If row Is Nothing OrElse Not _canViewDashboard Then Return

        Dim baseDocumentType = ToInteger(row, "BaseDocumentType")
        Dim sheetID = ToInteger(row, "SheetID")
        Dim recordID = ToLong(row, "RecordID")
        ' A missing column or DBNull reads as 0 through ToInteger and ToLong, so incomplete rows
        ' are silently ignored.
        If baseDocumentType = 0 OrElse sheetID = 0 OrElse recordID = 0 Then Return

        OpenExistingDocument(baseDocumentType, sheetID, recordID, Convert.ToString(row("SheetName")))
    End Sub

    Private Sub OpenExistingDocument(documentType As Integer, sheetID As Integer, recordID As Long, sheetTitle As String)
        If documentType = 0 OrElse sheetID = 0 OrElse recordID = 0 Then Return

        Dim title = sheetTitle
        ' A blank sheet name from the caller is replaced by the document type's caption.
        If String.IsNullOrWhiteSpace(title) Then title = GetDocumentCaption(documentType)
        ' The ribbon command is used only for its AllowMultiple flag. With no command the document
        ' opens with AllowMultiple false.
        Dim command = GetWorkspaceCommand(documentType)
        Dim authorization = If(ModuleDefinition Is Nothing, Nothing, ModuleDefinition.Authorization)
        If authorization IsNot Nothing Then authorization = authorization.Refresh()
        If authorization Is Nothing OrElse Not authorization.IsSheetAllowed(sheetID) Then Return

        Dim host = TryCast(Owner, FrmMain)
        If host IsNot Nothing Then
            host.OpenWorkspaceFatoraDocument(Me, documentType, title, recordID, sheetID, command IsNot Nothing AndAlso command.AllowMultiple)
        Else
            RaiseEvent FatoraRequested(Me, documentType, title, recordID, sheetID)
        End If
    End Sub

    Private Sub barSalesReport_ItemClick(sender As Object, e As ItemClickEventArgs) Handles barSalesReport.ItemClick
        ' The report needs both report permission and an active document type; 0 means no type.
        If CanOpenReport AndAlso _activeDocumentType > 0 Then
            RaiseEvent ReportRequested(Me, _activeDocumentType)
        End If
    End Sub

    Private Sub ApplyWorkspaceAuthorization()
        ' The designer-configured values are captured once. Later calls combine the refreshed
        ' authorization with these originals, not with already reduced values, so a permission
        ' that comes back can be granted again.
        If Not _authorizationInitialized Then
            _authorizationInitialized = True
            _configuredCanViewAmounts = CanViewAmounts
            _configuredCanOpenReport = CanOpenReport
        End If

        Dim authorization = If(ModuleDefinition Is Nothing, Nothing, ModuleDefinition.Authorization)
        If authorization IsNot Nothing Then authorization = authorization.Refresh()
        _canViewDashboard = authorization IsNot Nothing AndAlso authorization.CanViewDashboard
        ' Report access also needs the BarFatoraHaraka command to be allowed by the refreshed
        ' authorization.
        CanOpenReport = _configuredCanOpenReport AndAlso authorization IsNot Nothing AndAlso authorization.IsCommandAllowed("BarFatoraHaraka", True)
        ' Amounts are visible only when the configuration, the dashboard provider and the
        ' authorization all allow them; a missing provider or authorization denies them.
        CanViewAmounts = _configuredCanViewAmounts AndAlso _dashboardProvider IsNot Nothing AndAlso _dashboardProvider.CanViewAmounts AndAlso
                         authorization IsNot Nothing AndAlso authorization.CanViewAmounts
        ApplyDashboardAccessState()
    End Sub

    Private Sub ApplyDashboardAccessState()
        ' The shell always gets the current access and orders-tab state. The dashboard itself is
        ' only set to Allowed here; no other state is applied in this method.
        _shell.ApplyAccess(_canViewDashboard, _ordersTabShown)
        If dashboard IsNot Nothing AndAlso _canViewDashboard Then
            dashboard.SetAccessState(SilaWorkspaceDashboardAccessState.Allowed, Nothing)
        End If
    End Sub

    Private Function IndicatorsViewReady() As Boolean
        Return _canViewDashboard AndAlso dashboard IsNot Nothing AndAlso dashboard.IsViewCreated
    End Function

    Private Sub Shell_IndicatorsActivated(firstTime As Boolean) Handles _shell.IndicatorsActivated
        ' Nothing happens while closing, after disposal, without dashboard permission or without a
        ' dashboard. The view is created before scheduling so the auto-load has a target.
        If _closing OrElse IsDisposed OrElse Disposing OrElse Not _canViewDashboard OrElse dashboard Is Nothing Then Return
        dashboard.EnsureView()

        ScheduleIdleAutoLoad()
    End Sub

    Private Sub Shell_MyWorkActivated(firstTime As Boolean) Handles _shell.MyWorkActivated
        If _closing OrElse IsDisposed OrElse Disposing Then Return
        ' Moving to My Work cancels any queued idle analytics load, since that load may only
        ' continue while the indicators view is visible.
        CancelIdleAutoLoad()
        RefreshMyWorkIfStale()
    End Sub

    Private Function CreateAuthorizedDashboardContext(documentType As Integer, pageIndex As Integer) As SilaWorkspaceDashboardContext
        ' Contexts cannot be built before the dashboard exists, so callers must check for it
        ' first.
        If dashboard Is Nothing Then Throw New InvalidOperationException("لم تجهز لوحة التحليلات بعد.")
        Dim context = dashboard.CreateContext(documentType, pageIndex)
        context.CanViewAmounts = CanViewAmounts
        If ModuleDefinition IsNot Nothing AndAlso ModuleDefinition.Authorization IsNot Nothing Then
            Dim authorization = ModuleDefinition.Authorization
            context.DataScope = authorization.Scope
            ' Invoice margin is shown only in Sales dashboard mode, with amounts visible, and when
            ' BarMojmalDakhl is allowed. The authorization here is read without calling Refresh.
            context.CanViewInvoiceMargin = InvoiceProfile.DashboardMode = VelratoWorkspaceDashboardMode.Sales AndAlso
                                           CanViewAmounts AndAlso authorization.IsCommandAllowed("BarMojmalDakhl", True)
        End If
        Return context
    End Function

    Private Sub BeginLoading()
        ' _pendingLoads counts overlapping loads. For example, two starts give 2, and one finish
        ' leaves 1 with the loading indicator still on.
        _pendingLoads += 1
        If dashboard IsNot Nothing Then dashboard.SetLoading(True)
    End Sub

    Private Sub EndLoading()
        ' The count is clamped at 0, so an unmatched EndLoading cannot make it negative. The
        ' dashboard is not touched once the form is being disposed.
        _pendingLoads = Math.Max(0, _pendingLoads - 1)
        If IsDisposed OrElse Disposing OrElse dashboard Is Nothing Then Return
        dashboard.SetLoading(_pendingLoads > 0)
    End Sub

    Private Sub ShowLoadError(ex As Exception)
        ' Cancellations are expected and are not reported. Other errors show the module caption
        ' and the exception message.
        If IsDisposed OrElse Disposing OrElse TypeOf ex Is OperationCanceledException OrElse dashboard Is Nothing Then Return
        dashboard.ShowError("تعذر تحميل بيانات " & InvoiceProfile.ModuleCaption & ": " & ex.Message)
    End Sub

    Private Function GetCatalogDocumentCommand(documentType As Integer) As VelratoWorkspaceCommandDefinition
        If ModuleDefinition Is Nothing OrElse ModuleDefinition.Groups Is Nothing Then Return Nothing

        Dim expectedItemName = GetSourceItemName(documentType)
        ' Returns the first command, across all non-null groups, whose document type matches and
        ' whose source item name equals the name mapped for that type, ignoring case.
        Return ModuleDefinition.Groups _
            .Where(Function(group) group IsNot Nothing AndAlso group.Commands IsNot Nothing) _
            .SelectMany(Function(group) group.Commands) _
            .FirstOrDefault(Function(command) command IsNot Nothing _
                                               AndAlso command.DocumentInfo IsNot Nothing _
                                               AndAlso command.DocumentInfo.DocumentType = documentType _
                                               AndAlso command.SourceItem IsNot Nothing _
                                               AndAlso String.Equals(command.SourceItem.Name, expectedItemName, StringComparison.OrdinalIgnoreCase))
    End Function

    Private Function GetWorkspaceCommand(documentType As Integer) As SilaWorkspaceRibbonCommand
        ' Explicit ribbon commands take precedence. Only when none matches is a command built from
        ' the catalog definition.
        If WorkspaceRibbonCommands IsNot Nothing Then
            Dim command = WorkspaceRibbonCommands.FirstOrDefault(Function(candidate) candidate IsNot Nothing AndAlso candidate.DocumentType = documentType)
            If command IsNot Nothing Then Return command
        End If

        Dim definition = GetCatalogDocumentCommand(documentType)
        If definition Is Nothing Then Return Nothing
        ' The synthesized command takes its visibility from the definition's Allowed flag and
        ' allows multiple windows only when the document info says so.
        Return New SilaWorkspaceRibbonCommand() With {
            .SourceBarItemName = If(definition.SourceItem Is Nothing, String.Empty, definition.SourceItem.Name),
            .DocumentType = documentType,
            .Caption = definition.Caption,
            .SvgImage = definition.SvgImage,
            .RasterImage = definition.RasterImage,
            .Enabled = definition.Enabled,
            .Visible = definition.Allowed,
            .AllowMultiple = definition.DocumentInfo IsNot Nothing AndAlso definition.DocumentInfo.AllowMultiple
        }
    End Function

    Private Shared Function GetSourceItemName(documentType As Integer) As String
        ' Types without a mapping return an empty name.
        Select Case documentType
            Case 1 : Return "BarFatoraPay"            'فاتورة بيع
            Case 2 : Return "BarFatoraShra"           'فاتورة شراء
            Case 3 : Return "BarFatoraReturnPay"     'مردود مبيعات
            Case 4 : Return "BarFatoraReturnShra"    'مردود مشتريات
            Case 5 : Return "BarFatoraTempPay"        'فاتورة مبيعات مؤقتة
            Case 6 : Return "BarFatoraFirst"        'رصيد أول مدة
            Case 10 : Return "BarFatoraStore" 'فاتورة استلام بضاعة
            Case 13 : Return "BarFatoraTempShra"      'فاتورة استلام بضاعة مؤقتة
            Case 14 : Return "BarFatoraEntaj"      'عملية تصنيع
            Case 15 : Return "BarFatoraSarf"               ' صرف مخزني
            Case 16 : Return "BarFatoraEstelam"              ' استلام مخزني
            Case 17 : Return "BarFatoraGarmetraPayNo"      'أمر بيع
            Case 18 : Return "BarFatoraGarmetraShraNo"          'أمر شراء
            Case Else : Return String.Empty
        End Select
    End Function

    Private Function GetDocumentCaption(documentType As Integer) As String
        Dim caption As String = Nothing
        ' A configured caption that is blank counts as missing and falls through to the profile's
        ' fallback name.
        If _documentCaptions.TryGetValue(documentType, caption) AndAlso Not String.IsNullOrWhiteSpace(caption) Then
            Return caption
        End If
        Return GetFallbackDocumentName(documentType)
    End Function

    Private Function GetFallbackDocumentName(documentType As Integer) As String
        Return InvoiceProfile.GetFallbackDocumentName(documentType)
    End Function

    Private Function GetFirstVisiblePage() As RibbonPage
        If ribbonSalesCommands IsNot Nothing Then
            ' When the ribbon exists, pages are checked in ribbon order; it returns Nothing if
            ' none is visible.
            For Each page As RibbonPage In ribbonSalesCommands.Pages
                If page.Visible Then Return page
            Next
            Return Nothing
        End If

        ' Otherwise the four document pages are checked, followed by pageSalesMore.
        Return GetDocumentPages().Concat(New RibbonPage() {pageSalesMore}) _
            .FirstOrDefault(Function(page) page.Visible)
    End Function

    Private Function GetDocumentPage(documentType As Integer) As RibbonPage
        ' Reverse lookup. When no page maps to the type, FirstOrDefault returns a default pair
        ' whose Key is Nothing.
        Return _pageDocumentTypes.
            FirstOrDefault(Function(pair) pair.Value = documentType).Key
    End Function

    Private Function GetDocumentGroup(documentType As Integer) As RibbonPageGroup
        Dim page = GetDocumentPage(documentType)
        Dim pages = GetDocumentPages()
        Dim groups = GetDocumentGroups()
        ' Pages and groups are matched by position, so GetDocumentPages and GetDocumentGroups must
        ' list their items in the same order. A page outside the array yields Nothing.
        For index As Integer = 0 To pages.Length - 1
            If pages(index) Is page Then Return groups(index)
        Next
        Return Nothing
    End Function

    Private Function GetDocumentType(page As RibbonPage) As Integer
        Dim documentType As Integer = 0
        ' A null or unmapped page returns 0, which the rest of the form treats as having no active
        ' document type.
        If page IsNot Nothing AndAlso _pageDocumentTypes.TryGetValue(page, documentType) Then
            Return documentType
        End If
        Return 0
    End Function

    Private Function GetDocumentPages() As RibbonPage()
        ' The order here defines the index pairing with GetDocumentGroups and
        ' GetDocumentReportGroups.
        Return New RibbonPage() {
            pageSalesInvoices,
            pageSalesReturns,
            pageSalesTemporary,
            pageSalesOrders
        }
    End Function

    Private Function GetDocumentGroups() As RibbonPageGroup()
        ' The position of each group must match its page in GetDocumentPages.
        Return New RibbonPageGroup() {
            groupSalesInvoices,
            groupSalesReturns,
            groupSalesTemporary,
            groupSalesOrders
        }
    End Function

    Private Function GetDocumentReportGroups() As RibbonPageGroup()
        ' Listed in the same order as the document pages and groups.
        Return New RibbonPageGroup() {
            groupSalesInvoicesReport,
            groupSalesReturnsReport,
            groupSalesTemporaryReport,
            groupSalesOrdersReport
        }
    End Function

    Private Shared Function ToInteger(row As DataRow, columnName As String) As Integer
        ' A missing column or DBNull gives 0. Other values are converted with the invariant
        ' culture, and a non-numeric value throws.
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then Return 0
        Return Convert.ToInt32(row(columnName), System.Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ToLong(row As DataRow, columnName As String) As Long
        ' Same rules as ToInteger, widened to 64 bits for record IDs.
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then Return 0
        Return Convert.ToInt64(row(columnName), System.Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Shared Sub CancelAndDispose(ByRef source As Threading.CancellationTokenSource)
        ' The caller's field is cleared before cancelling, so repeated or re-entrant calls find
        ' Nothing and return. Disposed sources and exceptions thrown by cancellation callbacks are
        ' swallowed.
        Dim current = source
        source = Nothing
        If current Is Nothing Then Return
        Try : current.Cancel() : Catch ex As ObjectDisposedException : Catch ex As AggregateException : End Try
        Try : current.Dispose() : Catch ex As ObjectDisposedException : End Try
    End Sub

    Private Sub FrmWorkspaceSales_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' The _closing flag makes repeated FormClosing events a no-op. It is set first so that
        ' activation and reference-load paths checking it stop at once.
        If _closing Then Return
        _closing = True
        CancelIdleAutoLoad()
        _autoReveal.Abandon()
        ' Readiness is dropped before cancelling, so idle callbacks that check
        ' CanContinueIdleAutoLoad stop.
        _workspaceReady = False
        _autoLoadEligibility.Reset()
        _deferredLoadCoordinator.Reset()
        _dynamicRibbonManager.Dispose()

        CancelAndDispose(_analyticsCancellation)
        CancelAndDispose(_movementCancellation)
        CancelMyWorkLoad()
        CancelOrdersLoad()
        ' The lifetime source is cancelled after the per-load sources; sources linked to it
        ' through CreateLinkedLoadTokenSource are cancelled along with it.
        CancelAndDispose(_lifetimeCancellation)
        ClearGeneratedSheetButtons()
        ClearGeneratedFallbackButtons()
        ClearGeneratedModuleButtons()
    End Sub

    Private Sub FrmWorkspaceSales_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Close()
    End Sub

    Private Sub FrmWorkspaceSales_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' The look-and-feel default is shared by the whole application, so the handler is removed
        ' on disposal to keep the static event from reaching this form afterwards.
        RemoveHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
    End Sub

    Private WithEvents ordersDashboard As UcWorkspaceModuleDashboard

    Private ReadOnly Property OrdersTabApplies As Boolean
        Get
            ' The orders tab applies only to the Purchases and Sales module keys, compared
            ' case-insensitively.
            Return InvoiceProfile IsNot Nothing AndAlso
                   (String.Equals(InvoiceProfile.ModuleKey, "Purchases", StringComparison.OrdinalIgnoreCase) OrElse
                    String.Equals(InvoiceProfile.ModuleKey, "Sales", StringComparison.OrdinalIgnoreCase))
        End Get
    End Property

    Friend Sub ApplyOrdersTab(enabled As Boolean)
        ' The tab is shown only when requested and applicable. Page order, the shown flag and
        ' shell access are updated together.
        Dim visible = enabled AndAlso OrdersTabApplies
        ApplyWorkflowPageOrder(visible)
        _ordersTabShown = visible
        _shell.ApplyAccess(_canViewDashboard, visible)

        ' The orders provider and its module definition are created once, on first show, and kept
        ' when the tab is later hidden. The key gets a ".Orders" suffix on the parent module key.
        If visible AndAlso _ordersProvider Is Nothing Then
            Dim isPurchases = String.Equals(InvoiceProfile.ModuleKey, "Purchases", StringComparison.OrdinalIgnoreCase)
            _ordersProvider = New SilaOrderWorkflowDashboardProvider(isPurchases)
            _ordersModule = New VelratoWorkspaceModuleDefinition() With {
                .Key = If(ModuleDefinition Is Nothing, InvoiceProfile.ModuleKey, ModuleDefinition.Key) & ".Orders",
                .Caption = If(isPurchases, "أوامر الشراء", "أوامر البيع"),
                .DashboardProviderKey = _ordersProvider.ProviderKey
            }
        End If

        ' Order queues in My Work are refreshed whether the tab was shown or hidden.
        RefreshMyWorkOrderQueues()
    End Sub

End Class
