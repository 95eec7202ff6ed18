' A WinForms user control that shows a module dashboard: up to six metric cards, a summary chart,
' an alerts grid and a paged details grid, with a filter bar for date range and search. It works
' as a passive view. User actions only update the local page and drilldown state and raise events.
' The listener then calls CreateContext to collect that state and pushes results back through
' BindSnapshot, BindMovementPage, SetLoading, ShowError or SetAccessState. InitializeDashboard
' should run before the first load so the amount permission and default date range are in place. A
' Denied state in _accessState blanks the sections, and the input handlers ignore requests until
' another state is set.
Imports System.ComponentModel
Imports System.Globalization
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraLayout.Utils

Public Class UcWorkspaceModuleDashboard
    Inherits XtraUserControl
    Implements ISilaWorkspaceDashboardView

    ''' <summary>
    ''' ReloadRequested is raised for a full reload: a valid date commit, a refresh, or
    ''' RequestDashboardReload. MovementReloadRequested is raised only after a search change.
    ''' PageRequested carries the new 1-based page. DetailRowRequested carries a focused grid row.
    ''' DrilldownChanged follows any ApplyDrilldown, or a ClearDrilldown with notify set.
    ''' </summary>
    Public Event ReloadRequested() Implements ISilaWorkspaceDashboardView.ReloadRequested
    Public Event MovementReloadRequested() Implements ISilaWorkspaceDashboardView.MovementReloadRequested
    Public Event PageRequested(pageIndex As Integer) Implements ISilaWorkspaceDashboardView.PageRequested
    Public Event DetailRowRequested(row As DataRow) Implements ISilaWorkspaceDashboardView.DetailRowRequested
    Public Event DrilldownChanged() Implements ISilaWorkspaceDashboardView.DrilldownChanged
    ''' <summary>
    ''' Not part of the view interface; it carries the trimmed DetailCommandName of a metric card
    ''' whose detail was requested.
    ''' </summary>
    Public Event MetricCommandRequested(commandName As String)

    ''' <summary>
    ''' Stays true until InitializeDashboard sets it. It filters sensitive metrics and detail
    ''' columns and is copied into every context.
    ''' </summary>
    Private _canViewAmounts As Boolean = True
    ''' <summary>
    ''' The active drilldown pair, copied into each context; an empty key means no drilldown is
    ''' shown.
    ''' </summary>
    Private _activeDrilldownKey As String = String.Empty
    Private _activeDrilldownValue As String = String.Empty
    ''' <summary>
    ''' The 1-based page state. BindMovementPage rewrites all three from each page it receives and
    ''' keeps each of them at least 1.
    ''' </summary>
    Private _currentPage As Integer = 1
    Private _totalPages As Integer = 1
    Private _pageSize As Integer = 100
    ''' <summary>
    ''' Set by ApplyCapabilities on every allowed snapshot. It controls pager visibility and keeps
    ''' the details grid shown when a snapshot has no detail columns.
    ''' </summary>
    Private _supportsPaging As Boolean
    Private _detailColumnDefinitions As New List(Of SilaWorkspaceGridColumnDefinition)
    ''' <summary>
    ''' Per-slot key lists parsed from MetricSlotKeys. When every entry is empty, BindMetrics fills
    ''' the cards in the order the metrics arrive instead.
    ''' </summary>
    Private _metricSlotKeyValues() As String = {}
    Private _dashboardViewKind As SilaWorkspaceDashboardViewKind = SilaWorkspaceDashboardViewKind.CommandsOnly
    ''' <summary>
    ''' Denied here blocks every input handler. SetLoading swaps between Loading and Allowed in all
    ''' other cases.
    ''' </summary>
    Private _accessState As SilaWorkspaceDashboardAccessState = SilaWorkspaceDashboardAccessState.Allowed
    Private _accessMessage As String = String.Empty
    ''' <summary>
    ''' The range used for requests. It changes only on a filter-bar commit, InitializeDashboard or
    ''' ApplyCommittedDateRangeSelection, so uncommitted edits in the bar are not sent.
    ''' </summary>
    Private _committedDateRangeSelection As VelratoWorkspaceDateRangeSelection
    Private ReadOnly _firstLoad As SilaWorkspaceFirstLoadPlaceholder
    ''' <summary>
    ''' Becomes true once any data is bound; from then on the ShowFirstLoad calls do nothing.
    ''' InitializeDashboard resets it.
    ''' </summary>
    Private _hasBoundAnalyticsContent As Boolean

    Public Sub New()
        InitializeComponent()
        ' Created before the first ApplyWorkspaceTheme call below, so the placeholder receives the
        ' initial theme colors too.
        _firstLoad = New SilaWorkspaceFirstLoadPlaceholder(Me)

        ' Subscribes to the global look-and-feel event; the Disposed handler removes it again,
        ' otherwise the static event would keep calling into this control after disposal.
        AddHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
        AddHandler SizeChanged, AddressOf DashboardSizeChanged
        ' Applying the theme and the metric strip layout here lets the control look right before
        ' any data is bound.
        ApplyWorkspaceTheme()
        ApplyMetricStripLayout()
    End Sub

    ''' <summary>
    ''' Shows the placeholder only while nothing has been bound since the last InitializeDashboard.
    ''' </summary>
    Public Sub ShowFirstLoadPreparing()
        If _hasBoundAnalyticsContent Then
            Return
        End If

        _firstLoad.ShowPreparing()
    End Sub

    ''' <summary>
    ''' Same guard as ShowFirstLoadPreparing; the reason text is passed to the placeholder for
    ''' display.
    ''' </summary>
    Public Sub ShowFirstLoadOnDemand(reason As String)
        If _hasBoundAnalyticsContent Then
            Return
        End If

        _firstLoad.ShowOnDemand(reason)
    End Sub

    ''' <summary>
    ''' Setting the flag first makes later ShowFirstLoad calls no-ops, even after an empty page or
    ''' snapshot.
    ''' </summary>
    Private Sub HideFirstLoadPresentation()
        _hasBoundAnalyticsContent = True
        _firstLoad.Hide()
    End Sub

    ''' <summary>
    ''' Reruns the strip layout on every resize so the cards are rearranged for the new width.
    ''' </summary>
    Private Sub DashboardSizeChanged(sender As Object, e As EventArgs)
        ApplyMetricStripLayout()
    End Sub

    ''' <summary>
    ''' The six layout items are passed in slot order, matching cards pnlMetric1 to pnlMetric6.
    ''' </summary>
    Private Sub ApplyMetricStripLayout()
        VelratoWorkspaceMetricStripLayoutPolicy.Apply(
            kpiTable,
            kpiFlowGroup,
            {layoutMetric1, layoutMetric2, layoutMetric3, layoutMetric4, layoutMetric5, layoutMetric6})
    End Sub

    Private Sub WorkspaceThemeChanged(sender As Object, e As EventArgs)
        ApplyWorkspaceTheme()
    End Sub

    Private Sub ApplyWorkspaceTheme()
        ' The global style event can fire while this control is being torn down; returning early
        ' avoids touching disposed children.
        If IsDisposed OrElse Disposing Then
            Return
        End If

        ' ControlColor paints the outer surface and WindowColor the content areas; the shared text
        ' colors are derived against the content surface.
        Dim surface = VelratoWorkspaceThemeHelper.ControlColor
        Dim contentSurface = VelratoWorkspaceThemeHelper.WindowColor
        Dim textColor = VelratoWorkspaceThemeHelper.GetTextColor(contentSurface)
        Dim mutedTextColor = VelratoWorkspaceThemeHelper.GetMutedTextColor(contentSurface)

        If _firstLoad IsNot Nothing Then
            _firstLoad.ApplyTheme(surface, VelratoWorkspaceThemeHelper.GetTextColor(surface))
        End If
        Appearance.BackColor = surface
        Appearance.Options.UseBackColor = True
        VelratoWorkspaceThemeHelper.ApplyPanel(pnlTop, True, False)
        VelratoWorkspaceThemeHelper.ApplyPanel(pnlDrilldown, True, False)
        VelratoWorkspaceThemeHelper.ApplyPanel(pnlChart, True, True)
        VelratoWorkspaceThemeHelper.ApplyPanel(pnlAlerts, True, True)
        VelratoWorkspaceThemeHelper.ApplyPanel(pnlDetails, True, True)
        VelratoWorkspaceThemeHelper.ApplyPanel(pnlPager, True, False)

        ' The warning color is blended into the content surface, with a heavier factor on dark
        ' themes (0.22) than on light ones (0.1).
        pnlError.Appearance.BackColor = VelratoWorkspaceThemeHelper.Blend(contentSurface, VelratoWorkspaceThemeHelper.WarningColor, If(VelratoWorkspaceThemeHelper.IsDarkTheme, 0.22F, 0.1F))
        pnlError.Appearance.Options.UseBackColor = True
        ' Computed from the panel background set just above, so these two steps must stay in this
        ' order.
        lblError.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetAccentTextColor(pnlError.Appearance.BackColor, VelratoWorkspaceThemeHelper.WarningColor)
        lblActiveDrilldown.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetAccentTextColor(contentSurface, VelratoWorkspaceThemeHelper.PrimaryColor)
        kpiTable.Appearance.Control.BackColor = surface
        kpiTable.Appearance.Control.Options.UseBackColor = True
        flowPager.BackColor = contentSurface
        lblChartTitle.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(VelratoWorkspaceThemeHelper.GetSurfaceColor(lblChartTitle.Parent))
        lblAlertsTitle.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(VelratoWorkspaceThemeHelper.GetSurfaceColor(lblAlertsTitle.Parent))
        lblDetailsTitle.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(VelratoWorkspaceThemeHelper.GetSurfaceColor(lblDetailsTitle.Parent))
        lblChartEmpty.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetMutedTextColor(VelratoWorkspaceThemeHelper.GetSurfaceColor(lblChartEmpty.Parent))
        lblAlertsEmpty.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetMutedTextColor(VelratoWorkspaceThemeHelper.GetSurfaceColor(lblAlertsEmpty.Parent))
        lblEmpty.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetMutedTextColor(VelratoWorkspaceThemeHelper.GetSurfaceColor(lblEmpty.Parent))
        lblRowsInfo.Appearance.ForeColor = mutedTextColor
        lblPageInfo.Appearance.ForeColor = textColor

        VelratoWorkspaceThemeHelper.ApplyChart(chartSummary)
        For Each card In {pnlMetric1, pnlMetric2, pnlMetric3, pnlMetric4, pnlMetric5, pnlMetric6}
            card.ApplyWorkspaceTheme()
        Next
        VelratoWorkspaceThemeHelper.ApplyGrid(gvAlerts)
        VelratoWorkspaceThemeHelper.ApplyGrid(gvDetails)
        ' Only a series created in the designer is recolored; a chart without series is left alone
        ' here, as in BindChart.
        If chartSummary.Series.Count > 0 Then
            VelratoWorkspaceThemeHelper.ApplySeriesColor(chartSummary.Series(0), VelratoWorkspaceThemeHelper.PrimaryColor)
        End If
        ' Invalidate(True) repaints child controls as well as this one.
        Invalidate(True)
    End Sub

    ''' <summary>
    ''' Each semicolon-separated entry is one card slot and may list alternatives separated by "|".
    ''' For example, "Sales|Revenue;;Orders" puts the first visible metric keyed Sales or Revenue in
    ''' slot 1, leaves slot 2 empty and hidden, and puts Orders in slot 3.
    ''' </summary>
    <Category("Sila Workspace")>
    <Description("Semicolon-separated metric keys in the exact Designer slot order.")>
    Public Property MetricSlotKeys As String
        Get
            Return String.Join(";", _metricSlotKeyValues)
        End Get
        Set(value As String)
            ' Null becomes an empty string, which splits into one empty entry; slot mode then
            ' stays off. Entries are trimmed, but empty ones are kept so later slots keep their
            ' positions.
            _metricSlotKeyValues = If(value, String.Empty).Split({";"c}, StringSplitOptions.None).Select(Function(key) key.Trim()).ToArray()
        End Set
    End Property

    ''' <summary>
    ''' Designer-settable; ViewKind returns the same field read-only through the interface.
    ''' </summary>
    <Category("Sila Workspace")>
    <Description("The specialized Designer view represented by this dashboard.")>
    <DefaultValue(GetType(SilaWorkspaceDashboardViewKind), "CommandsOnly")>
    Public Property DashboardViewKind As SilaWorkspaceDashboardViewKind
        Get
            Return _dashboardViewKind
        End Get
        Set(value As SilaWorkspaceDashboardViewKind)
            _dashboardViewKind = value
        End Set
    End Property

    Public ReadOnly Property ViewKind As SilaWorkspaceDashboardViewKind Implements ISilaWorkspaceDashboardView.ViewKind
        Get
            Return _dashboardViewKind
        End Get
    End Property

    ''' <summary>
    ''' Sets the amount permission and lets subclasses react before anything is bound. It then
    ''' resets the filter bar to the current week and commits that range, enables date and search
    ''' filters, and re-arms the first-load placeholder.
    ''' </summary>
    Public Sub InitializeDashboard(title As String, accentColor As Color, canViewAmounts As Boolean) Implements ISilaWorkspaceDashboardView.InitializeDashboard
        _canViewAmounts = canViewAmounts
        OnAmountsVisibilityChanged(canViewAmounts)
        Dim defaultDateRange = VelratoWorkspaceDateRangeHelper.CurrentWeek()
        workspaceFilterBar.SetDateRange(defaultDateRange.FromDate, defaultDateRange.ToDate, defaultDateRange.PeriodKey)
        ' Committing right away gives CreateContext a range even if the user never commits one.
        _committedDateRangeSelection = workspaceFilterBar.CurrentDateRangeSelection
        workspaceFilterBar.ApplyCapabilities(New SilaWorkspaceDashboardCapabilities With {
            .SupportsDateRange = True,
            .SupportsSearch = True
        })
        ' Must be cleared before the ShowFirstLoad calls below, because they return early while it
        ' is true.
        _hasBoundAnalyticsContent = False
        If VelratoWorkspacePerformanceOptions.AutoLoadAnalytics Then
            ShowFirstLoadPreparing()
        Else
            ' When auto-load is off, a fixed message asks the user to press refresh instead of
            ' showing the preparing state.
            ShowFirstLoadOnDemand("التحميل التلقائي متوقف على هذا الجهاز. اضغط تحديث لعرض بيانات آخر 7 أيام.")
        End If
    End Sub

    ''' <summary>
    ''' Falls back to the filter bar's current selection only when nothing has been committed, and
    ''' caches it as committed.
    ''' </summary>
    Public ReadOnly Property CurrentDateRangeSelection As VelratoWorkspaceDateRangeSelection
        Get
            If _committedDateRangeSelection Is Nothing Then
                _committedDateRangeSelection = workspaceFilterBar.CurrentDateRangeSelection
            End If
            Return _committedDateRangeSelection
        End Get
    End Property

    ''' <summary>
    ''' A null selection is ignored, so the previous committed range stays in use.
    ''' </summary>
    Public Sub ApplyCommittedDateRangeSelection(selection As VelratoWorkspaceDateRangeSelection)
        If selection IsNot Nothing Then
            _committedDateRangeSelection = selection
        End If
    End Sub

    Public Sub ResetPage()
        _currentPage = 1
    End Sub

    Public ReadOnly Property CurrentPage As Integer
        Get
            ' Never reports below 1, even though the field itself is written in several places.
            Return Math.Max(1, _currentPage)
        End Get
    End Property

    ''' <summary>
    ''' Collects the committed date range, the bar's live search text, the permission, paging and
    ''' drilldown into one request. A null module definition yields empty keys, and EnrichContext
    ''' runs last so subclasses can add or override fields.
    ''' </summary>
    Public Overridable Function CreateContext(moduleDefinition As VelratoWorkspaceModuleDefinition) As VelratoWorkspaceModuleDashboardContext Implements ISilaWorkspaceDashboardView.CreateContext
        Dim dateRange = CurrentDateRangeSelection
        Dim context As New VelratoWorkspaceModuleDashboardContext With {
            .ModuleKey = If(moduleDefinition Is Nothing, String.Empty, moduleDefinition.Key),
            .DashboardProviderKey = If(moduleDefinition Is Nothing, String.Empty, moduleDefinition.DashboardProviderKey),
            .FromDate = dateRange.FromDate,
            .ToDate = dateRange.ToDate,
            .PeriodKey = dateRange.PeriodKey,
            .DateRangeRequestVersion = dateRange.RequestVersion,
            .SearchText = workspaceFilterBar.SearchText,
            .CanViewAmounts = _canViewAmounts,
            .PageIndex = _currentPage,
            .PageSize = _pageSize,
            .DrilldownKey = _activeDrilldownKey,
            .DrilldownValue = _activeDrilldownValue
        }

        EnrichContext(context)
        Return context
    End Function

    ''' <summary>
    ''' Subclass hook; the base adds nothing.
    ''' </summary>
    Protected Overridable Sub EnrichContext(context As VelratoWorkspaceModuleDashboardContext)
    End Sub

    ''' <summary>
    ''' Subclass hook, called from InitializeDashboard with the new permission before any data is
    ''' bound.
    ''' </summary>
    Protected Overridable Sub OnAmountsVisibilityChanged(canViewAmounts As Boolean)
    End Sub

    ''' <summary>
    ''' Resets to page 1 and raises ReloadRequested. Clearing the drilldown uses ClearDrilldown's
    ''' default, so no DrilldownChanged event is raised before the reload.
    ''' </summary>
    Protected Sub RequestDashboardReload(Optional clearActiveDrilldown As Boolean = True)
        If clearActiveDrilldown Then
            ClearDrilldown()
        End If
        _currentPage = 1
        RaiseEvent ReloadRequested()
    End Sub

    Public Sub BindSnapshot(snapshot As SilaWorkspaceModuleDashboardSnapshot) Implements ISilaWorkspaceDashboardView.BindSnapshot
        ' Every missing part is replaced with an empty default and the error texts are trimmed, so
        ' the rest of this method reads them without null checks.
        If snapshot Is Nothing Then
            snapshot = New SilaWorkspaceModuleDashboardSnapshot()
        End If

        snapshot.Metrics = If(snapshot.Metrics, New List(Of VelratoWorkspaceMetric)())
        snapshot.ChartRows = If(snapshot.ChartRows, New DataTable())
        snapshot.DetailRows = If(snapshot.DetailRows, New DataTable())
        snapshot.Alerts = If(snapshot.Alerts, New DataTable())
        snapshot.DetailColumns = If(snapshot.DetailColumns, New List(Of SilaWorkspaceGridColumnDefinition)())
        snapshot.Capabilities = If(snapshot.Capabilities, New SilaWorkspaceDashboardCapabilities())
        snapshot.ChartBinding = If(snapshot.ChartBinding, New SilaWorkspaceChartBindingDefinition())
        snapshot.MetricsErrorMessage = If(snapshot.MetricsErrorMessage, String.Empty).Trim()
        snapshot.ChartErrorMessage = If(snapshot.ChartErrorMessage, String.Empty).Trim()
        snapshot.AlertsErrorMessage = If(snapshot.AlertsErrorMessage, String.Empty).Trim()

        ' A denied snapshot only switches to the blanked Denied layout, passing EmptyMessage as
        ' the reason; nothing else from it is bound.
        If snapshot.AccessState = SilaWorkspaceDashboardAccessState.Denied Then
            SetAccessState(SilaWorkspaceDashboardAccessState.Denied, snapshot.EmptyMessage)
            Return
        End If

        ' Capabilities are applied before the details are bound because _supportsPaging, set
        ' there, decides the details path below.
        SetAccessState(SilaWorkspaceDashboardAccessState.Allowed)
        HideFirstLoadPresentation()
        ClearError()
        ApplyCapabilities(snapshot.Capabilities)
        BindMetrics(snapshot.Metrics)
        workspaceFilterBar.SetLastUpdated(snapshot.LastUpdated)
        lblChartTitle.Text = snapshot.ChartTitle
        lblAlertsTitle.Text = If(String.IsNullOrWhiteSpace(snapshot.AlertsTitle), "تنبيهات تحتاج الانتباه", snapshot.AlertsTitle)
        lblDetailsTitle.Text = snapshot.DetailTitle
        ' BindChart can write a binding or validation error into snapshot.ChartErrorMessage, so
        ' the chart empty label's text and visibility must be computed after it.
        BindChart(snapshot)
        lblChartEmpty.Text = If(String.IsNullOrWhiteSpace(snapshot.ChartErrorMessage), "لا توجد بيانات للرسم ضمن الفترة المحددة.", snapshot.ChartErrorMessage)
        lblChartEmpty.Visible = snapshot.ChartRows.Rows.Count = 0 OrElse Not String.IsNullOrWhiteSpace(snapshot.ChartErrorMessage)
        If lblChartEmpty.Visible Then
            lblChartEmpty.BringToFront()
        End If
        lblAlertsEmpty.Text = If(String.IsNullOrWhiteSpace(snapshot.AlertsErrorMessage), "لا توجد تنبيهات تتطلب المتابعة.", snapshot.AlertsErrorMessage)
        ' BindAlerts sets lblAlertsEmpty.Visible, so the text must be assigned before it and the
        ' bring-to-front check after it.
        BindAlerts(snapshot.Alerts)
        If lblAlertsEmpty.Visible Then
            lblAlertsEmpty.BringToFront()
        End If

        _detailColumnDefinitions = If(snapshot.DetailColumns, New List(Of SilaWorkspaceGridColumnDefinition)())
        ' Detail rows with columns are shown as one page holding every row: 37 rows give PageIndex
        ' 1 and PageSize 37, and an empty table with columns gives PageSize 1.
        If snapshot.DetailRows IsNot Nothing AndAlso snapshot.DetailRows.Columns.Count > 0 Then
            BindMovementPage(New VelratoWorkspaceMovementPage With {
                .Rows = snapshot.DetailRows,
                .TotalRows = snapshot.DetailRows.Rows.Count,
                .PageIndex = 1,
                .PageSize = Math.Max(1, snapshot.DetailRows.Rows.Count)
            })
        ElseIf Not _supportsPaging Then
            gcDetails.DataSource = snapshot.DetailRows
            ConfigureDetailColumns(snapshot)
        End If

        Dim hasChartRows As Boolean = snapshot.ChartRows IsNot Nothing AndAlso snapshot.ChartRows.Rows.Count > 0
        Dim hasAlertRows As Boolean = snapshot.Alerts IsNot Nothing AndAlso snapshot.Alerts.Rows.Count > 0
        Dim hasChartContent As Boolean = hasChartRows OrElse Not String.IsNullOrWhiteSpace(snapshot.ChartErrorMessage)
        Dim hasAlertsContent As Boolean = hasAlertRows OrElse Not String.IsNullOrWhiteSpace(snapshot.AlertsErrorMessage)
        ' With paging on, the grid stays visible even when this snapshot carries no detail
        ' columns.
        Dim hasDetailsGrid As Boolean =
            _supportsPaging OrElse
            (snapshot.DetailRows IsNot Nothing AndAlso snapshot.DetailRows.Columns.Count > 0)
        Dim hasEmptyMessage As Boolean = Not String.IsNullOrWhiteSpace(snapshot.EmptyMessage)
        splitMain.Visible = True
        ' One section with content takes the whole split. Both panels show when both have content,
        ' and also when neither does, so their empty labels stay visible.
        If hasChartContent AndAlso hasAlertsContent Then
            splitMain.PanelVisibility = SplitPanelVisibility.Both
        ElseIf hasChartContent Then
            splitMain.PanelVisibility = SplitPanelVisibility.Panel1
        ElseIf hasAlertsContent Then
            splitMain.PanelVisibility = SplitPanelVisibility.Panel2
        Else
            splitMain.PanelVisibility = SplitPanelVisibility.Both
        End If
        pnlDetails.Visible = True
        gcDetails.Visible = hasDetailsGrid
        ' The empty label covers an empty grid, or stands alone when there is no grid but the
        ' snapshot supplies a message.
        lblEmpty.Visible = (hasDetailsGrid AndAlso snapshot.DetailRows.Rows.Count = 0) OrElse
                           (Not hasDetailsGrid AndAlso hasEmptyMessage)
        ' Any section error counts here, so a snapshot that failed partly is not reported as plain
        ' "no data".
        Dim hasActionableSectionFailure As Boolean =
            Not String.IsNullOrWhiteSpace(snapshot.MetricsErrorMessage) OrElse
            Not String.IsNullOrWhiteSpace(snapshot.ChartErrorMessage) OrElse
            Not String.IsNullOrWhiteSpace(snapshot.AlertsErrorMessage)
        ' Only the metrics error goes to the top error panel; chart and alert errors appear in
        ' their own empty labels.
        If Not String.IsNullOrWhiteSpace(snapshot.MetricsErrorMessage) Then
            ShowError(snapshot.MetricsErrorMessage)
        Else
            ClearError()
        End If
        ' The Empty state is used only when no section has rows or errors. The text assigned on
        ' the next statement gives the same message that SetAccessState set.
        If snapshot.Metrics.Count = 0 AndAlso Not hasChartRows AndAlso Not hasAlertRows AndAlso snapshot.DetailRows.Rows.Count = 0 AndAlso
           Not hasActionableSectionFailure Then
            SetAccessState(SilaWorkspaceDashboardAccessState.Empty,
                           If(String.IsNullOrWhiteSpace(snapshot.EmptyMessage), "لا توجد بيانات ضمن الفترة المحددة.", snapshot.EmptyMessage))
        End If
        lblEmpty.Text = If(String.IsNullOrWhiteSpace(snapshot.EmptyMessage), "لا توجد بيانات ضمن الفترة المحددة.", snapshot.EmptyMessage)
    End Sub

    ''' <summary>
    ''' New column definitions replace the stored ones only when the page supplies a non-empty list;
    ''' otherwise the previous definitions are reused for this page.
    ''' </summary>
    Public Sub BindMovementPage(page As VelratoWorkspaceMovementPage) Implements ISilaWorkspaceDashboardView.BindMovementPage
        If page Is Nothing Then
            page = New VelratoWorkspaceMovementPage()
        End If

        HideFirstLoadPresentation()
        If page.Columns IsNot Nothing AndAlso page.Columns.Count > 0 Then
            _detailColumnDefinitions = page.Columns.Where(Function(item) item IsNot Nothing).ToList()
        End If

        _pageSize = Math.Max(1, page.PageSize)
        _totalPages = Math.Max(1, page.TotalPages)
        ' The page index is clamped to the total: index 7 with 5 pages becomes 5, and index 0
        ' becomes 1.
        _currentPage = Math.Max(1, Math.Min(page.PageIndex, _totalPages))
        gcDetails.DataSource = page.Rows
        ' ConfigureDetailColumns reads definitions from a snapshot, so a temporary one carries the
        ' stored list.
        ConfigureDetailColumns(New SilaWorkspaceModuleDashboardSnapshot() With {.DetailColumns = _detailColumnDefinitions})
        lblPageInfo.Text = "صفحة " & _currentPage.ToString("N0", CultureInfo.CurrentCulture) & " / " & _totalPages.ToString("N0", CultureInfo.CurrentCulture)
        lblRowsInfo.Text = "إجمالي السجلات: " & page.TotalRows.ToString("N0", CultureInfo.CurrentCulture)
        ' The pager buttons follow the clamped position; page 1 of 1 disables all four.
        btnFirst.Enabled = _currentPage > 1
        btnPrevious.Enabled = _currentPage > 1
        btnNext.Enabled = _currentPage < _totalPages
        btnLast.Enabled = _currentPage < _totalPages
        pnlDetails.Visible = True
        gcDetails.Visible = True
        ' Null or zero rows show a fixed filters message over the grid.
        lblEmpty.Visible = page.Rows Is Nothing OrElse page.Rows.Rows.Count = 0
        lblEmpty.Text = "لا توجد بيانات ضمن المرشحات المحددة."
        If lblEmpty.Visible Then
            lblEmpty.BringToFront()
        End If
    End Sub

    ''' <summary>
    ''' Shows the message in the details empty label and leaves the grid, pager and page state
    ''' untouched; a blank message hides the label.
    ''' </summary>
    Public Sub ShowMovementError(message As String)
        pnlDetails.Visible = True
        lblEmpty.Text = If(message, String.Empty).Trim()
        lblEmpty.Visible = lblEmpty.Text.Length > 0
        If lblEmpty.Visible Then
            lblEmpty.BringToFront()
        End If
    End Sub

    Private Sub BindAlerts(alerts As DataTable)
        gcAlerts.DataSource = alerts
        ' Each alert column is shown only when the bound table has its field; a null table hides
        ' all three and shows the empty label.
        colAlertTitle.Visible = alerts IsNot Nothing AndAlso alerts.Columns.Contains(colAlertTitle.FieldName)
        colAlertText.Visible = alerts IsNot Nothing AndAlso alerts.Columns.Contains(colAlertText.FieldName)
        colAlertCategory.Visible = alerts IsNot Nothing AndAlso alerts.Columns.Contains(colAlertCategory.FieldName)
        lblAlertsEmpty.Visible = alerts Is Nothing OrElse alerts.Rows.Count = 0
    End Sub

    ''' <summary>
    ''' Null metrics, hidden metrics, and sensitive metrics without amount permission are dropped
    ''' before any card is filled.
    ''' </summary>
    Private Sub BindMetrics(metrics As IEnumerable(Of VelratoWorkspaceMetric))
        Dim visibleMetrics = If(metrics, Enumerable.Empty(Of VelratoWorkspaceMetric)()) _
            .Where(Function(metric) metric IsNot Nothing AndAlso metric.IsVisible AndAlso (Not metric.Sensitive OrElse _canViewAmounts)) _
            .ToList()
        Dim cards = {pnlMetric1, pnlMetric2, pnlMetric3, pnlMetric4, pnlMetric5, pnlMetric6}
        Dim layoutItems = {layoutMetric1, layoutMetric2, layoutMetric3, layoutMetric4, layoutMetric5, layoutMetric6}
        Dim boundMetricCount = 0

        ' Slot mode: each card takes the first visible metric whose key matches any of its
        ' alternatives, ignoring case. Cards past the last entry get nothing, and a metric listed
        ' in two slots fills both.
        If _metricSlotKeyValues.Any(Function(key) key.Length > 0) Then
            For index = 0 To cards.Length - 1
                Dim visibleMetric As VelratoWorkspaceMetric = Nothing
                If index < _metricSlotKeyValues.Length Then
                    Dim allowedKeys = _metricSlotKeyValues(index).Split("|"c).Select(Function(key) key.Trim()).Where(Function(key) key.Length > 0)
                    visibleMetric = visibleMetrics.FirstOrDefault(
                        Function(candidate) allowedKeys.Any(
                            Function(key) String.Equals(candidate.Key, key, StringComparison.OrdinalIgnoreCase)))
                End If

                cards(index).BindMetric(visibleMetric, _canViewAmounts)
                If visibleMetric IsNot Nothing Then boundMetricCount += 1
                ' Empty cards get their layout item hidden, so the strip closes the gap.
                layoutItems(index).Visibility = If(visibleMetric Is Nothing, LayoutVisibility.Never, LayoutVisibility.Always)
            Next
        Else
            ' Sequential mode takes the first six visible metrics in their given order; any
            ' further metrics are not shown.
            For index = 0 To cards.Length - 1
                Dim visibleMetric = If(index < visibleMetrics.Count, visibleMetrics(index), Nothing)
                cards(index).BindMetric(visibleMetric, _canViewAmounts)
                If visibleMetric IsNot Nothing Then boundMetricCount += 1
                layoutItems(index).Visibility = If(visibleMetric Is Nothing, LayoutVisibility.Never, LayoutVisibility.Always)
            Next
        End If
        ' The whole KPI strip is hidden when no card received a metric, then laid out again.
        kpiTable.Visible = boundMetricCount > 0
        ApplyMetricStripLayout()
    End Sub

    ''' <summary>
    ''' Stores the state and trimmed message. The filter bar's data access is switched off only for
    ''' Denied, which gets a default message when none is given.
    ''' </summary>
    Public Sub SetAccessState(state As SilaWorkspaceDashboardAccessState, Optional message As String = Nothing) Implements ISilaWorkspaceDashboardView.SetAccessState
        _accessState = state
        _accessMessage = If(message, String.Empty).Trim()
        Dim isLimited = state = SilaWorkspaceDashboardAccessState.Denied
        Dim effectiveMessage = If(String.IsNullOrWhiteSpace(_accessMessage), If(isLimited, "لا تتوفر لديك صلاحية عرض هذه البيانات.", String.Empty), _accessMessage)
        workspaceFilterBar.SetDataAccessEnabled(Not isLimited, effectiveMessage)

        ' Denied hides the placeholder and clears the drilldown without an event. It shows all six
        ' cards as unavailable, empties the chart and both grids, and puts the no-permission text
        ' in every section and in the error panel.
        If isLimited Then
            _firstLoad.Hide()
            ClearDrilldown()
            For Each card In {pnlMetric1, pnlMetric2, pnlMetric3, pnlMetric4, pnlMetric5, pnlMetric6}
                card.BindUnavailable()
            Next
            For Each layoutItem In {layoutMetric1, layoutMetric2, layoutMetric3, layoutMetric4, layoutMetric5, layoutMetric6}
                layoutItem.Visibility = LayoutVisibility.Always
            Next
            kpiTable.Visible = True
            ApplyMetricStripLayout()
            ClearChartData()
            gcAlerts.DataSource = New DataTable()
            gcDetails.DataSource = New DataTable()
            splitMain.Visible = True
            splitMain.PanelVisibility = SplitPanelVisibility.Both
            pnlDetails.Visible = True
            gcDetails.Visible = False
            lblChartEmpty.Visible = True
            lblAlertsEmpty.Visible = True
            lblEmpty.Visible = True
            lblChartEmpty.Text = "لا تتوفر لديك صلاحية عرض هذه البيانات."
            lblAlertsEmpty.Text = "لا تتوفر لديك صلاحية عرض هذه البيانات."
            lblEmpty.Text = "لا تتوفر لديك صلاحية عرض هذه البيانات. العمليات المسموحة في الأعلى ما زالت متاحة."
            ShowError(lblEmpty.Text)
            Return
        End If

        ' Empty only changes the details area; the cards, chart and alerts keep whatever was last
        ' bound.
        If state = SilaWorkspaceDashboardAccessState.Empty Then
            _firstLoad.Hide()
            pnlDetails.Visible = True
            gcDetails.Visible = False
            lblEmpty.Visible = True
            lblEmpty.Text = If(String.IsNullOrWhiteSpace(_accessMessage), "لا توجد بيانات ضمن الفترة المحددة.", _accessMessage)
            Return
        End If

        ' Error shows the message or a default. Loading passes through the checks below with no
        ' visual change beyond the filter bar.
        If state = SilaWorkspaceDashboardAccessState.Error Then
            ShowError(If(String.IsNullOrWhiteSpace(_accessMessage), "تعذر تحميل البيانات.", _accessMessage))
            Return
        End If

        If state = SilaWorkspaceDashboardAccessState.Allowed Then
            ClearError()
        End If
    End Sub

    ''' <summary>
    ''' A null argument falls back to default capabilities. When drilldown is unsupported, an active
    ''' one is dropped silently.
    ''' </summary>
    Private Sub ApplyCapabilities(capabilities As SilaWorkspaceDashboardCapabilities)
        If capabilities Is Nothing Then
            capabilities = New SilaWorkspaceDashboardCapabilities()
        End If

        workspaceFilterBar.ApplyCapabilities(capabilities)
        _supportsPaging = capabilities.SupportsPaging
        pnlPager.Visible = _supportsPaging
        If Not capabilities.SupportsDrilldown Then
            ClearDrilldown()
        End If
    End Sub

    ''' <summary>
    ''' Visible definitions that are permitted for sensitive data and present in the bound table are
    ''' ordered by DisplayOrder. They map one-to-one onto the twelve designer columns; any beyond
    ''' twelve are not shown.
    ''' </summary>
    Private Sub ConfigureDetailColumns(snapshot As SilaWorkspaceModuleDashboardSnapshot)
        Dim columnDefinitions = If(snapshot Is Nothing OrElse snapshot.DetailColumns Is Nothing,
                                   New List(Of SilaWorkspaceGridColumnDefinition)(),
                                   snapshot.DetailColumns)
        Dim dataTable = TryCast(gcDetails.DataSource, DataTable)
        Dim visibleItems = columnDefinitions _
            .Where(Function(item) item IsNot Nothing AndAlso item.IsVisible AndAlso (Not item.Sensitive OrElse _canViewAmounts)) _
            .Where(Function(item) dataTable Is Nothing OrElse dataTable.Columns.Contains(item.FieldName)) _
            .OrderBy(Function(item) item.DisplayOrder) _
            .ToList()
        Dim columns = {colDetail01, colDetail02, colDetail03, colDetail04, colDetail05, colDetail06, colDetail07, colDetail08, colDetail09, colDetail10, colDetail11, colDetail12}

        For index = 0 To columns.Length - 1
            Dim column = columns(index)
            ' Summaries are cleared on every slot first, so stale footer totals cannot survive a
            ' rebind.
            column.Summary.Clear()
            Dim definition = If(index < visibleItems.Count, visibleItems(index), Nothing)
            ' A technical field is hidden through the UI policy but still uses up its slot, so
            ' later definitions do not move into it.
            If definition IsNot Nothing AndAlso SilaWorkspaceUiPolicy.IsTechnicalFieldName(definition.FieldName) Then
                SilaWorkspaceUiPolicy.HideTechnicalColumn(column)
                Continue For
            End If

            column.Visible = definition IsNot Nothing
            column.OptionsColumn.ShowInCustomizationForm = definition IsNot Nothing
            column.OptionsColumn.AllowShowHide = definition IsNot Nothing
            If definition IsNot Nothing Then
                column.FieldName = definition.FieldName
                column.Caption = If(String.IsNullOrWhiteSpace(definition.Caption), definition.FieldName, definition.Caption)
                ' VisibleIndex matches the slot index, so columns appear in DisplayOrder.
                column.VisibleIndex = index
                If Not String.IsNullOrWhiteSpace(definition.FormatString) Then
                    Dim dataColumn = If(dataTable Is Nothing, Nothing, dataTable.Columns(definition.FieldName))
                    ' DateTime columns get a date format type; every other type, and any case with
                    ' no bound table, is formatted as numeric.
                    column.DisplayFormat.FormatType = If(dataColumn IsNot Nothing AndAlso (dataColumn.DataType Is GetType(DateTime) OrElse dataColumn.DataType Is GetType(Date?)), FormatType.DateTime, FormatType.Numeric)
                    column.DisplayFormat.FormatString = definition.FormatString
                Else
                    column.DisplayFormat.FormatString = String.Empty
                End If
                If definition.AllowSummary AndAlso definition.SummaryKind <> DevExpress.Data.SummaryItemType.None Then
                    ' The summary text wraps the column format: FormatString "N2" gives "{0:N2}",
                    ' and a blank one gives "{0}".
                    column.Summary.Add(definition.SummaryKind, definition.FieldName, If(String.IsNullOrWhiteSpace(definition.FormatString), "{0}", "{0:" & definition.FormatString & "}"))
                End If
            End If
        Next

        ' The footer appears only when at least one column has a summary.
        gvDetails.OptionsView.ShowFooter = gvDetails.Columns.Any(Function(gridColumn) gridColumn.Summary.Count > 0)
    End Sub

    ''' <summary>
    ''' Does nothing when the designer chart has no series. Missing member names come first from the
    ''' snapshot-level members and then from "Argument" and "MetricValue"; the snapshot's own
    ''' binding object is filled in place.
    ''' </summary>
    Private Sub BindChart(snapshot As SilaWorkspaceModuleDashboardSnapshot)
        If chartSummary.Series.Count = 0 Then
            Return
        End If

        Dim binding = If(snapshot.ChartBinding, New SilaWorkspaceChartBindingDefinition())
        If String.IsNullOrWhiteSpace(binding.ArgumentMember) Then
            binding.ArgumentMember = If(String.IsNullOrWhiteSpace(snapshot.ChartArgumentMember), "Argument", snapshot.ChartArgumentMember)
        End If
        If String.IsNullOrWhiteSpace(binding.ValueMember) Then
            binding.ValueMember = If(String.IsNullOrWhiteSpace(snapshot.ChartValueMember), "MetricValue", snapshot.ChartValueMember)
        End If

        Dim errorMessage = String.Empty
        ' Validation and binding failures both write their message back to the snapshot and empty
        ' the chart, which makes BindSnapshot show that message in lblChartEmpty.
        If Not binding.Validate(snapshot.ChartRows, errorMessage) Then
            snapshot.ChartErrorMessage = errorMessage
            ClearChartData()
            Return
        End If

        If Not SilaWorkspaceChartBinder.Bind(chartSummary, snapshot.ChartRows, binding, errorMessage) Then
            snapshot.ChartErrorMessage = errorMessage
            ClearChartData()
        End If
    End Sub

    ''' <summary>
    ''' The data source is detached before the binder clears the series.
    ''' </summary>
    Private Sub ClearChartData()
        chartSummary.DataSource = Nothing
        SilaWorkspaceChartBinder.Clear(chartSummary)
    End Sub


    ''' <summary>
    ''' Amounts stay blank without permission or when not Available. Percentages use one decimal
    ''' plus "%" (42.17 gives "42.2%"), quantities two decimals, and every other kind no decimals,
    ''' all in the current culture.
    ''' </summary>
    Private Function FormatMetric(metric As VelratoWorkspaceMetric) As String
        If metric Is Nothing Then
            Return String.Empty
        ElseIf metric.Kind = VelratoWorkspaceMetricKind.Amount Then
            Return If(_canViewAmounts AndAlso metric.Availability = VelratoWorkspaceMetricAvailability.Available, metric.Value.ToString("N2", CultureInfo.CurrentCulture), String.Empty)
        ElseIf metric.Kind = VelratoWorkspaceMetricKind.Percentage Then
            Return metric.Value.ToString("N1", CultureInfo.CurrentCulture) & "%"
        ElseIf metric.Kind = VelratoWorkspaceMetricKind.Quantity Then
            Return metric.Value.ToString("N2", CultureInfo.CurrentCulture)
        End If
        Return metric.Value.ToString("N0", CultureInfo.CurrentCulture)
    End Function

    ''' <summary>
    ''' Under Denied the filter bar is forced out of loading and the state is kept. Otherwise the
    ''' state becomes Loading, or Allowed when loading ends, which also replaces Empty or Error.
    ''' </summary>
    Public Sub SetLoading(isLoading As Boolean) Implements ISilaWorkspaceDashboardView.SetLoading
        If _accessState = SilaWorkspaceDashboardAccessState.Denied Then
            workspaceFilterBar.SetLoading(False)
            Return
        End If

        _accessState = If(isLoading, SilaWorkspaceDashboardAccessState.Loading, SilaWorkspaceDashboardAccessState.Allowed)
        workspaceFilterBar.SetLoading(isLoading)
    End Sub

    ''' <summary>
    ''' Also hides the first-load placeholder; a null or blank message hides the error panel.
    ''' </summary>
    Public Sub ShowError(message As String) Implements ISilaWorkspaceDashboardView.ShowError
        _firstLoad.Hide()
        lblError.Text = If(message, String.Empty).Trim()
        pnlError.Visible = lblError.Text.Length > 0
    End Sub

    Public Sub ClearError() Implements ISilaWorkspaceDashboardView.ClearError
        lblError.Text = String.Empty
        pnlError.Visible = False
    End Sub

    ''' <summary>
    ''' An end date before the start date shows an error and blocks the reload; equal dates pass.
    ''' </summary>
    Private Function ValidateDateRange() As Boolean
        If CurrentDateRangeSelection.ToDate < CurrentDateRangeSelection.FromDate Then
            ShowError("تاريخ النهاية يجب أن يكون بعد تاريخ البداية.")
            Return False
        End If

        ClearError()
        Return True
    End Function

    ''' <summary>
    ''' The selection is stored even when denied or invalid, so the next CreateContext uses it. A
    ''' valid commit returns to page 1 but keeps the current drilldown.
    ''' </summary>
    Private Sub workspaceFilterBar_DateRangeCommitted(selection As VelratoWorkspaceDateRangeSelection) Handles workspaceFilterBar.DateRangeCommitted
        _committedDateRangeSelection = selection
        If _accessState <> SilaWorkspaceDashboardAccessState.Denied AndAlso ValidateDateRange() Then
            _currentPage = 1
            RaiseEvent ReloadRequested()
        End If
    End Sub

    ''' <summary>
    ''' Calls InvalidateAll on the shared snapshot cache before raising the reload. The page and
    ''' drilldown are kept as they are.
    ''' </summary>
    Private Sub workspaceFilterBar_RefreshRequested() Handles workspaceFilterBar.RefreshRequested
        If _accessState <> SilaWorkspaceDashboardAccessState.Denied AndAlso ValidateDateRange() Then
            SilaWorkspaceAnalyticsSnapshotCache.InvalidateAll()
            RaiseEvent ReloadRequested()
        End If
    End Sub

    ''' <summary>
    ''' Search only reloads the movement grid, starting again from page 1.
    ''' </summary>
    Private Sub workspaceFilterBar_SearchChanged() Handles workspaceFilterBar.SearchChanged
        If _accessState = SilaWorkspaceDashboardAccessState.Denied Then
            Return
        End If
        _currentPage = 1
        RaiseEvent MovementReloadRequested()
    End Sub

    ''' <summary>
    ''' Applies the metric's drilldown pair with its caption. An empty DrilldownKey hides the
    ''' drilldown panel but still raises DrilldownChanged.
    ''' </summary>
    Private Sub MetricCard_Invoked(metric As VelratoWorkspaceMetric) Handles pnlMetric1.MetricInvoked,
                                                                         pnlMetric2.MetricInvoked,
                                                                         pnlMetric3.MetricInvoked,
                                                                         pnlMetric4.MetricInvoked,
                                                                         pnlMetric5.MetricInvoked,
                                                                         pnlMetric6.MetricInvoked
        If metric Is Nothing Then
            Return
        End If

        ApplyDrilldown(metric.DrilldownKey, metric.DrilldownValue, metric.Caption)
    End Sub

    Private Sub MetricCard_DetailRequested(metric As VelratoWorkspaceMetric) Handles pnlMetric1.MetricDetailRequested,
                                                                                 pnlMetric2.MetricDetailRequested,
                                                                                 pnlMetric3.MetricDetailRequested,
                                                                                 pnlMetric4.MetricDetailRequested,
                                                                                 pnlMetric5.MetricDetailRequested,
                                                                                 pnlMetric6.MetricDetailRequested
        ' Nothing is raised when the command name is blank or access is denied.
        If metric Is Nothing OrElse _accessState = SilaWorkspaceDashboardAccessState.Denied OrElse String.IsNullOrWhiteSpace(metric.DetailCommandName) Then
            Return
        End If

        RaiseEvent MetricCommandRequested(metric.DetailCommandName.Trim())
    End Sub

    Private Sub chartSummary_MouseClick(sender As Object, e As MouseEventArgs) Handles chartSummary.MouseClick
        Dim hitInfo = chartSummary.CalcHitInfo(e.Location, True)
        ' Clicks that miss a series point are ignored; the null-conditional also covers a null hit
        ' result.
        If hitInfo?.SeriesPoint Is Nothing Then
            Return
        End If

        Dim rawArgument = Convert.ToString(hitInfo.SeriesPoint.Argument, CultureInfo.CurrentCulture)
        Dim parsedDate As DateTime
        ' Date-like arguments are tried in the current culture and then the invariant one. A match
        ' drills down on DocumentDate, with an invariant yyyy-MM-dd value and a dd/MM/yyyy
        ' caption; anything else uses the raw text for both.
        If DateTime.TryParse(rawArgument, CultureInfo.CurrentCulture, DateTimeStyles.None, parsedDate) OrElse
           DateTime.TryParse(rawArgument, CultureInfo.InvariantCulture, DateTimeStyles.None, parsedDate) Then
            ApplyDrilldown("DocumentDate", parsedDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture), parsedDate.ToString("dd/MM/yyyy", CultureInfo.CurrentCulture))
        Else
            ApplyDrilldown("ChartArgument", rawArgument, rawArgument)
        End If
    End Sub

    ''' <summary>
    ''' Ignored under Denied. Otherwise it stores trimmed values, shows the panel only for a
    ''' non-empty key, and resets to page 1 before notifying.
    ''' </summary>
    Private Sub ApplyDrilldown(key As String, value As String, caption As String)
        If _accessState = SilaWorkspaceDashboardAccessState.Denied Then
            Return
        End If

        _activeDrilldownKey = If(key, String.Empty).Trim()
        _activeDrilldownValue = If(value, String.Empty).Trim()
        lblActiveDrilldown.Text = If(caption, String.Empty).Trim()
        pnlDrilldown.Visible = _activeDrilldownKey.Length > 0
        _currentPage = 1
        RaiseEvent DrilldownChanged()
    End Sub

    ''' <summary>
    ''' An event is raised only when notify is set and a key or value was actually cleared; internal
    ''' callers use the default and raise nothing.
    ''' </summary>
    Public Sub ClearDrilldown(Optional notify As Boolean = False)
        Dim hadDrilldown As Boolean = _activeDrilldownKey.Length > 0 OrElse _activeDrilldownValue.Length > 0
        _activeDrilldownKey = String.Empty
        _activeDrilldownValue = String.Empty
        lblActiveDrilldown.Text = String.Empty
        pnlDrilldown.Visible = False
        If notify AndAlso hadDrilldown Then
            RaiseEvent DrilldownChanged()
        End If
    End Sub

    ''' <summary>
    ''' The user-facing clear is the only caller here that asks for a notification.
    ''' </summary>
    Private Sub btnClearDrilldown_Click(sender As Object, e As EventArgs) Handles btnClearDrilldown.Click
        ClearDrilldown(True)
    End Sub

    Private Sub btnFirst_Click(sender As Object, e As EventArgs) Handles btnFirst.Click
        RequestPage(1)
    End Sub

    Private Sub btnPrevious_Click(sender As Object, e As EventArgs) Handles btnPrevious.Click
        RequestPage(_currentPage - 1)
    End Sub

    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
        RequestPage(_currentPage + 1)
    End Sub

    Private Sub btnLast_Click(sender As Object, e As EventArgs) Handles btnLast.Click
        RequestPage(_totalPages)
    End Sub

    ''' <summary>
    ''' Clamps to 1 through _totalPages and ignores requests for the current page, so Next on the
    ''' last page raises nothing. _currentPage is updated before the event, and BindMovementPage
    ''' clamps it again.
    ''' </summary>
    Private Sub RequestPage(pageIndex As Integer)
        If _accessState = SilaWorkspaceDashboardAccessState.Denied Then
            Return
        End If

        Dim boundedPage = Math.Max(1, Math.Min(pageIndex, _totalPages))
        If boundedPage = _currentPage Then
            Return
        End If

        _currentPage = boundedPage
        RaiseEvent PageRequested(boundedPage)
    End Sub

    Private Sub gvDetails_DoubleClick(sender As Object, e As EventArgs) Handles gvDetails.DoubleClick
        If _accessState = SilaWorkspaceDashboardAccessState.Denied Then
            Return
        End If

        ' Raises the focused row only; with no focused row nothing happens.
        Dim focusedRow As DataRow = gvDetails.GetFocusedDataRow()
        If focusedRow IsNot Nothing Then
            RaiseEvent DetailRowRequested(focusedRow)
        End If
    End Sub

    Private Sub gvAlerts_DoubleClick(sender As Object, e As EventArgs) Handles gvAlerts.DoubleClick
        If _accessState = SilaWorkspaceDashboardAccessState.Denied Then
            Return
        End If

        Dim focusedRow As DataRow = gvAlerts.GetFocusedDataRow()
        If focusedRow Is Nothing OrElse focusedRow.Table Is Nothing Then
            Return
        End If

        ' An alert row with a non-empty DrilldownKey becomes a drilldown captioned by its Title
        ' column, or by its value when there is no Title column. DBNull cells convert to empty
        ' text. Any other row is raised as a detail request.
        If focusedRow.Table.Columns.Contains("DrilldownKey") AndAlso focusedRow.Table.Columns.Contains("DrilldownValue") Then
            Dim key = Convert.ToString(focusedRow("DrilldownKey"), CultureInfo.InvariantCulture).Trim()
            Dim value = Convert.ToString(focusedRow("DrilldownValue"), CultureInfo.InvariantCulture).Trim()
            If key.Length > 0 Then
                Dim caption = If(focusedRow.Table.Columns.Contains("Title"), Convert.ToString(focusedRow("Title"), CultureInfo.CurrentCulture), value)
                ApplyDrilldown(key, value, caption)
                Return
            End If
        End If

        RaiseEvent DetailRowRequested(focusedRow)
    End Sub

    ''' <summary>
    ''' Removes the global style handler added in the constructor so the static event no longer
    ''' references this control.
    ''' </summary>
    Private Sub UcWorkspaceModuleDashboard_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed
        RemoveHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
    End Sub


End Class
