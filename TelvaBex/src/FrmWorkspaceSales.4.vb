' Builds and reorders the sales workspace's ribbon and orders dashboard, and feeds the My Work
' panel its order queues, quick-new sheet list and notices. The main path is BeginReferenceLoad.
' It loads the allowed sheets, commits a ribbon projection, marks the workspace ready, refreshes
' the quick-new list, starts the My Work load, and then replays any dashboard refresh deferred
' while not ready. Version counters such as _ordersVersion, _myWorkVersion and the ribbon load
' version let late asynchronous results be recognised as stale and dropped. Nearly every entry
' point first checks _closing, IsDisposed and Disposing, so nothing touches a form that is
' shutting down.
Option Strict On
Option Explicit On

Imports System.Globalization
Imports System.Threading
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTab

Partial Public Class FrmWorkspaceSales
    Inherits XtraForm
    Implements ISilaWorkspaceModuleRoot
    Implements ISilaWorkspaceRefreshableModule
    Implements ISilaWorkspaceActivatableModule
    Implements ISilaWorkspaceModuleLifecycle
    Implements ISilaWorkspacePersistentViewModule

    ''' <summary>
    ''' Stored in the Tag of each generated sheet button. The My Work handlers read it back to learn
    ''' a button's document type and sheet, and it is what ExecuteSheetCommand receives.
    ''' </summary>
    Private NotInheritable Class SalesSheetCommand
        Public Property DocumentType() As Integer
        Public Property SheetID() As Integer
        Public Property SheetName() As String
        Public Property AllowMultiple() As Boolean
    End Class

    ''' <summary>
    ''' Pairs a dashboard snapshot with the context it was computed for, so both travel together as
    ''' one object.
    ''' </summary>
    Private NotInheritable Class AutoAnalyticsPayload
        Public Property Snapshot() As VelratoWorkspaceDashboardSnapshot
        Public Property Context() As SilaWorkspaceDashboardContext
    End Class

#Region "Orders workflow"

    ''' <summary>
    ''' Creates the orders dashboard lazily and caches it in ordersDashboard. It returns Nothing
    ''' when the orders provider or module is missing or the form is closing or disposing, so
    ''' callers must allow for Nothing.
    ''' </summary>
    Private Function EnsureOrdersDashboard() As UcWorkspaceModuleDashboard
        If ordersDashboard IsNot Nothing Then Return ordersDashboard

        If _ordersProvider Is Nothing OrElse _ordersModule Is Nothing OrElse _closing OrElse
           IsDisposed OrElse Disposing Then
            Return Nothing
        End If

        Dim board As New UcWorkspaceModuleDashboard With {
            .Dock = DockStyle.Fill,
            .Name = "ordersDashboard",
            .RightToLeft = RightToLeft.Yes,
            .TabIndex = 0
        }
        board.Appearance.BackColor = VelratoWorkspaceThemeHelper.ControlColor
        board.Appearance.Options.UseBackColor = True
        ' The board is placed on pageOrders before InitializeDashboard runs, with the module
        ' caption, primary colour and amount-visibility permission.
        pageOrders.Controls.Add(board)
        board.InitializeDashboard(_ordersModule.Caption, VelratoWorkspaceThemeHelper.PrimaryColor, CanViewAmounts)
        ' ordersDashboard is the field named in the MetricCommandRequested Handles clause, so
        ' assigning it connects that handler to the new board.
        ordersDashboard = board
        Return board
    End Function

    ''' <summary>
    ''' With the workflow enabled, the temporary and orders pages come before invoices and returns;
    ''' otherwise invoices and returns lead. The "More" page is last in both orders.
    ''' </summary>
    Private Sub ApplyWorkflowPageOrder(enabled As Boolean)
        Dim desiredPages As RibbonPage()
        If enabled Then
            desiredPages = New RibbonPage() {
                pageSalesTemporary, pageSalesOrders, pageSalesInvoices, pageSalesReturns, pageSalesMore
            }
        Else
            desiredPages = New RibbonPage() {
                pageSalesInvoices, pageSalesReturns, pageSalesTemporary, pageSalesOrders, pageSalesMore
            }
        End If

        ' Compares the current pages to the desired ones by reference. A different page count
        ' counts as a different order, and a matching order returns early without touching the
        ' ribbon.
        Dim samePageOrder As Boolean = ribbonSalesCommands.Pages.Count = desiredPages.Length
        If samePageOrder Then

            For i As Integer = 0 To desiredPages.Length - 1
                If ribbonSalesCommands.Pages(i) IsNot desiredPages(i) Then
                    samePageOrder = False
                    Exit For
                End If
            Next
        End If
        If samePageOrder Then Return

        Dim previousPage = ribbonSalesCommands.SelectedPage
        ' Records whether the user was on the first visible page. In that case the selection
        ' should follow whichever page becomes first after reordering.
        Dim followingVisiblePage As Boolean = previousPage IsNot Nothing AndAlso previousPage Is GetFirstVisiblePage()
        ' Saves the previous flag value instead of forcing False afterwards, so a caller that had
        ' already set _changingPage keeps it.
        Dim previousChangingPage = _changingPage
        _changingPage = True
        ribbonSalesCommands.Manager.BeginUpdate()
        Try

            ' Removing and re-adding moves each page to the end, so the pages finish in
            ' desiredPages order. For example, [Invoices, Returns, Temporary, Orders, More] with
            ' enabled=True becomes Temporary, Orders, Invoices, Returns, More.
            For Each page In desiredPages
                ribbonSalesCommands.Pages.Remove(page)
                ribbonSalesCommands.Pages.Add(page)
            Next
            VelratoWorkspaceRibbonPageSelectionPolicy.EnsureValidSelection(ribbonSalesCommands)
        Finally
            ' Sits in Finally so the ribbon update is always closed and the flag restored, even if
            ' the selection policy throws.
            ribbonSalesCommands.Manager.EndUpdate()
            _changingPage = previousChangingPage
        End Try
        ' Falls back to the first visible page when the old page was the first one, when there was
        ' none, or when it is now hidden. Otherwise the user's previous page is selected again.
        If followingVisiblePage OrElse previousPage Is Nothing OrElse Not previousPage.Visible Then
            Dim firstVisible = GetFirstVisiblePage()
            If firstVisible IsNot Nothing Then ribbonSalesCommands.SelectedPage = firstVisible
        Else
            ribbonSalesCommands.SelectedPage = previousPage
        End If
    End Sub

    ''' <summary>
    ''' Looks for the host first as the MDI parent and then as the owner. If neither is FrmMain, the
    ''' metric command is silently dropped.
    ''' </summary>
    Private Sub ordersDashboard_MetricCommandRequested(commandName As String) Handles ordersDashboard.MetricCommandRequested
        Dim host = TryCast(MdiParent, FrmMain)
        If host Is Nothing Then host = TryCast(Owner, FrmMain)
        If host IsNot Nothing Then host.ExecuteWorkspaceDetailCommand(commandName, Me)
    End Sub

    ''' <summary>
    ''' Bumping _ordersVersion makes any in-flight orders load holding an older version stale. The
    ''' field is cleared before Cancel so a new load can install its own source, and an
    ''' already-disposed source is ignored.
    ''' </summary>
    Private Sub CancelOrdersLoad()
        _ordersVersion += 1
        Dim currentCancellation = _ordersCancellation
        _ordersCancellation = Nothing
        If currentCancellation IsNot Nothing Then

            Try
                currentCancellation.Cancel()

            Catch e As ObjectDisposedException
            End Try
        End If
    End Sub

#End Region

#Region "My Work"

    ''' <summary>
    ''' Binds Nothing when the orders tab has not been shown. Otherwise it builds a one-column table
    ''' from up to four named metrics, keeping only those that are visible, have a value above zero
    ''' and have a non-blank caption.
    ''' </summary>
    Private Sub RefreshMyWorkOrderQueues()
        If myWork Is Nothing OrElse myWork.IsDisposed OrElse _closing Then Return

        If Not _ordersTabShown Then
            myWork.BindOrderQueues(Nothing)
            Return
        End If

        Dim queues As New DataTable
        queues.Columns.Add("Caption", GetType(String))
        If _ordersSnapshot IsNot Nothing AndAlso _ordersSnapshot.Metrics IsNot Nothing Then

            For Each metricName In {"AwaitingApproval", "AwaitingFulfil", "AwaitingBill", "LateOrders"}
                ' Local copy used inside the FirstOrDefault lambda so it captures this iteration's
                ' name.
                Dim currentMetricName = metricName
                Dim metric = _ordersSnapshot.Metrics.FirstOrDefault(
                    Function(item) item IsNot Nothing AndAlso item.Key = currentMetricName)
                If metric IsNot Nothing AndAlso metric.IsVisible AndAlso metric.Value > 0 Then
                    Dim caption = If(metric.Caption, String.Empty).Trim()
                    If caption.Length > 0 Then
                        ' Adds the fixed prefix only when the caption does not already start with
                        ' it (ordinal check), so it is never doubled.
                        If Not caption.StartsWith("أوامر", StringComparison.Ordinal) Then
                            caption = "أوامر " + caption

                        End If
                        ' Formats the value with N0 in the current culture; for example 1234
                        ' becomes "1,234" under en-US.
                        queues.Rows.Add(caption + ": " + metric.Value.ToString("N0", CultureInfo.CurrentCulture))

                    End If
                End If
            Next
        End If
        ' When no metric qualifies, a single fixed row is bound so the queue list is never empty.
        If queues.Rows.Count = 0 Then
            queues.Rows.Add("افتح لوحة الأوامر")

        End If
        myWork.BindOrderQueues(queues)
    End Sub

    ''' <summary>
    ''' A positive active document type wins; otherwise the quick type last chosen by
    ''' RefreshMyWorkQuickNew is used.
    ''' </summary>
    Private Function MyWorkDocumentType() As Integer
        If _activeDocumentType > 0 Then Return _activeDocumentType
        Return _myWorkQuickDocumentType

    End Function

    ''' <summary>
    ''' Returns an empty caption when there is no profile or the dashboard mode is neither sales nor
    ''' purchases.
    ''' </summary>
    Private Function MyWorkAccountCaption() As String
        If InvoiceProfile Is Nothing Then Return String.Empty
        If InvoiceProfile.DashboardMode = VelratoWorkspaceDashboardMode.Sales Then Return "العميل"
        If InvoiceProfile.DashboardMode = VelratoWorkspaceDashboardMode.Purchases Then Return "المورد"
        Return String.Empty

    End Function

    ''' <summary>
    ''' A My Work result is applied only if its version still matches and both the form and the
    ''' panel are alive.
    ''' </summary>
    Private Function IsMyWorkRequestCurrent(version As Integer) As Boolean
        Return version = _myWorkVersion AndAlso Not _closing AndAlso
               Not IsDisposed AndAlso Not Disposing AndAlso
               myWork IsNot Nothing AndAlso Not myWork.IsDisposed
    End Function

    ''' <summary>
    ''' Clears _myWorkLoading so RefreshMyWorkIfStale can start a new load later. The loading
    ''' indicator is reset only while the panel can still be touched.
    ''' </summary>
    Private Sub CancelMyWorkLoad()
        _myWorkVersion += 1
        _myWorkLoading = False
        CancelAndDispose(_myWorkCancellation)
        If Not _closing AndAlso Not IsDisposed AndAlso Not Disposing AndAlso
           myWork IsNot Nothing AndAlso Not myWork.IsDisposed Then
            myWork.SetLoading(False)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Reloads at most once every 60 seconds, and only when the workspace is ready, no load is
    ''' running, My Work is the visible view and this module is the scheduler's active one. For
    ''' example, a load made 45 seconds ago returns early.
    ''' </summary>
    Private Sub RefreshMyWorkIfStale()
        If Not _workspaceReady OrElse _closing OrElse IsDisposed OrElse Disposing OrElse
           _myWorkLoading OrElse Not _shell.IsMyWorkVisibleView OrElse
           Not SilaWorkspaceActiveLoadScheduler.IsActiveModule(SchedulerModuleKey) Then
            Return
        End If
        If (Date.UtcNow - _myWorkLoadedAtUtc).TotalSeconds < 60R Then Return
        BeginMyWorkLoad()
    End Sub

    ''' <summary>
    ''' Builds a current-week, page 1 context. DataScope is set only when the module definition
    ''' carries authorization and is otherwise left at its default.
    ''' </summary>
    Private Function CreateMyWorkKpiContext(documentType As Integer) As SilaWorkspaceDashboardContext
        Dim week = VelratoWorkspaceDateRangeHelper.CurrentWeek(Nothing)
        Dim context As New SilaWorkspaceDashboardContext With {
            .Mode = InvoiceProfile.DashboardMode,
            .DocumentType = documentType,
            .FromDate = week.FromDate,
            .ToDate = week.ToDate,
            .PeriodKey = week.PeriodKey,
            .PageIndex = 1,
            .CanViewAmounts = CanViewAmounts
        }
        If ModuleDefinition IsNot Nothing AndAlso ModuleDefinition.Authorization IsNot Nothing Then
            context.DataScope = ModuleDefinition.Authorization.Scope
        End If
        Return context
    End Function

    ''' <summary>
    ''' Quick-new is refreshed first because it can change _myWorkQuickDocumentType, which
    ''' MyWorkDocumentType then reads. KPIs reload only when the resulting type differs from the one
    ''' last loaded.
    ''' </summary>
    Private Sub MyWorkDocumentTypeChanged()
        If _closing OrElse IsDisposed OrElse Disposing OrElse Not _workspaceReady Then Return
        RefreshMyWorkQuickNew()
        Dim documentType = MyWorkDocumentType()
        If _canViewDashboard AndAlso documentType > 0 AndAlso
           documentType <> _myWorkKpiDocumentType Then
            BeginMyWorkLoad()
        End If
    End Sub

    Private Sub RefreshMyWorkQuickNew()
        If myWork Is Nothing OrElse myWork.IsDisposed OrElse _closing Then Return
        Dim quickDocumentType = MyWorkDocumentType()
        ' Keeps only enabled buttons that are not set to Never visible and whose Tag is a
        ' SalesSheetCommand, in the order they appear in _generatedSheetButtons.
        Dim commands = _generatedSheetButtons.
            Where(Function(item) item IsNot Nothing AndAlso item.Enabled AndAlso
                                 item.Visibility <> BarItemVisibility.Never).
            Select(Function(item) TryCast(item.Tag, SalesSheetCommand)).
            Where(Function(sheetCommand) sheetCommand IsNot Nothing).ToList()
        ' With no usable type, the first command's type is used. For example, if commands hold
        ' types 7 and 9 and the active type is 0, the quick type becomes 7.
        If quickDocumentType <= 0 AndAlso commands.Count > 0 Then
            quickDocumentType = commands(0).DocumentType
        End If
        _myWorkQuickDocumentType = quickDocumentType
        Dim table As New DataTable
        table.Columns.Add("SheetID", GetType(Long))
        table.Columns.Add("DocumentType", GetType(Integer))
        table.Columns.Add("Caption", GetType(String))
        ' Rows are ordered by SheetID, which is widened to Long to match the SheetID column.
        For Each sheetCommand In commands.
            Where(Function(candidate) candidate.DocumentType = quickDocumentType).
            OrderBy(Function(candidate) candidate.SheetID)
            table.Rows.Add(CLng(sheetCommand.SheetID), sheetCommand.DocumentType,
                           "جديد في دفتر " + If(sheetCommand.SheetName, String.Empty).Trim())
        Next
        myWork.BindQuickNew(table)
    End Sub

    ''' <summary>
    ''' Clears KPIs, documents and quick-new so the panel shows only the notice that no books are
    ''' allowed.
    ''' </summary>
    Private Sub ShowMyWorkWithoutBooks()
        If myWork Is Nothing OrElse myWork.IsDisposed Then Return
        myWork.HideKpis()
        myWork.BindDocuments(Nothing)
        myWork.BindQuickNew(Nothing)
        myWork.ShowNotice("لا توجد دفاتر أو عمليات " + InvoiceProfile.ModuleCaption + " مسموحة لهذا المستخدم.", False)
    End Sub

    Private Sub ShowMyWorkReferenceError(ex As Exception)
        ' A cancelled load is not reported as an error.
        If myWork Is Nothing OrElse myWork.IsDisposed OrElse TypeOf ex Is OperationCanceledException Then Return
        myWork.ShowNotice("تعذر تحميل دفاتر " + InvoiceProfile.ModuleCaption + ". " +
                          VelratoFailureDiagnostics.CustomerMessage(ex.Message, "أعد المحاولة."), True)
    End Sub

    ''' <summary>
    ''' Before the workspace is ready, a reload restarts the reference load only when the gate
    ''' reports it needs a restart; otherwise the request is ignored. Once ready, it reloads My
    ''' Work.
    ''' </summary>
    Private Sub myWork_ReloadRequested() Handles myWork.ReloadRequested
        If _closing OrElse IsDisposed OrElse Disposing Then Return
        If Not _workspaceReady Then
            If _referenceLoadGate.NeedsRestart Then
                myWork.ClearNotice()
                BeginReferenceLoad()
                Return
            End If
            Return
        End If

        BeginMyWorkLoad()
    End Sub

    Private Sub myWork_DocumentOpenRequested(documentType As Integer, documentId As Long,
                                             sheetId As Long) Handles myWork.DocumentOpenRequested
        ' sheetId is range-checked before CInt so the conversion cannot overflow. The document
        ' type must also belong to this module.
        If _closing OrElse IsDisposed OrElse Disposing OrElse
           sheetId <= 0 OrElse sheetId > Integer.MaxValue OrElse
           Not VelratoWorkspaceDocumentModuleOwnershipPolicy.OwnsDocumentType(InvoiceProfile, documentType) Then Return
        Dim selectedSheetId = CInt(sheetId)
        Dim sheet = _generatedSheetButtons.Select(
            Function(item) TryCast(item.Tag, SalesSheetCommand)).FirstOrDefault(
            Function(candidate) candidate IsNot Nothing AndAlso
                                 candidate.DocumentType = documentType AndAlso
                                 candidate.SheetID = selectedSheetId)
        ' When no generated button matches, an empty sheet name is passed on.
        OpenExistingDocument(documentType, selectedSheetId, documentId,
                             If(sheet Is Nothing, String.Empty, sheet.SheetName))
    End Sub

    Private Sub myWork_QuickNewRequested(sheetId As Long, documentType As Integer) Handles myWork.QuickNewRequested
        If _closing OrElse IsDisposed OrElse Disposing Then Return
        ' Built with the invariant culture, so document type 3 and sheet 12 always give
        ' "barWorkspaceInvoiceSheet3_12". This must match the keys of the generated buttons.
        Dim itemKey = "barWorkspaceInvoiceSheet" + documentType.ToString(CultureInfo.InvariantCulture) + "_" +
                      sheetId.ToString(CultureInfo.InvariantCulture)
        Dim item = SilaWorkspaceDynamicRibbonManager.FindGeneratedItemByKey(_generatedSheetButtons,
                                                                            itemKey)
        If item IsNot Nothing AndAlso item.Enabled AndAlso item.Visibility <> BarItemVisibility.Never Then
            ExecuteSheetCommand(TryCast(item.Tag, SalesSheetCommand))
        End If
    End Sub

    Private Sub myWork_OrdersViewRequested() Handles myWork.OrdersViewRequested
        If _closing OrElse IsDisposed OrElse Disposing Then Return
        _shell.SelectOrders()
    End Sub

    ''' <summary>
    ''' Both the eligibility policy and the continuation check must allow it.
    ''' </summary>
    Private Function CanStartIdleAutoLoad() As Boolean
        Return _autoLoadEligibility.CanStartAutomaticLoad() AndAlso CanContinueIdleAutoLoad()
    End Function

    ''' <summary>
    ''' The key comes from the authorized context for the active document type at page 1, so it
    ''' tracks type and scope.
    ''' </summary>
    Private Function BuildIdleAutoLoadCacheKey() As String
        Dim context = CreateAuthorizedDashboardContext(_activeDocumentType, 1)
        Return SilaWorkspaceAnalyticsSnapshotCache.BuildKey(SchedulerModuleKey, "idle-auto", context)
    End Function

    Private Sub RecordIdleAutoLoadStarting()
        _autoLoadEligibility.RecordAutomaticLoadStarting()
    End Sub

    ''' <summary>
    ''' The gate's TryBegin stops overlapping loads. The scope identity and load version are
    ''' captured before the await so the result can be checked for staleness afterwards. Being Async
    ''' Sub, all failures are handled inside.
    ''' </summary>
    Private Async Sub BeginReferenceLoad()
        If _closing OrElse IsDisposed OrElse Disposing OrElse Not _referenceLoadGate.TryBegin() Then Return
        Dim scopeIdentity = VelratoWorkspaceAuthorizationService.CurrentScopeIdentity()
        Dim loadVersion = _dynamicRibbonManager.BeginLoad(scopeIdentity)
        Try
            Dim sheets = Await VelratoWorkspaceReferenceCache.LoadAllowedSheetsAsync(InvoiceProfile.DocumentTypes,
                                                                                   _lifetimeCancellation.Token)
            ' A result is stale if the form is closing, lifetime is cancelled, a newer load began,
            ' or the user's scope changed during the await; stale results are retried rather than
            ' applied.
            If _closing OrElse IsDisposed OrElse Disposing OrElse
               _lifetimeCancellation.IsCancellationRequested OrElse
               Not _dynamicRibbonManager.IsCurrent(loadVersion) OrElse
               Not String.Equals(scopeIdentity, VelratoWorkspaceAuthorizationService.CurrentScopeIdentity(),
                                 StringComparison.Ordinal) Then
                RetryStaleReferenceLoad()
                Return
            End If

            Dim projection = CreateDocumentRibbonProjection(sheets, loadVersion, scopeIdentity)
            ' The projection is applied only if CommitProjection confirms this version is still
            ' current.
            If Not _dynamicRibbonManager.CommitProjection(loadVersion, projection,
                                                          Sub() ApplyDocumentRibbonProjection(projection)) Then
                RetryStaleReferenceLoad()
                Return
            End If

            Dim host = TryCast(Owner, FrmMain)
            If host IsNot Nothing Then host.RefreshWorkspaceShortcutMenuCandidates(Me)
            ApplyRibbonLayout()
            _dynamicRibbonManager.CompleteLoad(loadVersion)
            ' No visible page means no allowed sheets. The gate is marked completed, so a reload
            ' request will not restart it.
            If GetFirstVisiblePage() Is Nothing Then
                dashboard.ShowError("لا توجد دفاتر أو عمليات " + InvoiceProfile.ModuleCaption + " مسموحة لهذا المستخدم.")
                ShowMyWorkWithoutBooks()
                _referenceLoadGate.MarkCompleted()
                Return
            End If

            _changingPage = True
            VelratoWorkspaceRibbonPageSelectionPolicy.EnsureValidSelection(ribbonSalesCommands)
            _changingPage = False
            ActivateSelectedPage()
            ' The ready flag and gate completion come before the My Work refreshes, which rely on
            ' the final ribbon buttons.
            _workspaceReady = True
            _referenceLoadGate.MarkCompleted()
            RefreshMyWorkQuickNew()
            BeginMyWorkLoad()

            Dim pendingRange As VelratoWorkspaceDateRangeSelection = Nothing
            Dim resetPage As Boolean
            ' Dashboard requests deferred while not ready are taken once here. The pending range
            ' and page reset are applied before any refresh.
            Dim refreshNeeded = _deferredLoadCoordinator.MarkReadyAndConsume(pendingRange, resetPage)
            If dashboard IsNot Nothing Then
                If pendingRange IsNot Nothing Then
                    dashboard.ApplyCommittedDateRangeSelection(pendingRange)
                End If
                If resetPage Then
                    dashboard.ResetPage()
                End If
            End If
            If refreshNeeded AndAlso _canViewDashboard Then
                ' Refresh failures other than cancellation are shown on the dashboard and are not
                ' treated as reference-load failures.
                Try
                    Await RefreshDashboardAsync()
                Catch refreshEx As Exception When Not TypeOf refreshEx Is OperationCanceledException
                    dashboard?.ShowError(refreshEx.Message)
                End Try
            End If
        Catch ex As OperationCanceledException
            RetryStaleReferenceLoad()
        Catch ex As Exception
            ' A failure from a superseded load is retried instead of being reported.
            If Not _dynamicRibbonManager.IsCurrent(loadVersion) Then
                RetryStaleReferenceLoad()
                Return
            End If
            _dynamicRibbonManager.FailLoad(loadVersion, ex.Message)
            _referenceLoadGate.MarkFailed()
            ' Errors are shown only while the lifetime token is live and the form is not
            ' disposing.
            If _lifetimeCancellation IsNot Nothing AndAlso Not _lifetimeCancellation.IsCancellationRequested AndAlso
               Not IsDisposed AndAlso Not Disposing Then
                ShowLoadError(ex)
                ShowMyWorkReferenceError(ex)
            End If
        End Try
    End Sub

End Class
