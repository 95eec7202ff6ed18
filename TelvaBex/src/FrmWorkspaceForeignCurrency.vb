' Hosts the foreign-currency workspace module. The form has a my-work tab of commands and an
' indicators tab with a dashboard. On load it resolves the module definition and authorization,
' then BeginReferenceLoad fetches allowed sheets and document-type names for document types 19 and
' 20. From these it rebuilds the ribbon and quick-new commands, one command per sheet plus the
' definition's other allowed commands. Dashboard requests made before that load commits are queued
' in the deferred-load coordinator and replayed afterwards. Dashboard data arrives as a summary
' snapshot followed by a movement page, started either by the user or by the idle auto-load
' coordinator through the auto-reveal sequence; version counters and a date-selection check let
' late results be dropped.
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTab
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Globalization
Imports System.Linq
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Windows.Forms
Imports System.ComponentModel

''' <summary>
''' The host drives the module through Activate, Deactivate, CancelPendingLoads, CanEvict,
''' HasPersistentView and RefreshWorkspaceData, and the module reports back by raising EsalRequested
''' and CommandRequested.
''' </summary>
Public Class FrmWorkspaceForeignCurrency
    Implements ISilaWorkspaceModuleRoot, ISilaWorkspaceRefreshableModule, ISilaWorkspaceActivatableModule, ISilaWorkspaceModuleLifecycle, ISilaWorkspacePersistentViewModule
    Public Property ModuleDefinition As VelratoWorkspaceModuleDefinition Implements ISilaWorkspaceModuleRoot.ModuleDefinition
    ''' <summary>
    ''' Set before Load. The first ApplyWorkspaceAuthorization copies it into
    ''' _configuredCanViewAmounts, and every call then overwrites it with that copy ANDed with the
    ''' provider and authorization flags, so a later assignment is not taken as the configured
    ''' value.
    ''' </summary>
    Public Property CanViewAmounts As Boolean = True
    ''' <summary>
    ''' Used for every scheduler, gate, coordinator and cache call. It is evaluated on each read, so
    ''' if ModuleDefinition is assigned or changes later the key moves from the type's full name to
    ''' the definition key, and work registered under the old key is not reached by cancels issued
    ''' under the new one.
    ''' </summary>
    Private ReadOnly Property SchedulerModuleKey As String
        Get
            Return If(ModuleDefinition IsNot Nothing AndAlso
                      Not String.IsNullOrWhiteSpace(ModuleDefinition.Key),
                      ModuleDefinition.Key,
                      Me.GetType().FullName)
        End Get
    End Property

    ''' <summary>
    ''' formTypeNumber carries the base document type, and the last argument carries the sheet ID.
    ''' selectedEsalID is 0 when a ribbon command opens a new document and the row's record ID on a
    ''' dashboard drill-down.
    ''' </summary>
    Public Event EsalRequested(ByVal ownerForm As Form, ByVal formTypeNumber As Integer, ByVal formTitle As String, ByVal selectedEsalID As Long, ByVal selectedDocumentTypeSheet As Integer)
    ''' <summary>
    ''' Raised for allowed, enabled commands that are not tied to a sheet, so the host runs them
    ''' itself.
    ''' </summary>
    Public Event CommandRequested(ByVal ownerForm As Form, ByVal command As VelratoWorkspaceCommandDefinition)


    Private ReadOnly _provider As New VelratoForeignCurrencyWorkspaceDashboardProvider()
    ''' <summary>
    ''' Same provider object seen through its paged interface; movement pages load through this one,
    ''' summaries through _provider.
    ''' </summary>
    Private ReadOnly _pagedProvider As ISilaWorkspacePagedModuleDashboardProvider = _provider
    ''' <summary>
    ''' Linked into every load token. It is cancelled and disposed only in FormClosed.
    ''' </summary>
    Private _lifetimeCancellation As New CancellationTokenSource()
    ''' <summary>
    ''' Source for the single current summary or movement load. Each Prepare call cancels and
    ''' replaces it, so a new load always cancels the previous one.
    ''' </summary>
    Private _loadCancellation As CancellationTokenSource
    ''' <summary>
    ''' Set only after the reference load commits the ribbon and cleared on closing. Idle auto-load
    ''' and the restart checks depend on it.
    ''' </summary>
    Private _workspaceReady As Boolean
    ''' <summary>
    ''' Set by each Prepare call. It is cleared in Finally only by the latest request, or by
    ''' CancelCurrentLoad.
    ''' </summary>
    Private _loadInProgress As Boolean
    ''' <summary>
    ''' Bumped by every Prepare call and on closing. A result is kept only while its captured value
    ''' still matches, so when two loads overlap only the later one binds data or clears the loading
    ''' indicator.
    ''' </summary>
    Private _requestVersion As Integer
    ''' <summary>
    ''' Bumped by each explicit refresh, by CancelPendingLoads and on closing. IsRefreshCurrent
    ''' compares against it to decide whether a refresh may go on to its movement stage. It is a
    ''' Long so Interlocked.Read applies.
    ''' </summary>
    Private _refreshVersion As Long
    ''' <summary>
    ''' Result of the last authorization check; almost every dashboard path returns early when it is
    ''' False.
    ''' </summary>
    Private _canViewDashboard As Boolean
    Private _authorizationInitialized As Boolean
    ''' <summary>
    ''' The caller's original CanViewAmounts, captured once while _authorizationInitialized is
    ''' False.
    ''' </summary>
    Private _configuredCanViewAmounts As Boolean
    ''' <summary>
    ''' Holds only the latest dashboard request made before the reference load finishes, with its
    ''' date selection and whether the page resets. It is consumed in BeginReferenceLoad.
    ''' </summary>
    Private ReadOnly _deferredLoadCoordinator As New VelratoWorkspaceDeferredLoadCoordinator()
    ''' <summary>
    ''' Tracks the reference-load state. TryBegin decides whether a load may start, MarkStale
    ''' whether a retry is due, and NeedsRestart whether activation or the notice retry should start
    ''' one.
    ''' </summary>
    Private ReadOnly _referenceLoadGate As New VelratoWorkspaceReferenceLoadGate()
    ''' <summary>
    ''' Versions ribbon rebuilds: BeginLoad hands out a version, and IsCurrent and CommitUpdate
    ''' reject work from a superseded load.
    ''' </summary>
    Private ReadOnly _dynamicRibbonManager As New SilaWorkspaceDynamicRibbonManager()
    ''' <summary>
    ''' Set once in FormClosing; most handlers return early when it is set.
    ''' </summary>
    Private _closing As Boolean
    ''' <summary>
    ''' Records manual and automatic loads. Its LoadStarted flag keeps the movement, page and
    ''' drill-down handlers idle until a load has begun.
    ''' </summary>
    Private ReadOnly _autoLoadEligibility As New SilaWorkspaceAutoLoadEligibility()
    ''' <summary>
    ''' Registers an idle request with the coordinator under SchedulerModuleKey. When auto-load is
    ''' switched off or the coordinator is unhealthy, it shows the on-demand prompt and schedules
    ''' nothing. The request supplies two stages (summary, then movement), a cancel hook, and a
    ''' context key built from the current dates and scope.
    ''' </summary>
    Private Sub ScheduleIdleAutoLoad()
        If Not VelratoWorkspacePerformanceOptions.AutoLoadAnalytics OrElse
           VelratoWorkspaceIdleAutoLoadCoordinator.HealthState <> VelratoWorkspaceAutoLoadHealthState.Healthy Then
            moduleDashboard.ShowFirstLoadOnDemand("التحميل التلقائي متوقف على هذا الجهاز. اضغط تحديث لعرض بيانات آخر 7 أيام.")
            Return
        End If
        VelratoWorkspaceIdleAutoLoadCoordinator.Schedule(New VelratoWorkspaceIdleAutoLoadRequest() With {
            .ModuleKey = SchedulerModuleKey,
            .CanExecute = Function() _autoLoadEligibility.CanStartAutomaticLoad() AndAlso CanContinueIdleAutoLoad(),
            .CanContinue = AddressOf CanContinueIdleAutoLoad,
            .ContextKeyFactory = Function()
                ' Built with the same scoping as the load stages, so the key describes the data
                ' that would actually be fetched.
                Dim ctx = moduleDashboard.CreateContext(ModuleDefinition)
                ApplyScopeToContext(ctx)
                Return SilaWorkspaceAnalyticsSnapshotCache.BuildKey(SchedulerModuleKey, "idle-auto", ctx)
            End Function,
            .OnStarting = Sub() _autoLoadEligibility.RecordAutomaticLoadStarting(),
            .LoadSummaryAndVisibleChartAsync = AddressOf RunAutoSummaryStageAsync,
            .LoadMovementFirstPageAsync = AddressOf RunAutoMovementStageAsync,
            .CancelActiveLoads = AddressOf LifecycleCancelPendingLoads
        })
    End Sub
    ''' <summary>
    ''' True only after the reference load has completed, while the dashboard is viewable, the form
    ''' is alive and the indicators tab is the visible view. Switching to my-work or closing makes
    ''' later stage checks fail.
    ''' </summary>
    Private Function CanContinueIdleAutoLoad() As Boolean
        Return _workspaceReady AndAlso _canViewDashboard AndAlso
               ModuleDefinition IsNot Nothing AndAlso moduleDashboard IsNot Nothing AndAlso
               Not IsDisposed AndAlso Not Disposing AndAlso
               _shell.IsIndicatorsVisibleView
    End Function
    ''' <summary>
    ''' The two-stage reveal holds the prepared summary and then prepares the movement page. Both
    ''' are bound together in CommitAutoReveal, and only if CanCommitAutoReveal still approves the
    ''' held payload.
    ''' </summary>
    Private ReadOnly _autoReveal As New SilaWorkspaceAutoRevealSequence(Of AutoSummaryPayload, VelratoWorkspaceMovementPage) With {
        .PrepareAnalyticsAsync = AddressOf PrepareAutoSummaryAsync,
        .PrepareMovementAsync = AddressOf PrepareAutoMovementAsync,
        .CanCommit = AddressOf CanCommitAutoReveal,
        .CommitReveal = AddressOf CommitAutoReveal
    }
    ''' <summary>
    ''' Attached to the designer's tabs. Its IndicatorsActivated event schedules idle auto-load and
    ''' its MyWorkActivated event cancels it.
    ''' </summary>
    Private WithEvents _shell As New VelratoWorkspaceModuleShell()
    ''' <summary>
    ''' Builds the quick-new list from the displayed module and maps command keys from myWork back
    ''' to definitions.
    ''' </summary>
    Private ReadOnly _myWorkCommands As New SilaWorkspaceMyWorkCommandList()
    ''' <summary>
    ''' The module last bound to myWork, kept so a theme change can rebuild its commands.
    ''' </summary>
    Private _displayedModule As VelratoWorkspaceModuleDefinition

    ''' <summary>
    ''' Attaches the shell with no third page and shows only commands in myWork until the reference
    ''' load supplies the per-sheet module. The handler on the static default look-and-feel is
    ''' removed in FormClosing; otherwise that static object would keep referencing the form.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        _shell.Attach(viewTabs, pageMyWork, Nothing, pageIndicators)
        myWork.ShowCommandsOnly(Nothing)
        AddHandler UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
        ApplyWorkspaceTheme()
    End Sub

    ''' <summary>
    ''' Rejects the held summary if it is incomplete, if the form may no longer continue, if the
    ''' user changed the date range since it was built, or if the dashboard's page differs from the
    ''' page the context was created for.
    ''' </summary>
    Private Function CanCommitAutoReveal(ByVal payload As AutoSummaryPayload) As Boolean
        If payload Is Nothing OrElse payload.Snapshot Is Nothing OrElse payload.Context Is Nothing Then Return False
        If Not CanContinueIdleAutoLoad() Then Return False
        If Not MatchesCurrentDateSelection(payload.Context) Then Return False
        Return moduleDashboard.CurrentPage = payload.Context.PageIndex
    End Function
    ''' <summary>
    ''' Suspending layout lets both bindings render in one pass, and Finally resumes layout even if
    ''' a bind throws.
    ''' </summary>
    Private Sub CommitAutoReveal(ByVal payload As AutoSummaryPayload, ByVal page As VelratoWorkspaceMovementPage)
        moduleDashboard.SuspendLayout()
        Try
            moduleDashboard.BindSnapshot(payload.Snapshot)
            moduleDashboard.BindMovementPage(page)
        Finally
            moduleDashboard.ResumeLayout(True)
        End Try
    End Sub
    ''' <summary>
    ''' Removes only this module's idle request from the coordinator; a running explicit load is not
    ''' touched.
    ''' </summary>
    Private Sub CancelIdleAutoLoad()
        VelratoWorkspaceIdleAutoLoadCoordinator.CancelModule(SchedulerModuleKey)
    End Sub
    ''' <summary>
    ''' Reached from the host and from the coordinator's CancelActiveLoads hook. Bumping
    ''' _refreshVersion stops an explicit refresh before its movement stage, Abandon drops any held
    ''' auto-reveal payload, and CancelCurrentLoad cancels the running Prepare call. While auto-load
    ''' is unhealthy the on-demand prompt is shown again.
    ''' </summary>
    Private Sub LifecycleCancelPendingLoads() Implements ISilaWorkspaceModuleLifecycle.CancelPendingLoads
        Interlocked.Increment(_refreshVersion)
        _autoReveal.Abandon()
        If VelratoWorkspaceIdleAutoLoadCoordinator.HealthState <> VelratoWorkspaceAutoLoadHealthState.Healthy Then
            moduleDashboard.ShowFirstLoadOnDemand("التحميل التلقائي متوقف على هذا الجهاز. اضغط تحديث لعرض بيانات آخر 7 أيام.")
        End If
        CancelCurrentLoad()
    End Sub
    ''' <summary>
    ''' Eviction is allowed whenever the form is neither disposed nor disposing.
    ''' </summary>
    Private ReadOnly Property ISilaWorkspaceModuleLifecycle_CanEvict As Boolean Implements ISilaWorkspaceModuleLifecycle.CanEvict
        Get
            Return Not IsDisposed AndAlso Not Disposing
        End Get
    End Property
    ''' <summary>
    ''' A persistent view exists while the dashboard control exists and is not disposed.
    ''' </summary>
    Private ReadOnly Property ISilaWorkspacePersistentViewModule_HasPersistentView As Boolean Implements ISilaWorkspacePersistentViewModule.HasPersistentView
        Get
            Return moduleDashboard IsNot Nothing AndAlso Not moduleDashboard.IsDisposed
        End Get
    End Property


    ''' <summary>
    ''' Recolors the form and rebuilds quick-new commands from the last displayed module.
    ''' </summary>
    Private Sub WorkspaceThemeChanged(ByVal sender As Object, ByVal e As EventArgs)
        ApplyWorkspaceTheme()
        RefreshMyWorkCommands(_displayedModule)
    End Sub

    ''' <summary>
    ''' The ribbon and myWork are bound to the same definition, so both offer the same commands.
    ''' </summary>
    Private Sub BindDisplayedModule(ByVal displayModule As VelratoWorkspaceModuleDefinition)
        workspaceRibbonSurface.BindModule(displayModule)
        RefreshMyWorkCommands(displayModule)
    End Sub

    ''' <summary>
    ''' Skipped while closing, when myWork is gone, or when no module is given. Otherwise it records
    ''' the module and rebinds commands built for the form's current DPI.
    ''' </summary>
    Private Sub RefreshMyWorkCommands(ByVal displayModule As VelratoWorkspaceModuleDefinition)
        If _closing OrElse IsDisposed OrElse Disposing OrElse myWork Is Nothing OrElse myWork.IsDisposed OrElse displayModule Is Nothing Then Return
        _displayedModule = displayModule
        myWork.BindQuickNew(_myWorkCommands.Build(displayModule, DeviceDpiOf(Me)))
    End Sub

    ''' <summary>
    ''' The key from myWork is mapped back to a command; if Find yields Nothing,
    ''' ExecuteModuleCommand ignores it.
    ''' </summary>
    Private Sub myWork_CommandRequested(ByVal commandKey As String) Handles myWork.CommandRequested
        If _closing OrElse IsDisposed OrElse Disposing Then Return
        ExecuteModuleCommand(_myWorkCommands.Find(commandKey))
    End Sub

    ''' <summary>
    ''' Explicit refreshes wait until the dashboard is viewable and its view has been created.
    ''' </summary>
    Private Function IndicatorsViewReady() As Boolean
        Return _canViewDashboard AndAlso moduleDashboard IsNot Nothing AndAlso moduleDashboard.IsViewCreated
    End Function

    ''' <summary>
    ''' Each time the indicators tab is shown, the view is created if needed and an idle auto-load
    ''' is scheduled.
    ''' </summary>
    Private Sub Shell_IndicatorsActivated(ByVal firstTime As Boolean) Handles _shell.IndicatorsActivated
        If _closing OrElse IsDisposed OrElse Disposing OrElse Not _canViewDashboard OrElse moduleDashboard Is Nothing OrElse ModuleDefinition Is Nothing Then Return
        moduleDashboard.EnsureView()
        ScheduleIdleAutoLoad()
    End Sub

    ''' <summary>
    ''' Leaving for my-work cancels the pending idle request, because CanContinueIdleAutoLoad would
    ''' fail there anyway.
    ''' </summary>
    Private Sub Shell_MyWorkActivated(ByVal firstTime As Boolean) Handles _shell.MyWorkActivated
        If _closing OrElse IsDisposed OrElse Disposing Then Return
        CancelIdleAutoLoad()
    End Sub

    ''' <summary>
    ''' The form and dashboard take the control color and the ribbon surface the window color.
    ''' UseBackColor must be set for a DevExpress appearance to honour BackColor.
    ''' </summary>
    Private Sub ApplyWorkspaceTheme()
        Appearance.BackColor = VelratoWorkspaceThemeHelper.ControlColor
        Appearance.Options.UseBackColor = True
        workspaceRibbonSurface.Appearance.BackColor = VelratoWorkspaceThemeHelper.WindowColor
        workspaceRibbonSurface.Appearance.Options.UseBackColor = True
        moduleDashboard.Appearance.BackColor = VelratoWorkspaceThemeHelper.ControlColor
        moduleDashboard.Appearance.Options.UseBackColor = True
    End Sub

    ''' <summary>
    ''' Order matters. The definition comes first, taken from the MDI parent's catalog when not
    ''' preset. Authorization is applied before the dashboard is initialized, so CanViewAmounts is
    ''' already narrowed. Then the catalog definition is bound and the reference load starts to
    ''' replace it. Without a definition the form stays empty.
    ''' </summary>
    Private Sub FrmWorkspaceForeignCurrency_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim mainForm As FrmMain = TryCast(MdiParent, FrmMain)
        If ModuleDefinition Is Nothing AndAlso mainForm IsNot Nothing Then
            ModuleDefinition = mainForm.GetWorkspaceCatalogModule("ForeignCurrency")
        End If
        If ModuleDefinition Is Nothing Then Return
        Text = ModuleDefinition.Caption
        ApplyWorkspaceAuthorization()
        moduleDashboard.InitializeDashboard(ModuleDefinition.Caption, VelratoWorkspaceThemeHelper.PrimaryColor, CanViewAmounts)
        ' Access state is applied again after InitializeDashboard, so the initialized dashboard
        ' receives it.
        ApplyDashboardAccessState()
        ' The catalog definition stays on display until BuildDisplayModule's per-sheet version is
        ' committed.
        BindDisplayedModule(ModuleDefinition)
        BeginReferenceLoad()
    End Sub

    ''' <summary>
    ''' A retry from the my-work notice proceeds only while the workspace is not ready and the gate
    ''' reports that a restart is needed.
    ''' </summary>
    Private Sub myWork_ReloadRequested() Handles myWork.ReloadRequested
        If _closing OrElse IsDisposed OrElse Disposing OrElse _workspaceReady OrElse Not _referenceLoadGate.NeedsRestart Then Return
        myWork.ClearNotice()
        BeginReferenceLoad()
    End Sub

    ''' <summary>
    ''' Restarts the reference load after a superseded or cancelled one, but not once closing or
    ''' lifetime cancellation has begun. BeginInvoke defers the restart to the message loop so the
    ''' current call unwinds first. InvalidOperationException is swallowed because the handle can be
    ''' destroyed between the check and the call.
    ''' </summary>
    Private Sub RetryStaleReferenceLoad()
        If _closing OrElse IsDisposed OrElse Disposing OrElse _lifetimeCancellation Is Nothing OrElse _lifetimeCancellation.IsCancellationRequested Then Return
        If Not _referenceLoadGate.MarkStale() OrElse Not IsHandleCreated Then Return
        Try
            BeginInvoke(New MethodInvoker(AddressOf BeginReferenceLoad))
        Catch ex As InvalidOperationException
        End Try
    End Sub

    ''' <summary>
    ''' Copies the catalog definition's identity. For each of document types 19 and 20 it then adds
    ''' a group with one large command per allowed sheet, taking image, source item and flags from
    ''' the catalog command for that type. For example, type 19 rows with SheetID 5 and 3 come back
    ''' sorted by SheetID, giving keys Currency.19.3 and Currency.19.5 with ItemOrder 1 and 2. These
    ''' groups take DisplayOrder 19 and 20.
    ''' </summary>
    Private Function BuildDisplayModule(ByVal sheets As DataTable, ByVal names As DataTable) As VelratoWorkspaceModuleDefinition
        Dim displayModule As New VelratoWorkspaceModuleDefinition() With {
            .Key = ModuleDefinition.Key,
            .Caption = ModuleDefinition.Caption,
            .Description = ModuleDefinition.Description,
            .SvgImage = ModuleDefinition.SvgImage,
            .RasterImage = ModuleDefinition.RasterImage,
            .DashboardProviderKey = ModuleDefinition.DashboardProviderKey
        }
        For Each documentType As Integer In New Integer() {19, 20}
            Dim sourceCommand As VelratoWorkspaceCommandDefinition = FindDocumentCommand(documentType)
            ' A type is skipped entirely when the catalog has no command for it or that command is
            ' not allowed.
            If sourceCommand Is Nothing OrElse Not sourceCommand.Allowed Then Continue For
            Dim commandGroup As New VelratoWorkspaceCommandGroupDefinition() With {
                .Key = "Currency." & documentType.ToString(CultureInfo.InvariantCulture),
                .Caption = DocumentTypeName(names, documentType),
                .DisplayOrder = documentType
            }
            ' A null sheets table gives no rows, so the group stays empty and is dropped below.
            Dim rows As DataRow() = If(sheets Is Nothing, New DataRow() {}, sheets.Select("DocumentType=" & documentType.ToString(CultureInfo.InvariantCulture), "SheetID"))
            Dim itemOrder As Integer = 0
            For Each row As DataRow In rows
                itemOrder += 1
                commandGroup.Commands.Add(New VelratoWorkspaceCommandDefinition() With {
                    .Key = commandGroup.Key & "." & Convert.ToInt32(row("SheetID"), CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture),
                    .Caption = Convert.ToString(row("SheetName")).Trim(),
                    .DisplayCaption = Convert.ToString(row("SheetName")).Trim(),
                    .SvgImage = sourceCommand.SvgImage,
                    .RasterImage = sourceCommand.RasterImage,
                    .SourceItem = sourceCommand.SourceItem,
                    .Allowed = sourceCommand.Allowed,
                    .Enabled = sourceCommand.Enabled,
                    .ItemOrder = itemOrder,
                    .RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large,
                    .SheetID = Convert.ToInt32(row("SheetID"), CultureInfo.InvariantCulture),
                    .BaseDocumentType = documentType,
                    .DocumentInfo = New VelratoWorkspaceDocumentCommandInfo() With {.DocumentType = documentType}
                })
            Next
            If commandGroup.Commands.Count > 0 Then displayModule.Groups.Add(commandGroup)
        Next
        AppendAdditionalCommands(displayModule)
        Return displayModule
    End Function

    ''' <summary>
    ''' Carries over the catalog's other allowed commands, leaving out the two document items and
    ''' any command of document type 19 or 20, since the per-sheet groups replace those. Groups keep
    ''' their catalog DisplayOrder sequence but are renumbered 1001, 1002 and so on, counting only
    ''' groups that keep a command, so they sort after the document groups.
    ''' </summary>
    Private Sub AppendAdditionalCommands(ByVal target As VelratoWorkspaceModuleDefinition)
        If ModuleDefinition Is Nothing OrElse ModuleDefinition.Groups Is Nothing Then Return
        Dim displayOrder As Integer = 1000
        For Each sourceGroup As VelratoWorkspaceCommandGroupDefinition In ModuleDefinition.Groups.OrderBy(Function(commandGroup) commandGroup.DisplayOrder)
            If sourceGroup Is Nothing OrElse sourceGroup.Commands Is Nothing Then Continue For
            Dim commands As List(Of VelratoWorkspaceCommandDefinition) = sourceGroup.Commands.Where(Function(command)
                    Dim itemName As String = If(command Is Nothing OrElse command.SourceItem Is Nothing, String.Empty, command.SourceItem.Name)
                    Return command IsNot Nothing AndAlso command.Allowed AndAlso
                        Not String.Equals(itemName, "BarCurrencyEsalShra", StringComparison.OrdinalIgnoreCase) AndAlso
                        Not String.Equals(itemName, "BarCurrencyEsalPay", StringComparison.OrdinalIgnoreCase) AndAlso
                        (command.DocumentInfo Is Nothing OrElse (command.DocumentInfo.DocumentType <> 19 AndAlso command.DocumentInfo.DocumentType <> 20))
                End Function).ToList()
            If commands.Count = 0 Then Continue For
            displayOrder += 1
            Dim additionalGroup As New VelratoWorkspaceCommandGroupDefinition() With {
                .Key = "Additional." & sourceGroup.Key,
                .Caption = sourceGroup.Caption,
                .DisplayOrder = displayOrder,
                .SourceGroup = sourceGroup.SourceGroup
            }
            additionalGroup.Commands.AddRange(commands)
            target.Groups.Add(additionalGroup)
        Next
    End Sub

    ''' <summary>
    ''' Returns the first catalog command whose document type matches or whose source item has the
    ''' fixed name for that type; any type other than 19 uses the second name. The search follows
    ''' the groups' stored order, not DisplayOrder.
    ''' </summary>
    Private Function FindDocumentCommand(ByVal documentType As Integer) As VelratoWorkspaceCommandDefinition
        If ModuleDefinition Is Nothing OrElse ModuleDefinition.Groups Is Nothing Then Return Nothing
        Dim itemName As String = If(documentType = 19, "BarCurrencyEsalShra", "BarCurrencyEsalPay")
        Dim validGroups As IEnumerable(Of VelratoWorkspaceCommandGroupDefinition) = ModuleDefinition.Groups.Where(Function(commandGroup) commandGroup IsNot Nothing AndAlso commandGroup.Commands IsNot Nothing)
        Dim allCommands As IEnumerable(Of VelratoWorkspaceCommandDefinition) = validGroups.SelectMany(Function(commandGroup) commandGroup.Commands)
        Return allCommands.FirstOrDefault(Function(command) command IsNot Nothing AndAlso
            ((command.DocumentInfo IsNot Nothing AndAlso command.DocumentInfo.DocumentType = documentType) OrElse
             (command.SourceItem IsNot Nothing AndAlso String.Equals(command.SourceItem.Name, itemName, StringComparison.OrdinalIgnoreCase))))
    End Function

    ''' <summary>
    ''' Uses the first matching row's name when it is non-empty after trimming. Otherwise it falls
    ''' back to a built-in caption: the first for type 19 and the second for any other type.
    ''' </summary>
    Private Shared Function DocumentTypeName(ByVal names As DataTable, ByVal documentType As Integer) As String
        If names IsNot Nothing Then
            Dim rows As DataRow() = names.Select("DocumentType=" & documentType.ToString(CultureInfo.InvariantCulture))
            If rows.Length > 0 Then
                Dim typeName As String = Convert.ToString(rows(0)("DocumentTypeName")).Trim()
                If typeName.Length > 0 Then Return typeName
            End If
        End If
        Return If(documentType = 19, "شراء العملات", "بيع العملات")
    End Function

    ''' <summary>
    ''' Shows the ribbon and dashboard, and restarts the reference load when an earlier one failed
    ''' or went stale.
    ''' </summary>
    Public Sub ActivateWorkspaceView() Implements ISilaWorkspaceActivatableModule.ActivateWorkspaceView
        If IsDisposed OrElse Disposing Then Return
        workspaceRibbonSurface.Visible = True
        workspaceRibbonSurface.ActivateWorkspaceView()
        moduleDashboard.Visible = True
        If Not _workspaceReady AndAlso Not _closing AndAlso _referenceLoadGate.NeedsRestart Then BeginReferenceLoad()
    End Sub

    ''' <summary>
    ''' Marks the module active with the load scheduler before anything else, so refreshes started
    ''' afterwards pass IsRefreshCurrent. Then the view is shown, and auto-load is scheduled if the
    ''' indicators tab is current.
    ''' </summary>
    Private Sub LifecycleActivate() Implements ISilaWorkspaceModuleLifecycle.Activate
        SilaWorkspaceActiveLoadScheduler.ActivateModule(SchedulerModuleKey)
        ActivateWorkspaceView()
        If _shell.IsIndicatorsVisibleView Then ScheduleIdleAutoLoad()
    End Sub

    ''' <summary>
    ''' Cancels idle work and running loads, then clears the scheduler's active mark. The bumped
    ''' _refreshVersion alone already stops an explicit refresh before its movement stage.
    ''' </summary>
    Private Sub LifecycleDeactivate() Implements ISilaWorkspaceModuleLifecycle.Deactivate
        CancelIdleAutoLoad()
        LifecycleCancelPendingLoads()
        SilaWorkspaceActiveLoadScheduler.CancelModule(SchedulerModuleKey)
    End Sub

    ''' <summary>
    ''' Every user-initiated load first cancels any idle auto-load under this key and records a
    ''' manual load.
    ''' </summary>
    Private Sub BeginExplicitLoad()
        VelratoWorkspaceIdleAutoLoadCoordinator.CancelForExplicitRequest(SchedulerModuleKey)
        _autoLoadEligibility.RecordManualLoad()
    End Sub

    ''' <summary>
    ''' For a form without an MDI parent, activation shows the view itself.
    ''' </summary>
    Private Sub FrmWorkspaceForeignCurrency_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        If MdiParent Is Nothing Then ActivateWorkspaceView()
    End Sub
    ''' <summary>
    ''' A refresh stays current only while no newer refresh or cancel has bumped the counter, the
    ''' form is open, and the scheduler still lists this module as active.
    ''' </summary>
    Private Function IsRefreshCurrent(ByVal refreshVersion As Long) As Boolean
        Return Interlocked.Read(_refreshVersion) = refreshVersion AndAlso
               Not _closing AndAlso Not IsDisposed AndAlso Not Disposing AndAlso
               SilaWorkspaceActiveLoadScheduler.IsActiveModule(SchedulerModuleKey)
    End Function
    Private Sub workspaceRibbonSurface_CommandRequested(ByVal command As VelratoWorkspaceCommandDefinition) Handles workspaceRibbonSurface.CommandRequested
        ExecuteModuleCommand(command)
    End Sub
    ''' <summary>
    ''' Sheet commands (positive SheetID and base document type) recheck the sheet against freshly
    ''' refreshed authorization and raise EsalRequested with record ID 0, or do nothing if the sheet
    ''' is no longer allowed. All other commands go to the host through CommandRequested.
    ''' </summary>
    Private Sub ExecuteModuleCommand(ByVal command As VelratoWorkspaceCommandDefinition)
        If command Is Nothing OrElse Not command.Allowed OrElse Not command.Enabled Then Return
        If command.SheetID > 0 AndAlso command.BaseDocumentType > 0 Then
            Dim authorization As SilaWorkspaceAuthorizationSnapshot = RefreshAuthorization()
            If authorization IsNot Nothing AndAlso authorization.IsSheetAllowed(command.SheetID) Then RaiseEvent EsalRequested(Me, command.BaseDocumentType, command.Caption, 0, command.SheetID)
        Else
            RaiseEvent CommandRequested(Me, command)
        End If
    End Sub
    ''' <summary>
    ''' Returns True when the request was queued because the reference load has not finished. The
    ''' latest request replaces any earlier one, carrying the dashboard's date selection when a
    ''' dashboard exists, and a reference load is started if none has begun. Returns False once
    ''' ready, and the caller then runs the request itself.
    ''' </summary>
    Private Function QueueDashboardRequestUntilReady(ByVal resetPage As Boolean) As Boolean
        If _deferredLoadCoordinator.IsReady Then Return False
        If moduleDashboard IsNot Nothing Then
            _deferredLoadCoordinator.QueueLatest(moduleDashboard.CurrentDateRangeSelection, resetPage)
        Else
            _deferredLoadCoordinator.QueueLatest(resetPage)
        End If
        If Not _referenceLoadGate.Started Then BeginReferenceLoad()
        Return True
    End Function

    ''' <summary>
    ''' Accepts a result only if the dashboard's current from and to dates, period key (ignoring
    ''' case) and date-range request version all equal the values captured in the context. With no
    ''' selection at all, any context matches.
    ''' </summary>
    Private Function MatchesCurrentDateSelection(ByVal context As VelratoWorkspaceModuleDashboardContext) As Boolean
        If context Is Nothing OrElse moduleDashboard Is Nothing Then Return False
        Dim selection = moduleDashboard.CurrentDateRangeSelection
        If selection Is Nothing Then Return True
        Return selection.FromDate = context.FromDate AndAlso
               selection.ToDate = context.ToDate AndAlso
               String.Equals(selection.PeriodKey, context.PeriodKey, StringComparison.OrdinalIgnoreCase) AndAlso
               selection.RequestVersion = context.DateRangeRequestVersion
    End Function
    ''' <summary>
    ''' Links the load to the form's lifetime and, when the token can be cancelled, to the caller's
    ''' token too. CancellationToken.None yields a source tied only to the lifetime.
    ''' </summary>
    Private Function CreateLinkedLoadTokenSource(ByVal externalToken As CancellationToken) As CancellationTokenSource
        If externalToken.CanBeCanceled Then
            Return CancellationTokenSource.CreateLinkedTokenSource(_lifetimeCancellation.Token, externalToken)
        End If
        Return CancellationTokenSource.CreateLinkedTokenSource(_lifetimeCancellation.Token)
    End Function
    Private Sub CancelCurrentLoad()
        CancelAndDispose(_loadCancellation)
        _loadInProgress = False
    End Sub

    ''' <summary>
    ''' The field is cleared before cancelling, so a re-entrant call sees Nothing instead of the
    ''' same source. Failures from cancellation callbacks arrive as AggregateException and are
    ''' ignored, as is an already disposed source.
    ''' </summary>
    Private Shared Sub CancelAndDispose(ByRef source As CancellationTokenSource)
        Dim current As CancellationTokenSource = source
        source = Nothing
        If current Is Nothing Then Return
        Try : current.Cancel() : Catch ex As ObjectDisposedException : Catch ex As AggregateException : End Try
        Try : current.Dispose() : Catch ex As ObjectDisposedException : End Try
    End Sub
    ''' <summary>
    ''' Opens the record behind a dashboard row. Each ID is read only if its column exists; the
    ''' record ID, sheet ID and base document type must all be positive and the sheet still allowed,
    ''' otherwise nothing happens. The title comes from the named title column when present,
    ''' otherwise from the form caption.
    ''' </summary>
    Private Sub moduleDashboard_DetailRowRequested(ByVal row As DataRow) Handles moduleDashboard.DetailRowRequested
        If row Is Nothing OrElse Not _canViewDashboard Then Return
        Dim esalId As Long = If(row.Table.Columns.Contains("RecordID"), CLng(OBJ.ToDec(row("RecordID"), Nothing)), 0)
        Dim sheetId As Integer = If(row.Table.Columns.Contains("SheetID"), CInt(OBJ.ToDec(row("SheetID"), Nothing)), 0)
        Dim docType As Integer = If(row.Table.Columns.Contains("BaseDocumentType"), CInt(OBJ.ToDec(row("BaseDocumentType"), Nothing)), 0)
        If esalId <= 0 OrElse sheetId <= 0 OrElse docType <= 0 Then Return
        Dim authorization As SilaWorkspaceAuthorizationSnapshot = RefreshAuthorization()
        If authorization Is Nothing OrElse Not authorization.IsSheetAllowed(sheetId) Then Return
        Dim title As String = If(row.Table.Columns.Contains("الدفتر"), Convert.ToString(row("الدفتر")), Text)
        RaiseEvent EsalRequested(Me, docType, title, esalId, sheetId)
    End Sub
    ''' <summary>
    ''' The first call records the caller's CanViewAmounts; every call recomputes dashboard access
    ''' and amount visibility. For example, configured True, provider True and authorization False
    ''' leaves CanViewAmounts False. A null authorization denies both.
    ''' </summary>
    Private Sub ApplyWorkspaceAuthorization()
        If Not _authorizationInitialized Then
            _authorizationInitialized = True
            _configuredCanViewAmounts = CanViewAmounts
        End If
        Dim authorization = RefreshAuthorization()
        _canViewDashboard = authorization IsNot Nothing AndAlso authorization.CanViewDashboard
        CanViewAmounts = _configuredCanViewAmounts AndAlso
                         _provider.CanViewAmounts AndAlso
                         authorization IsNot Nothing AndAlso authorization.CanViewAmounts
        ApplyDashboardAccessState()
    End Sub

    ''' <summary>
    ''' The shell always receives the access flag, but the dashboard's access state is set only when
    ''' access is allowed and is never switched back here.
    ''' </summary>
    Private Sub ApplyDashboardAccessState()
        _shell.ApplyAccess(_canViewDashboard, False)
        If _canViewDashboard Then
            moduleDashboard.SetAccessState(SilaWorkspaceDashboardAccessState.Allowed, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Returns the module's authorization after Refresh, or Nothing when there is no definition or
    ''' no authorization. The refreshed object is returned without being stored on the definition.
    ''' </summary>
    Private Function RefreshAuthorization() As SilaWorkspaceAuthorizationSnapshot
        Dim authorization As SilaWorkspaceAuthorizationSnapshot = If(ModuleDefinition Is Nothing, Nothing, ModuleDefinition.Authorization)
        If authorization IsNot Nothing Then authorization = authorization.Refresh()
        Return authorization
    End Function

    ''' <summary>
    ''' Stamps the authorization's data scope on the context and narrows its amount flag; a flag
    ''' that is already False stays False.
    ''' </summary>
    Private Sub ApplyScopeToContext(ByVal context As VelratoWorkspaceModuleDashboardContext)
        If context IsNot Nothing AndAlso ModuleDefinition IsNot Nothing AndAlso ModuleDefinition.Authorization IsNot Nothing Then
            context.DataScope = ModuleDefinition.Authorization.Scope
            context.CanViewAmounts = context.CanViewAmounts AndAlso ModuleDefinition.Authorization.CanViewAmounts
        End If
    End Sub

    ''' <summary>
    ''' The _closing flag makes a repeated FormClosing a no-op. Idle and reveal work is stopped
    ''' first. Both version counters are then bumped so any in-flight completion drops its result.
    ''' The lifetime source, to which every load token is linked, is released in FormClosed once the
    ''' close can no longer be cancelled.
    ''' </summary>
    Private Sub FrmWorkspaceForeignCurrency_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If _closing Then Return
        _closing = True
        CancelIdleAutoLoad()
        _autoReveal.Abandon()
        _workspaceReady = False
        _autoLoadEligibility.Reset()
        _deferredLoadCoordinator.Reset()
        Interlocked.Increment(_refreshVersion)
        Interlocked.Increment(_requestVersion)
        _dynamicRibbonManager.Dispose()
        CancelCurrentLoad()
        RemoveHandler UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
    End Sub

    Private Sub FrmWorkspaceForeignCurrency_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' Cancelling the lifetime source also cancels every load token linked to it and the
        ' reference fetches that use its token directly.
        CancelAndDispose(_lifetimeCancellation)
    End Sub

    ''' <summary>
    ''' The summary held between the auto-reveal stages, together with the context it was built
    ''' from, so CanCommitAutoReveal can compare dates and page.
    ''' </summary>
    Private NotInheritable Class AutoSummaryPayload
        Public Property Snapshot As SilaWorkspaceModuleDashboardSnapshot
        Public Property Context As VelratoWorkspaceModuleDashboardContext
    End Class

    ''' <summary>
    ''' Explicit refresh: loads the summary and binds it if the dates still match, then loads and
    ''' binds a movement page built from the same context. The movement stage is skipped when a
    ''' newer refresh or a cancel has bumped _refreshVersion in the meantime.
    ''' </summary>
    Private Async Function RefreshDashboardAsync() As Task
        If Not _canViewDashboard OrElse ModuleDefinition Is Nothing OrElse moduleDashboard Is Nothing OrElse IsDisposed OrElse Disposing OrElse Not IndicatorsViewReady() Then Return
        Dim refreshVersion As Long = Interlocked.Increment(_refreshVersion)
        Dim context As VelratoWorkspaceModuleDashboardContext = moduleDashboard.CreateContext(ModuleDefinition)
        ApplyScopeToContext(context)
        ' CancellationToken.None leaves only the form lifetime and the next Prepare call able to
        ' cancel this load.
        Dim snapshot As SilaWorkspaceModuleDashboardSnapshot = Await PrepareCurrencySnapshotAsync(context, CancellationToken.None)
        If snapshot IsNot Nothing AndAlso Not IsDisposed AndAlso Not Disposing AndAlso MatchesCurrentDateSelection(context) Then
            moduleDashboard.BindSnapshot(snapshot)
        End If
        If Not IsRefreshCurrent(refreshVersion) Then Return
        Dim page As VelratoWorkspaceMovementPage = Await PrepareCurrencyMovementAsync(context, CancellationToken.None)
        If page IsNot Nothing AndAlso Not IsDisposed AndAlso Not Disposing AndAlso MatchesCurrentDateSelection(context) Then
            moduleDashboard.BindMovementPage(page)
        End If
    End Function

    ''' <summary>
    ''' Cancels any running load, shows the loading state, and runs the provider through the
    ''' analytics gate under a cache key built from the context. It returns Nothing when the load
    ''' was cancelled, superseded by a later Prepare call, the form is going away, or the dates
    ''' changed. Errors show a retry message and write a trace entry, but only for the latest
    ''' request on a live form.
    ''' </summary>
    Private Async Function PrepareCurrencySnapshotAsync(ByVal context As VelratoWorkspaceModuleDashboardContext, ByVal externalToken As CancellationToken) As Task(Of SilaWorkspaceModuleDashboardSnapshot)
        If Not _canViewDashboard OrElse _provider Is Nothing OrElse ModuleDefinition Is Nothing OrElse moduleDashboard Is Nothing OrElse IsDisposed OrElse Disposing Then Return Nothing
        CancelAndDispose(_loadCancellation)
        _loadCancellation = CreateLinkedLoadTokenSource(externalToken)
        Dim token As CancellationToken = _loadCancellation.Token
        Dim requestVersion As Integer = Interlocked.Increment(_requestVersion)
        _loadInProgress = True
        moduleDashboard.SetLoading(True)
        moduleDashboard.ClearError()
        Try
            Dim snapshot As SilaWorkspaceModuleDashboardSnapshot = Await SilaWorkspaceAnalyticsExecutionGate.RunAsync(Of SilaWorkspaceModuleDashboardSnapshot)(
                SchedulerModuleKey,
                Function(gateToken) _provider.LoadAsync(context, gateToken),
                token,
                SilaWorkspaceAnalyticsSnapshotCache.BuildKey(SchedulerModuleKey, "summary", context),
                False,
                "summary")
            If token.IsCancellationRequested OrElse requestVersion <> _requestVersion OrElse IsDisposed OrElse Disposing OrElse Not MatchesCurrentDateSelection(context) Then Return Nothing
            Return snapshot
        Catch ex As OperationCanceledException
            Return Nothing
        Catch ex As Exception
            If Not token.IsCancellationRequested AndAlso requestVersion = _requestVersion AndAlso Not IsDisposed AndAlso Not Disposing Then
                moduleDashboard.ShowError("تعذر تحميل ملخص العملات الأجنبية. يمكنك إعادة المحاولة.")
                SilaWorkspacePerformanceTrace.Write("idle_auto.section_failed", SchedulerModuleKey, "scope=Summary;exception=" & ex.GetType().Name)
            End If
            Return Nothing
        Finally
            ' Only the latest request clears the loading state, since any later request owns that
            ' indicator.
            If requestVersion = _requestVersion Then _loadInProgress = False
            If requestVersion = _requestVersion AndAlso Not IsDisposed AndAlso Not Disposing Then moduleDashboard.SetLoading(False)
        End Try
    End Function

    ''' <summary>
    ''' Follows the summary pattern for a movement page, but the error message includes the
    ''' exception text. Both loads share _loadCancellation and _requestVersion, so starting either
    ''' one cancels the other.
    ''' </summary>
    Private Async Function PrepareCurrencyMovementAsync(ByVal context As VelratoWorkspaceModuleDashboardContext, ByVal externalToken As CancellationToken) As Task(Of VelratoWorkspaceMovementPage)
        If Not _canViewDashboard OrElse _pagedProvider Is Nothing OrElse ModuleDefinition Is Nothing OrElse moduleDashboard Is Nothing OrElse IsDisposed OrElse Disposing Then Return Nothing
        CancelAndDispose(_loadCancellation)
        _loadCancellation = CreateLinkedLoadTokenSource(externalToken)
        Dim token As CancellationToken = _loadCancellation.Token
        Dim requestVersion As Integer = Interlocked.Increment(_requestVersion)
        _loadInProgress = True
        moduleDashboard.SetLoading(True)
        moduleDashboard.ClearError()
        Try
            Dim page As VelratoWorkspaceMovementPage = Await SilaWorkspaceAnalyticsExecutionGate.RunAsync(Of VelratoWorkspaceMovementPage)(
                SchedulerModuleKey,
                Function(gateToken) _pagedProvider.LoadMovementPageAsync(context, gateToken),
                token,
                SilaWorkspaceAnalyticsSnapshotCache.BuildKey(SchedulerModuleKey, "movement", context),
                False,
                "movement")
            If token.IsCancellationRequested OrElse requestVersion <> _requestVersion OrElse IsDisposed OrElse Disposing OrElse Not MatchesCurrentDateSelection(context) Then Return Nothing
            Return page
        Catch ex As OperationCanceledException
            Return Nothing
        Catch ex As Exception
            If Not token.IsCancellationRequested AndAlso requestVersion = _requestVersion AndAlso Not IsDisposed AndAlso Not Disposing Then
                moduleDashboard.ShowError("تعذر تحميل سجل العملات الأجنبية: " & ex.Message)
            End If
            Return Nothing
        Finally
            If requestVersion = _requestVersion Then _loadInProgress = False
            If requestVersion = _requestVersion AndAlso Not IsDisposed AndAlso Not Disposing Then moduleDashboard.SetLoading(False)
        End Try
    End Function

    ''' <summary>
    ''' A full reload is queued with a page reset while not ready; otherwise it runs a
    ''' summary-plus-movement refresh.
    ''' </summary>
    Private Async Sub moduleDashboard_ReloadRequested() Handles moduleDashboard.ReloadRequested
        If _closing Then Return
        BeginExplicitLoad()
        If QueueDashboardRequestUntilReady(True) Then Return
        Await RefreshDashboardAsync()
    End Sub

    ''' <summary>
    ''' Does nothing until some load has started; then it reloads with argument 0, which keeps the
    ''' page already held by the dashboard context.
    ''' </summary>
    Private Async Sub moduleDashboard_MovementReloadRequested() Handles moduleDashboard.MovementReloadRequested
        If Not _autoLoadEligibility.LoadStarted Then Return
        BeginExplicitLoad()
        If QueueDashboardRequestUntilReady(False) Then Return
        Await RefreshMovementAsync(0)
    End Sub

    ''' <summary>
    ''' Loads the requested page; a value of 0 or less keeps the context's own page.
    ''' </summary>
    Private Async Sub moduleDashboard_PageRequested(ByVal pageIndex As Integer) Handles moduleDashboard.PageRequested
        If Not _autoLoadEligibility.LoadStarted Then Return
        BeginExplicitLoad()
        If QueueDashboardRequestUntilReady(False) Then Return
        Await RefreshMovementAsync(pageIndex)
    End Sub

    Private Async Sub moduleDashboard_DrilldownChanged() Handles moduleDashboard.DrilldownChanged
        If Not _autoLoadEligibility.LoadStarted Then Return
        BeginExplicitLoad()
        If QueueDashboardRequestUntilReady(False) Then Return
        Await RefreshMovementAsync(0)
    End Sub

    ''' <summary>
    ''' A positive pageIndex overrides the page in the context: PageRequested(3) loads page 3, while
    ''' 0 leaves CreateContext's page in place.
    ''' </summary>
    Private Async Function RefreshMovementAsync(Optional ByVal pageIndex As Integer = 0) As Task
        If Not _canViewDashboard OrElse ModuleDefinition Is Nothing OrElse moduleDashboard Is Nothing OrElse IsDisposed OrElse Disposing OrElse Not IndicatorsViewReady() Then Return
        Dim context As VelratoWorkspaceModuleDashboardContext = moduleDashboard.CreateContext(ModuleDefinition)
        ApplyScopeToContext(context)
        If pageIndex > 0 Then context.PageIndex = pageIndex
        Dim page As VelratoWorkspaceMovementPage = Await PrepareCurrencyMovementAsync(context, CancellationToken.None)
        If page IsNot Nothing AndAlso Not IsDisposed AndAlso Not Disposing AndAlso MatchesCurrentDateSelection(context) Then
            moduleDashboard.BindMovementPage(page)
        End If
    End Function

    ''' <summary>
    ''' Fetches both reference tables in parallel under the lifetime token. A result arriving while
    ''' closing, or from a load the ribbon manager no longer considers current, is discarded and a
    ''' retry is scheduled. On success the ribbon is rebuilt, the workspace marked ready, auto-load
    ''' scheduled and the queued request replayed. A failure of the current load is recorded in the
    ''' gate and shown on both tabs.
    ''' </summary>
    Private Async Sub BeginReferenceLoad()
        If _closing OrElse IsDisposed OrElse Disposing OrElse Not _referenceLoadGate.TryBegin() Then Return
        Dim loadVersion As Integer = _dynamicRibbonManager.BeginLoad(Nothing)
        Try
            Dim sheetsTask As Task(Of DataTable) = VelratoWorkspaceReferenceCache.LoadAllowedSheetsAsync(New Integer() {19, 20}, _lifetimeCancellation.Token)
            Dim namesTask As Task(Of DataTable) = VelratoWorkspaceReferenceCache.LoadDocumentTypeNamesAsync(New Integer() {19, 20}, _lifetimeCancellation.Token)
            Await Task.WhenAll(sheetsTask, namesTask)
            ' Checked again after the await because the form may have closed, or a newer load
            ' begun, while the fetches ran.
            If _closing OrElse IsDisposed OrElse Disposing OrElse _lifetimeCancellation.IsCancellationRequested OrElse Not _dynamicRibbonManager.IsCurrent(loadVersion) Then
                RetryStaleReferenceLoad()
                Return
            End If
            Dim displayModule As VelratoWorkspaceModuleDefinition = BuildDisplayModule(sheetsTask.Result, namesTask.Result)
            ' CommitUpdate applies the binding only while this load is still current; False means
            ' it was superseded.
            If Not _dynamicRibbonManager.CommitUpdate(loadVersion, workspaceRibbonSurface.WorkspaceRibbonControl, Sub() BindDisplayedModule(displayModule)) Then
                RetryStaleReferenceLoad()
                Return
            End If
            _dynamicRibbonManager.CompleteLoad(loadVersion)
            _workspaceReady = True
            _referenceLoadGate.MarkCompleted()
            myWork.ClearNotice()
            If _shell.IsIndicatorsVisibleView Then ScheduleIdleAutoLoad()
            Dim pendingSelection As VelratoWorkspaceDateRangeSelection = Nothing
            Dim resetPage As Boolean
            ' Marks the coordinator ready and hands back the latest queued request, so later
            ' requests run directly. The queued date selection is applied and the page reset
            ' before the refresh runs.
            Dim shouldRefresh As Boolean = _deferredLoadCoordinator.MarkReadyAndConsume(pendingSelection, resetPage)
            If moduleDashboard IsNot Nothing Then
                If pendingSelection IsNot Nothing Then moduleDashboard.ApplyCommittedDateRangeSelection(pendingSelection)
                If resetPage Then moduleDashboard.ResetPage()
            End If
            ' Refresh errors are shown on the dashboard here instead of reaching the outer
            ' handler, which would mark the reference load failed.
            If shouldRefresh AndAlso _canViewDashboard Then
                Try
                    Await RefreshDashboardAsync()
                Catch refreshEx As Exception When Not TypeOf refreshEx Is OperationCanceledException
                    moduleDashboard?.ShowError(refreshEx.Message)
                End Try
            End If
        Catch ex As OperationCanceledException
            ' A cancelled fetch schedules a retry, which RetryStaleReferenceLoad declines once
            ' lifetime cancellation or closing has begun.
            RetryStaleReferenceLoad()
        Catch ex As Exception
            ' A failure from a superseded load is handled like a stale result.
            If Not _dynamicRibbonManager.IsCurrent(loadVersion) Then
                RetryStaleReferenceLoad()
                Return
            End If
            _dynamicRibbonManager.FailLoad(loadVersion, ex.Message)
            _referenceLoadGate.MarkFailed()
            ' The failure is recorded even while closing, but messages are shown only on a live
            ' form.
            If _closing OrElse _lifetimeCancellation Is Nothing OrElse _lifetimeCancellation.IsCancellationRequested OrElse IsDisposed OrElse Disposing Then Return
            moduleDashboard.ShowError("تعذر تحميل إدارة العملات الأجنبية: " & ex.Message)
            myWork.ShowNotice("تعذر تحميل دفاتر العملات الأجنبية. " & VelratoFailureDiagnostics.CustomerMessage(ex.Message, "أعد المحاولة."), True)
        End Try
    End Sub

    ''' <summary>
    ''' A host-driven refresh acts only while the indicators tab is the visible view.
    ''' </summary>
    Public Async Sub RefreshWorkspaceData() Implements ISilaWorkspaceRefreshableModule.RefreshWorkspaceData
        If Not _shell.IsIndicatorsVisibleView Then Return
        BeginExplicitLoad()
        Await RefreshDashboardAsync()
    End Sub

    ''' <summary>
    ''' First coordinator stage: prepares and holds the summary. A cancelled token throws before any
    ''' work starts, and a form that may no longer continue yields Suppressed.
    ''' </summary>
    Private Async Function RunAutoSummaryStageAsync(ByVal externalToken As CancellationToken) As Task(Of SilaWorkspaceIdleAutoLoadStageResult)
        externalToken.ThrowIfCancellationRequested()
        If Not CanContinueIdleAutoLoad() Then Return SilaWorkspaceIdleAutoLoadStageResult.Suppressed
        Return Await _autoReveal.PrepareStageAsync(externalToken)
    End Function

    ''' <summary>
    ''' Second stage: prepares the movement page and commits both parts if CanCommitAutoReveal still
    ''' agrees.
    ''' </summary>
    Private Async Function RunAutoMovementStageAsync(ByVal token As CancellationToken) As Task(Of SilaWorkspaceIdleAutoLoadStageResult)
        token.ThrowIfCancellationRequested()
        If Not CanContinueIdleAutoLoad() OrElse _pagedProvider Is Nothing Then Return SilaWorkspaceIdleAutoLoadStageResult.Suppressed
        Return Await _autoReveal.RevealStageAsync(token)
    End Function

    ''' <summary>
    ''' Returns Nothing when the summary load was dropped, so nothing is held for the reveal.
    ''' </summary>
    Private Async Function PrepareAutoSummaryAsync(ByVal externalToken As CancellationToken) As Task(Of AutoSummaryPayload)
        Dim context As VelratoWorkspaceModuleDashboardContext = moduleDashboard.CreateContext(ModuleDefinition)
        ApplyScopeToContext(context)
        Dim snapshot As SilaWorkspaceModuleDashboardSnapshot = Await PrepareCurrencySnapshotAsync(context, externalToken)
        If snapshot Is Nothing Then Return Nothing
        Return New AutoSummaryPayload() With {.Snapshot = snapshot, .Context = context}
    End Function

    ''' <summary>
    ''' The auto-loaded movement page always starts at page 1, whatever page the dashboard holds;
    ''' CanCommitAutoReveal separately requires the dashboard's current page to equal the summary
    ''' context's page.
    ''' </summary>
    Private Async Function PrepareAutoMovementAsync(ByVal token As CancellationToken) As Task(Of VelratoWorkspaceMovementPage)
        Dim context As VelratoWorkspaceModuleDashboardContext = moduleDashboard.CreateContext(ModuleDefinition)
        ApplyScopeToContext(context)
        context.PageIndex = 1
        Return Await PrepareCurrencyMovementAsync(context, token)
    End Function
End Class
