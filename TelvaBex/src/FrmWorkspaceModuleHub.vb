' Hosts one workspace module as a form with a ribbon surface, a "my work" command list and an
' indicators dashboard. Allowed commands from any of these surfaces are forwarded to the main form
' through events. The dashboard loads asynchronously in two sections, a summary snapshot and a
' movement page. Each section has its own cancellation source and version counter, so only the
' newest request updates the screen, and a shared refresh version stops chained refreshes that
' have been superseded. Loads start either explicitly (reload, paging, drilldown, workspace
' refresh) or through an idle auto-load request that reveals the summary and the first movement
' page together. Lifecycle calls and form closing cancel all of this work.
Imports DevExpress.LookAndFeel

Partial Public Class FrmWorkspaceModuleHub
    Implements ISilaWorkspaceModuleRoot, ISilaWorkspaceRefreshableModule, ISilaWorkspaceActivatableModule,
        ISilaWorkspaceModuleLifecycle, ISilaWorkspacePersistentViewModule

    ''' <summary>
    ''' Must be set before Load runs. BindModule does nothing while it is Nothing, and most guards
    ''' below check it again.
    ''' </summary>
    Public Property ModuleDefinition As VelratoWorkspaceModuleDefinition Implements ISilaWorkspaceModuleRoot.ModuleDefinition
    ''' <summary>
    ''' Raised only for commands that are found, Allowed and Enabled, and only after the main form
    ''' has been told to begin command adoption.
    ''' </summary>
    Public Event CommandRequested(ownerForm As Form, command As VelratoWorkspaceCommandDefinition)
    ''' <summary>
    ''' Raised for dashboard rows that the AccountCards and hospital-module special cases below do
    ''' not consume.
    ''' </summary>
    Public Event DetailRequested(ownerForm As Form, row As DataRow)

    Public Sub New()
        InitializeComponent()
        ' The shell receives the tab control and both pages. From then on it raises
        ' IndicatorsActivated and MyWorkActivated when the user switches tabs.
        Me._shell.Attach(Me.viewTabs, Me.pageMyWork, Nothing, Me.pageIndicators)
        Me.myWork.ShowCommandsOnly(Nothing)
        ' UserLookAndFeel.Default is shared, so this subscription keeps the form referenced until
        ' FormClosing removes it.
        AddHandler UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
        Me.ApplyWorkspaceTheme()
    End Sub

    ''' <summary>
    ''' One key identifies this module to the load scheduler, the idle auto-load coordinator, the
    ''' execution gate and the cache keys. Without a usable definition key it falls back to the
    ''' type's full name, so all such hubs share that one key.
    ''' </summary>
    Private ReadOnly Property SchedulerModuleKey As String
        Get
            If Me.ModuleDefinition IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(Me.ModuleDefinition.Key) Then
                Return Me.ModuleDefinition.Key
            End If

            Return Me.GetType().FullName
        End Get
    End Property

    ''' <summary>
    ''' After a style change the colours are reapplied and the quick-new list is rebuilt, so both
    ''' match the new look.
    ''' </summary>
    Private Sub WorkspaceThemeChanged(sender As Object, e As EventArgs)
        Me.ApplyWorkspaceTheme()
        Me.RefreshMyWorkCommands()
    End Sub

    ''' <summary>
    ''' Each BackColor only takes effect because its UseBackColor option is switched on next to it.
    ''' </summary>
    Private Sub ApplyWorkspaceTheme()
        Me.Appearance.BackColor = VelratoWorkspaceThemeHelper.ControlColor
        Me.Appearance.Options.UseBackColor = True
        Me.workspaceRibbonSurface.Appearance.BackColor = VelratoWorkspaceThemeHelper.ControlColor
        Me.workspaceRibbonSurface.Appearance.Options.UseBackColor = True
        Me.moduleDashboard.Appearance.BackColor = VelratoWorkspaceThemeHelper.ControlColor
        Me.moduleDashboard.Appearance.Options.UseBackColor = True
    End Sub

    ''' <summary>
    ''' _workspaceReady is set last, after binding and shortcut-menu setup. CanContinueIdleAutoLoad
    ''' checks it, so no idle auto-load can proceed before Load has finished.
    ''' </summary>
    Private Sub FrmWorkspaceModuleHub_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        BindModule()

        Dim mainForm As FrmMain = TryCast(MyBase.MdiParent, FrmMain)
        If mainForm IsNot Nothing AndAlso Me.ModuleDefinition IsNot Nothing Then
            mainForm.ConfigureWorkspaceShortcutMenu(
                Me,
                Me.workspaceRibbonSurface.WorkspaceRibbonControl,
                Me.ModuleDefinition,
                Enumerable.Empty(Of Integer)())
        End If

        Me._workspaceReady = True
    End Sub

    ''' <summary>
    ''' The order matters here. ApplyWorkspaceAuthorization sets _canViewDashboard before SelectView
    ''' and InitializeDashboard use it. The providers also exist before the final access state is
    ''' applied.
    ''' </summary>
    Public Sub BindModule()
        If Me.ModuleDefinition Is Nothing Then
            Return
        End If

        Me.Text = Me.ModuleDefinition.Caption
        Me.workspaceRibbonSurface.BindModule(Me.ModuleDefinition)
        Me.RefreshMyWorkCommands()
        ' The factory may return Nothing. The paged provider is Nothing whenever the provider
        ' lacks the paged interface, and movement requests then fall back to reloading the
        ' summary.
        _dashboardProvider = SilaWorkspaceModuleDashboardProviderFactory.Create(Me.ModuleDefinition)
        _pagedDashboardProvider = TryCast(_dashboardProvider, ISilaWorkspacePagedModuleDashboardProvider)
        Me.ApplyWorkspaceAuthorization()
        Me.moduleDashboard.SelectView(Me.ModuleDefinition)
        Me.ConfigureContextualDashboardActions()
        ' Amounts are shown only when the provider, the dashboard permission and the module
        ' authorization all allow them.
        Me.moduleDashboard.InitializeDashboard(
            Me.ModuleDefinition.Caption,
            VelratoWorkspaceThemeHelper.PrimaryColor,
            _dashboardProvider IsNot Nothing AndAlso _dashboardProvider.CanViewAmounts AndAlso _canViewDashboard AndAlso
            Me.ModuleDefinition.Authorization IsNot Nothing AndAlso Me.ModuleDefinition.Authorization.CanViewAmounts)
        Me.ApplyDashboardAccessState()
    End Sub

    Private Sub workspaceRibbonSurface_CommandRequested(command As VelratoWorkspaceCommandDefinition) Handles workspaceRibbonSurface.CommandRequested
        ExecuteModuleCommand(command)
    End Sub

    Private Sub ExecuteModuleCommand(command As VelratoWorkspaceCommandDefinition)
        ' A missing, disallowed or disabled command is dropped silently.
        If command Is Nothing OrElse Not command.Allowed OrElse Not command.Enabled Then
            Return
        End If

        ' The main form is notified before the event is raised, so its adoption step is already in
        ' place when handlers run.
        BeginCommandAdoption()
        RaiseEvent CommandRequested(Me, command)
    End Sub

    Private Sub RefreshMyWorkCommands()
        ' This is called from BindModule and from theme changes. Either can happen while the form
        ' or the list is being torn down.
        If Me._closing OrElse MyBase.IsDisposed OrElse MyBase.Disposing OrElse Me.myWork Is Nothing OrElse
           Me.myWork.IsDisposed OrElse Me.ModuleDefinition Is Nothing Then
            Return
        End If

        ' The list is rebuilt from the definition at this form's DPI. Keys that myWork sends back
        ' are resolved against this latest build.
        Me.myWork.BindQuickNew(Me._myWorkCommands.Build(Me.ModuleDefinition, DeviceDpiOf(Me)))
    End Sub

    Private Sub myWork_CommandRequested(commandKey As String) Handles myWork.CommandRequested
        If Me._closing OrElse MyBase.IsDisposed OrElse MyBase.Disposing Then
            Return
        End If

        ' An unknown key produces whatever Find returns. ExecuteModuleCommand ignores Nothing.
        Dim command = Me._myWorkCommands.Find(commandKey)
        Me.ExecuteModuleCommand(command)
    End Sub

    Private Sub moduleDashboard_CommandRequested(commandName As String) Handles moduleDashboard.CommandRequested
        ' Dashboard command names are first matched against module commands. Unmatched names go to
        ' the main form as detail commands, and that path skips the Allowed/Enabled check.
        Dim moduleCommand = FindModuleCommand(commandName)
        If moduleCommand Is Nothing Then
            Dim mainForm As FrmMain = TryCast(MyBase.MdiParent, FrmMain)
            If mainForm IsNot Nothing Then
                mainForm.ExecuteWorkspaceDetailCommand(commandName, Me)
            End If

            Return
        End If

        If Not moduleCommand.Allowed OrElse Not moduleCommand.Enabled Then
            Return
        End If

        BeginCommandAdoption()
        RaiseEvent CommandRequested(Me, moduleCommand)
    End Sub

    Private Sub BeginCommandAdoption()
        ' When the form is not hosted in FrmMain, no adoption happens, but callers still raise
        ' CommandRequested.
        Dim mainForm As FrmMain = TryCast(MyBase.MdiParent, FrmMain)
        If mainForm IsNot Nothing Then
            mainForm.BeginWorkspaceCommandAdoption(Me)
        End If
    End Sub

    Public Sub ActivateWorkspaceView() Implements ISilaWorkspaceActivatableModule.ActivateWorkspaceView
        ' This can be reached from Activate or from the Activated event while the form is closing
        ' down.
        If MyBase.IsDisposed OrElse MyBase.Disposing Then
            Return
        End If

        Me.workspaceRibbonSurface.Visible = True
        Me.workspaceRibbonSurface.ActivateWorkspaceView()
        Me.moduleDashboard.Visible = True
    End Sub

    ''' <summary>
    ''' Set once in FormClosing and never cleared. Event handlers use it to ignore late callbacks.
    ''' </summary>
    Private _closing As Boolean
    ''' <summary>
    ''' Every load token is linked to this source, so cancelling it on close stops all in-flight
    ''' summary and movement loads.
    ''' </summary>
    Private _lifetimeCancellation As New System.Threading.CancellationTokenSource()
    Private _dashboardProvider As ISilaWorkspaceModuleDashboardProvider
    Private _pagedDashboardProvider As ISilaWorkspacePagedModuleDashboardProvider
    Private _summaryCancellation As System.Threading.CancellationTokenSource
    ''' <summary>
    ''' Incremented for each summary request. A completed load counts only if its version is still
    ''' the latest.
    ''' </summary>
    Private _summaryVersion As Integer
    Private _summaryLoadInProgress As Boolean
    ''' <summary>
    ''' Bumped by each full refresh, by every cancel and by closing. IsRefreshCurrent compares
    ''' against it so a superseded refresh stops after its summary stage.
    ''' </summary>
    Private _refreshVersion As Long
    Private _canViewDashboard As Boolean
    ''' <summary>
    ''' Records manual and automatic loads. LoadStarted gates the paging, drilldown and
    ''' movement-reload events.
    ''' </summary>
    Private ReadOnly _autoLoadEligibility As New SilaWorkspaceAutoLoadEligibility()
    ''' <summary>
    ''' Prepare summary, prepare movement, check and commit are supplied as callbacks. The sequence
    ''' decides when to call each one, and Abandon drops whatever it is holding.
    ''' </summary>
    Private ReadOnly _autoReveal As New SilaWorkspaceAutoRevealSequence(Of AutoSummaryPayload, VelratoWorkspaceMovementPage)() With {
        .PrepareAnalyticsAsync = AddressOf PrepareAutoSummaryAsync,
        .PrepareMovementAsync = AddressOf PrepareAutoMovementAsync,
        .CanCommit = AddressOf CanCommitAutoReveal,
        .CommitReveal = AddressOf CommitAutoReveal}
    Private _movementCancellation As System.Threading.CancellationTokenSource
    Private _movementVersion As Integer
    Private _movementLoadInProgress As Boolean
    ''' <summary>
    ''' True only between the end of Load and FormClosing. This confines idle auto-load to that
    ''' window.
    ''' </summary>
    Private _workspaceReady As Boolean
    Private WithEvents _shell As New VelratoWorkspaceModuleShell()
    Private ReadOnly _myWorkCommands As New SilaWorkspaceMyWorkCommandList()

    ''' <summary>
    ''' Keeps the context with the snapshot so CanCommitAutoReveal can check that the date selection
    ''' and page are unchanged before revealing.
    ''' </summary>
    Private NotInheritable Class AutoSummaryPayload
        Public Property Snapshot As SilaWorkspaceModuleDashboardSnapshot
        Public Property Context As VelratoWorkspaceModuleDashboardContext
    End Class

    ''' <summary>
    ''' Explicit summary load with no outside token. The result is bound only if the user's date
    ''' selection still matches the context it was requested for.
    ''' </summary>
    Private Async Function RefreshSummarySectionAsync(context As VelratoWorkspaceModuleDashboardContext) As Task
        Dim snapshot As SilaWorkspaceModuleDashboardSnapshot = Await Me.PrepareSummaryAsync(context, System.Threading.CancellationToken.None)
        If snapshot IsNot Nothing AndAlso Not MyBase.IsDisposed AndAlso Not MyBase.Disposing AndAlso Me.MatchesCurrentDateSelection(context) Then
            Me.moduleDashboard.BindSnapshot(snapshot)
        End If
    End Function

    ''' <summary>
    ''' Starting a summary load cancels the previous one. Its token is linked to the form's lifetime
    ''' and, when given, to the coordinator's token.
    ''' </summary>
    Private Async Function PrepareSummaryAsync(context As VelratoWorkspaceModuleDashboardContext, externalToken As System.Threading.CancellationToken) As Task(Of SilaWorkspaceModuleDashboardSnapshot)
        CancelAndDispose(Me._summaryCancellation)
        Me._summaryCancellation = Me.CreateLinkedLoadTokenSource(externalToken)
        Dim cancellation As System.Threading.CancellationTokenSource = Me._summaryCancellation
        Dim token As System.Threading.CancellationToken = cancellation.Token
        ' Example: two quick requests get versions 1 and 2. When request 1 finishes, 1 <> 2, so it
        ' returns Nothing, and its Finally leaves the loading flag to request 2.
        Dim version As Integer = Threading.Interlocked.Increment(Me._summaryVersion)
        Me._summaryLoadInProgress = True
        Me.UpdateDashboardLoadingState()

        Try
            ' The gate runs the provider load under the module key and a cache key built from the
            ' "summary" tag and the context. The provider gets the gate's own token.
            Dim snapshot As SilaWorkspaceModuleDashboardSnapshot = Await SilaWorkspaceAnalyticsExecutionGate.RunAsync(Of SilaWorkspaceModuleDashboardSnapshot)(
                Me.SchedulerModuleKey,
                Function(gateToken As System.Threading.CancellationToken) Me._dashboardProvider.LoadAsync(context, gateToken),
                token,
                SilaWorkspaceAnalyticsSnapshotCache.BuildKey(Me.SchedulerModuleKey, "summary", context),
                False,
                "summary")

            ' A result that arrives after cancellation, a newer request, disposal or a date change
            ' is discarded as Nothing.
            If token.IsCancellationRequested OrElse version <> Me._summaryVersion OrElse MyBase.IsDisposed OrElse MyBase.Disposing OrElse
               Not Me.MatchesCurrentDateSelection(context) Then
                Return Nothing
            End If

            Return snapshot
        Catch ex As OperationCanceledException
            Return Nothing
        Catch ex As Exception
            ' Errors are shown only for the current, uncancelled request, and the message includes
            ' the module caption. Stale failures stay silent.
            If Not token.IsCancellationRequested AndAlso version = Me._summaryVersion AndAlso Not MyBase.IsDisposed AndAlso Not MyBase.Disposing Then
                Me.moduleDashboard.ShowError("تعذر تحميل ملخص " & Me.ModuleDefinition.Caption & ". يمكنك إعادة المحاولة.")
            End If

            Return Nothing
        Finally
            ' Only the newest request clears the flag. The source is disposed only if the field
            ' still holds it; CancelAndDispose may already have cleared and disposed it.
            If version = Me._summaryVersion Then
                Me._summaryLoadInProgress = False
                If Object.ReferenceEquals(Me._summaryCancellation, cancellation) Then
                    cancellation.Dispose()
                    Me._summaryCancellation = Nothing
                End If
                Me.UpdateDashboardLoadingState()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Works like the summary path but binds a movement page.
    ''' </summary>
    Private Async Function RefreshMovementSectionAsync(context As VelratoWorkspaceModuleDashboardContext) As Task
        Dim page As VelratoWorkspaceMovementPage = Await Me.PrepareMovementSectionAsync(context, System.Threading.CancellationToken.None)
        If page IsNot Nothing AndAlso Not MyBase.IsDisposed AndAlso Not MyBase.Disposing AndAlso Me.MatchesCurrentDateSelection(context) Then
            Me.moduleDashboard.BindMovementPage(page)
        End If
    End Function

    ''' <summary>
    ''' Mirrors PrepareSummaryAsync with its own source, version and flag. It calls the paged
    ''' provider, which has to be non-null when this runs.
    ''' </summary>
    Private Async Function PrepareMovementSectionAsync(context As VelratoWorkspaceModuleDashboardContext, externalToken As System.Threading.CancellationToken) As Task(Of VelratoWorkspaceMovementPage)
        CancelAndDispose(Me._movementCancellation)
        Me._movementCancellation = Me.CreateLinkedLoadTokenSource(externalToken)
        Dim cancellation As System.Threading.CancellationTokenSource = Me._movementCancellation
        Dim token As System.Threading.CancellationToken = cancellation.Token
        Dim version As Integer = Threading.Interlocked.Increment(Me._movementVersion)
        Me._movementLoadInProgress = True
        Me.UpdateDashboardLoadingState()

        Try
            Dim page As VelratoWorkspaceMovementPage = Await SilaWorkspaceAnalyticsExecutionGate.RunAsync(Of VelratoWorkspaceMovementPage)(
                Me.SchedulerModuleKey,
                Function(gateToken As System.Threading.CancellationToken) Me._pagedDashboardProvider.LoadMovementPageAsync(context, gateToken),
                token,
                SilaWorkspaceAnalyticsSnapshotCache.BuildKey(Me.SchedulerModuleKey, "movement", context),
                False,
                "movement")

            If token.IsCancellationRequested OrElse version <> Me._movementVersion OrElse MyBase.IsDisposed OrElse MyBase.Disposing OrElse
               Not Me.MatchesCurrentDateSelection(context) Then
                Return Nothing
            End If

            Return page
        Catch ex As OperationCanceledException
            Return Nothing
        Catch ex As Exception
            If Not token.IsCancellationRequested AndAlso version = Me._movementVersion AndAlso Not MyBase.IsDisposed AndAlso Not MyBase.Disposing Then
                ' The failure message goes to both the movement area and the general error
                ' display.
                Dim message As String = "تعذر تحميل سجل " & Me.ModuleDefinition.Caption & ". يمكنك إعادة المحاولة."
                Me.moduleDashboard.ShowMovementError(message)
                Me.moduleDashboard.ShowError(message)
            End If

            Return Nothing
        Finally
            If version = Me._movementVersion Then
                Me._movementLoadInProgress = False
                If Object.ReferenceEquals(Me._movementCancellation, cancellation) Then
                    cancellation.Dispose()
                    Me._movementCancellation = Nothing
                End If
                Me.UpdateDashboardLoadingState()
            End If
        End Try
    End Function

    ''' <summary>
    ''' A user reload cancels any pending idle auto-load and records a manual load before the full
    ''' summary-then-movement refresh.
    ''' </summary>
    Private Async Sub moduleDashboard_ReloadRequested() Handles moduleDashboard.ReloadRequested
        If Me._closing Then
            Return
        End If

        Me.BeginExplicitLoad()
        Await Me.RefreshDashboardAsync()
    End Sub

    Private Async Sub moduleDashboard_MovementReloadRequested() Handles moduleDashboard.MovementReloadRequested
        ' Movement events are ignored until some load has started. This keeps events raised while
        ' the dashboard is being set up from starting a load.
        If Not Me._autoLoadEligibility.LoadStarted Then
            Return
        End If

        Me.BeginExplicitLoad()
        Await Me.RefreshMovementAsync(0)
    End Sub

    Private Async Sub moduleDashboard_PageRequested(pageIndex As Integer) Handles moduleDashboard.PageRequested
        ' The requested index is passed through. RefreshMovementAsync applies it only when it is
        ' above 0.
        If Not Me._autoLoadEligibility.LoadStarted Then
            Return
        End If

        Me.BeginExplicitLoad()
        Await Me.RefreshMovementAsync(pageIndex)
    End Sub

    Private Async Sub moduleDashboard_DrilldownChanged() Handles moduleDashboard.DrilldownChanged
        ' A drilldown change reloads the movement list from page 0, which keeps the page the fresh
        ' context carries.
        If Not Me._autoLoadEligibility.LoadStarted Then
            Return
        End If

        Me.BeginExplicitLoad()
        Await Me.RefreshMovementAsync(0)
    End Sub

    ''' <summary>
    ''' Without a paged provider, a movement request reloads only the summary. Example: pageIndex 3
    ''' sets context.PageIndex to 3, while 0 keeps the page CreateContext produced.
    ''' </summary>
    Private Async Function RefreshMovementAsync(Optional pageIndex As Integer = 0) As Task
        If Not Me._canViewDashboard OrElse Me.moduleDashboard Is Nothing OrElse Not Me.IndicatorsViewReady() Then
            Return
        End If

        If Me._pagedDashboardProvider Is Nothing Then
            If Me._dashboardProvider Is Nothing OrElse Me.ModuleDefinition Is Nothing OrElse MyBase.IsDisposed OrElse MyBase.Disposing Then
                Return
            End If

            Dim summaryContext As VelratoWorkspaceModuleDashboardContext = Me.moduleDashboard.CreateContext(Me.ModuleDefinition)
            Me.ApplyScopeToContext(summaryContext)
            Await Me.RefreshSummarySectionAsync(summaryContext)
            Return
        End If

        If Me.ModuleDefinition Is Nothing OrElse MyBase.IsDisposed OrElse MyBase.Disposing Then
            Return
        End If

        ' The previous error is cleared only on the paged path, right before a new movement load.
        Me.moduleDashboard.ClearError()
        Dim context As VelratoWorkspaceModuleDashboardContext = Me.moduleDashboard.CreateContext(Me.ModuleDefinition)
        Me.ApplyScopeToContext(context)
        If pageIndex > 0 Then
            context.PageIndex = pageIndex
        End If

        Await Me.RefreshMovementSectionAsync(context)
    End Function

    Public Async Sub RefreshWorkspaceData() Implements ISilaWorkspaceRefreshableModule.RefreshWorkspaceData
        ' Workspace refreshes are ignored while the my-work tab is the visible view.
        If Not Me._shell.IsIndicatorsVisibleView Then
            Return
        End If

        Me.BeginExplicitLoad()
        Await Me.RefreshDashboardAsync()
    End Sub

    Private Async Function RunAutoSummaryStageAsync(token As System.Threading.CancellationToken) As Task(Of SilaWorkspaceIdleAutoLoadStageResult)
        ' A cancelled coordinator token throws here instead of returning a result. A module that
        ' can no longer continue reports Suppressed.
        token.ThrowIfCancellationRequested()
        If Not Me.CanContinueIdleAutoLoad() Then
            Return SilaWorkspaceIdleAutoLoadStageResult.Suppressed
        End If

        Return Await Me._autoReveal.PrepareStageAsync(token)
    End Function

    Private Async Function RunAutoMovementStageAsync(token As System.Threading.CancellationToken) As Task(Of SilaWorkspaceIdleAutoLoadStageResult)
        token.ThrowIfCancellationRequested()
        ' Also Suppressed when there is no paged provider, so the reveal stage never needs the
        ' paged provider in that case.
        If Not Me.CanContinueIdleAutoLoad() OrElse Me._pagedDashboardProvider Is Nothing Then
            Return SilaWorkspaceIdleAutoLoadStageResult.Suppressed
        End If

        Return Await Me._autoReveal.RevealStageAsync(token)
    End Function

    ''' <summary>
    ''' The coordinator's token flows into PrepareSummaryAsync, where it is linked with the lifetime
    ''' token. A Nothing snapshot gives a Nothing payload.
    ''' </summary>
    Private Async Function PrepareAutoSummaryAsync(token As System.Threading.CancellationToken) As Task(Of AutoSummaryPayload)
        Dim context As VelratoWorkspaceModuleDashboardContext = Me.moduleDashboard.CreateContext(Me.ModuleDefinition)
        Me.ApplyScopeToContext(context)
        Dim snapshot As SilaWorkspaceModuleDashboardSnapshot = Await Me.PrepareSummaryAsync(context, token)
        If snapshot Is Nothing Then
            Return Nothing
        End If

        Return New AutoSummaryPayload() With {.Snapshot = snapshot, .Context = context}
    End Function

    Private Async Function PrepareAutoMovementAsync(token As System.Threading.CancellationToken) As Task(Of VelratoWorkspaceMovementPage)
        Dim context As VelratoWorkspaceModuleDashboardContext = Me.moduleDashboard.CreateContext(Me.ModuleDefinition)
        Me.ApplyScopeToContext(context)
        ' The automatic reveal always asks for page 1, whatever page the dashboard context held.
        context.PageIndex = 1
        Return Await Me.PrepareMovementSectionAsync(context, token)
    End Function

    ''' <summary>
    ''' Loads the summary first, then the movement page. After the summary await, the movement stage
    ''' is skipped if a newer refresh, a cancel or closing bumped _refreshVersion, or if this module
    ''' is no longer the scheduler's active one.
    ''' </summary>
    Private Async Function RefreshDashboardAsync() As Task
        If Not Me._canViewDashboard OrElse Me._dashboardProvider Is Nothing OrElse Me.ModuleDefinition Is Nothing OrElse
           Me.moduleDashboard Is Nothing OrElse MyBase.IsDisposed OrElse MyBase.Disposing OrElse Not Me.IndicatorsViewReady() Then
            Return
        End If

        Dim refreshVersion As Long = Threading.Interlocked.Increment(Me._refreshVersion)
        Me.moduleDashboard.ClearError()
        Dim summaryContext As VelratoWorkspaceModuleDashboardContext = Me.moduleDashboard.CreateContext(Me.ModuleDefinition)
        Me.ApplyScopeToContext(summaryContext)
        Await Me.RefreshSummarySectionAsync(summaryContext)

        If Not Me.IsRefreshCurrent(refreshVersion) OrElse Me._pagedDashboardProvider Is Nothing Then
            Return
        End If

        Dim movementContext As VelratoWorkspaceModuleDashboardContext = Me.moduleDashboard.CreateContext(Me.ModuleDefinition)
        Me.ApplyScopeToContext(movementContext)
        Await Me.RefreshMovementSectionAsync(movementContext)
    End Function

    Private Function IndicatorsViewReady() As Boolean
        ' IsViewCreated only becomes true once EnsureView has run, which happens when the
        ' indicators tab is activated.
        Return Me._canViewDashboard AndAlso Me.moduleDashboard IsNot Nothing AndAlso Me.moduleDashboard.IsViewCreated
    End Function

    Private Sub Shell_IndicatorsActivated(firstTime As Boolean) Handles _shell.IndicatorsActivated
        If Me._closing OrElse MyBase.IsDisposed OrElse MyBase.Disposing OrElse
           Not Me._canViewDashboard OrElse Me.moduleDashboard Is Nothing OrElse Me.ModuleDefinition Is Nothing Then
            Return
        End If

        ' The view is created before the auto-load is scheduled, because load paths require
        ' IndicatorsViewReady.
        Me.moduleDashboard.EnsureView()
        Me.ScheduleIdleAutoLoad()
    End Sub

    Private Sub Shell_MyWorkActivated(firstTime As Boolean) Handles _shell.MyWorkActivated
        If Me._closing OrElse MyBase.IsDisposed OrElse MyBase.Disposing Then
            Return
        End If

        ' Switching to my work cancels only the queued idle auto-load. Explicit loads already
        ' running continue.
        Me.CancelIdleAutoLoad()
    End Sub

    Private Sub IVelratoWorkspaceModuleLifecycle_Activate() Implements ISilaWorkspaceModuleLifecycle.Activate
        ' This module becomes the scheduler's active one first, because IsRefreshCurrent requires
        ' that to let a refresh continue.
        SilaWorkspaceActiveLoadScheduler.ActivateModule(Me.SchedulerModuleKey)
        Me.ActivateWorkspaceView()

        If Me._shell.IsIndicatorsVisibleView Then
            Me.ScheduleIdleAutoLoad()
        End If
    End Sub

    ''' <summary>
    ''' Deactivation cancels scheduled auto-load, bumps the refresh version, cancels both section
    ''' loads, then releases the module in the scheduler.
    ''' </summary>
    Private Sub LifecycleDeactivate() Implements ISilaWorkspaceModuleLifecycle.Deactivate
        Me.CancelIdleAutoLoad()
        Me.LifecycleCancelPendingLoads()
        SilaWorkspaceActiveLoadScheduler.CancelModule(Me.SchedulerModuleKey)
    End Sub

    Private Sub BeginExplicitLoad()
        ' Any explicit request pre-empts a queued idle auto-load for this module key and records
        ' that a manual load happened.
        VelratoWorkspaceIdleAutoLoadCoordinator.CancelForExplicitRequest(Me.SchedulerModuleKey)
        Me._autoLoadEligibility.RecordManualLoad()
    End Sub

    Private Sub ScheduleIdleAutoLoad()
        ' With auto-load switched off or the coordinator unhealthy, the dashboard shows a
        ' load-on-demand message and nothing is scheduled.
        If Not VelratoWorkspacePerformanceOptions.AutoLoadAnalytics OrElse VelratoWorkspaceIdleAutoLoadCoordinator.HealthState <> VelratoWorkspaceAutoLoadHealthState.Healthy Then
            Me.moduleDashboard.ShowFirstLoadOnDemand("التحميل التلقائي متوقف على هذا الجهاز. اضغط تحديث لعرض بيانات آخر 7 أيام.")
            Return
        End If

        ' CanExecute adds the eligibility check to the continuing conditions. ContextKeyFactory
        ' builds an "idle-auto" cache key from the current scoped context, evaluated when the
        ' coordinator calls it.
        Dim request As New VelratoWorkspaceIdleAutoLoadRequest() With {
            .ModuleKey = Me.SchedulerModuleKey,
            .CanExecute = Function() Me._autoLoadEligibility.CanStartAutomaticLoad() AndAlso Me.CanContinueIdleAutoLoad(),
            .CanContinue = AddressOf Me.CanContinueIdleAutoLoad,
            .ContextKeyFactory = Function()
                                     Dim context = Me.moduleDashboard.CreateContext(Me.ModuleDefinition)
                                     Me.ApplyScopeToContext(context)
                                     Return SilaWorkspaceAnalyticsSnapshotCache.BuildKey(Me.SchedulerModuleKey, "idle-auto", context)
                                 End Function,
            .OnStarting = Sub() Me._autoLoadEligibility.RecordAutomaticLoadStarting(),
            .LoadSummaryAndVisibleChartAsync = AddressOf Me.RunAutoSummaryStageAsync,
            .LoadMovementFirstPageAsync = AddressOf Me.RunAutoMovementStageAsync,
            .CancelActiveLoads = AddressOf Me.LifecycleCancelPendingLoads
        }

        VelratoWorkspaceIdleAutoLoadCoordinator.Schedule(request)
    End Sub

    ''' <summary>
    ''' Every condition is re-read on each call, so a tab switch, disposal or permission change
    ''' between stages stops the sequence.
    ''' </summary>
    Private Function CanContinueIdleAutoLoad() As Boolean
        Return Me._workspaceReady AndAlso Me._canViewDashboard AndAlso Me._dashboardProvider IsNot Nothing AndAlso
               Me.ModuleDefinition IsNot Nothing AndAlso Me.moduleDashboard IsNot Nothing AndAlso
               Not MyBase.IsDisposed AndAlso Not MyBase.Disposing AndAlso Me._shell.IsIndicatorsVisibleView
    End Function

    ''' <summary>
    ''' Example: if the user picks a new date range while the auto-load runs,
    ''' MatchesCurrentDateSelection fails and the prepared data is not shown. A changed current page
    ''' blocks it too.
    ''' </summary>
    Private Function CanCommitAutoReveal(payload As AutoSummaryPayload) As Boolean
        If payload Is Nothing OrElse payload.Snapshot Is Nothing OrElse payload.Context Is Nothing OrElse
           Not Me.CanContinueIdleAutoLoad() OrElse Not Me.MatchesCurrentDateSelection(payload.Context) OrElse
           Me.moduleDashboard.CurrentPage <> payload.Context.PageIndex Then
            Return False
        End If

        Return True
    End Function

    Private Sub CommitAutoReveal(payload As AutoSummaryPayload, page As VelratoWorkspaceMovementPage)
        ' Layout is suspended so the snapshot and page bind in one pass. Finally resumes it even
        ' if binding throws.
        Me.moduleDashboard.SuspendLayout()
        Try
            Me.moduleDashboard.BindSnapshot(payload.Snapshot)
            Me.moduleDashboard.BindMovementPage(page)
        Finally
            Me.moduleDashboard.ResumeLayout(True)
        End Try
    End Sub

    Private Sub CancelIdleAutoLoad()
        VelratoWorkspaceIdleAutoLoadCoordinator.CancelModule(Me.SchedulerModuleKey)
    End Sub

    Private Sub LifecycleCancelPendingLoads() Implements ISilaWorkspaceModuleLifecycle.CancelPendingLoads
        ' Only equality with _refreshVersion is ever checked, so this increment and the one in
        ' CancelDashboardLoad together just invalidate the current refresh.
        Threading.Interlocked.Increment(Me._refreshVersion)
        Me.CancelDashboardLoad()
    End Sub

    Private ReadOnly Property IVelratoWorkspaceModuleLifecycle_CanEvict() As Boolean Implements ISilaWorkspaceModuleLifecycle.CanEvict
        Get
            ' Eviction is allowed whenever the form is not disposed or disposing.
            Return Not MyBase.IsDisposed AndAlso Not MyBase.Disposing
        End Get
    End Property

    Private ReadOnly Property IVelratoWorkspacePersistentViewModule_HasPersistentView() As Boolean Implements ISilaWorkspacePersistentViewModule.HasPersistentView
        Get
            ' Reports a persistent view while the dashboard control exists and is undisposed.
            Return Me.moduleDashboard IsNot Nothing AndAlso Not Me.moduleDashboard.IsDisposed
        End Get
    End Property

    Private Sub FrmWorkspaceModuleHub_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        ' تفعيل فوري عند فتح موديول مستقل.
        If MyBase.MdiParent Is Nothing Then
            Me.ActivateWorkspaceView()
        End If
    End Sub

    ''' <summary>
    ''' A refresh stays current only while nothing has bumped the version, the form is open and the
    ''' scheduler still treats this module as active.
    ''' </summary>
    Private Function IsRefreshCurrent(refreshVersion As Long) As Boolean
        Return Threading.Interlocked.Read(Me._refreshVersion) = refreshVersion AndAlso
               Not Me._closing AndAlso Not MyBase.IsDisposed AndAlso Not MyBase.Disposing AndAlso
               SilaWorkspaceActiveLoadScheduler.IsActiveModule(Me.SchedulerModuleKey)
    End Function

    Private Function MatchesCurrentDateSelection(context As VelratoWorkspaceModuleDashboardContext) As Boolean
        ' Without a context the answer is False. Without any dashboard selection every context
        ' matches.
        If context Is Nothing OrElse Me.moduleDashboard Is Nothing Then
            Return False
        End If

        Dim selection = Me.moduleDashboard.CurrentDateRangeSelection
        If selection Is Nothing Then
            Return True
        End If

        ' Example: a context built under request version 4 fails once the user's new pick raises
        ' the selection to 5, even if the dates are equal. Period keys compare case-insensitively.
        Return selection.FromDate = context.FromDate AndAlso
               selection.ToDate = context.ToDate AndAlso
               String.Equals(selection.PeriodKey, context.PeriodKey, StringComparison.OrdinalIgnoreCase) AndAlso
               selection.RequestVersion = context.DateRangeRequestVersion
    End Function

    Private Function CreateLinkedLoadTokenSource(externalToken As System.Threading.CancellationToken) As System.Threading.CancellationTokenSource
        ' CancellationToken.None cannot be cancelled, so in that case the new source is linked
        ' only to the lifetime token.
        If externalToken.CanBeCanceled Then
            Return System.Threading.CancellationTokenSource.CreateLinkedTokenSource(Me._lifetimeCancellation.Token, externalToken)
        End If

        Return System.Threading.CancellationTokenSource.CreateLinkedTokenSource(Me._lifetimeCancellation.Token)
    End Function

    ''' <summary>
    ''' The version is bumped and the reveal abandoned. Both sources are cancelled, and the flags
    ''' are cleared right away, so the loading indicator turns off before the cancelled awaits
    ''' unwind.
    ''' </summary>
    Private Sub CancelDashboardLoad()
        Threading.Interlocked.Increment(Me._refreshVersion)
        Me._autoReveal.Abandon()
        ' In an unhealthy state the load-on-demand message replaces whatever the cancelled load
        ' would have shown.
        If VelratoWorkspaceIdleAutoLoadCoordinator.HealthState <> VelratoWorkspaceAutoLoadHealthState.Healthy Then
            Me.moduleDashboard.ShowFirstLoadOnDemand("التحميل التلقائي متوقف على هذا الجهاز. اضغط تحديث لعرض بيانات آخر 7 أيام.")
        End If
        CancelAndDispose(Me._summaryCancellation)
        CancelAndDispose(Me._movementCancellation)
        Me._summaryLoadInProgress = False
        Me._movementLoadInProgress = False
        Me.UpdateDashboardLoadingState()
    End Sub

    ''' <summary>
    ''' The caller's field is cleared first, so a pending Finally's ReferenceEquals test fails and
    ''' does not dispose the source again.
    ''' </summary>
    Private Shared Sub CancelAndDispose(ByRef cancellation As System.Threading.CancellationTokenSource)
        Dim cancellationToDispose = cancellation
        cancellation = Nothing

        If cancellationToDispose Is Nothing Then
            Return
        End If

        Try
            ' Cancel can throw an AggregateException from registered callbacks, or an
            ' ObjectDisposedException. Both are swallowed so disposal still runs.
            cancellationToDispose.Cancel()
        Catch ex As ObjectDisposedException
        Catch ex As AggregateException
        End Try

        Try
            cancellationToDispose.Dispose()
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    Private Sub UpdateDashboardLoadingState()
        If MyBase.IsDisposed OrElse MyBase.Disposing OrElse Me.moduleDashboard Is Nothing Then
            Return
        End If

        ' One indicator covers both sections and stays on while either load is running.
        Me.moduleDashboard.SetLoading(Me._summaryLoadInProgress OrElse Me._movementLoadInProgress)
    End Sub

    Private Sub ApplyWorkspaceAuthorization()
        Dim authorization = If(Me.ModuleDefinition Is Nothing, Nothing, Me.ModuleDefinition.Authorization)
        If authorization IsNot Nothing Then
            ' The refreshed authorization is held only in this local. Scope and amount checks
            ' elsewhere read ModuleDefinition.Authorization.
            authorization = authorization.Refresh()
        End If

        Me._canViewDashboard = authorization IsNot Nothing AndAlso authorization.CanViewDashboard
        Me.ApplyDashboardAccessState()
    End Sub

    Private Sub ApplyDashboardAccessState()
        ' The indicators page is reachable only with the dashboard permission and a provider. The
        ' dashboard control itself is always made visible.
        Me._shell.ApplyAccess(Me._canViewDashboard AndAlso Me._dashboardProvider IsNot Nothing, False)
        Me.moduleDashboard.Visible = True
        If Me._canViewDashboard Then
            Me.moduleDashboard.SetAccessState(SilaWorkspaceDashboardAccessState.Allowed, Nothing)
        End If
    End Sub

    Private Sub ConfigureContextualDashboardActions()
        If Me.moduleDashboard Is Nothing Then
            Return
        End If

        ' The command may be Nothing when the module defines no command with that name.
        Me.moduleDashboard.ConfigureRoomMovementReport(Me.FindModuleCommand("BarRoomHaraka"))
    End Sub

    Private Function FindModuleCommand(commandName As String) As VelratoWorkspaceCommandDefinition
        If Me.ModuleDefinition Is Nothing OrElse String.IsNullOrWhiteSpace(commandName) Then
            Return Nothing
        End If

        ' Null groups are skipped, and the first command in group order wins, matched
        ' case-insensitively by SourceItem name or by key.
        Return Me.ModuleDefinition.Groups _
            .Where(Function(group) group IsNot Nothing) _
            .SelectMany(Function(group) group.Commands) _
            .FirstOrDefault(Function(command)
                                Return command IsNot Nothing AndAlso
                                           ((command.SourceItem IsNot Nothing AndAlso
                                             String.Equals(command.SourceItem.Name, commandName, StringComparison.OrdinalIgnoreCase)) OrElse
                                            String.Equals(command.Key, commandName, StringComparison.OrdinalIgnoreCase))
                            End Function)
    End Function

    Private Sub ApplyScopeToContext(context As VelratoWorkspaceModuleDashboardContext)
        If context Is Nothing OrElse Me.ModuleDefinition Is Nothing OrElse Me.ModuleDefinition.Authorization Is Nothing Then
            Return
        End If

        context.DataScope = Me.ModuleDefinition.Authorization.Scope
        ' This can only narrow a permission. Example: a context with CanViewAmounts True under an
        ' authorization with False ends up False.
        context.CanViewAmounts = context.CanViewAmounts AndAlso Me.ModuleDefinition.Authorization.CanViewAmounts
    End Sub

    Private Sub moduleDashboard_DetailRowRequested(row As DataRow) Handles moduleDashboard.DetailRowRequested
        ' Authorization is re-read on every row request, so a revoked dashboard permission blocks
        ' details immediately.
        Me.ApplyWorkspaceAuthorization()
        If row Is Nothing OrElse Not Me._canViewDashboard Then
            Return
        End If

        If Me.ModuleDefinition IsNot Nothing AndAlso
           String.Equals(Me.ModuleDefinition.Key, "AccountCards", StringComparison.OrdinalIgnoreCase) AndAlso
           row.Table IsNot Nothing AndAlso row.Table.Columns.Contains("RecordID") Then
            ' A RecordID that converts to 0 or less skips the card. The row then falls through to
            ' the later checks.
            Dim recordId As Long = CLng(TelvaBexModule.OBJ.ToDec(row("RecordID"), Nothing))
            If recordId > 0 Then
                Dim cardForm As New TelvaBex.FrmTreeHaraka()
                cardForm.SelectedTreeID = recordId
                Dim rootForm As FrmMain = TryCast(MdiParent, FrmMain)
                ' The card is registered with the main form before it is shown, when there is one.
                If rootForm IsNot Nothing Then rootForm.RegisterWorkspaceFloatingForm(cardForm, Me)
                VelratoFormPlacement.CenterOnOwner(cardForm, Me, False)
                cardForm.Show(Me)
                cardForm.BringToFront()
                cardForm.Activate()
                Return
            End If
        End If

        If Me.ModuleDefinition IsNot Nothing AndAlso
           {"HospitalManagement", "HospitalMovement", "HospitalReception", "HospitalClinics", "HospitalInpatient"}.Any(Function(key) String.Equals(Me.ModuleDefinition.Key, key, StringComparison.OrdinalIgnoreCase)) AndAlso
           row.Table IsNot Nothing AndAlso row.Table.Columns.Contains("SickNo") Then
            ' Hospital modules open the patient through the main form. Without a positive SickNo
            ' or a main-form host, the row goes to DetailRequested instead.
            Dim patientNumber As Long = CLng(TelvaBexModule.OBJ.ToDec(row("SickNo"), Nothing))
            Dim mainForm As FrmMain = TryCast(Me.MdiParent, FrmMain)
            If patientNumber > 0 AndAlso mainForm IsNot Nothing Then
                mainForm.OpenWorkspaceHospitalPatient(Me, patientNumber)
                Return
            End If
        End If

        RaiseEvent DetailRequested(Me, row)
    End Sub

    Private Sub FrmWorkspaceModuleHub_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Repeated closing events are no-ops once _closing is set.
        If Me._closing Then
            Return
        End If

        ' Queued auto-load is stopped first and readiness cleared, so no callback can start or
        ' commit new work. Then loads are cancelled, the shared theme handler is removed, and the
        ' lifetime source cancels any token still linked to it.
        Me._closing = True
        Me.CancelIdleAutoLoad()
        Me._autoReveal.Abandon()
        Me._workspaceReady = False
        Me._autoLoadEligibility.Reset()
        Threading.Interlocked.Increment(Me._refreshVersion)
        Me.CancelDashboardLoad()
        RemoveHandler UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
        CancelAndDispose(Me._lifetimeCancellation)
    End Sub

    Private Sub FrmWorkspaceModuleHub_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode <> Keys.Escape Then
            Return
        End If

        ' Escape is marked handled and closes the form. Other keys pass through untouched.
        e.Handled = True
        Me.Close()
    End Sub

End Class
