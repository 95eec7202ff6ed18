' Hosts one of three transaction dashboard views (invoices, stock documents, manufacturing) in tab
' pages and forwards every call to whichever is active. Each view is created lazily on first need
' and cached. When DeferViewCreation is on and no view exists yet, calls are recorded in pending
' fields and read-only properties return defaults. EnsureView then creates the view for the
' requested mode and replays the recorded state in a fixed order. Events from a child view are
' re-raised only while that view is the active one.
Imports System.ComponentModel
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraEditors

Public Class UcWorkspaceTransactionDashboardHost
    Inherits XtraUserControl

    ''' <summary>
    ''' Each view is created at most once and kept, so switching modes back reuses the earlier
    ''' instance and its state.
    ''' </summary>
    Private _viewInvoices As UcWorkspaceInvoicesDashboard
    Private _viewStockDocuments As UcWorkspaceStockDocumentsDashboard
    Private _viewManufacturing As UcWorkspaceManufacturingDashboard
    ''' <summary>
    ''' Target of all forwarded calls; Nothing means no view has been created yet.
    ''' </summary>
    Private _activeView As UcWorkspaceTransactionDashboard
    Private _deferViewCreation As Boolean
    Private _initializeRequested As Boolean
    ''' <summary>
    ''' Mode used whenever a view is created lazily; the default Sales falls to the Case Else branch
    ''' of ActivateMode and so yields the invoices view.
    ''' </summary>
    Private _requestedMode As VelratoWorkspaceDashboardMode = VelratoWorkspaceDashboardMode.Sales
    Private _requestedCanViewAmounts As Boolean = True
    ''' <summary>
    ''' The pending fields hold only the latest call of each kind made while the view is pending,
    ''' and EnsureView clears them after replaying.
    ''' </summary>
    Private _pendingSelection As VelratoWorkspaceDateRangeSelection
    Private _pendingAccessStateSet As Boolean
    Private _pendingAccessState As SilaWorkspaceDashboardAccessState = SilaWorkspaceDashboardAccessState.Allowed
    Private _pendingAccessMessage As String
    Private _pendingFirstLoadKind As PendingFirstLoad = PendingFirstLoad.None
    Private _pendingFirstLoadReason As String
    Private _pendingError As String
    Private _pendingLoading As Boolean
    ''' <summary>
    ''' Reported by PageSize while no view exists.
    ''' </summary>
    Private Const DefaultPageSize As Integer = 100

    Private Enum PendingFirstLoad
        None
        Preparing
        OnDemand
    End Enum

    Public Event ReloadRequested(resetPage As Boolean)
    Public Event MovementReloadRequested()
    Public Event PageRequested(pageIndex As Integer)
    Public Event MovementRequested(row As DataRow)
    Public Event DrilldownChanged()
    Public Event AnalysisDimensionChanged()

    Public Sub New()
        InitializeComponent()
        ' UserLookAndFeel.Default is a shared object, so this subscription is removed again in the
        ' Disposed handler so that it does not keep this control alive.
        AddHandler UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
        ApplyWorkspaceTheme()
    End Sub

    Private Sub WorkspaceThemeChanged(sender As Object, e As EventArgs)
        ApplyWorkspaceTheme()
    End Sub

    ''' <summary>
    ''' Tab page backgrounds are set explicitly so that empty pages match the control color before
    ''' any view is hosted in them.
    ''' </summary>
    Private Sub ApplyWorkspaceTheme()
        Dim controlColor = VelratoWorkspaceThemeHelper.ControlColor
        Appearance.BackColor = controlColor
        Appearance.Options.UseBackColor = True
        pageInvoices.BackColor = controlColor
        pageStockDocuments.BackColor = controlColor
        pageManufacturing.BackColor = controlColor
    End Sub

    <Category("Sila Workspace"), Description("Create the dashboard view only when EnsureView is called; earlier calls are remembered and replayed."), DefaultValue(False)>
    Public Property DeferViewCreation() As Boolean
        Get
            Return _deferViewCreation
        End Get
        Set(value As Boolean)
            _deferViewCreation = value
        End Set
    End Property

    <Browsable(False)>
    Public ReadOnly Property IsViewCreated() As Boolean
        Get
            Return _activeView IsNot Nothing
        End Get
    End Property

    Public Sub EnsureView()
        ' Returns at once when a view already exists, so BindAnalytics, BindMovement and
        ' CreateContext can call this on every use.
        If _activeView IsNot Nothing OrElse IsDisposed OrElse Disposing Then Return

        ActivateMode(_requestedMode)
        If _activeView Is Nothing Then Return

        ' Initialization is replayed first so that the date range, access state, first-load
        ' banner, error and loading flag are applied to an initialized view.
        If _initializeRequested Then
            _activeView.InitializeDashboard(_requestedMode, _requestedCanViewAmounts)
        End If
        If _pendingSelection IsNot Nothing Then
            _activeView.ApplyCommittedDateRangeSelection(_pendingSelection)
        End If
        If _pendingAccessStateSet Then
            _activeView.SetAccessState(_pendingAccessState, _pendingAccessMessage)
        End If
        Select Case _pendingFirstLoadKind
            Case PendingFirstLoad.Preparing
                _activeView.ShowFirstLoadPreparing()
            Case PendingFirstLoad.OnDemand
                _activeView.ShowFirstLoadOnDemand(_pendingFirstLoadReason)
        End Select
        ' A blank or whitespace error was recorded but is not shown.
        If Not String.IsNullOrWhiteSpace(_pendingError) Then _activeView.ShowError(_pendingError)
        If _pendingLoading Then _activeView.SetLoading(True)

        ' _initializeRequested and _requestedMode are kept, because ActiveView still relies on
        ' _requestedMode.
        _pendingSelection = Nothing
        _pendingAccessStateSet = False
        _pendingAccessMessage = Nothing
        _pendingFirstLoadKind = PendingFirstLoad.None
        _pendingFirstLoadReason = Nothing
        _pendingError = Nothing
        _pendingLoading = False
    End Sub

    Public ReadOnly Property StartDate() As Date
        Get
            ' While pending, the dates come from the recorded selection, or from the current week
            ' if none was recorded.
            Return If(ViewPending, PendingRange().FromDate, ActiveView.StartDate)
        End Get
    End Property

    Public ReadOnly Property EndDate() As Date
        Get
            Return If(ViewPending, PendingRange().ToDate, ActiveView.EndDate)
        End Get
    End Property

    Public ReadOnly Property CurrentDateRangeSelection() As VelratoWorkspaceDateRangeSelection
        Get
            Return If(ViewPending, _pendingSelection, ActiveView.CurrentDateRangeSelection)
        End Get
    End Property

    Public Sub ApplyCommittedDateRangeSelection(selection As VelratoWorkspaceDateRangeSelection)
        If ViewPending Then
            ' While pending, a Nothing selection is ignored so that an earlier recorded one
            ' survives; once the view exists, Nothing is passed straight through.
            If selection IsNot Nothing Then _pendingSelection = selection
        Else
            ActiveView.ApplyCommittedDateRangeSelection(selection)
        End If
    End Sub

    Public ReadOnly Property SearchText() As String
        Get
            ' Pending defaults are an empty search, page 1 and DefaultPageSize.
            Return If(ViewPending, String.Empty, ActiveView.SearchText)
        End Get
    End Property

    Public ReadOnly Property CurrentPage() As Integer
        Get
            Return If(ViewPending, 1, ActiveView.CurrentPage)
        End Get
    End Property

    Public ReadOnly Property PageSize() As Integer
        Get
            Return If(ViewPending, DefaultPageSize, ActiveView.PageSize)
        End Get
    End Property

    ''' <summary>
    ''' Mode and amount visibility are stored even when the view exists, so that later lazy creation
    ''' and EnsureView use the latest request.
    ''' </summary>
    Public Sub InitializeDashboard(mode As VelratoWorkspaceDashboardMode, canViewAmounts As Boolean)
        _requestedMode = mode
        _requestedCanViewAmounts = canViewAmounts
        _initializeRequested = True

        If ViewPending Then
            ' Discards any recorded selection, so the order ApplyCommittedDateRangeSelection then
            ' InitializeDashboard leaves EnsureView with no selection to replay; the selection
            ' must be applied after initialization.
            _pendingSelection = Nothing
        Else
            ' Switches to the view for the new mode, creating it if needed, which also changes
            ' which view's events are forwarded.
            ActivateMode(mode)
            ActiveView.InitializeDashboard(mode, canViewAmounts)
        End If
    End Sub

    ''' <summary>
    ''' Needs a real view to build the context, so it forces creation even while deferral is on.
    ''' </summary>
    Public Function CreateContext(documentType As Integer, Optional pageIndex As Integer = 0) As SilaWorkspaceDashboardContext
        EnsureView()
        Return ActiveView.CreateContext(documentType, pageIndex, Nothing)
    End Function

    Public Sub ResetPage()
        ' ResetPage and ClearDrilldown are dropped while pending rather than recorded.
        If Not ViewPending Then ActiveView.ResetPage()
    End Sub

    Public Sub SetLoading(isLoading As Boolean)
        If ViewPending Then
            ' Only the last value counts; SetLoading(False) while pending cancels an earlier True.
            _pendingLoading = isLoading
        Else
            ActiveView.SetLoading(isLoading)
        End If
    End Sub

    Public Sub ShowFirstLoadPreparing()
        If ViewPending Then
            ' Preparing and OnDemand share one slot, so the last of the two calls wins, and
            ' Preparing clears any reason left by OnDemand.
            _pendingFirstLoadKind = PendingFirstLoad.Preparing
            _pendingFirstLoadReason = Nothing
        Else
            ActiveView.ShowFirstLoadPreparing()
        End If
    End Sub

    Public Sub ShowFirstLoadOnDemand(reason As String)
        If ViewPending Then
            _pendingFirstLoadKind = PendingFirstLoad.OnDemand
            _pendingFirstLoadReason = reason
        Else
            ActiveView.ShowFirstLoadOnDemand(reason)
        End If
    End Sub

    Public Sub SetAccessState(state As SilaWorkspaceDashboardAccessState, Optional message As String = Nothing)
        If ViewPending Then
            ' A separate flag is needed because the state field defaults to Allowed, and the flag
            ' tells "never set" apart from an explicit Allowed.
            _pendingAccessStateSet = True
            _pendingAccessState = state
            _pendingAccessMessage = message
        Else
            ActiveView.SetAccessState(state, message)
        End If
    End Sub

    Public Sub ShowError(message As String)
        If ViewPending Then
            ' Only the latest error is kept; ClearError while pending drops it.
            _pendingError = message
        Else
            ActiveView.ShowError(message)
        End If
    End Sub

    Public Sub ClearError()
        If ViewPending Then
            _pendingError = Nothing
        Else
            ActiveView.ClearError()
        End If
    End Sub

    Public Sub BindAnalytics(snapshot As VelratoWorkspaceDashboardSnapshot, documentCaption As String)
        EnsureView()
        ActiveView.BindAnalytics(snapshot, documentCaption)
    End Sub

    Public Sub BindMovement(page As VelratoWorkspaceMovementPage, documentCaption As String)
        EnsureView()
        ActiveView.BindMovement(page, documentCaption)
    End Sub

    Public Sub ClearDrilldown(Optional notify As Boolean = False)
        If Not ViewPending Then ActiveView.ClearDrilldown(notify)
    End Sub

    Private ReadOnly Property ViewPending() As Boolean
        Get
            ' Pending only when deferral is on; with deferral off, ActiveView creates the view on
            ' first access, so every member forwards immediately.
            Return _deferViewCreation AndAlso _activeView Is Nothing
        End Get
    End Property

    Private Function PendingRange() As VelratoWorkspaceDateRange
        If _pendingSelection IsNot Nothing Then
            Return New VelratoWorkspaceDateRange With {
                .FromDate = _pendingSelection.FromDate,
                .ToDate = _pendingSelection.ToDate,
                .PeriodKey = _pendingSelection.PeriodKey
            }
        End If
        ' Fallback range when nothing was recorded, built by the helper with a Nothing argument.
        Return VelratoWorkspaceDateRangeHelper.CurrentWeek(Nothing)
    End Function

    Private ReadOnly Property ActiveView() As UcWorkspaceTransactionDashboard
        Get
            ' Lazy creation here replays no pending state; it only activates the view for
            ' _requestedMode.
            If _activeView Is Nothing Then ActivateMode(_requestedMode)
            Return _activeView
        End Get
    End Property

    Private Sub ActivateMode(mode As VelratoWorkspaceDashboardMode)
        ' Any mode other than Manufacturing or StockDocuments maps to the invoices view and page.
        Select Case mode
            Case VelratoWorkspaceDashboardMode.Manufacturing
                If _viewManufacturing Is Nothing Then
                    _viewManufacturing = New UcWorkspaceManufacturingDashboard()
                    HostView(_viewManufacturing, pageManufacturing, "viewManufacturing")
                End If
                ActivateView(_viewManufacturing, pageManufacturing)
            Case VelratoWorkspaceDashboardMode.StockDocuments
                If _viewStockDocuments Is Nothing Then
                    _viewStockDocuments = New UcWorkspaceStockDocumentsDashboard()
                    HostView(_viewStockDocuments, pageStockDocuments, "viewStockDocuments")
                End If
                ActivateView(_viewStockDocuments, pageStockDocuments)
            Case Else
                If _viewInvoices Is Nothing Then
                    _viewInvoices = New UcWorkspaceInvoicesDashboard()
                    HostView(_viewInvoices, pageInvoices, "viewInvoices")
                End If
                ActivateView(_viewInvoices, pageInvoices)
        End Select
    End Sub

    Private Sub HostView(view As UcWorkspaceTransactionDashboard, hostPage As DevExpress.XtraTab.XtraTabPage, viewName As String)
        view.Dock = DockStyle.Fill
        view.Name = viewName
        ' Every hosted view is forced to right-to-left layout.
        view.RightToLeft = RightToLeft.Yes
        view.TabIndex = 0
        hostPage.Controls.Add(view)
        ' Handlers are attached once, at creation, so a cached view is never subscribed twice.
        AttachView(view)
    End Sub

    ''' <summary>
    ''' Selecting the tab page shows the view; previously active views stay in their pages with
    ''' their handlers still attached.
    ''' </summary>
    Private Sub ActivateView(view As UcWorkspaceTransactionDashboard, page As DevExpress.XtraTab.XtraTabPage)
        _activeView = view
        viewsTabs.SelectedTabPage = page
    End Sub

    Private Sub AttachView(view As UcWorkspaceTransactionDashboard)
        ' Each handler captures its own view and forwards only while that view is active. For
        ' example, after switching from Sales to Manufacturing, a PageRequested raised by the
        ' cached invoices view is dropped.
        AddHandler view.ReloadRequested, Sub(resetPage)
                                             If Object.ReferenceEquals(view, _activeView) Then RaiseEvent ReloadRequested(resetPage)
                                         End Sub
        AddHandler view.MovementReloadRequested, Sub()
                                                     If Object.ReferenceEquals(view, _activeView) Then RaiseEvent MovementReloadRequested()
                                                 End Sub
        AddHandler view.PageRequested, Sub(pageIndex)
                                           If Object.ReferenceEquals(view, _activeView) Then RaiseEvent PageRequested(pageIndex)
                                       End Sub
        AddHandler view.MovementRequested, Sub(row)
                                               If Object.ReferenceEquals(view, _activeView) Then RaiseEvent MovementRequested(row)
                                           End Sub
        AddHandler view.DrilldownChanged, Sub()
                                              If Object.ReferenceEquals(view, _activeView) Then RaiseEvent DrilldownChanged()
                                          End Sub
        AddHandler view.AnalysisDimensionChanged, Sub()
                                                      If Object.ReferenceEquals(view, _activeView) Then RaiseEvent AnalysisDimensionChanged()
                                                  End Sub
    End Sub

    ''' <summary>
    ''' Undoes the shared StyleChanged subscription made in the constructor.
    ''' </summary>
    Private Sub UcWorkspaceTransactionDashboardHost_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        RemoveHandler UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
    End Sub

End Class
