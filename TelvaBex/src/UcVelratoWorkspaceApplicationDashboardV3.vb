' Hosts a set of dashboard views on tab pages, shows the one that matches a module's provider key,
' and passes the ISilaWorkspaceDashboardView calls through to it. Each view is built on first use
' by its Ensure function, kept in its field, and made the target of calls through ActivateView.
' When DeferViewCreation is on and no view exists yet, setters store their arguments in pending
' fields instead. EnsureView then builds the view, replays those values in a fixed order and
' clears them. Events from child views are raised outward only while their sender is the active
' view, and the background colour follows the global DevExpress look-and-feel.
Public Partial Class UcVelratoWorkspaceApplicationDashboardV3
    Implements ISilaWorkspaceDashboardView

    ''' <summary>
    ''' Says which first-load placeholder EnsureView must replay. None means neither ShowFirstLoad
    ''' call arrived while the view was pending.
    ''' </summary>
    Private Enum PendingFirstLoad
        None
        Preparing
        OnDemand
    End Enum

    Public Event ReloadRequested As ISilaWorkspaceDashboardView.ReloadRequestedEventHandler Implements ISilaWorkspaceDashboardView.ReloadRequested
    Public Event MovementReloadRequested As ISilaWorkspaceDashboardView.MovementReloadRequestedEventHandler Implements ISilaWorkspaceDashboardView.MovementReloadRequested
    Public Event PageRequested As ISilaWorkspaceDashboardView.PageRequestedEventHandler Implements ISilaWorkspaceDashboardView.PageRequested
    Public Event DetailRowRequested As ISilaWorkspaceDashboardView.DetailRowRequestedEventHandler Implements ISilaWorkspaceDashboardView.DetailRowRequested
    Public Event DrilldownChanged As ISilaWorkspaceDashboardView.DrilldownChangedEventHandler Implements ISilaWorkspaceDashboardView.DrilldownChanged
    ''' <summary>
    ''' Raised from two sources: the rooms view's CommandRequested, which is not filtered by active
    ''' view, and a module view's MetricCommandRequested, which is filtered.
    ''' </summary>
    Public Event CommandRequested(commandName As String)

    ''' <summary>
    ''' Each field stays Nothing until its Ensure function first runs. After that the view stays on
    ''' its tab page with its relay handlers attached, even when another view becomes active.
    ''' </summary>
    Private viewAccountCards As UcWorkspaceAccountCardsDashboard
    Private viewForeignCurrency As UcWorkspaceForeignCurrencyDashboard
    Private viewFixedAssets As UcWorkspaceFixedAssetsDashboard
    Private viewPayroll As UcWorkspacePayrollDashboard
    Private viewRooms As UcWorkspaceRoomsDashboard
    Private viewHospital As UcWorkspaceHospitalDashboard
    Private viewSystemStatus As UcWorkspaceSystemStatusDashboard
    Private viewProjects As UcWorkspaceProjectsDashboard
    Private viewBranches As UcWorkspaceBranchesDashboard
    Private viewCommands As UcWorkspaceCommandsDashboard

    ''' <summary>
    ''' Target of every forwarded call. Nothing only before the first activation, because nothing
    ''' sets it back to Nothing. Once set, ViewPending is False for good.
    ''' </summary>
    Private _activeView As ISilaWorkspaceDashboardView
    Private _roomMovementReportCommand As VelratoWorkspaceCommandDefinition
    Private _deferViewCreation As Boolean
    ''' <summary>
    ''' Already trimmed and upper-cased by SelectView. Empty or unknown keys select the commands
    ''' view.
    ''' </summary>
    Private _requestedProviderKey As String = String.Empty
    ''' <summary>
    ''' Kept on every InitializeDashboard call, whether or not the view is pending, so EnsureView
    ''' can replay the most recent values into a view built later.
    ''' </summary>
    Private _initializeRequested As Boolean
    Private _requestedTitle As String
    Private _requestedAccentColor As Color
    Private _requestedCanViewAmounts As Boolean = True
    ''' <summary>
    ''' Pending fields are written only while ViewPending is True. For each one the last call wins,
    ''' and EnsureView resets all of them after replaying.
    ''' </summary>
    Private _pendingSelection As VelratoWorkspaceDateRangeSelection
    ''' <summary>
    ''' Separate flag because Allowed is both a real state and the default, so the stored state
    ''' alone can't show whether SetAccessState was called.
    ''' </summary>
    Private _pendingAccessStateSet As Boolean
    Private _pendingAccessState As SilaWorkspaceDashboardAccessState = SilaWorkspaceDashboardAccessState.Allowed
    Private _pendingAccessMessage As String
    Private _pendingFirstLoadKind As PendingFirstLoad = PendingFirstLoad.None
    Private _pendingFirstLoadReason As String
    Private _pendingError As String
    Private _pendingMovementError As String
    Private _pendingLoading As Boolean

    Public Sub New()
        InitializeComponent()
        ' The handler is on a static event, so Disposed must remove it, or the shared
        ' look-and-feel object would keep this control reachable.
        AddHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
        ApplyWorkspaceTheme()
    End Sub

    Private Sub WorkspaceThemeChanged(sender As Object, e As EventArgs)
        ApplyWorkspaceTheme()
    End Sub

    ''' <summary>
    ''' Sets one colour on the control, the layout, the tab control and every page. DevExpress
    ''' appearances also need their UseBackColor options set, or the BackColor is ignored.
    ''' </summary>
    Private Sub ApplyWorkspaceTheme()
        Dim workspaceColor = VelratoWorkspaceThemeHelper.ControlColor
        Appearance.BackColor = workspaceColor
        Appearance.Options.UseBackColor = True
        BackColor = workspaceColor
        layoutWorkspace.Appearance.Control.BackColor = workspaceColor
        layoutWorkspace.Appearance.Control.Options.UseBackColor = True
        layoutWorkspace.Appearance.ControlDisabled.BackColor = workspaceColor
        layoutWorkspace.Appearance.ControlDisabled.Options.UseBackColor = True
        layoutWorkspace.BackColor = workspaceColor
        viewsTabs.BackColor = workspaceColor
        viewsTabs.AppearancePage.Header.BackColor = workspaceColor
        viewsTabs.AppearancePage.Header.Options.UseBackColor = True

        ' Pages are listed by hand. A new tab page must be added here, or it keeps the old colour
        ' after a theme change.
        For Each page In New DevExpress.XtraTab.XtraTabPage() {
            pageAccountCards,
            pageForeignCurrency,
            pageFixedAssets,
            pagePayroll,
            pageRooms,
            pageHospital,
            pageSystemStatus,
            pageProjects,
            pageBranches,
            pageCommands
        }
            page.BackColor = workspaceColor
        Next

        ' Passing True repaints child controls too, so the hosted dashboards pick up the new
        ' colour straight away.
        Invalidate(True)
    End Sub

    <System.ComponentModel.Category("Velrato Workspace")>
    <System.ComponentModel.Description("Create the dashboard view only when EnsureView is called; earlier calls are remembered and replayed.")>
    <System.ComponentModel.DefaultValue(False)>
    Public Property DeferViewCreation() As Boolean
        Get
            Return _deferViewCreation
        End Get
        Set(value As Boolean)
            ' Has effect only while no view is active, since ViewPending also needs _activeView to
            ' be Nothing.
            _deferViewCreation = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property IsViewCreated() As Boolean
        Get
            Return _activeView IsNot Nothing
        End Get
    End Property

    Public Sub EnsureView()
        ' Runs only when no view exists and the control isn't being torn down. It does not check
        ' DeferViewCreation, so it also builds the view eagerly when deferral is off.
        If _activeView Is Nothing AndAlso Not IsDisposed AndAlso Not Disposing Then
            ActivateRequestedView()

            If _activeView IsNot Nothing Then
                ' Replay order is: initialize, date range, access state, first-load placeholder,
                ' movement error, general error, then loading. Each later call finds the earlier
                ' state already applied to the view.
                If _initializeRequested Then
                    _activeView.InitializeDashboard(_requestedTitle, _requestedAccentColor, _requestedCanViewAmounts)
                End If

                ' The date range, the first-load placeholder and the movement error exist only on
                ' UcWorkspaceModuleDashboard. For other view types these pending values are
                ' discarded.
                Dim moduleView As UcWorkspaceModuleDashboard = TryCast(_activeView, UcWorkspaceModuleDashboard)
                If _pendingSelection IsNot Nothing AndAlso moduleView IsNot Nothing Then
                    moduleView.ApplyCommittedDateRangeSelection(_pendingSelection)
                End If

                If _pendingAccessStateSet Then
                    _activeView.SetAccessState(_pendingAccessState, _pendingAccessMessage)
                End If

                If moduleView IsNot Nothing Then
                    Select Case _pendingFirstLoadKind
                        Case PendingFirstLoad.Preparing
                            moduleView.ShowFirstLoadPreparing()
                        Case PendingFirstLoad.OnDemand
                            moduleView.ShowFirstLoadOnDemand(_pendingFirstLoadReason)
                    End Select
                End If

                If Not String.IsNullOrWhiteSpace(_pendingMovementError) AndAlso moduleView IsNot Nothing Then
                    moduleView.ShowMovementError(_pendingMovementError)
                End If

                If Not String.IsNullOrWhiteSpace(_pendingError) Then
                    _activeView.ShowError(_pendingError)
                End If

                ' Only True is replayed. A pending False means nothing to apply to a new view.
                If _pendingLoading Then
                    _activeView.SetLoading(True)
                End If

                ' Clearing is safe because _activeView is now set. ViewPending stays False
                ' afterwards, so these fields are never filled again.
                _pendingSelection = Nothing
                _pendingAccessStateSet = False
                _pendingAccessMessage = Nothing
                _pendingFirstLoadKind = PendingFirstLoad.None
                _pendingFirstLoadReason = Nothing
                _pendingError = Nothing
                _pendingMovementError = Nothing
                _pendingLoading = False
            End If
        End If
    End Sub

    Public ReadOnly Property ViewKind() As SilaWorkspaceDashboardViewKind _
        Implements ISilaWorkspaceDashboardView.ViewKind
        Get
            ' Reports CommandsOnly before any view exists, without creating one. CommandsOnly is
            ' the commands view's fallback role.
            Return If(_activeView Is Nothing, SilaWorkspaceDashboardViewKind.CommandsOnly, _activeView.ViewKind)
        End Get
    End Property

    Public Sub SelectView(moduleDefinition As VelratoWorkspaceModuleDefinition)
        ' Normalizes the key. For example, " accountcards " becomes "ACCOUNTCARDS". A Nothing
        ' module or key becomes empty and later maps to the commands view.
        _requestedProviderKey = If(moduleDefinition?.DashboardProviderKey, String.Empty).Trim().ToUpperInvariant()
        ' While pending, only the key is stored and EnsureView builds that view later. Once any
        ' view exists, switching happens at once, even with deferral on.
        If Not ViewPending Then
            ActivateRequestedView()
        End If
    End Sub

    Private Sub ActivateRequestedView()
        ' Five hospital keys share one view and page. Any key not listed, including empty, falls
        ' to the commands view.
        Select Case _requestedProviderKey
            Case "ACCOUNTCARDS"
                ActivateView(EnsureAccountCardsView(), pageAccountCards)
            Case "RECEIPTS.FOREIGNCURRENCY"
                ActivateView(EnsureForeignCurrencyView(), pageForeignCurrency)
            Case "FIXEDASSETS"
                ActivateView(EnsureFixedAssetsView(), pageFixedAssets)
            Case "PAYROLL"
                ActivateView(EnsurePayrollView(), pagePayroll)
            Case "ROOMS"
                ActivateView(EnsureRoomsView(), pageRooms)
            Case "HOSPITAL.MANAGEMENT", "HOSPITAL.MOVEMENT", "HOSPITAL.RECEPTION", "HOSPITAL.CLINICS", "HOSPITAL.INPATIENT"
                ActivateView(EnsureHospitalView(), pageHospital)
            Case "SYSTEMSTATUS"
                ActivateView(EnsureSystemStatusView(), pageSystemStatus)
            Case "PROJECTS"
                ActivateView(EnsureProjectsView(), pageProjects)
            Case "BRANCHES"
                ActivateView(EnsureBranchesView(), pageBranches)
            Case Else
                ActivateView(EnsureCommandsView(), pageCommands)
        End Select
    End Sub

    Public Sub ConfigureRoomMovementReport(command As VelratoWorkspaceCommandDefinition)
        ' Only a non-Nothing, Allowed command is kept. Anything else clears the report button.
        _roomMovementReportCommand = If(command IsNot Nothing AndAlso command.Allowed, command, Nothing)
        ' If the rooms view doesn't exist yet, EnsureRoomsView applies the stored command when it
        ' creates or reactivates the view.
        If viewRooms IsNot Nothing Then
            ApplyRoomMovementReportCommand(viewRooms)
        End If
    End Sub

    Private Sub ApplyRoomMovementReportCommand(view As UcWorkspaceRoomsDashboard)
        Dim command = _roomMovementReportCommand
        If command Is Nothing Then
            ' With no command, the view gets an empty caption, no images and both flags False.
            view.ConfigureRoomMovementReport(String.Empty, Nothing, Nothing, False, False)
            Return
        End If

        ' Caption order is DisplayCaption, then Caption, then SourceItem.Caption, each trimmed.
        ' For example, DisplayCaption "  " and Caption "Movement" give "Movement".
        Dim caption As String = (If(command.DisplayCaption, String.Empty)).Trim()
        If caption.Length = 0 Then caption = (If(command.Caption, String.Empty)).Trim()
        If caption.Length = 0 AndAlso command.SourceItem IsNot Nothing Then
            caption = (If(command.SourceItem.Caption, String.Empty)).Trim()
        End If

        ' The fourth argument is True whenever a command is stored. Enabled comes from the command
        ' itself.
        view.ConfigureRoomMovementReport(caption, command.SvgImage, command.RasterImage, True, command.Enabled)
    End Sub

    Public Sub InitializeDashboard(title As String, accentColor As Color, canViewAmounts As Boolean) _
        Implements ISilaWorkspaceDashboardView.InitializeDashboard
        _requestedTitle = title
        _requestedAccentColor = accentColor
        _requestedCanViewAmounts = canViewAmounts
        _initializeRequested = True
        ' While pending, this also drops any stored date range. ApplyCommittedDateRangeSelection
        ' must therefore come after InitializeDashboard, or the selection is lost.
        If ViewPending Then
            _pendingSelection = Nothing
            Return
        End If
        ' ActiveView may build the requested view here when deferral is off.
        ActiveView.InitializeDashboard(title, accentColor, canViewAmounts)
    End Sub

    Public Function CreateContext(moduleDefinition As VelratoWorkspaceModuleDefinition) _
        As VelratoWorkspaceModuleDashboardContext Implements ISilaWorkspaceDashboardView.CreateContext
        ' Data calls force the view into existence even under deferral, so pending state is
        ' replayed before the context, snapshot or page is handled.
        EnsureView()
        Return ActiveView.CreateContext(moduleDefinition)
    End Function

    Public Sub BindSnapshot(snapshot As SilaWorkspaceModuleDashboardSnapshot) _
        Implements ISilaWorkspaceDashboardView.BindSnapshot
        EnsureView()
        ActiveView.BindSnapshot(snapshot)
    End Sub

    Public Sub BindMovementPage(page As VelratoWorkspaceMovementPage) _
        Implements ISilaWorkspaceDashboardView.BindMovementPage
        EnsureView()
        ActiveView.BindMovementPage(page)
    End Sub

    Public Sub SetLoading(isLoading As Boolean) _
        Implements ISilaWorkspaceDashboardView.SetLoading
        If ViewPending Then
            _pendingLoading = isLoading
            Return
        End If
        ActiveView.SetLoading(isLoading)
    End Sub

    Public Sub ShowFirstLoadPreparing()
        ' A later call of either ShowFirstLoad method replaces this one. Preparing clears any
        ' stored OnDemand reason.
        If ViewPending Then
            _pendingFirstLoadKind = PendingFirstLoad.Preparing
            _pendingFirstLoadReason = Nothing
            Return
        End If

        Dim moduleView = TryCast(ActiveView, UcWorkspaceModuleDashboard)
        ' Views that aren't module dashboards have no first-load placeholder, so the call is
        ' dropped.
        If moduleView IsNot Nothing Then
            moduleView.ShowFirstLoadPreparing()
        End If
    End Sub

    Public Sub ShowFirstLoadOnDemand(reason As String)
        If ViewPending Then
            _pendingFirstLoadKind = PendingFirstLoad.OnDemand
            _pendingFirstLoadReason = reason
            Return
        End If

        Dim moduleView = TryCast(ActiveView, UcWorkspaceModuleDashboard)
        If moduleView IsNot Nothing Then
            moduleView.ShowFirstLoadOnDemand(reason)
        End If
    End Sub

    Public Sub SetAccessState(state As SilaWorkspaceDashboardAccessState, _
                              Optional message As String = Nothing) _
        Implements ISilaWorkspaceDashboardView.SetAccessState
        ' Keeps the message together with the state, so a later call without a message stores
        ' Nothing over an earlier one.
        If ViewPending Then
            _pendingAccessStateSet = True
            _pendingAccessState = state
            _pendingAccessMessage = message
            Return
        End If
        ActiveView.SetAccessState(state, message)
    End Sub

    Public Sub ShowError(message As String) _
        Implements ISilaWorkspaceDashboardView.ShowError
        ' Only the last message is kept. A blank or whitespace message is stored, but EnsureView
        ' skips it when replaying.
        If ViewPending Then
            _pendingError = message
            Return
        End If
        ActiveView.ShowError(message)
    End Sub

    Public Sub ShowMovementError(message As String)
        If ViewPending Then
            _pendingMovementError = message
            Return
        End If

        Dim moduleView = TryCast(ActiveView, UcWorkspaceModuleDashboard)
        ' Views without a separate movement area show the message as a general error instead.
        If moduleView IsNot Nothing Then
            moduleView.ShowMovementError(message)
        Else
            ActiveView.ShowError(message)
        End If
    End Sub

    Public Sub ClearError() _
        Implements ISilaWorkspaceDashboardView.ClearError
        ' While pending, both kinds of error are cleared, because the view gets only one
        ' ClearError path.
        If ViewPending Then
            _pendingError = Nothing
            _pendingMovementError = Nothing
            Return
        End If
        ActiveView.ClearError()
    End Sub

    Public ReadOnly Property CurrentDateRangeSelection() As VelratoWorkspaceDateRangeSelection
        Get
            ' While pending, returns the stored selection, which may be Nothing. Non-module views
            ' always report Nothing.
            If ViewPending Then
                Return _pendingSelection
            End If
            Dim moduleView = TryCast(ActiveView, UcWorkspaceModuleDashboard)
            Return If(moduleView Is Nothing, Nothing, moduleView.CurrentDateRangeSelection)
        End Get
    End Property

    Public Sub ApplyCommittedDateRangeSelection(selection As VelratoWorkspaceDateRangeSelection)
        ' Nothing is ignored, so this call cannot clear a stored pending selection. Only
        ' InitializeDashboard or EnsureView does.
        If selection Is Nothing Then Return
        If ViewPending Then
            _pendingSelection = selection
            Return
        End If

        Dim moduleView = TryCast(ActiveView, UcWorkspaceModuleDashboard)
        If moduleView IsNot Nothing Then
            moduleView.ApplyCommittedDateRangeSelection(selection)
        End If
    End Sub

    Public Sub ResetPage()
        ' No page index is stored while pending. A newly built view starts from its own initial
        ' page.
        If ViewPending Then
            Return
        End If

        Dim moduleView = TryCast(ActiveView, UcWorkspaceModuleDashboard)
        If moduleView IsNot Nothing Then
            moduleView.ResetPage()
        End If
    End Sub

    Public ReadOnly Property CurrentPage() As Integer
        Get
            If ViewPending Then
                ' Reports page 1 both while pending and for views without paging, matching a fresh
                ' view.
                Return 1
            End If
            Dim moduleView = TryCast(ActiveView, UcWorkspaceModuleDashboard)
            Return If(moduleView Is Nothing, 1, moduleView.CurrentPage)
        End Get
    End Property

    Private ReadOnly Property ViewPending() As Boolean
        Get
            ' The single test behind all buffering: True only when deferral is on and no view has
            ' been activated yet.
            Return _deferViewCreation AndAlso _activeView Is Nothing
        End Get
    End Property

    Private ReadOnly Property ActiveView() As ISilaWorkspaceDashboardView
        Get
            ' Builds the requested view on first access without replaying pending fields. Public
            ' members check ViewPending or call EnsureView first, so pending state is not skipped
            ' under deferral.
            If _activeView Is Nothing Then
                ActivateRequestedView()
            End If
            Return _activeView
        End Get
    End Property

    Private Function EnsureAccountCardsView() As UcWorkspaceAccountCardsDashboard
        ' Each Ensure function builds its view at most once, hosts it on its page, and afterwards
        ' returns the cached instance.
        If viewAccountCards Is Nothing Then
            viewAccountCards = HostView(Of UcWorkspaceAccountCardsDashboard)(
                New UcWorkspaceAccountCardsDashboard(), pageAccountCards, "viewAccountCards")
        End If
        Return viewAccountCards
    End Function

    Private Function EnsureForeignCurrencyView() As UcWorkspaceForeignCurrencyDashboard
        If viewForeignCurrency Is Nothing Then
            viewForeignCurrency = HostView(Of UcWorkspaceForeignCurrencyDashboard)(
                New UcWorkspaceForeignCurrencyDashboard(), pageForeignCurrency, "viewForeignCurrency")
        End If
        Return viewForeignCurrency
    End Function

    Private Function EnsureFixedAssetsView() As UcWorkspaceFixedAssetsDashboard
        If viewFixedAssets Is Nothing Then
            viewFixedAssets = HostView(Of UcWorkspaceFixedAssetsDashboard)(
                New UcWorkspaceFixedAssetsDashboard(), pageFixedAssets, "viewFixedAssets")
        End If
        Return viewFixedAssets
    End Function

    Private Function EnsurePayrollView() As UcWorkspacePayrollDashboard
        If viewPayroll Is Nothing Then
            viewPayroll = HostView(Of UcWorkspacePayrollDashboard)(
                New UcWorkspacePayrollDashboard(), pagePayroll, "viewPayroll")
        End If
        Return viewPayroll
    End Function

    Private Function EnsureRoomsView() As UcWorkspaceRoomsDashboard
        If viewRooms Is Nothing Then
            viewRooms = HostView(Of UcWorkspaceRoomsDashboard)(
                New UcWorkspaceRoomsDashboard(), pageRooms, "viewRooms")
            ' Subscribed only on creation, so the handler is attached once, and it is removed in
            ' the Disposed handler.
            AddHandler viewRooms.CommandRequested, AddressOf RoomsCommandRequested
        End If
        ' Runs on every activation, not only on creation, so the room report button always
        ' reflects the latest ConfigureRoomMovementReport call.
        ApplyRoomMovementReportCommand(viewRooms)
        Return viewRooms
    End Function

    Private Function EnsureHospitalView() As UcWorkspaceHospitalDashboard
        If viewHospital Is Nothing Then
            viewHospital = HostView(Of UcWorkspaceHospitalDashboard)(
                New UcWorkspaceHospitalDashboard(), pageHospital, "viewHospital")
        End If
        Return viewHospital
    End Function

    Private Function EnsureSystemStatusView() As UcWorkspaceSystemStatusDashboard
        If viewSystemStatus Is Nothing Then
            viewSystemStatus = HostView(Of UcWorkspaceSystemStatusDashboard)(
                New UcWorkspaceSystemStatusDashboard(), pageSystemStatus, "viewSystemStatus")
        End If
        Return viewSystemStatus
    End Function

    Private Function EnsureProjectsView() As UcWorkspaceProjectsDashboard
        If viewProjects Is Nothing Then
            viewProjects = HostView(Of UcWorkspaceProjectsDashboard)(
                New UcWorkspaceProjectsDashboard(), pageProjects, "viewProjects")
        End If
        Return viewProjects
    End Function

    Private Function EnsureBranchesView() As UcWorkspaceBranchesDashboard
        If viewBranches Is Nothing Then
            viewBranches = HostView(Of UcWorkspaceBranchesDashboard)(
                New UcWorkspaceBranchesDashboard(), pageBranches, "viewBranches")
        End If
        Return viewBranches
    End Function

    Private Function EnsureCommandsView() As UcWorkspaceCommandsDashboard
        If viewCommands Is Nothing Then
            viewCommands = HostView(Of UcWorkspaceCommandsDashboard)(
                New UcWorkspaceCommandsDashboard(), pageCommands, "viewCommands")
        End If
        Return viewCommands
    End Function

    ''' <summary>
    ''' TView must be both a Control, to be docked and added to the page, and a dashboard view, so
    ''' its events can be relayed. Views are laid out right-to-left and fill the page.
    ''' </summary>
    Private Function HostView(Of TView As {Control, ISilaWorkspaceDashboardView})(view As TView, hostPage As DevExpress.XtraTab.XtraTabPage, viewName As String) As TView
        view.Dock = DockStyle.Fill
        view.Name = viewName
        view.RightToLeft = RightToLeft.Yes
        view.TabIndex = 0
        hostPage.Controls.Add(view)
        ' Relays are attached once at creation, before the view is ever active. The
        ' ReferenceEquals checks in AttachView keep them quiet until then.
        AttachView(view)
        Return view
    End Function

    Private Sub ActivateView(view As ISilaWorkspaceDashboardView, page As DevExpress.XtraTab.XtraTabPage)
        ' Changes both the call target and the visible tab. The previous view stays hosted and
        ' subscribed, but its events stop reaching outside.
        _activeView = view
        viewsTabs.SelectedTabPage = page
    End Sub

    Private Sub AttachView(view As ISilaWorkspaceDashboardView)
        ' Each lambda captures its own view and compares it with _activeView when raised, so a
        ' background view's reload, paging or drill-down events are swallowed.
        AddHandler view.ReloadRequested, Sub()
                                             If ReferenceEquals(view, _activeView) Then
                                                 RaiseEvent ReloadRequested()
                                             End If
                                         End Sub
        AddHandler view.MovementReloadRequested, Sub()
                                                     If ReferenceEquals(view, _activeView) Then
                                                         RaiseEvent MovementReloadRequested()
                                                     End If
                                                 End Sub
        AddHandler view.PageRequested, Sub(pageIndex As Integer)
                                           If ReferenceEquals(view, _activeView) Then
                                               RaiseEvent PageRequested(pageIndex)
                                           End If
                                       End Sub
        AddHandler view.DetailRowRequested, Sub(row As DataRow)
                                                If ReferenceEquals(view, _activeView) Then
                                                    RaiseEvent DetailRowRequested(row)
                                                End If
                                            End Sub
        AddHandler view.DrilldownChanged, Sub()
                                              If ReferenceEquals(view, _activeView) Then
                                                  RaiseEvent DrilldownChanged()
                                              End If
                                          End Sub

        ' Metric commands exist only on module dashboards. They are relayed as CommandRequested
        ' under the same active-view check.
        Dim moduleView = TryCast(view, UcWorkspaceModuleDashboard)
        If moduleView IsNot Nothing Then
            AddHandler moduleView.MetricCommandRequested, Sub(commandName As String)
                                                              If ReferenceEquals(view, _activeView) Then
                                                                  RaiseEvent CommandRequested(commandName)
                                                              End If
                                                          End Sub
        End If
    End Sub

    ''' <summary>
    ''' Forwards rooms commands outward whether or not the rooms view is currently active.
    ''' </summary>
    Private Sub RoomsCommandRequested(commandName As String)
        RaiseEvent CommandRequested(commandName)
    End Sub

    ''' <summary>
    ''' Detaches the static style handler and the rooms command handler added in New and
    ''' EnsureRoomsView.
    ''' </summary>
    Private Sub UcVelratoWorkspaceApplicationDashboardV3_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        RemoveHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
        If viewRooms IsNot Nothing Then
            RemoveHandler viewRooms.CommandRequested, AddressOf RoomsCommandRequested
        End If
    End Sub
End Class
