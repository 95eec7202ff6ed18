' Hosts the inventory workspace: a ribbon built from the module catalog and from per-sheet
' reference data, beside a shell with My work, Orders and Indicators views. Load applies
' authorization, builds catalog buttons and starts BeginReferenceLoad, which fetches sheets,
' document-type names and stores in parallel, rebuilds sheet buttons, marks the workspace ready,
' then starts My work and any dashboard request queued before readiness. Indicator data flows
' through PrepareSnapshotAsync and PrepareMovementAsync, where version counters, cancellation
' sources linked to a lifetime token and a date-selection check drop stale results. FormClosing
' cancels every load and removes generated sheet buttons.
Imports System.Globalization
Imports System.Threading
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors

''' <summary>
''' The implemented interfaces let the hosting shell activate and deactivate the module, refresh it,
''' cancel its pending loads and ask whether it may be evicted; each is answered by a handler
''' further down.
''' </summary>
Public Class FrmWorkspaceInventory
    Inherits XtraForm
    Implements ISilaWorkspaceModuleRoot, ISilaWorkspaceRefreshableModule, ISilaWorkspaceActivatableModule,
               ISilaWorkspaceModuleLifecycle, ISilaWorkspacePersistentViewModule

#Region "Fields"

    ''' <summary>
    ''' Created once, in ApplyOrdersTab, the first time the orders tab is enabled;
    ''' EnsureOrdersDashboard and LoadOrdersDashboardAsync return early while it is Nothing, so no
    ''' orders view exists before that.
    ''' </summary>
    Private _ordersProvider As SilaOrderWorkflowDashboardProvider
    Private _ordersModule As VelratoWorkspaceModuleDefinition
    Private _ordersLoaded As Boolean
    ''' <summary>
    ''' Incremented by each orders load and by CancelOrdersLoad; a finishing load binds its snapshot
    ''' only if its captured version still equals this field, so the most recent request always
    ''' wins.
    ''' </summary>
    Private _ordersVersion As Integer
    Private _ordersCancellation As CancellationTokenSource
    Private _ordersTabShown As Boolean
    ''' <summary>
    ''' Last orders snapshot bound to the orders view; RefreshMyWorkOrderQueues reads its
    ''' FulfilQueue metric to fill the My work order queue list.
    ''' </summary>
    Private _ordersSnapshot As SilaWorkspaceModuleDashboardSnapshot
    Private WithEvents ordersDashboard As UcWorkspaceModuleDashboard
    Private _myWorkLoads As SilaWorkspaceMyWorkLoadCoordinator

    ''' <summary>
    ''' Owns the view tabs attached in the constructor and raises IndicatorsActivated,
    ''' MyWorkActivated and OrdersActivated, each handled below to start the matching lazy creation
    ''' or load.
    ''' </summary>
    Private WithEvents _shell As New VelratoWorkspaceModuleShell()
    Private WithEvents dashboard As UcWorkspaceInventoryDashboard

    Public Property ModuleDefinition As VelratoWorkspaceModuleDefinition Implements ISilaWorkspaceModuleRoot.ModuleDefinition
    Public Property WorkspaceRibbonCommands As List(Of SilaWorkspaceRibbonCommand)
    Public Property CanViewAmounts As Boolean = True

    Public Event DocumentRequested(ownerForm As Form, documentType As Integer, formTitle As String, selectedRecordID As Long, selectedSheetID As Integer)
    Public Event CommandRequested(ownerForm As Form, command As VelratoWorkspaceCommandDefinition)
    Public Event ReportRequested(ownerForm As Form, documentType As Integer)

    ''' <summary>
    ''' Catalog command buttons created by AddCatalogButton; their Tag holds the command definition
    ''' and their position in this list gives their generated name.
    ''' </summary>
    Private ReadOnly _generatedItems As New List(Of BarButtonItem)()
    ''' <summary>
    ''' Per-sheet buttons keyed "barInventorySheet" plus the SheetID; BuildDocumentButtons reuses
    ''' them across reference loads and RemoveStaleItems drops keys that no longer appear.
    ''' </summary>
    Private ReadOnly _generatedSheetItems As New List(Of BarButtonItem)()
    Private ReadOnly _generatedGroups As New List(Of RibbonPageGroup)()
    ''' <summary>
    ''' Document type to display name, filled by CacheDocumentNames; used for page captions and as
    ''' the caption fallback when a sheet button has no name.
    ''' </summary>
    Private ReadOnly _documentCaptions As New Dictionary(Of Integer, String)()
    ''' <summary>
    ''' Parent of every reference, My work and indicator load token; it is cancelled and disposed
    ''' only in FormClosing, so closing the form stops all linked work at once.
    ''' </summary>
    Private _lifetimeCancellation As New CancellationTokenSource()
    Private _snapshotCancellation As CancellationTokenSource
    Private _movementCancellation As CancellationTokenSource
    ''' <summary>
    ''' Holds the latest dashboard request made before reference data finished loading;
    ''' BeginReferenceLoad consumes it with MarkReadyAndConsume and replays it.
    ''' </summary>
    Private ReadOnly _deferredLoadCoordinator As New VelratoWorkspaceDeferredLoadCoordinator()
    ''' <summary>
    ''' Tracks whether a reference load has started, completed, failed or gone stale, so
    ''' BeginReferenceLoad runs only when TryBegin admits it and restarts happen through
    ''' NeedsRestart or MarkStale.
    ''' </summary>
    Private ReadOnly _referenceLoadGate As New VelratoWorkspaceReferenceLoadGate()
    Private ReadOnly _dynamicRibbonManager As New SilaWorkspaceDynamicRibbonManager()
    Private _closing As Boolean
    Private ReadOnly _autoLoadEligibility As New SilaWorkspaceAutoLoadEligibility()
    ''' <summary>
    ''' Two-stage idle sequence: the analytics stage prepares the snapshot, the movement stage
    ''' prepares page 1, and CommitReveal applies both together only when CanCommitAutoReveal still
    ''' accepts the payload.
    ''' </summary>
    Private ReadOnly _autoReveal As New SilaWorkspaceAutoRevealSequence(Of AutoSnapshotPayload, VelratoWorkspaceMovementPage) With {
        .PrepareAnalyticsAsync = AddressOf PrepareAutoSnapshotAsync,
        .PrepareMovementAsync = AddressOf PrepareAutoMovementAsync,
        .CanCommit = AddressOf CanCommitAutoReveal,
        .CommitReveal = AddressOf CommitAutoReveal
    }
    Private _cachedStores As DataTable
    ''' <summary>
    ''' Long counter changed only through Interlocked; RefreshAllAsync and dashboard_ReloadRequested
    ''' capture a new value, and LifecycleCancelPendingLoads bumps it so IsRefreshCurrent fails and
    ''' the movement step after a snapshot is skipped.
    ''' </summary>
    Private _refreshVersion As Long
    Private _snapshotVersion As Integer
    Private _movementVersion As Integer
    ''' <summary>
    ''' Number of snapshot and movement loads in flight; the dashboard busy state is turned off only
    ''' when it returns to zero.
    ''' </summary>
    Private _pendingLoads As Integer
    Private _canViewDashboard As Boolean
    Private _authorizationInitialized As Boolean
    ''' <summary>
    ''' CanViewAmounts as set before the first authorization; later authorizations AND against this
    ''' value instead of the already-reduced property, so regained permission can restore amounts.
    ''' </summary>
    Private _configuredCanViewAmounts As Boolean
    ''' <summary>
    ''' Zero until a document page is selected; ribbonInventory_SelectedPageChanged sets 16 for
    ''' pageMaterialReceipt and 15 for pageMaterialIssue, and the value is copied into every
    ''' indicator context.
    ''' </summary>
    Private _activeDocumentType As Integer
    ''' <summary>
    ''' Raised around the programmatic initial page selection in Load so
    ''' ribbonInventory_SelectedPageChanged ignores it.
    ''' </summary>
    Private _changingPage As Boolean
    ''' <summary>
    ''' Becomes True only after a reference load commits, and False again on closing; My work
    ''' loading and its reload handling wait on it.
    ''' </summary>
    Private _workspaceReady As Boolean
    ''' <summary>
    ''' Types accepted by OpenExistingDocument and whose names are fetched; SheetMovementTypes is
    ''' the subset that gets per-sheet ribbon buttons and My work rows.
    ''' </summary>
    Private Shared ReadOnly MovementTypes() As Integer = {15, 16, 7, 24}
    Private Shared ReadOnly SheetMovementTypes() As Integer = {15, 16}

    Private ReadOnly Property SchedulerModuleKey As String
        Get
            ' The key identifies this module to the active-load scheduler, the idle auto-load
            ' coordinator and the analytics cache, so it must be the same on every call; without a
            ' usable ModuleDefinition.Key the type's full name is used instead.
            If ModuleDefinition IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(ModuleDefinition.Key) Then
                Return ModuleDefinition.Key
            End If
            Return Me.GetType().FullName
        End Get
    End Property

#End Region

#Region "Orders and My work"

    ''' <summary>
    ''' Records the tab state and reapplies shell access with the current dashboard permission; the
    ''' provider and the derived module (key such as "Inventory.Orders" when no definition is set)
    ''' are created only once, and disabling the tab later keeps them.
    ''' </summary>
    Friend Sub ApplyOrdersTab(enabled As Boolean)

        Dim visible As Boolean = enabled
        _ordersTabShown = visible
        _shell.ApplyAccess(_canViewDashboard, visible)
        If visible AndAlso _ordersProvider Is Nothing Then
            _ordersProvider = New SilaOrderWorkflowDashboardProvider(SilaOrderWorkflowDashboardMode.Inventory)
            _ordersModule = New VelratoWorkspaceModuleDefinition() With {
                .Key = If(ModuleDefinition Is Nothing, "Inventory", ModuleDefinition.Key) & ".Orders",
                .Caption = "أوامر الانتظار",
                .DashboardProviderKey = _ordersProvider.ProviderKey
            }
        End If
        ' Keeps My work in step with the tab: a hidden tab clears the order queues, a shown one
        ' rebuilds them from the last snapshot.
        RefreshMyWorkOrderQueues()

    End Sub

    ''' <summary>
    ''' Lazily creates the orders view on pageOrders and returns the existing one afterwards;
    ''' returns Nothing while the provider or module is missing or the form is closing, which
    ''' callers treat as "do not load".
    ''' </summary>
    Private Function EnsureOrdersDashboard() As UcWorkspaceModuleDashboard

        If ordersDashboard IsNot Nothing Then Return ordersDashboard
        If _ordersProvider Is Nothing OrElse _ordersModule Is Nothing OrElse _closing OrElse IsDisposed OrElse Disposing Then Return Nothing

        Dim view As New UcWorkspaceModuleDashboard() With {
            .Dock = DockStyle.Fill,
            .Name = "ordersDashboard",
            .RightToLeft = RightToLeft.Yes,
            .TabIndex = 0
        }
        view.Appearance.BackColor = VelratoWorkspaceThemeHelper.ControlColor
        view.Appearance.Options.UseBackColor = True
        pageOrders.Controls.Add(view)
        ' Initialized after being added to the page so it starts with the current CanViewAmounts;
        ' a later change to that property does not reach an already created orders view.
        view.InitializeDashboard(_ordersModule.Caption, VelratoWorkspaceThemeHelper.PrimaryColor, CanViewAmounts)
        ordersDashboard = view
        Return view

    End Function

    Private Sub ordersDashboard_MetricCommandRequested(commandName As String) Handles ordersDashboard.MetricCommandRequested

        ' Metric commands are delegated to FrmMain, looked up first as Owner and then as
        ' MdiParent; if neither is a FrmMain the command is dropped.
        Dim owner As FrmMain = TryCast(Me.Owner, FrmMain)
        If owner Is Nothing Then owner = TryCast(Me.MdiParent, FrmMain)
        If owner IsNot Nothing Then owner.ExecuteWorkspaceDetailCommand(commandName, Me)

    End Sub

    ''' <summary>
    ''' The version is bumped before cancelling so a load that finishes despite the token still
    ''' fails its version check; the field is cleared first so later code never cancels the same
    ''' source twice, and an already disposed source is ignored.
    ''' </summary>
    Private Sub CancelOrdersLoad()

        _ordersVersion += 1
        Dim source As CancellationTokenSource = _ordersCancellation
        _ordersCancellation = Nothing
        If source IsNot Nothing Then
            Try
                source.Cancel()
            Catch ex As ObjectDisposedException
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Builds a one-column table for My work: a row is added only for a visible FulfilQueue metric
    ''' with a value above zero and a non-blank caption, formatted with N0 in the current culture
    ''' (1234 shows as "1,234" under en-US); otherwise a single fallback row is bound so the list is
    ''' never empty.
    ''' </summary>
    Private Sub RefreshMyWorkOrderQueues()

        If myWork Is Nothing OrElse myWork.IsDisposed OrElse _closing Then Return
        If Not _ordersTabShown Then
            myWork.BindOrderQueues(Nothing)
            Return
        End If
        Dim table As New DataTable()
        table.Columns.Add("Caption", GetType(String))
        If _ordersSnapshot IsNot Nothing AndAlso _ordersSnapshot.Metrics IsNot Nothing Then
            Dim metric As VelratoWorkspaceMetric = _ordersSnapshot.Metrics.FirstOrDefault(Function(candidate) candidate IsNot Nothing AndAlso String.Equals(candidate.Key, "FulfilQueue", StringComparison.OrdinalIgnoreCase))
            If metric IsNot Nothing AndAlso metric.IsVisible AndAlso metric.Value > 0 Then
                Dim caption As String = If(metric.Caption, String.Empty).Trim()
                If caption.Length > 0 Then table.Rows.Add("أوامر " & caption & ": " & metric.Value.ToString("N0", CultureInfo.CurrentCulture))
            End If
        End If
        If table.Rows.Count = 0 Then table.Rows.Add("افتح لوحة الأوامر")
        myWork.BindOrderQueues(table)

    End Sub

    ''' <summary>
    ''' Created on first use around myWork and kept for the form's lifetime, so IsLoading and
    ''' IsStale refer to one coordinator.
    ''' </summary>
    Private ReadOnly Property MyWorkLoads As SilaWorkspaceMyWorkLoadCoordinator
        Get
            If _myWorkLoads Is Nothing Then _myWorkLoads = New SilaWorkspaceMyWorkLoadCoordinator(myWork)
            Return _myWorkLoads
        End Get
    End Property

    Private Sub CancelMyWorkLoad()

        If _myWorkLoads IsNot Nothing Then _myWorkLoads.Cancel()

    End Sub

    ''' <summary>
    ''' Starts a My work load only when every condition holds: workspace ready, form open, My work
    ''' tab visible, no load running, data marked stale, and this module is the scheduler's active
    ''' one.
    ''' </summary>
    Private Sub RefreshMyWorkIfStale()

        If _workspaceReady AndAlso Not _closing AndAlso Not IsDisposed AndAlso Not Disposing AndAlso
           _shell.IsMyWorkVisibleView AndAlso Not MyWorkLoads.IsLoading AndAlso MyWorkLoads.IsStale AndAlso
           SilaWorkspaceActiveLoadScheduler.IsActiveModule(SchedulerModuleKey) Then BeginMyWorkLoad()

    End Sub

    ''' <summary>
    ''' Lists only sheet buttons that are enabled and not hidden, so My work offers exactly what the
    ''' ribbon allows; sorting by DocumentType descending puts type 16 sheets before 15, then by
    ''' SheetID, and SheetID is widened to Long to fit the column.
    ''' </summary>
    Private Sub RefreshMyWorkQuickNew()

        If myWork Is Nothing OrElse myWork.IsDisposed OrElse _closing Then Return
        Dim table As New DataTable()
        table.Columns.Add("SheetID", GetType(Long))
        table.Columns.Add("DocumentType", GetType(Integer))
        table.Columns.Add("Caption", GetType(String))
        For Each command As InventoryDocumentCommand In _generatedSheetItems.
            Where(Function(item) item IsNot Nothing AndAlso item.Enabled AndAlso item.Visibility <> BarItemVisibility.Never).
            Select(Function(item) TryCast(item.Tag, InventoryDocumentCommand)).
            Where(Function(candidate) candidate IsNot Nothing).
            OrderByDescending(Function(candidate) candidate.DocumentType).
            ThenBy(Function(candidate) candidate.SheetID)
            table.Rows.Add(CLng(command.SheetID), command.DocumentType, "جديد في دفتر " & If(command.SheetName, String.Empty).Trim())
        Next
        myWork.BindQuickNew(table)

    End Sub

    Private Sub ShowMyWorkReferenceError(ex As Exception)

        ' Cancellation is expected during closing or reloads and is not shown; other failures pass
        ' through CustomerMessage with its fallback text.
        If myWork Is Nothing OrElse myWork.IsDisposed OrElse TypeOf ex Is OperationCanceledException Then Return
        myWork.ShowNotice("تعذر تحميل دفاتر إدارة المخزون. " & VelratoFailureDiagnostics.CustomerMessage(ex.Message, "أعد المحاولة."), True)

    End Sub

    ''' <summary>
    ''' Before readiness a reload only restarts the reference load when the gate reports
    ''' NeedsRestart, since a running load will start My work itself; after readiness it reloads My
    ''' work directly.
    ''' </summary>
    Private Sub myWork_ReloadRequested() Handles myWork.ReloadRequested
        If _closing OrElse IsDisposed OrElse Disposing Then Return
        If Not _workspaceReady Then
            If _referenceLoadGate.NeedsRestart Then
                myWork.ClearNotice()
                BeginReferenceLoad()
            End If
            Return
        End If
        BeginMyWorkLoad()
    End Sub

    ''' <summary>
    ''' sheetId arrives as Long but sheet buttons use Integer, so values outside 1..Integer.MaxValue
    ''' are rejected before CInt, as are types outside SheetMovementTypes; the caption comes from
    ''' the matching sheet button and falls back to the cached type name.
    ''' </summary>
    Private Sub myWork_DocumentOpenRequested(documentType As Integer, documentId As Long, sheetId As Long) Handles myWork.DocumentOpenRequested
        If _closing OrElse IsDisposed OrElse Disposing OrElse sheetId <= 0 OrElse sheetId > Integer.MaxValue OrElse Not SheetMovementTypes.Contains(documentType) Then Return
        Dim normalizedSheetId As Integer = CInt(sheetId)
        Dim command As InventoryDocumentCommand = _generatedSheetItems.Select(Function(item) TryCast(item.Tag, InventoryDocumentCommand)).FirstOrDefault(Function(candidate) candidate IsNot Nothing AndAlso candidate.SheetID = normalizedSheetId)
        Dim caption As String = If(command Is Nothing, String.Empty, If(command.SheetName, String.Empty).Trim())
        If caption.Length = 0 AndAlso _documentCaptions.ContainsKey(documentType) Then caption = _documentCaptions(documentType)
        OpenExistingDocument(documentType, normalizedSheetId, documentId, caption)
    End Sub

    ''' <summary>
    ''' Goes through the ribbon button instead of the raw ids so a disabled or hidden sheet cannot
    ''' be opened from My work; ExecuteDocumentCommand then rechecks authorization.
    ''' </summary>
    Private Sub myWork_QuickNewRequested(sheetId As Long, documentType As Integer) Handles myWork.QuickNewRequested
        If _closing OrElse IsDisposed OrElse Disposing Then Return
        Dim item As BarButtonItem = SilaWorkspaceDynamicRibbonManager.FindGeneratedItemByKey(_generatedSheetItems, "barInventorySheet" & sheetId.ToString(CultureInfo.InvariantCulture))
        If item Is Nothing OrElse Not item.Enabled OrElse item.Visibility = BarItemVisibility.Never Then Return
        ExecuteDocumentCommand(TryCast(item.Tag, InventoryDocumentCommand))
    End Sub

    Private Sub myWork_OrdersViewRequested() Handles myWork.OrdersViewRequested
        If _closing OrElse IsDisposed OrElse Disposing Then Return
        _shell.SelectOrders()
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' The shell must be attached to the designer tabs before any access or activation call; the
    ''' global style handler added here is removed in the Disposed handler.
    ''' </summary>
    Public Sub New()

        InitializeComponent()
        _shell.Attach(viewTabs, pageMyWork, pageOrders, pageIndicators)
        AddHandler UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
        ApplyWorkspaceTheme()

    End Sub

    ''' <summary>
    ''' Theme changes arrive from the shared look-and-feel object, so both colors and ribbon layout
    ''' are reapplied for the new skin.
    ''' </summary>
    Private Sub WorkspaceThemeChanged(sender As Object, e As EventArgs)

        ApplyWorkspaceTheme()
        ApplyRibbonLayout()

    End Sub

    ''' <summary>
    ''' The dashboard may not exist yet; EnsureDashboard gives it the same control color when it is
    ''' created.
    ''' </summary>
    Private Sub ApplyWorkspaceTheme()

        Dim firstBand As Color = VelratoWorkspaceThemeHelper.ControlColor
        Appearance.BackColor = firstBand
        Appearance.Options.UseBackColor = True
        BackColor = firstBand
        pnlRibbonHost.Appearance.BackColor = firstBand
        pnlRibbonHost.Appearance.Options.UseBackColor = True
        pnlRibbonHost.BackColor = firstBand
        If dashboard IsNot Nothing Then
            dashboard.Appearance.BackColor = firstBand
            dashboard.Appearance.Options.UseBackColor = True
        End If
        pnlRibbonSeparator.BackColor = VelratoWorkspaceThemeHelper.BorderColor

    End Sub

    ''' <summary>
    ''' Creates the indicators view only when the dashboard is permitted; if reference data already
    ''' arrived, cached stores are bound immediately, otherwise BeginReferenceLoad binds them when
    ''' it finishes.
    ''' </summary>
    Private Function EnsureDashboard() As UcWorkspaceInventoryDashboard

        If dashboard IsNot Nothing Then Return dashboard
        If _closing OrElse IsDisposed OrElse Disposing OrElse Not _canViewDashboard Then Return Nothing

        Dim view As New UcWorkspaceInventoryDashboard() With {
            .Dock = DockStyle.Fill,
            .Name = "dashboard",
            .RightToLeft = RightToLeft.Yes,
            .TabIndex = 0
        }
        view.Appearance.BackColor = VelratoWorkspaceThemeHelper.ControlColor
        view.Appearance.Options.UseBackColor = True
        pageIndicators.Controls.Add(view)
        dashboard = view
        view.InitializeDashboard(CanViewAmounts)
        view.SetAccessState(SilaWorkspaceDashboardAccessState.Allowed, Nothing)
        If _cachedStores IsNot Nothing Then view.BindStores(_cachedStores)
        Return view

    End Function

    ''' <summary>
    ''' Used as the precondition for every indicator load, since CreateAuthorizedInventoryContext
    ''' throws without a dashboard.
    ''' </summary>
    Private Function IndicatorsViewReady() As Boolean

        Return _canViewDashboard AndAlso dashboard IsNot Nothing AndAlso Not dashboard.IsDisposed

    End Function

    ''' <summary>
    ''' Order matters: ModuleDefinition is resolved first because authorization, catalog buttons and
    ''' page icons all read it, and the ribbon must be fully built before the initial page is
    ''' selected and the reference load starts.
    ''' </summary>
    Private Sub FrmWorkspaceInventory_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim owner As FrmMain = TryCast(Me.Owner, FrmMain)
        If ModuleDefinition Is Nothing AndAlso owner IsNot Nothing Then
            ModuleDefinition = owner.GetWorkspaceCatalogModule("Inventory")
        End If
        ApplyWorkspaceAuthorization()
        BuildCatalogButtons()
        ApplyPageIcons()
        ApplyRibbonLayout()
        _activeDocumentType = 0
        _changingPage = True
        VelratoWorkspaceRibbonPageSelectionPolicy.SelectInitialPage(ribbonInventory, pageInventoryManagement)
        _changingPage = False
        BeginReferenceLoad()

    End Sub

    ''' <summary>
    ''' Returns without retrying when closing, when the lifetime token is gone, when the gate
    ''' refuses MarkStale, or before a handle exists; the retry is posted with BeginInvoke so it
    ''' runs after the current continuation unwinds, and a handle destroyed meanwhile is ignored.
    ''' </summary>
    Private Sub RetryStaleReferenceLoad()

        If _closing OrElse IsDisposed OrElse Disposing OrElse
           _lifetimeCancellation Is Nothing OrElse _lifetimeCancellation.IsCancellationRequested OrElse
           Not _referenceLoadGate.MarkStale() OrElse
           Not IsHandleCreated Then Return
        Try
            BeginInvoke(New MethodInvoker(AddressOf BeginReferenceLoad))
        Catch ex As InvalidOperationException
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the caption map from scratch; rows with a type of zero or less or a blank name are
    ''' skipped and a repeated type keeps its last name, and page captions change only when a table
    ''' was supplied.
    ''' </summary>
    Private Sub CacheDocumentNames(table As DataTable)

        _documentCaptions.Clear()
        If table IsNot Nothing Then
            For Each row As DataRow In table.Rows
                Dim documentType As Integer = CInt(OBJ.ToDec(row("DocumentType"), Nothing))
                Dim name As String = Convert.ToString(row("DocumentTypeName")).Trim()
                If documentType > 0 AndAlso name.Length > 0 Then _documentCaptions(documentType) = name
            Next
            ApplyDocumentPageCaption(16, pageMaterialReceipt)
            ApplyDocumentPageCaption(15, pageMaterialIssue)
        End If

    End Sub

    Private Sub ApplyDocumentPageCaption(documentType As Integer, page As RibbonPage)

        If page Is Nothing OrElse Not _documentCaptions.ContainsKey(documentType) Then Return
        Dim text As String = _documentCaptions(documentType)
        If Not String.IsNullOrWhiteSpace(text) Then page.Text = text

    End Sub

    ''' <summary>
    ''' Without sheets the fallback catalog buttons are all shown and visibility reconciled, leaving
    ''' previously generated sheet buttons untouched.
    ''' </summary>
    Private Sub BuildDocumentButtons(sheets As DataTable)

        If sheets Is Nothing Then
            UpdateMaterialMovementFallbackVisibility(New HashSet(Of Integer)())
            UpdateSingleSurfaceVisibility()
            Return
        End If

        Dim activeKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim documentTypesWithSheets As New HashSet(Of Integer)()
        Dim groups As RibbonPageGroup() = {groupStockDocuments, groupMaterialReceiptBooks, groupMaterialIssueBooks, groupMaterialMovements, groupInventoryCounts}
        ' Rows are kept only for types 15 and 16 whose workspace command is visible; skipped rows
        ' add no key, so an existing button for them is removed as stale below.
        For Each row As DataRow In sheets.Rows
            Dim docType As Integer = CInt(OBJ.ToDec(row("DocumentType"), Nothing))
            If Not SheetMovementTypes.Contains(docType) Then Continue For
            Dim command As SilaWorkspaceRibbonCommand = GetWorkspaceCommand(docType)
            If command Is Nothing OrElse Not command.Visible Then Continue For

            Dim sheetId As Integer = CInt(OBJ.ToDec(row("SheetID"), Nothing))
            Dim sheetName As String = Convert.ToString(row("SheetName")).Trim()
            documentTypesWithSheets.Add(docType)

            Dim itemName As String = "barInventorySheet" + sheetId.ToString(CultureInfo.InvariantCulture)
            activeKeys.Add(itemName)
            Dim item As BarButtonItem = SilaWorkspaceDynamicRibbonManager.FindGeneratedItemByKey(_generatedSheetItems, itemName)
            ' New ids come from MaxItemId and then push it past the used id; for example MaxItemId
            ' 40 gives Id 41 and leaves MaxItemId at 42, so later items never collide.
            If item Is Nothing Then
                item = New BarButtonItem() With {
                    .Id = ribbonInventory.MaxItemId + 1,
                    .Name = itemName,
                    .LargeWidth = 100,
                    .RibbonStyle = RibbonItemStyles.All
                }
                ribbonInventory.MaxItemId = item.Id + 1
                AddHandler item.ItemClick, AddressOf DocumentButton_ItemClick
                ribbonInventory.Items.Add(item)
                _generatedSheetItems.Add(item)
            End If

            ' Caption, enabled state and Tag are rewritten on every load, so renamed sheets and
            ' changed permissions take effect on reused buttons.
            item.Caption = sheetName
            item.Enabled = command.Enabled
            item.Visibility = BarItemVisibility.Always
            item.Tag = New InventoryDocumentCommand() With {.DocumentType = docType, .SheetID = sheetId, .SheetName = sheetName}
            VelratoWorkspaceRibbonReducePolicy.ApplyItemIcon(item, command.SvgImage, command.RasterImage, ModuleDefinition?.SvgImage, ModuleDefinition?.RasterImage)
            item.ImageOptions.SvgImageSize = Size.Empty
            ' Moving the link among the listed groups places a reused button under the group for
            ' its current type even if that type changed.
            SilaWorkspaceDynamicRibbonManager.MoveItemLink(groups, GetMovementGroup(docType), item)
        Next

        ' Buttons whose keys were not seen in this load are removed from the ribbon and lose their
        ' click handler through DetachGeneratedSheetButton.
        SilaWorkspaceDynamicRibbonManager.RemoveStaleItems(ribbonInventory, _generatedSheetItems, activeKeys, groups, AddressOf DetachGeneratedSheetButton)
        UpdateMaterialMovementFallbackVisibility(documentTypesWithSheets)
        UpdateSingleSurfaceVisibility()

    End Sub

    Private Sub DetachGeneratedSheetButton(item As BarButtonItem)

        If item IsNot Nothing Then RemoveHandler item.ItemClick, AddressOf DocumentButton_ItemClick

    End Sub

    ''' <summary>
    ''' Groups and commands are taken in DisplayOrder and ItemOrder; a command key already added is
    ''' skipped so the first occurrence wins, and disallowed commands or ones without a SourceItem
    ''' never become buttons.
    ''' </summary>
    Private Sub BuildCatalogButtons()

        If ModuleDefinition Is Nothing OrElse ModuleDefinition.Groups Is Nothing Then Return

        Dim addedKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each sourceGroup As VelratoWorkspaceCommandGroupDefinition In ModuleDefinition.Groups.OrderBy(Function(group) group.DisplayOrder)
            If sourceGroup Is Nothing OrElse sourceGroup.Commands Is Nothing Then Continue For

            Dim inventoryCommands As New List(Of VelratoWorkspaceCommandDefinition)()
            For Each command As VelratoWorkspaceCommandDefinition In sourceGroup.Commands.OrderBy(Function(candidate) candidate.ItemOrder)
                If command Is Nothing OrElse Not command.Allowed OrElse command.SourceItem Is Nothing Then Continue For
                Dim sourceItemName As String = command.SourceItem.Name
                If Not addedKeys.Add(command.Key) Then Continue For

                ' Routing is tried in order: the "BarFatoraHaraka" item configures the existing
                ' report button, types 15 and 16 go to their book groups, other book commands are
                ' dropped because sheet buttons replace them, then report groups, movement groups,
                ' and the rest stays for inventory management.
                If String.Equals(sourceItemName, "BarFatoraHaraka", StringComparison.OrdinalIgnoreCase) Then
                    ConfigureMaterialMovementReport(command)
                    Continue For
                End If

                Dim movementDocType As Integer = ResolveMaterialMovementDocumentType(command)
                If movementDocType = 15 OrElse movementDocType = 16 Then AddCatalogButton(command, GetMovementGroup(movementDocType)) : Continue For
                If SilaWorkspaceDocumentCommandResolver.IsBookCommand(sourceItemName) Then Continue For
                If IsReportSourceGroup(sourceGroup) Then AddCatalogButton(command, groupInventoryReports) : Continue For
                If IsMovementSourceGroup(sourceGroup) Then AddCatalogButton(command, GetMovementCommandGroup(sourceGroup)) : Continue For
                inventoryCommands.Add(command)
            Next

            ' The first source group with remaining commands fills groupInventoryManagement while
            ' it is empty; later ones get new groups named by count, such as
            ' "groupInventoryAuto0", with the source caption or a default text.
            If inventoryCommands.Count > 0 Then
                Dim targetGroup As RibbonPageGroup = groupInventoryManagement
                If groupInventoryManagement.ItemLinks.Count > 0 Then
                    targetGroup = New RibbonPageGroup() With {
                        .Name = "groupInventoryAuto" & _generatedGroups.Count.ToString(CultureInfo.InvariantCulture),
                        .Text = If(String.IsNullOrWhiteSpace(sourceGroup.Caption), "إدارة المخزون", sourceGroup.Caption.Trim())
                    }
                    pageInventoryManagement.Groups.Add(targetGroup)
                    _generatedGroups.Add(targetGroup)
                ElseIf Not String.IsNullOrWhiteSpace(sourceGroup.Caption) Then
                    targetGroup.Text = sourceGroup.Caption.Trim()
                End If

                For Each command As VelratoWorkspaceCommandDefinition In inventoryCommands
                    AddCatalogButton(command, targetGroup)
                Next
            End If
        Next

        ' Reconciled after all groups exist so empty groups and pages are hidden in one pass.
        UpdateSingleSurfaceVisibility()

    End Sub

    ''' <summary>
    ''' Each page takes its icon from its own visible items, so this must run after
    ''' BuildCatalogButtons.
    ''' </summary>
    Private Sub ApplyPageIcons()

        ApplyPageIcon(pageInventoryManagement, SilaWorkspaceDynamicRibbonManager.GetGroups(pageInventoryManagement))
        ApplyPageIcon(pageMaterialReceipt, SilaWorkspaceDynamicRibbonManager.GetGroups(pageMaterialReceipt))
        ApplyPageIcon(pageMaterialIssue, SilaWorkspaceDynamicRibbonManager.GetGroups(pageMaterialIssue))

    End Sub

    ''' <summary>
    ''' The first visible item with an SVG image sets an 18x18 SVG icon, else the first with a
    ''' raster image; if none qualifies the module image is used the same way, and without a module
    ''' definition the page keeps its icon.
    ''' </summary>
    Private Sub ApplyPageIcon(page As RibbonPage, ParamArray groups As RibbonPageGroup())

        If page Is Nothing Then Return
        For Each group As RibbonPageGroup In groups
            If group Is Nothing Then Continue For
            For Each link As BarItemLink In group.ItemLinks
                Dim item As BarItem = link.Item
                If item Is Nothing OrElse item.Visibility = BarItemVisibility.Never Then Continue For
                If item.ImageOptions.SvgImage IsNot Nothing Then
                    page.ImageOptions.SvgImage = item.ImageOptions.SvgImage
                    page.ImageOptions.SvgImageSize = New Size(18, 18)
                    Exit Sub
                ElseIf item.ImageOptions.Image IsNot Nothing Then
                    page.ImageOptions.SvgImage = Nothing
                    page.ImageOptions.Image = CopyPageRaster(item.ImageOptions.Image)
                    Exit Sub
                End If
            Next
        Next

        If ModuleDefinition Is Nothing Then Return
        If ModuleDefinition.SvgImage IsNot Nothing Then
            page.ImageOptions.SvgImage = ModuleDefinition.SvgImage
            page.ImageOptions.SvgImageSize = New Size(18, 18)
        ElseIf ModuleDefinition.RasterImage IsNot Nothing Then
            page.ImageOptions.SvgImage = Nothing
            page.ImageOptions.Image = CopyPageRaster(ModuleDefinition.RasterImage)
        End If

    End Sub

    ''' <summary>
    ''' An 18x18 source is returned as the same instance; any other size yields a new scaled bitmap,
    ''' so a 32x32 image becomes a separate 18x18 copy.
    ''' </summary>
    Private Shared Function CopyPageRaster(source As Image) As Image

        If source Is Nothing Then Return Nothing
        If source.Width = 18 AndAlso source.Height = 18 Then Return source
        Return New Bitmap(source, New Size(18, 18))

    End Function

    ''' <summary>
    ''' A group counts as reports either by its source name or by a caption containing the given
    ''' text, compared case-insensitively in the current culture.
    ''' </summary>
    Private Shared Function IsReportSourceGroup(sourceGroup As VelratoWorkspaceCommandGroupDefinition) As Boolean

        If sourceGroup Is Nothing Then Return False
        Return String.Equals(sourceGroup.SourceGroupName, "RibbonPageGroup_MakhzonReports", StringComparison.OrdinalIgnoreCase) OrElse
               (sourceGroup.Caption IsNot Nothing AndAlso sourceGroup.Caption.IndexOf("تقرير", StringComparison.CurrentCultureIgnoreCase) >= 0)

    End Function

    Private Shared Function IsMovementSourceGroup(sourceGroup As VelratoWorkspaceCommandGroupDefinition) As Boolean

        If sourceGroup Is Nothing Then Return False
        Select Case If(sourceGroup.SourceGroupName, String.Empty)
            Case "RibbonPageGroup_ٍStore",
                 "RibbonPageGroup_MakhzonFatora",
                 "RibbonPageGroup_MakhzonJard"
                Return True
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Only the two listed source names get dedicated groups; every other movement source lands in
    ''' groupStockDocuments.
    ''' </summary>
    Private Function GetMovementCommandGroup(sourceGroup As VelratoWorkspaceCommandGroupDefinition) As RibbonPageGroup

        Select Case If(sourceGroup.SourceGroupName, String.Empty)
            Case "RibbonPageGroup_MakhzonFatora"
                Return groupInventoryManagement
            Case "RibbonPageGroup_MakhzonJard"
                Return groupInventoryCounts
            Case Else
                Return groupStockDocuments
        End Select

    End Function

    ''' <summary>
    ''' True for exactly two source item names, compared without case.
    ''' </summary>
    Private Shared Function IsMaterialMovementBookCommand(sourceName As String) As Boolean

        Return String.Equals(sourceName, "BarFatoraSarf", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(sourceName, "BarFatoraEstelam", StringComparison.OrdinalIgnoreCase)

    End Function

    ''' <summary>
    ''' Returns 0 for a missing command; a missing SourceItem passes an empty name so the resolver
    ''' can still use DocumentInfo and BaseDocumentType.
    ''' </summary>
    Private Shared Function ResolveMaterialMovementDocumentType(command As VelratoWorkspaceCommandDefinition) As Integer

        If command Is Nothing Then Return 0
        Return SilaWorkspaceDocumentCommandResolver.ResolveDocumentType(If(command.SourceItem Is Nothing, String.Empty, command.SourceItem.Name), command.DocumentInfo, command.BaseDocumentType)

    End Function

    ''' <summary>
    ''' A catalog button whose resolved type is positive is hidden when sheet buttons exist for that
    ''' type and shown otherwise; with an empty set, as when no sheets loaded, all such buttons
    ''' show.
    ''' </summary>
    Private Sub UpdateMaterialMovementFallbackVisibility(documentTypesWithSheets As ISet(Of Integer))

        If documentTypesWithSheets Is Nothing Then documentTypesWithSheets = New HashSet(Of Integer)()
        For Each item As BarButtonItem In _generatedItems
            If item Is Nothing Then Continue For
            Dim command As VelratoWorkspaceCommandDefinition = TryCast(item.Tag, VelratoWorkspaceCommandDefinition)
            If command Is Nothing OrElse command.SourceItem Is Nothing Then Continue For

            Dim documentType As Integer = ResolveMaterialMovementDocumentType(command)
            If documentType <= 0 Then Continue For
            item.Visibility = If(documentTypesWithSheets.Contains(documentType), BarItemVisibility.Never, BarItemVisibility.Always)
        Next

    End Sub

    ''' <summary>
    ''' Names come from the list count before adding, so the third button becomes
    ''' "barInventoryCommand2"; the raster image is used only when there is no SVG, and BeginGroup
    ''' is copied onto the new link.
    ''' </summary>
    Private Sub AddCatalogButton(command As VelratoWorkspaceCommandDefinition, group As RibbonPageGroup)

        Dim item As New BarButtonItem() With {
            .Caption = command.Caption,
            .Id = ribbonInventory.MaxItemId + 1,
            .Name = "barInventoryCommand" + _generatedItems.Count.ToString(CultureInfo.InvariantCulture),
            .LargeWidth = 100,
            .RibbonStyle = VelratoWorkspaceRibbonReducePolicy.AllowAllSizes(command.RibbonStyle),
            .Enabled = command.Enabled,
            .Tag = command
        }
        ribbonInventory.MaxItemId = item.Id + 1
        item.ImageOptions.SvgImage = command.SvgImage
        If command.SvgImage Is Nothing Then item.ImageOptions.Image = command.RasterImage

        AddHandler item.ItemClick, AddressOf CatalogButton_ItemClick
        ribbonInventory.Items.Add(item)
        group.ItemLinks.Add(item).BeginGroup = command.BeginGroup
        _generatedItems.Add(item)

    End Sub

    ''' <summary>
    ''' Reuses the designer button instead of creating one, so its click handler stays the report
    ''' handler.
    ''' </summary>
    Private Sub ConfigureMaterialMovementReport(command As VelratoWorkspaceCommandDefinition)

        If command Is Nothing Then Return
        barMaterialMovementReport.Caption = command.Caption
        barMaterialMovementReport.Enabled = command.Enabled
        barMaterialMovementReport.Tag = command
        barMaterialMovementReport.Visibility = BarItemVisibility.Always
        barMaterialMovementReport.ImageOptions.SvgImage = command.SvgImage
        If command.SvgImage Is Nothing Then barMaterialMovementReport.ImageOptions.Image = command.RasterImage

    End Sub

    ''' <summary>
    ''' Returns the first command for the type, or Nothing when no commands were supplied;
    ''' BuildDocumentButtons treats Nothing as hidden.
    ''' </summary>
    Private Function GetWorkspaceCommand(documentType As Integer) As SilaWorkspaceRibbonCommand

        Return If(WorkspaceRibbonCommands Is Nothing, Nothing, WorkspaceRibbonCommands.FirstOrDefault(Function(command) command IsNot Nothing AndAlso command.DocumentType = documentType))

    End Function

    ''' <summary>
    ''' Types 10 and 6 share the stock group, 16 and 15 get their book groups, and any other type
    ''' falls into the counts group.
    ''' </summary>
    Private Function GetMovementGroup(documentType As Integer) As RibbonPageGroup

        Select Case documentType
            Case 10, 6
                Return groupStockDocuments
            Case 16
                Return groupMaterialReceiptBooks
            Case 15
                Return groupMaterialIssueBooks
            Case Else
                Return groupInventoryCounts
        End Select

    End Function

    Private Sub DocumentButton_ItemClick(sender As Object, e As ItemClickEventArgs)

        ExecuteDocumentCommand(TryCast(e.Item.Tag, InventoryDocumentCommand))

    End Sub

    ''' <summary>
    ''' Authorization is refreshed on every click, so a sheet revoked after the buttons were built
    ''' is refused; a record id of 0 is passed, unlike OpenExistingDocument which passes an existing
    ''' id.
    ''' </summary>
    Private Sub ExecuteDocumentCommand(command As InventoryDocumentCommand)

        If command Is Nothing Then Return
        Dim authorization As SilaWorkspaceAuthorizationSnapshot = RefreshAuthorization()
        If authorization Is Nothing OrElse Not authorization.IsSheetAllowed(command.SheetID) Then Return

        RaiseEvent DocumentRequested(Me, command.DocumentType, command.SheetName, 0, command.SheetID)

    End Sub

    Private Sub CatalogButton_ItemClick(sender As Object, e As ItemClickEventArgs)

        Dim command As VelratoWorkspaceCommandDefinition = TryCast(e.Item.Tag, VelratoWorkspaceCommandDefinition)
        If command IsNot Nothing Then RaiseEvent CommandRequested(Me, command)

    End Sub

    ''' <summary>
    ''' The report needs a document type, so the click does nothing until a receipt or issue page
    ''' has been selected at least once.
    ''' </summary>
    Private Sub barMaterialMovementReport_ItemClick(sender As Object, e As ItemClickEventArgs) Handles barMaterialMovementReport.ItemClick

        If _activeDocumentType = 15 OrElse _activeDocumentType = 16 Then RaiseEvent ReportRequested(Me, _activeDocumentType)

    End Sub

    ''' <summary>
    ''' Only pageMaterialReceipt and pageMaterialIssue change the type; other pages leave the last
    ''' type active. A real change cancels idle and pending loads, resets eligibility and
    ''' reinitializes the dashboard, because every context carries ActiveDocumentType and old
    ''' results would be for the wrong type.
    ''' </summary>
    Private Sub ribbonInventory_SelectedPageChanged(sender As Object, e As EventArgs) Handles ribbonInventory.SelectedPageChanged

        If _changingPage OrElse _closing Then Return
        Dim documentType As Integer
        If ribbonInventory.SelectedPage Is pageMaterialReceipt Then
            documentType = 16
        ElseIf ribbonInventory.SelectedPage Is pageMaterialIssue Then
            documentType = 15
        Else
            Return
        End If

        If documentType = _activeDocumentType Then Return
        _activeDocumentType = documentType
        If dashboard IsNot Nothing AndAlso Not dashboard.IsDisposed Then
            CancelIdleAutoLoad()
            LifecycleCancelPendingLoads()
            _autoLoadEligibility.Reset()
            dashboard.InitializeDashboard(CanViewAmounts)
            ApplyDashboardAccessState()
            If _shell.IsIndicatorsVisibleView Then ScheduleIdleAutoLoad()
        End If

    End Sub

    ''' <summary>
    ''' Also the path for retrying a reference load that previously failed or went stale, and for
    ''' refreshing stale My work data when the module is shown again.
    ''' </summary>
    Public Sub ActivateWorkspaceView() Implements ISilaWorkspaceActivatableModule.ActivateWorkspaceView

        If IsDisposed OrElse Disposing Then Return

        pnlRibbonHost.Visible = True
        ribbonInventory.Visible = True
        UpdateSingleSurfaceVisibility()
        If Not _closing AndAlso _referenceLoadGate.NeedsRestart Then BeginReferenceLoad()
        RefreshMyWorkIfStale()

    End Sub

    ''' <summary>
    ''' The module is made active in the scheduler first, because IsRefreshCurrent and
    ''' RefreshMyWorkIfStale both require it.
    ''' </summary>
    Private Sub IVelratoWorkspaceModuleLifecycle_Activate() Implements ISilaWorkspaceModuleLifecycle.Activate

        SilaWorkspaceActiveLoadScheduler.ActivateModule(SchedulerModuleKey)
        ActivateWorkspaceView()
        If _shell.IsIndicatorsVisibleView Then ScheduleIdleAutoLoad()

    End Sub

    ''' <summary>
    ''' Stops idle, indicator and My work loads before removing the module from the scheduler.
    ''' </summary>
    Private Sub IVelratoWorkspaceModuleLifecycle_Deactivate() Implements ISilaWorkspaceModuleLifecycle.Deactivate

        CancelIdleAutoLoad()
        LifecycleCancelPendingLoads()
        CancelMyWorkLoad()
        SilaWorkspaceActiveLoadScheduler.CancelModule(SchedulerModuleKey)

    End Sub

    ''' <summary>
    ''' A user request cancels any queued idle auto-load so automatic and manual loads do not race,
    ''' and is recorded so eligibility can account for it.
    ''' </summary>
    Private Sub BeginExplicitLoad()

        VelratoWorkspaceIdleAutoLoadCoordinator.CancelForExplicitRequest(SchedulerModuleKey)
        _autoLoadEligibility.RecordManualLoad()

    End Sub

    ''' <summary>
    ''' When auto-load is switched off or the coordinator is not healthy, the dashboard shows an
    ''' on-demand prompt instead; otherwise the request is queued with callbacks that recheck
    ''' eligibility when it runs and build its cache key from a fresh context.
    ''' </summary>
    Private Sub ScheduleIdleAutoLoad()

        If Not VelratoWorkspacePerformanceOptions.AutoLoadAnalytics OrElse
           VelratoWorkspaceIdleAutoLoadCoordinator.HealthState <> VelratoWorkspaceAutoLoadHealthState.Healthy Then
            If dashboard IsNot Nothing Then
                dashboard.ShowFirstLoadOnDemand("التحميل التلقائي متوقف على هذا الجهاز. اضغط تحديث لعرض بيانات آخر 7 أيام.")
            End If
            Return
        End If
        If Not IndicatorsViewReady() Then Return

        VelratoWorkspaceIdleAutoLoadCoordinator.Schedule(New VelratoWorkspaceIdleAutoLoadRequest() With {
            .ModuleKey = SchedulerModuleKey,
            .CanExecute = Function() _autoLoadEligibility.CanStartAutomaticLoad() AndAlso CanContinueIdleAutoLoad(),
            .CanContinue = AddressOf CanContinueIdleAutoLoad,
            .ContextKeyFactory = Function()
                Dim context As SilaInventoryWorkspaceContext = CreateAuthorizedInventoryContext()
                Return SilaWorkspaceAnalyticsSnapshotCache.BuildKey(SchedulerModuleKey, "idle-auto", context)
            End Function,
            .OnStarting = Sub() _autoLoadEligibility.RecordAutomaticLoadStarting(),
            .LoadSummaryAndVisibleChartAsync = AddressOf RunAutoSnapshotStageAsync,
            .LoadMovementFirstPageAsync = AddressOf RunAutoMovementStageAsync,
            .CancelActiveLoads = AddressOf LifecycleCancelPendingLoads
        })

    End Sub

    ''' <summary>
    ''' بوابة كشف «مؤشرات» صالحة للتحميل أو الاستيقاظ التلقائي
    ''' (داشبورد مؤهّلة، ليست في الإنشاء أو التخلّص، والصفحة المرئيّة).
    ''' </summary>
    Private Function CanContinueIdleAutoLoad() As Boolean

        ' Each check is re-evaluated at every stage, so switching tabs or closing the form
        ' mid-load suppresses the rest.
        Return _deferredLoadCoordinator.IsReady AndAlso _canViewDashboard AndAlso
               dashboard IsNot Nothing AndAlso Not IsDisposed AndAlso Not Disposing AndAlso
               _shell.IsIndicatorsVisibleView

    End Function

    ''' <summary>
    ''' Rejects an incomplete payload, a view no longer eligible, a date selection changed since
    ''' preparation, or a dashboard that moved off the page the payload was prepared for, which is
    ''' page 1.
    ''' </summary>
    Private Function CanCommitAutoReveal(payload As AutoSnapshotPayload) As Boolean

        If payload Is Nothing OrElse payload.Snapshot Is Nothing OrElse payload.Context Is Nothing Then Return False
        If Not CanContinueIdleAutoLoad() Then Return False
        If Not MatchesCurrentDateSelection(payload.Context) Then Return False
        Return dashboard.CurrentPage = payload.Context.PageIndex

    End Function

    ''' <summary>
    ''' Layout is suspended so the snapshot and first movement page appear together in one layout
    ''' pass.
    ''' </summary>
    Private Sub CommitAutoReveal(payload As AutoSnapshotPayload, page As VelratoWorkspaceMovementPage)

        If dashboard Is Nothing Then Return
        dashboard.SuspendLayout()
        Try
            dashboard.ApplySnapshot(payload.Snapshot)
            dashboard.ApplyMovementPage(page)
        Finally
            dashboard.ResumeLayout(True)
        End Try

    End Sub

    Private Sub CancelIdleAutoLoad()

        VelratoWorkspaceIdleAutoLoadCoordinator.CancelModule(SchedulerModuleKey)

    End Sub

    ''' <summary>
    ''' Bumping the refresh version makes running RefreshAllAsync or reload calls stop before their
    ''' movement step; the auto reveal is abandoned and both load sources cancelled, and when
    ''' auto-load is unhealthy the on-demand prompt replaces the cancelled view.
    ''' </summary>
    Private Sub LifecycleCancelPendingLoads() Implements ISilaWorkspaceModuleLifecycle.CancelPendingLoads

        Interlocked.Increment(_refreshVersion)
        _autoReveal.Abandon()
        If dashboard IsNot Nothing AndAlso
           VelratoWorkspaceIdleAutoLoadCoordinator.HealthState <> VelratoWorkspaceAutoLoadHealthState.Healthy Then
            dashboard.ShowFirstLoadOnDemand("التحميل التلقائي متوقف على هذا الجهاز. اضغط تحديث لعرض بيانات آخر 7 أيام.")
        End If
        CancelAndDispose(_snapshotCancellation)
        CancelAndDispose(_movementCancellation)

    End Sub

    ''' <summary>
    ''' Eviction is allowed while the form is not disposed or disposing.
    ''' </summary>
    Private ReadOnly Property IVelratoWorkspaceModuleLifecycle_CanEvict() As Boolean Implements ISilaWorkspaceModuleLifecycle.CanEvict
        Get
            Return Not IsDisposed AndAlso Not Disposing
        End Get
    End Property

    ''' <summary>
    ''' The view persists as long as the My work control exists and is not disposed.
    ''' </summary>
    Private ReadOnly Property IVelratoWorkspacePersistentViewModule_HasPersistentView() As Boolean Implements ISilaWorkspacePersistentViewModule.HasPersistentView
        Get
            Return myWork IsNot Nothing AndAlso Not myWork.IsDisposed
        End Get
    End Property

    Private Sub ApplyRibbonLayout()

        VelratoWorkspaceRibbonLayoutPolicy.Apply(ribbonInventory, pnlRibbonHost, VelratoWorkspaceRibbonPresentationMode.DocumentTypePages)

    End Sub

    ''' <summary>
    ''' Only a form without an MdiParent re-runs ActivateWorkspaceView on window activation.
    ''' </summary>
    Private Sub FrmWorkspaceInventory_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated

        If MdiParent Is Nothing Then ActivateWorkspaceView()

    End Sub

    Private Sub UpdateSingleSurfaceVisibility()

        SilaWorkspaceRibbonVisibilityPolicy.ReconcileRibbon(ribbonInventory, True)
        VelratoWorkspaceRibbonReducePolicy.Apply(ribbonInventory)

    End Sub

    ''' <summary>
    ''' A refresh stays current only while no newer refresh or cancellation has bumped the counter,
    ''' the form is alive, and this module is still the active one.
    ''' </summary>
    Private Function IsRefreshCurrent(refreshVersion As Long) As Boolean

        Return refreshVersion = Interlocked.Read(_refreshVersion) AndAlso Not IsDisposed AndAlso Not Disposing AndAlso
               SilaWorkspaceActiveLoadScheduler.IsActiveModule(SchedulerModuleKey)

    End Function

    ''' <summary>
    ''' With no selection on the dashboard any context matches; otherwise dates, period key and
    ''' request version must all equal, so a request issued before the user changed the range is
    ''' discarded.
    ''' </summary>
    Private Function MatchesCurrentDateSelection(context As SilaInventoryWorkspaceContext) As Boolean

        If context Is Nothing OrElse dashboard Is Nothing Then Return False
        Dim selection As VelratoWorkspaceDateRangeSelection = dashboard.CurrentDateRangeSelection
        If selection Is Nothing Then Return True
        Return selection.FromDate = context.FromDate AndAlso selection.ToDate = context.ToDate AndAlso
               String.Equals(selection.PeriodKey, context.PeriodKey, StringComparison.OrdinalIgnoreCase) AndAlso
               selection.RequestVersion = context.DateRangeRequestVersion

    End Function

    ''' <summary>
    ''' Tokens are always linked to the lifetime token so closing cancels them;
    ''' CancellationToken.None cannot be cancelled, so in that case only the lifetime token is
    ''' linked.
    ''' </summary>
    Private Function CreateLinkedLoadTokenSource(externalToken As CancellationToken) As CancellationTokenSource

        If externalToken.CanBeCanceled Then
            Return CancellationTokenSource.CreateLinkedTokenSource(_lifetimeCancellation.Token, externalToken)
        End If
        Return CancellationTokenSource.CreateLinkedTokenSource(_lifetimeCancellation.Token)

    End Function

    ''' <summary>
    ''' Returns True when the request was deferred; the latest selection and reset flag are handed
    ''' to the coordinator, and a reference load is started if none has begun, since the queue is
    ''' replayed only when one completes.
    ''' </summary>
    Private Function QueueDashboardRequestUntilReady(resetPage As Boolean) As Boolean

        If _deferredLoadCoordinator.IsReady Then Return False
        If dashboard IsNot Nothing Then
            _deferredLoadCoordinator.QueueLatest(dashboard.CurrentDateRangeSelection, resetPage)
        Else
            _deferredLoadCoordinator.QueueLatest(resetPage)
        End If
        If Not _referenceLoadGate.Started Then BeginReferenceLoad()
        Return True

    End Function

    ''' <summary>
    ''' Opens the clicked movement row; OpenExistingDocument ignores types outside MovementTypes.
    ''' </summary>
    Private Sub dashboard_MovementRequested(row As DataRow) Handles dashboard.MovementRequested

        If row Is Nothing OrElse Not _canViewDashboard Then Return
        Dim documentType As Integer = CInt(OBJ.ToDec(row("BaseDocumentType"), Nothing))
        Dim sheetId As Integer = CInt(OBJ.ToDec(row("SheetID"), Nothing))
        Dim recordId As Long = CLng(OBJ.ToDec(row("RecordID"), Nothing))
        Dim sheetName As String = Convert.ToString(row("SheetName")).Trim()
        OpenExistingDocument(documentType, sheetId, recordId, sheetName)

    End Sub

    Private Sub OpenExistingDocument(documentType As Integer, sheetId As Integer, recordId As Long, caption As String)

        If MovementTypes.Contains(documentType) Then RaiseEvent DocumentRequested(Me, documentType, caption, recordId, sheetId)

    End Sub

#End Region

#Region "Authorization and Dashboard"

    ''' <summary>
    ''' The configured amount permission is captured once, so re-running this keeps using the
    ''' original value: configured True with a denied snapshot gives False, and a later allowed
    ''' snapshot gives True again.
    ''' </summary>
    Private Sub ApplyWorkspaceAuthorization()

        If Not _authorizationInitialized Then
            _authorizationInitialized = True
            _configuredCanViewAmounts = CanViewAmounts
        End If

        Dim authorization As SilaWorkspaceAuthorizationSnapshot = RefreshAuthorization()
        _canViewDashboard = authorization IsNot Nothing AndAlso authorization.CanViewDashboard
        CanViewAmounts = _configuredCanViewAmounts AndAlso authorization IsNot Nothing AndAlso authorization.CanViewAmounts

        If dashboard IsNot Nothing Then dashboard.Visible = True
        ApplyDashboardAccessState()

    End Sub

    Private Sub ApplyDashboardAccessState()

        _shell.ApplyAccess(_canViewDashboard, _ordersTabShown)
        If dashboard IsNot Nothing AndAlso _canViewDashboard Then dashboard.SetAccessState(SilaWorkspaceDashboardAccessState.Allowed, Nothing)

    End Sub

    ''' <summary>
    ''' Creates the indicators view on first need and schedules idle loading; nothing happens when
    ''' viewing is not permitted.
    ''' </summary>
    Private Sub Shell_IndicatorsActivated(firstTime As Boolean) Handles _shell.IndicatorsActivated

        If _closing OrElse IsDisposed OrElse Disposing OrElse Not _canViewDashboard OrElse
           EnsureDashboard() Is Nothing Then Return
        ScheduleIdleAutoLoad()

    End Sub

    ''' <summary>
    ''' Switching to My work cancels a queued idle indicator load, which would be suppressed anyway
    ''' once the indicators view is hidden.
    ''' </summary>
    Private Sub Shell_MyWorkActivated(firstTime As Boolean) Handles _shell.MyWorkActivated

        If _closing OrElse IsDisposed OrElse Disposing Then Return
        CancelIdleAutoLoad()
        RefreshMyWorkIfStale()

    End Sub

    ''' <summary>
    ''' Returns the snapshot produced by Refresh, or Nothing without a module definition or
    ''' authorization; callers treat Nothing as denied.
    ''' </summary>
    Private Function RefreshAuthorization() As SilaWorkspaceAuthorizationSnapshot

        Dim authorization As SilaWorkspaceAuthorizationSnapshot = If(ModuleDefinition Is Nothing, Nothing, ModuleDefinition.Authorization)
        If authorization IsNot Nothing Then authorization = authorization.Refresh()
        Return authorization

    End Function

    ''' <summary>
    ''' Throws when the dashboard is missing, so callers check IndicatorsViewReady first; a page
    ''' index of -1 is passed through unchanged, and amount permission, active type and data scope
    ''' are stamped onto every context.
    ''' </summary>
    Private Function CreateAuthorizedInventoryContext(Optional pageIndex As Integer = -1) As SilaInventoryWorkspaceContext

        If dashboard Is Nothing Then
            Throw New InvalidOperationException("لم تجهز لوحة المؤشرات بعد.")
        End If

        Dim context As SilaInventoryWorkspaceContext = dashboard.CreateContext(pageIndex, Nothing)
        context.CanViewAmounts = CanViewAmounts
        context.ActiveDocumentType = _activeDocumentType
        If ModuleDefinition IsNot Nothing AndAlso ModuleDefinition.Authorization IsNot Nothing Then context.DataScope = ModuleDefinition.Authorization.Scope
        Return context

    End Function

    ''' <summary>
    ''' Pairs with EndLoading in each Prepare method's Finally block.
    ''' </summary>
    Private Sub BeginLoading()

        _pendingLoads += 1
        If dashboard IsNot Nothing Then dashboard.BeginLoading()

    End Sub

    ''' <summary>
    ''' Clamped at zero; with two loads running, the first to finish leaves the count at 1 and only
    ''' the second ends the busy state.
    ''' </summary>
    Private Sub EndLoading()

        _pendingLoads = Math.Max(0, _pendingLoads - 1)
        If _pendingLoads = 0 AndAlso dashboard IsNot Nothing Then dashboard.EndLoading()

    End Sub

    ''' <summary>
    ''' The field is cleared before cancelling, so code running from cancellation callbacks sees
    ''' Nothing; exceptions from an already disposed source or from callbacks are swallowed so
    ''' cleanup continues to Dispose.
    ''' </summary>
    Private Shared Sub CancelAndDispose(ByRef source As CancellationTokenSource)

        Dim toCancel As CancellationTokenSource = source
        source = Nothing
        If toCancel Is Nothing Then Return
        Try
            toCancel.Cancel()
        Catch ex As ObjectDisposedException
        Catch ex As AggregateException
        End Try
        Try
            toCancel.Dispose()
        Catch ex As ObjectDisposedException
        End Try

    End Sub

    ''' <summary>
    ''' The _closing flag makes this run once and stops every guarded handler; scheduling and
    ''' reveals stop first, then loads are cancelled, all sheet buttons are removed by passing an
    ''' empty key set, and the lifetime token is disposed last.
    ''' </summary>
    Private Sub FrmWorkspaceInventory_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        If _closing Then Return
        _closing = True
        CancelIdleAutoLoad()
        _autoReveal.Abandon()
        _workspaceReady = False
        _autoLoadEligibility.Reset()
        _deferredLoadCoordinator.Reset()
        _dynamicRibbonManager.Dispose()
        CancelMyWorkLoad()
        CancelOrdersLoad()
        SilaWorkspaceDynamicRibbonManager.RemoveStaleItems(
            ribbonInventory,
            _generatedSheetItems,
            New HashSet(Of String)(StringComparer.OrdinalIgnoreCase),
            {groupStockDocuments, groupMaterialReceiptBooks, groupMaterialIssueBooks, groupMaterialMovements, groupInventoryCounts},
            AddressOf DetachGeneratedSheetButton)
        CancelAndDispose(_snapshotCancellation)
        CancelAndDispose(_movementCancellation)
        CancelAndDispose(_lifetimeCancellation)

    End Sub

    ''' <summary>
    ''' Escape closes the form, which runs the FormClosing cleanup above.
    ''' </summary>
    Private Sub FrmWorkspaceInventory_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown

        If e.KeyCode = Keys.Escape Then Close()

    End Sub

    Private Sub FrmWorkspaceInventory_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed

        RemoveHandler UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged

    End Sub

#End Region

#Region "Loading"

    ''' <summary>
    ''' The setting is read on a worker thread when the form is first shown; any failure leaves the
    ''' orders tab disabled.
    ''' </summary>
    Private Async Sub ConfigureOrdersTab() Handles MyBase.Shown

        If IsDisposed Then Return
        Dim enabled As Boolean
        Try
            enabled = Await Task.Run(Function() VelratoOrderWorkflowSettings.IsEnabled(Nothing))
        Catch ex As Exception
            enabled = False
        End Try
        If Not IsDisposed AndAlso Not Disposing Then ApplyOrdersTab(enabled)

    End Sub

    ''' <summary>
    ''' The orders dashboard is loaded only on first activation after a successful load; later
    ''' activations reuse it until a reload is requested.
    ''' </summary>
    Private Async Sub Shell_OrdersActivated(firstTime As Boolean) Handles _shell.OrdersActivated

        If _closing OrElse IsDisposed OrElse Disposing Then Return
        CancelIdleAutoLoad()
        If EnsureOrdersDashboard() Is Nothing OrElse _ordersLoaded Then Return
        Await LoadOrdersDashboardAsync()

    End Sub

    Private Async Sub ordersDashboard_ReloadRequested() Handles ordersDashboard.ReloadRequested

        Await LoadOrdersDashboardAsync()

    End Sub

    ''' <summary>
    ''' Each call cancels the previous token and takes a new version; results, errors and the busy
    ''' state are applied only when the version still matches, so a superseded load changes nothing,
    ''' and cancellation is silent.
    ''' </summary>
    Friend Async Function LoadOrdersDashboardAsync() As Task

        If _ordersProvider Is Nothing OrElse IsDisposed OrElse Disposing Then Return
        Dim view As UcWorkspaceModuleDashboard = EnsureOrdersDashboard()
        If view Is Nothing Then Return

        _ordersVersion += 1
        Dim version As Integer = _ordersVersion
        If _ordersCancellation IsNot Nothing Then _ordersCancellation.Cancel()
        _ordersCancellation = New CancellationTokenSource()
        Dim token As CancellationToken = _ordersCancellation.Token
        Dim context As VelratoWorkspaceModuleDashboardContext = view.CreateContext(_ordersModule)
        view.SetLoading(True)
        view.ClearError()
        Try
            Dim snapshot As SilaWorkspaceModuleDashboardSnapshot = Await _ordersProvider.LoadAsync(context, token)
            If IsDisposed OrElse Disposing OrElse version <> _ordersVersion Then Return
            view.BindSnapshot(snapshot)
            _ordersLoaded = True
            _ordersSnapshot = snapshot
            RefreshMyWorkOrderQueues()
        Catch ex As OperationCanceledException
        Catch ex As Exception
            If IsDisposed OrElse version <> _ordersVersion Then Return
            view.ShowError("تعذر تحميل لوحة الأوامر: " & VelratoFailureDiagnostics.CustomerMessage(ex.Message, "أعد المحاولة."))
        Finally
            If Not IsDisposed AndAlso version = _ordersVersion Then view.SetLoading(False)
        End Try

    End Function

    ''' <summary>
    ''' Runs only when the gate admits it; the three queries run in parallel under the lifetime
    ''' token, and a result arriving after closing or after a newer ribbon load is discarded and
    ''' retried instead of applied.
    ''' </summary>
    Private Async Sub BeginReferenceLoad()

        If _closing OrElse IsDisposed OrElse Disposing OrElse Not _referenceLoadGate.TryBegin() Then Return
        Dim loadVersion As Integer = _dynamicRibbonManager.BeginLoad(Nothing)
        Try
            Dim sheetsTask As Task(Of DataTable) = VelratoWorkspaceReferenceCache.LoadAllowedSheetsAsync(SheetMovementTypes, _lifetimeCancellation.Token)
            Dim namesTask As Task(Of DataTable) = VelratoWorkspaceReferenceCache.LoadDocumentTypeNamesAsync(MovementTypes, _lifetimeCancellation.Token)
            Dim storesTask As Task(Of DataTable) = VelratoWorkspaceReferenceCache.LoadAllowedStoresAsync(_lifetimeCancellation.Token)
            Await Task.WhenAll(sheetsTask, namesTask, storesTask)

            If _closing OrElse IsDisposed OrElse Disposing OrElse _lifetimeCancellation.IsCancellationRequested OrElse
               Not _dynamicRibbonManager.IsCurrent(loadVersion) Then
                RetryStaleReferenceLoad()
                Return
            End If

            Dim owner As FrmMain = TryCast(Me.Owner, FrmMain)
            ' Everything that touches the ribbon is grouped so CommitUpdate applies it only while
            ' loadVersion is still current; captions are cached before buttons are built.
            Dim applyReferences As Action =
                Sub()
                    CacheDocumentNames(namesTask.Result)
                    _cachedStores = storesTask.Result
                    If dashboard IsNot Nothing Then dashboard.BindStores(_cachedStores)
                    BuildDocumentButtons(sheetsTask.Result)
                    If owner IsNot Nothing Then owner.RefreshWorkspaceShortcutMenuCandidates(Me)
                    ApplyRibbonLayout()
                End Sub
            If Not _dynamicRibbonManager.CommitUpdate(loadVersion, ribbonInventory, applyReferences) Then
                RetryStaleReferenceLoad()
                Return
            End If

            ' Readiness follows only a successful commit: the page selection is validated, My work
            ' gets its quick-new list and first load, and the gate records completion.
            _dynamicRibbonManager.CompleteLoad(loadVersion)
            VelratoWorkspaceRibbonPageSelectionPolicy.EnsureValidSelection(ribbonInventory)
            _workspaceReady = True
            _referenceLoadGate.MarkCompleted()
            RefreshMyWorkQuickNew()
            BeginMyWorkLoad()

            Dim pendingSelection As VelratoWorkspaceDateRangeSelection = Nothing
            Dim resetPage As Boolean
            ' A dashboard request made before readiness is replayed here, its date selection and
            ' page reset applied before the refresh.
            Dim hasPendingRequest As Boolean = _deferredLoadCoordinator.MarkReadyAndConsume(pendingSelection, resetPage)
            If dashboard IsNot Nothing Then
                If pendingSelection IsNot Nothing Then dashboard.ApplyCommittedDateRangeSelection(pendingSelection)
                If resetPage Then dashboard.ResetPage()
            End If
            If _shell.IsIndicatorsVisibleView Then ScheduleIdleAutoLoad()
            If hasPendingRequest AndAlso _canViewDashboard Then Await RefreshAllAsync()
        Catch ex As OperationCanceledException
            RetryStaleReferenceLoad()
        Catch ex As Exception
            ' A failure from a superseded load is retried; a current failure is recorded on the
            ' manager and gate, then shown on the dashboard and in My work unless the form is
            ' closing.
            If Not _dynamicRibbonManager.IsCurrent(loadVersion) Then
                RetryStaleReferenceLoad()
                Return
            End If
            _dynamicRibbonManager.FailLoad(loadVersion, ex.Message)
            _referenceLoadGate.MarkFailed()
            If _lifetimeCancellation Is Nothing OrElse _lifetimeCancellation.IsCancellationRequested OrElse IsDisposed OrElse Disposing Then Return
            If dashboard IsNot Nothing Then dashboard.ShowError("تعذر تحميل مساحة إدارة المخزون: " & ex.Message)
            ShowMyWorkReferenceError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' My work reloads regardless of the visible tab; indicators refresh only when their view is
    ''' visible and ready, and count as a manual load.
    ''' </summary>
    Public Async Sub RefreshWorkspaceData() Implements ISilaWorkspaceRefreshableModule.RefreshWorkspaceData

        BeginMyWorkLoad()
        If Not _shell.IsIndicatorsVisibleView OrElse Not IndicatorsViewReady() Then Return
        BeginExplicitLoad()
        Await RefreshAllAsync()

    End Sub

    ''' <summary>
    ''' Both stage runners return Suppressed when the view stopped being eligible, before any data
    ''' work starts.
    ''' </summary>
    Private Async Function RunAutoSnapshotStageAsync(token As CancellationToken) As Task(Of SilaWorkspaceIdleAutoLoadStageResult)

        token.ThrowIfCancellationRequested()
        If Not CanContinueIdleAutoLoad() Then Return SilaWorkspaceIdleAutoLoadStageResult.Suppressed
        Return Await _autoReveal.PrepareStageAsync(token)

    End Function

    Private Async Function RunAutoMovementStageAsync(token As CancellationToken) As Task(Of SilaWorkspaceIdleAutoLoadStageResult)

        token.ThrowIfCancellationRequested()
        If Not CanContinueIdleAutoLoad() Then Return SilaWorkspaceIdleAutoLoadStageResult.Suppressed
        Return Await _autoReveal.RevealStageAsync(token)

    End Function

    ''' <summary>
    ''' Auto-load always prepares page 1, and the context is kept with the snapshot so
    ''' CanCommitAutoReveal can compare it later.
    ''' </summary>
    Private Async Function PrepareAutoSnapshotAsync(token As CancellationToken) As Task(Of AutoSnapshotPayload)

        Dim context As SilaInventoryWorkspaceContext = CreateAuthorizedInventoryContext(1)
        Dim snapshot As VelratoInventoryWorkspaceSnapshot = Await PrepareSnapshotAsync(context, token)
        If snapshot Is Nothing Then Return Nothing
        Return New AutoSnapshotPayload() With {.Snapshot = snapshot, .Context = context}

    End Function

    Private Async Function PrepareAutoMovementAsync(token As CancellationToken) As Task(Of VelratoWorkspaceMovementPage)

        Return Await PrepareMovementAsync(CreateAuthorizedInventoryContext(1), token)

    End Function

    ''' <summary>
    ''' Snapshot first, then page 1 of movements; the movement step is skipped if a newer refresh or
    ''' a cancellation bumped the version meanwhile.
    ''' </summary>
    Private Async Function RefreshAllAsync() As Task

        If Not _canViewDashboard OrElse Not IndicatorsViewReady() Then Return
        Dim refreshVersion As Long = Interlocked.Increment(_refreshVersion)
        dashboard.ClearError()
        Await RefreshSnapshotAsync()
        If Not IsRefreshCurrent(refreshVersion) Then Return
        Await RefreshMovementAsync(1)

    End Function

    ''' <summary>
    ''' No external token is used, so only the lifetime token or a newer snapshot load cancels this
    ''' one; the snapshot is applied only if the date selection is unchanged.
    ''' </summary>
    Private Async Function RefreshSnapshotAsync() As Task

        If Not IndicatorsViewReady() Then Return
        Dim context As SilaInventoryWorkspaceContext = CreateAuthorizedInventoryContext(1)
        Dim snapshot As VelratoInventoryWorkspaceSnapshot = Await PrepareSnapshotAsync(context, CancellationToken.None)
        If snapshot IsNot Nothing AndAlso Not IsDisposed AndAlso Not Disposing AndAlso MatchesCurrentDateSelection(context) Then
            dashboard.ApplySnapshot(snapshot)
        End If

    End Function

    ''' <summary>
    ''' Starting a snapshot load cancels the previous one, so only the latest can apply; the gate
    ''' runs the query with a cache key built from the context, and the result is returned only if
    ''' not cancelled, not superseded, the form is alive and the dates still match.
    ''' </summary>
    Private Async Function PrepareSnapshotAsync(context As SilaInventoryWorkspaceContext, externalToken As CancellationToken) As Task(Of VelratoInventoryWorkspaceSnapshot)

        If Not _canViewDashboard OrElse dashboard Is Nothing Then Return Nothing
        CancelAndDispose(_snapshotCancellation)
        _snapshotCancellation = CreateLinkedLoadTokenSource(externalToken)
        Dim loadToken As CancellationToken = _snapshotCancellation.Token
        _snapshotVersion += 1
        Dim version As Integer = _snapshotVersion
        BeginLoading()
        Try
            Dim snapshot As VelratoInventoryWorkspaceSnapshot = Await SilaWorkspaceAnalyticsExecutionGate.RunAsync(Of VelratoInventoryWorkspaceSnapshot)(
                SchedulerModuleKey,
                Function(gateToken) SilaInventoryWorkspaceDataService.LoadSnapshotAsync(context, gateToken),
                loadToken,
                SilaWorkspaceAnalyticsSnapshotCache.BuildKey(SchedulerModuleKey, "snapshot", context),
                False,
                "snapshot")
            If loadToken.IsCancellationRequested OrElse version <> _snapshotVersion OrElse IsDisposed OrElse Disposing OrElse
               Not MatchesCurrentDateSelection(context) Then Return Nothing
            Return snapshot
        Catch ex As OperationCanceledException
            Return Nothing
        Catch ex As Exception
            If Not loadToken.IsCancellationRequested AndAlso version = _snapshotVersion AndAlso Not IsDisposed AndAlso Not Disposing Then
                dashboard.ShowError("تعذر تحميل مؤشرات المخزون: " & ex.Message)
            End If
            Return Nothing
        Finally
            EndLoading()
        End Try

    End Function

    ''' <summary>
    ''' Applies the page only when it arrived for the current date selection.
    ''' </summary>
    Private Async Function RefreshMovementAsync(pageIndex As Integer) As Task

        If Not IndicatorsViewReady() Then Return
        Dim context As SilaInventoryWorkspaceContext = CreateAuthorizedInventoryContext(pageIndex)
        Dim page As VelratoWorkspaceMovementPage = Await PrepareMovementAsync(context, CancellationToken.None)
        If page IsNot Nothing AndAlso Not IsDisposed AndAlso Not Disposing AndAlso MatchesCurrentDateSelection(context) Then
            dashboard.ApplyMovementPage(page)
        End If

    End Function

    ''' <summary>
    ''' Mirrors PrepareSnapshotAsync with its own source and version, so snapshot and movement loads
    ''' cancel only their own kind.
    ''' </summary>
    Private Async Function PrepareMovementAsync(context As SilaInventoryWorkspaceContext, token As CancellationToken) As Task(Of VelratoWorkspaceMovementPage)

        If Not _canViewDashboard OrElse dashboard Is Nothing Then Return Nothing
        CancelAndDispose(_movementCancellation)
        _movementCancellation = CreateLinkedLoadTokenSource(token)
        Dim loadToken As CancellationToken = _movementCancellation.Token
        _movementVersion += 1
        Dim version As Integer = _movementVersion
        BeginLoading()
        Try
            Dim page As VelratoWorkspaceMovementPage = Await SilaWorkspaceAnalyticsExecutionGate.RunAsync(Of VelratoWorkspaceMovementPage)(
                SchedulerModuleKey,
                Function(gateToken) SilaInventoryWorkspaceDataService.LoadMovementPageAsync(context, gateToken),
                loadToken,
                SilaWorkspaceAnalyticsSnapshotCache.BuildKey(SchedulerModuleKey, "movement", context),
                False,
                "movement")
            If loadToken.IsCancellationRequested OrElse version <> _movementVersion OrElse IsDisposed OrElse Disposing OrElse
               Not MatchesCurrentDateSelection(context) Then Return Nothing
            Return page
        Catch ex As OperationCanceledException
            Return Nothing
        Catch ex As Exception
            If Not loadToken.IsCancellationRequested AndAlso version = _movementVersion AndAlso Not IsDisposed AndAlso Not Disposing Then
                dashboard.ShowError("تعذر تحميل حركة المخزون: " & ex.Message)
            End If
            Return Nothing
        Finally
            EndLoading()
        End Try

    End Function

    ''' <summary>
    ''' Deferred before readiness; otherwise the page is 1 when reset is requested or the
    ''' dashboard's current page, and the movement step runs only while this refresh is still
    ''' current.
    ''' </summary>
    Private Async Sub dashboard_ReloadRequested(resetPage As Boolean) Handles dashboard.ReloadRequested

        BeginExplicitLoad()
        If QueueDashboardRequestUntilReady(resetPage) OrElse Not _canViewDashboard Then Return
        Dim refreshVersion As Long = Interlocked.Increment(_refreshVersion)
        Dim pageIndex As Integer = If(resetPage, 1, CreateAuthorizedInventoryContext().PageIndex)
        Await RefreshSnapshotAsync()
        If Not IsRefreshCurrent(refreshVersion) Then Return
        Await RefreshMovementAsync(pageIndex)

    End Sub

    ''' <summary>
    ''' Paging, movement reloads and drilldown changes are ignored until a first load has started,
    ''' since there is no loaded data to page or filter yet.
    ''' </summary>
    Private Async Sub dashboard_PageRequested(pageIndex As Integer) Handles dashboard.PageRequested

        If Not _autoLoadEligibility.LoadStarted Then Return
        BeginExplicitLoad()
        If QueueDashboardRequestUntilReady(False) OrElse Not _canViewDashboard Then Return
        Await RefreshMovementAsync(pageIndex)

    End Sub

    Private Async Sub dashboard_MovementReloadRequested() Handles dashboard.MovementReloadRequested

        If Not _autoLoadEligibility.LoadStarted Then Return
        BeginExplicitLoad()
        ' Movement reloads restart at page 1 and do not refresh the snapshot.
        If QueueDashboardRequestUntilReady(True) OrElse Not _canViewDashboard Then Return
        Await RefreshMovementAsync(1)

    End Sub

    Private Async Sub dashboard_DrilldownChanged() Handles dashboard.DrilldownChanged

        If Not _autoLoadEligibility.LoadStarted Then Return
        BeginExplicitLoad()
        ' A drilldown change reloads only the movement list, from page 1.
        If QueueDashboardRequestUntilReady(True) OrElse Not _canViewDashboard Then Return
        Await RefreshMovementAsync(1)

    End Sub

    ''' <summary>
    ''' Requires a ready workspace and a live lifetime token; the coordinator runs the My work query
    ''' for the sheet movement types under that token.
    ''' </summary>
    Private Async Sub BeginMyWorkLoad()

        If _closing OrElse IsDisposed OrElse Disposing OrElse Not _workspaceReady OrElse myWork Is Nothing OrElse
           _lifetimeCancellation Is Nothing OrElse _lifetimeCancellation.IsCancellationRequested Then Return
        Await MyWorkLoads.LoadAsync(_lifetimeCancellation.Token,
                                    Function(token) SilaWorkspaceMyWorkDataService.LoadInvoiceMyWorkAsync(SheetMovementTypes, False, False, token, Nothing),
                                    Nothing)

    End Sub

#End Region

#Region "Nested types"

    ''' <summary>
    ''' Tag payload of each generated sheet button, read back by click, quick-new and document-open
    ''' handlers.
    ''' </summary>
    Private NotInheritable Class InventoryDocumentCommand
        Public Property DocumentType As Integer
        Public Property SheetID As Integer
        Public Property SheetName As String
    End Class

    ''' <summary>
    ''' Pairs the prepared snapshot with the context it was built for, so the commit check can
    ''' compare dates and page.
    ''' </summary>
    Private NotInheritable Class AutoSnapshotPayload
        Public Property Snapshot As VelratoInventoryWorkspaceSnapshot
        Public Property Context As SilaInventoryWorkspaceContext
    End Class

#End Region

End Class
