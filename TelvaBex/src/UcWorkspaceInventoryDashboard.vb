' Runs the inventory analytics dashboard: a filter bar, six metric cards, a low-stock grid, a
' trend chart with click drilldown, and a paged movement grid. The control never fetches data
' itself. Filter, pager, chart and dimension actions update local state and raise events. The host
' then builds a request with CreateContext and returns results through ApplySnapshot and
' ApplyMovementPage. Page index, page size, analysis dimension, drilldown key/value and the
' committed date range are the shared state packed into each request. InitializeDashboard is
' expected first, since it sets the amount permission, the default week range and the first-load
' placeholder. A Denied access state, set only by SetAccessState, makes most later calls return
' early until SetAccessState or ShowError replaces it.
Imports System.ComponentModel
Imports System.Globalization
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils
Imports DevExpress.XtraCharts
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraLayout
Imports DevExpress.XtraLayout.Utils

Public Class UcWorkspaceInventoryDashboard

#Region " Events "

    ''' <summary>
    ''' The argument is True from date-range and store changes and False from refresh, retry and
    ''' dimension buttons. Date, store and dimension paths set _pageIndex to 1 before raising.
    ''' Refresh and retry keep the current page.
    ''' </summary>
    Public Event ReloadRequested(resetPage As Boolean)
    ''' <summary>
    ''' Raised only when the search text changes, after the page index is reset to 1. The snapshot
    ''' sections are not asked to reload.
    ''' </summary>
    Public Event MovementReloadRequested()
    ''' <summary>
    ''' Carries the target 1-based page. _pageIndex itself only changes when ApplyMovementPage
    ''' receives the new page.
    ''' </summary>
    Public Event PageRequested(pageIndex As Integer)
    ''' <summary>
    ''' Passes the focused movement row on double-click. No row is sent when nothing is focused.
    ''' </summary>
    Public Event MovementRequested(row As DataRow)
    ''' <summary>
    ''' Raised when a chart click sets a drilldown filter, or when the clear button removes an
    ''' existing one. CreateContext then carries the new key and value.
    ''' </summary>
    Public Event DrilldownChanged()

#End Region

#Region " State "

    ''' <summary>
    ''' Stays True until InitializeDashboard sets it. It hides or shows amounts in metric cards,
    ''' goes into every context, and blocks the StockValueByStore dimension when False.
    ''' </summary>
    Private _canViewAmounts As Boolean = True
    ''' <summary>
    ''' Pager state is 1-based. ApplyMovementPage clamps all three values to at least 1, and the
    ''' pager buttons read them to decide which page to request.
    ''' </summary>
    Private _pageIndex As Integer = 1
    Private _pageSize As Integer = 100
    Private _totalPages As Integer = 1
    ''' <summary>
    ''' Both empty means no drilldown filter. ClearDrilldown treats either one being non-empty as an
    ''' active filter.
    ''' </summary>
    Private _drilldownKey As String = String.Empty
    Private _drilldownValue As String = String.Empty
    ''' <summary>
    ''' Selects the chart style (line or bar), the first series caption and whether the outgoing
    ''' series is shown when ApplyTrend binds data.
    ''' </summary>
    Private _analysisDimension As SilaInventoryAnalysisDimension = SilaInventoryAnalysisDimension.IncomingOutgoingDaily
    ''' <summary>
    ''' The last trend binding and rows are kept so a later chart click can map the clicked argument
    ''' back to a drilldown key and value.
    ''' </summary>
    Private _trendBinding As New VelratoWorkspaceChartBindingDefinition
    Private _trendRows As New DataTable
    Private _accessState As SilaWorkspaceDashboardAccessState = SilaWorkspaceDashboardAccessState.Allowed
    Private _accessMessage As String = String.Empty
    ''' <summary>
    ''' Can be Nothing until InitializeDashboard or the first read of CurrentDateRangeSelection.
    ''' After that it follows only committed filter-bar selections or
    ''' ApplyCommittedDateRangeSelection.
    ''' </summary>
    Private _committedDateRangeSelection As VelratoWorkspaceDateRangeSelection
    Private ReadOnly _firstLoad As SilaWorkspaceFirstLoadPlaceholder
    ''' <summary>
    ''' Becomes True the first time real results are bound. After that the first-load placeholder is
    ''' never shown again, until InitializeDashboard resets the flag.
    ''' </summary>
    Private _hasBoundAnalyticsContent As Boolean

#End Region

#Region " Construction "

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _firstLoad = New SilaWorkspaceFirstLoadPlaceholder(Me)
        ' The default look-and-feel is shared and long-lived. This handler is removed in the
        ' Disposed handler so the shared event does not keep calling into a disposed control.
        AddHandler UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
        ' Theme and metric layout are applied once here because no StyleChanged or SizeChanged
        ' event has fired yet.
        ApplyWorkspaceTheme()
        ApplyMetricStripLayout()

    End Sub

#End Region

#Region " First-load placeholder "

    Public Sub ShowFirstLoadPreparing()
        ' Once data has been bound, requests to show the placeholder are ignored, so a later
        ' reload does not cover existing results.
        If _hasBoundAnalyticsContent Then Return
        _firstLoad.ShowPreparing()
    End Sub

    Public Sub ShowFirstLoadOnDemand(reason As String)
        If _hasBoundAnalyticsContent Then Return
        _firstLoad.ShowOnDemand(reason)
    End Sub

    Private Sub HideFirstLoadPresentation()
        ' The flag is set before hiding, so any later ShowFirstLoadPreparing or
        ' ShowFirstLoadOnDemand call becomes a no-op.
        _hasBoundAnalyticsContent = True
        _firstLoad.Hide()
    End Sub

#End Region

#Region " Presentation sync "

    Private Sub UcWorkspaceInventoryDashboard_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        ' The metric strip is re-laid out on every resize, so cards rearrange as the width
        ' changes.
        ApplyMetricStripLayout()
    End Sub

    Private Sub ApplyMetricStripLayout()
        ' The layout items are listed in the same order as the pnlMetric1–6 card arrays used
        ' elsewhere. Index i of one array pairs with index i of the other.
        VelratoWorkspaceMetricStripLayoutPolicy.Apply(kpiTable, kpiFlowGroup, New LayoutControlItem() {layoutMetric1, layoutMetric2, layoutMetric3, layoutMetric4, layoutMetric5, layoutMetric6})
    End Sub

    Private Sub WorkspaceThemeChanged(sender As Object, e As EventArgs)
        ApplyWorkspaceTheme()
    End Sub

    Private Sub ApplyWorkspaceTheme()
        ' Theme changes arrive from the shared look-and-feel event and can reach a control that is
        ' disposing. Those calls are skipped.
        If IsDisposed OrElse Disposing Then Return

        Dim pageColor = VelratoWorkspaceThemeHelper.ControlColor
        Dim surfaceColor = VelratoWorkspaceThemeHelper.WindowColor
        Dim textColor = VelratoWorkspaceThemeHelper.GetTextColor(surfaceColor)
        ' The placeholder sits on the page background, so its text colour is derived from the page
        ' colour rather than the surface colour.
        If _firstLoad IsNot Nothing Then _firstLoad.ApplyTheme(pageColor, VelratoWorkspaceThemeHelper.GetTextColor(pageColor))

        Appearance.BackColor = pageColor
        Appearance.Options.UseBackColor = True

        VelratoWorkspaceThemeHelper.ApplyPanel(pnlFilters, True, False)
        VelratoWorkspaceThemeHelper.ApplyPanel(pnlLowStock, True, True)
        VelratoWorkspaceThemeHelper.ApplyPanel(pnlChart, True, True)
        VelratoWorkspaceThemeHelper.ApplyPanel(pnlMovement, True, True)
        VelratoWorkspaceThemeHelper.ApplyPanel(pnlMovementHeader, True, False)
        VelratoWorkspaceThemeHelper.ApplyPanel(pnlPager, True, False)

        ' The warning tint is blended more strongly in dark themes (0.22 versus 0.1), so the error
        ' band stays visible against a dark surface.
        pnlError.Appearance.BackColor = VelratoWorkspaceThemeHelper.Blend(surfaceColor, VelratoWorkspaceThemeHelper.WarningColor, If(VelratoWorkspaceThemeHelper.IsDarkTheme, 0.22F, 0.1F))
        pnlError.Appearance.Options.UseBackColor = True
        lblError.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetAccentTextColor(pnlError.Appearance.BackColor, VelratoWorkspaceThemeHelper.WarningColor)
        kpiTable.Appearance.Control.BackColor = pageColor
        kpiTable.Appearance.Control.Options.UseBackColor = True
        analyticsTable.Appearance.BackColor = pageColor
        analyticsTable.Appearance.Options.UseBackColor = True
        flowPager.BackColor = surfaceColor

        ' Each title takes its text colour from the surface of its own parent panel, so it stays
        ' readable whatever colour that panel received above.
        lblLowStockTitle.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(VelratoWorkspaceThemeHelper.GetSurfaceColor(lblLowStockTitle.Parent))
        lblChartTitle.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(VelratoWorkspaceThemeHelper.GetSurfaceColor(lblChartTitle.Parent))
        lblMovementTitle.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(VelratoWorkspaceThemeHelper.GetSurfaceColor(lblMovementTitle.Parent))
        lblRowsInfo.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetMutedTextColor(surfaceColor)
        lblPageInfo.Appearance.ForeColor = textColor
        lblActiveDrilldown.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetAccentTextColor(surfaceColor, VelratoWorkspaceThemeHelper.PrimaryColor)

        VelratoWorkspaceThemeHelper.ApplyChart(chartInventory)
        Dim metricCards() As UcSilaWorkspaceMetricCard = {pnlMetric1, pnlMetric2, pnlMetric3, pnlMetric4, pnlMetric5, pnlMetric6}
        For Each metricCard In metricCards
            metricCard.ApplyWorkspaceTheme()
        Next
        VelratoWorkspaceThemeHelper.ApplyGrid(gvLowStock)
        VelratoWorkspaceThemeHelper.ApplyGrid(gvMovement)
        VelratoWorkspaceThemeHelper.ApplySeriesColor(seriesIncoming, VelratoWorkspaceThemeHelper.SuccessColor)
        VelratoWorkspaceThemeHelper.ApplySeriesColor(seriesOutgoing, VelratoWorkspaceThemeHelper.DangerColor)
        ' Passing True also repaints child controls, so cards, grids and the chart pick up the new
        ' colours at once.
        Invalidate(True)
    End Sub

#End Region

#Region " Public API "

    Public Sub InitializeDashboard(canViewAmounts As Boolean)
        _canViewAmounts = canViewAmounts
        ' The dashboard opens on the current week. The same selection becomes the committed range,
        ' so CreateContext has dates before the user touches the filter.
        Dim defaultRange = VelratoWorkspaceDateRangeHelper.CurrentWeek(Nothing)
        workspaceFilterBar.SetDateRange(defaultRange.FromDate, defaultRange.ToDate, defaultRange.PeriodKey)
        _committedDateRangeSelection = workspaceFilterBar.CurrentDateRangeSelection
        workspaceFilterBar.ApplyCapabilities(New SilaWorkspaceDashboardCapabilities() With {
            .SupportsDateRange = True,
            .SupportsStoreFilter = True,
            .SupportsSearch = True
        })
        ' The stock-value dimension button is hidden without amount permission.
        ' SetAnalysisDimension also refuses that dimension in the same case.
        btnInventoryValue.Visible = canViewAmounts
        ClearError()
        ' Resetting the flag lets the placeholder show again. The message shown depends on whether
        ' analytics load automatically on this machine.
        _hasBoundAnalyticsContent = False
        If VelratoWorkspacePerformanceOptions.AutoLoadAnalytics Then
            ShowFirstLoadPreparing()
        Else
            ShowFirstLoadOnDemand("التحميل التلقائي متوقف على هذا الجهاز. اضغط تحديث لعرض بيانات آخر 7 أيام.")
        End If
    End Sub

    Public Sub BindStores(stores As DataTable)
        ' With no stores, 0 is passed as the selected store ID. Otherwise the first row's StoreID
        ' is preselected.
        If stores Is Nothing OrElse stores.Rows.Count = 0 Then
            workspaceFilterBar.BindStores(stores, "StoreName", "StoreID", 0)
            Return
        End If

        workspaceFilterBar.BindStores(stores, "StoreName", "StoreID", stores.Rows(0)("StoreID"))
    End Sub

    Public ReadOnly Property CurrentDateRangeSelection As VelratoWorkspaceDateRangeSelection
        Get
            ' Falls back lazily to the filter bar's current selection when nothing has been
            ' committed yet.
            If _committedDateRangeSelection Is Nothing Then _committedDateRangeSelection = workspaceFilterBar.CurrentDateRangeSelection
            Return _committedDateRangeSelection
        End Get
    End Property

    Public Sub ApplyCommittedDateRangeSelection(selection As VelratoWorkspaceDateRangeSelection)
        ' Nothing is ignored, so the previously committed range stays in effect.
        If selection IsNot Nothing Then _committedDateRangeSelection = selection
    End Sub

    Public Sub ResetPage()
        _pageIndex = 1
        ' _totalPages keeps the value from the last movement page. For example, after a 5-page
        ' result the label reads "1 / 5" and Next/Last stay enabled. With 1 page, every button is
        ' disabled.
        _totalPages = Math.Max(1, _totalPages)
        lblPageInfo.Text = "صفحة 1 / " & _totalPages.ToString(CultureInfo.CurrentCulture)
        btnFirst.Enabled = False
        btnPrevious.Enabled = False
        btnNext.Enabled = _totalPages > 1
        btnLast.Enabled = _totalPages > 1
    End Sub

    Public ReadOnly Property CurrentPage As Integer
        Get
            ' The property is clamped, so callers never see a page index below 1.
            Return Math.Max(1, _pageIndex)
        End Get
    End Property

    ''' <summary>
    ''' Any pageIndex of 0 or less, including the default -1, means "use the current _pageIndex". A
    ''' selection of Nothing uses the committed date range.
    ''' </summary>
    Public Function CreateContext(Optional pageIndex As Integer = -1, Optional selection As VelratoWorkspaceDateRangeSelection = Nothing) As SilaInventoryWorkspaceContext
        Dim resolvedSelection = If(selection, CurrentDateRangeSelection)
        Dim fromDate = resolvedSelection.FromDate
        Dim toDate = resolvedSelection.ToDate
        ' A reversed range is swapped rather than rejected. For example, from the 10th to the 3rd
        ' becomes from the 3rd to the 10th. Time parts are then dropped with .Date.
        If toDate.Date < fromDate.Date Then
            Dim t = fromDate
            fromDate = toDate
            toDate = t
        End If

        ' RequestVersion is passed through unchanged, so the host can match a result to the date
        ' selection that produced it.
        Return New SilaInventoryWorkspaceContext() With {
            .FromDate = fromDate.Date,
            .ToDate = toDate.Date,
            .PeriodKey = resolvedSelection.PeriodKey,
            .DateRangeRequestVersion = resolvedSelection.RequestVersion,
            .SearchText = workspaceFilterBar.SearchText,
            .PageIndex = If(pageIndex > 0, pageIndex, _pageIndex),
            .PageSize = _pageSize,
            .CanViewAmounts = _canViewAmounts,
            .StoreID = workspaceFilterBar.SelectedStoreID,
            .AnalysisDimension = _analysisDimension,
            .DrilldownKey = _drilldownKey,
            .DrilldownValue = _drilldownValue
        }
    End Function

    Public Sub ApplySnapshot(snapshot As VelratoInventoryWorkspaceSnapshot)
        ' A denied dashboard ignores late results. Otherwise the state returns to Allowed and the
        ' filter bar is re-enabled. The error panel is not touched here.
        If _accessState = SilaWorkspaceDashboardAccessState.Denied Then Return
        If snapshot Is Nothing Then snapshot = New VelratoInventoryWorkspaceSnapshot()
        _accessState = SilaWorkspaceDashboardAccessState.Allowed
        HideFirstLoadPresentation()
        workspaceFilterBar.SetDataAccessEnabled(True, Nothing)

        Dim metricCards() As UcSilaWorkspaceMetricCard = {pnlMetric1, pnlMetric2, pnlMetric3, pnlMetric4, pnlMetric5, pnlMetric6}
        Dim metricLayoutItems() As LayoutControlItem = {layoutMetric1, layoutMetric2, layoutMetric3, layoutMetric4, layoutMetric5, layoutMetric6}
        Dim metrics = If(snapshot.Metrics, New List(Of VelratoWorkspaceMetric)())
        For index = 0 To metricCards.Length - 1
            Dim currentCard = metricCards(index)
            ' Each card looks up its metric by key, case-insensitively. A missing metric reaches
            ' BindMetric as Nothing, and the card decides its own visibility.
            Dim metric = metrics.FirstOrDefault(Function(item) item IsNot Nothing AndAlso String.Equals(item.Key, currentCard.MetricKey, StringComparison.OrdinalIgnoreCase))
            ' A metrics-section error overrides all metric data. Every card shows as unavailable
            ' and is forced visible, so the strip still shows that something failed.
            If String.IsNullOrWhiteSpace(snapshot.MetricsErrorMessage) Then
                currentCard.BindMetric(metric, _canViewAmounts)
            Else
                currentCard.BindUnavailable(Nothing)
                currentCard.Visible = True
            End If
            ' Layout visibility mirrors each card's Visible flag. If no card is visible, the whole
            ' KPI table is hidden.
            metricLayoutItems(index).Visibility = If(currentCard.Visible, LayoutVisibility.Always, LayoutVisibility.Never)
        Next
        kpiTable.Visible = metricCards.Any(Function(card) card.Visible)
        ApplyMetricStripLayout()

        If String.IsNullOrWhiteSpace(snapshot.LowStockErrorMessage) Then
            lblLowStockTitle.Text = "الأصناف تحت حد الطلب"
            gcLowStock.DataSource = snapshot.LowStockItems
            ApplyColumnDefinitions(gvLowStock, snapshot.LowStockColumns, snapshot.LowStockItems)
        Else
            lblLowStockTitle.Text = snapshot.LowStockErrorMessage
            ' On a section error the grid binds an empty clone of the snapshot's table. Its
            ' columns still exist, so ApplyColumnDefinitions can keep the defined columns visible
            ' with zero rows.
            Dim lowStockSchema = If(snapshot.LowStockItems, New DataTable()).Clone()
            gcLowStock.DataSource = lowStockSchema
            ApplyColumnDefinitions(gvLowStock, snapshot.LowStockColumns, lowStockSchema)
        End If

        If String.IsNullOrWhiteSpace(snapshot.TrendErrorMessage) Then
            ApplyTrend(snapshot.Trend, snapshot.TrendBinding, snapshot.TrendTitle)
        Else
            ' An error message is passed to ApplyTrend, which clears the chart and shows the
            ' message in the chart title instead of the data.
            ApplyTrend(New DataTable(), snapshot.TrendBinding, snapshot.TrendTitle, snapshot.TrendErrorMessage)
        End If
        workspaceFilterBar.SetLastUpdated(DateTime.Now)

        ' The dashboard switches to the Empty state only when no visible metric, no trend row, no
        ' low-stock row and no section error is present. If any section reported an error, the
        ' Empty message is not shown.
        Dim hasPrimaryMetric = metrics.Any(Function(metric) metric IsNot Nothing AndAlso metric.IsVisible)
        Dim hasPrimaryData = hasPrimaryMetric OrElse ((snapshot.Trend IsNot Nothing AndAlso snapshot.Trend.Rows.Count > 0) OrElse (snapshot.LowStockItems IsNot Nothing AndAlso snapshot.LowStockItems.Rows.Count > 0))
        Dim hasSectionError = Not String.IsNullOrWhiteSpace(snapshot.MetricsErrorMessage) OrElse Not String.IsNullOrWhiteSpace(snapshot.TrendErrorMessage) OrElse Not String.IsNullOrWhiteSpace(snapshot.LowStockErrorMessage)
        If Not hasPrimaryData AndAlso Not hasSectionError Then
            SetAccessState(SilaWorkspaceDashboardAccessState.Empty)
        End If
    End Sub

    Public Sub ApplyMovementPage(page As VelratoWorkspaceMovementPage)
        If _accessState = SilaWorkspaceDashboardAccessState.Denied Then Return
        If page Is Nothing Then page = New VelratoWorkspaceMovementPage()
        HideFirstLoadPresentation()
        ' Values from the page are clamped to at least 1. For example, a page reporting index 0 of
        ' 0 shows "1 / 1", and every pager button is disabled.
        _pageIndex = Math.Max(1, page.PageIndex)
        _pageSize = Math.Max(1, page.PageSize)
        _totalPages = Math.Max(1, page.TotalPages)

        ' Rows are bound before column definitions are applied, because column visibility depends
        ' on which columns the bound table actually contains.
        gcMovement.DataSource = page.Rows
        ApplyColumnDefinitions(gvMovement, page.Columns, page.Rows)
        lblPageInfo.Text = "صفحة " & _pageIndex.ToString(CultureInfo.CurrentCulture) & " / " & _totalPages.ToString(CultureInfo.CurrentCulture)
        lblRowsInfo.Text = "إجمالي السجلات: " & page.TotalRows.ToString("N0", CultureInfo.CurrentCulture)
        ' Example: on page 3 of 5, all four buttons are enabled. On page 5 of 5, only First and
        ' Previous are enabled.
        btnFirst.Enabled = _pageIndex > 1
        btnPrevious.Enabled = _pageIndex > 1
        btnNext.Enabled = _pageIndex < _totalPages
        btnLast.Enabled = _pageIndex < _totalPages
    End Sub

    Private Shared Sub ApplyColumnDefinitions(view As GridView, definitions As IEnumerable(Of SilaWorkspaceGridColumnDefinition), rows As DataTable)
        If view Is Nothing Then Return
        ' Only visible definitions are indexed, by field name and case-insensitively. Two visible
        ' definitions with the same field name make ToDictionary throw.
        Dim definitionByField = If(definitions, Enumerable.Empty(Of SilaWorkspaceGridColumnDefinition)()) _
            .Where(Function(item) item IsNot Nothing AndAlso item.IsVisible) _
            .ToDictionary(Function(item) item.FieldName, StringComparer.OrdinalIgnoreCase)

        For Each column As DevExpress.XtraGrid.Columns.GridColumn In view.Columns
            ' Technical fields are hidden by policy before any definition is checked, so no
            ' definition can reveal them.
            If SilaWorkspaceUiPolicy.IsTechnicalFieldName(column.FieldName) Then
                SilaWorkspaceUiPolicy.HideTechnicalColumn(column)
                Continue For
            End If

            Dim definition As SilaWorkspaceGridColumnDefinition = Nothing
            ' A column is shown only if a visible definition names it and the bound table has that
            ' field. Otherwise it is hidden and also removed from the column chooser.
            Dim columnExists = rows IsNot Nothing AndAlso rows.Columns.Contains(column.FieldName)
            Dim visible = definitionByField.TryGetValue(column.FieldName, definition) AndAlso columnExists

            column.Visible = visible
            column.OptionsColumn.ShowInCustomizationForm = visible
            column.OptionsColumn.AllowShowHide = visible
            If visible Then
                column.Caption = definition.Caption
                column.Tag = definition.SourceExpression
                ' DisplayOrder is used directly as the grid's visible index.
                column.VisibleIndex = definition.DisplayOrder
                If Not String.IsNullOrWhiteSpace(definition.FormatString) Then
                    column.DisplayFormat.FormatString = definition.FormatString
                    ' The format type is inferred from the data column. DateTime columns get date
                    ' formatting, and every other type is treated as numeric.
                    column.DisplayFormat.FormatType = If(rows.Columns(column.FieldName).DataType Is GetType(DateTime),
                                                         FormatType.DateTime,
                                                         FormatType.Numeric)
                End If
            End If
        Next
    End Sub

    Public Sub BeginLoading()
        ' Loading is not entered while denied. That keeps the filter bar out of its busy state on
        ' a blocked dashboard.
        If _accessState = SilaWorkspaceDashboardAccessState.Denied Then Return
        _accessState = SilaWorkspaceDashboardAccessState.Loading
        workspaceFilterBar.SetLoading(True)
    End Sub

    Public Sub EndLoading()
        ' EndLoading always returns to Allowed, even if ShowError set Error while loading. The
        ' error panel stays visible in that case.
        If _accessState = SilaWorkspaceDashboardAccessState.Denied Then Return
        _accessState = SilaWorkspaceDashboardAccessState.Allowed
        workspaceFilterBar.SetLoading(False)
    End Sub

    Public Sub ShowError(message As String)
        ' This method has no Denied guard, so it replaces whatever state was set. The panel is
        ' shown only for a non-empty message.
        _accessState = SilaWorkspaceDashboardAccessState.Error
        _firstLoad.Hide()
        lblError.Text = If(message, String.Empty)
        pnlError.Visible = lblError.Text.Length > 0
    End Sub

    Public Sub ClearError()
        If _accessState = SilaWorkspaceDashboardAccessState.Denied Then Return
        ' Only the Error state is reset to Allowed. Loading and Empty stay as they are, while the
        ' error panel is always cleared.
        If _accessState = SilaWorkspaceDashboardAccessState.Error Then _accessState = SilaWorkspaceDashboardAccessState.Allowed
        lblError.Text = String.Empty
        pnlError.Visible = False
    End Sub

    Public Sub SetAccessState(state As SilaWorkspaceDashboardAccessState, Optional message As String = Nothing)
        _accessState = state
        ' The message is trimmed, so a whitespace-only message counts as empty and the default
        ' text for the state is used.
        _accessMessage = If(message, String.Empty).Trim()

        ' Denied disables data access in the filter bar, shows all six cards as unavailable, and
        ' clears both grids and both chart series.
        If state = SilaWorkspaceDashboardAccessState.Denied Then
            _firstLoad.Hide()
            workspaceFilterBar.SetLoading(False)
            workspaceFilterBar.SetDataAccessEnabled(False, _accessMessage)

            Dim cards() As UcSilaWorkspaceMetricCard = {pnlMetric1, pnlMetric2, pnlMetric3, pnlMetric4, pnlMetric5, pnlMetric6}
            For Each card In cards
                card.BindUnavailable(Nothing)
                card.Visible = True
            Next
            Dim metricLayoutItems() As LayoutControlItem = {layoutMetric1, layoutMetric2, layoutMetric3, layoutMetric4, layoutMetric5, layoutMetric6}
            For Each layoutItem In metricLayoutItems
                layoutItem.Visibility = LayoutVisibility.Always
            Next
            kpiTable.Visible = True
            ApplyMetricStripLayout()
            ' Resetting the pager to 1 of 1 makes every pager click handler's guard fail, so no
            ' PageRequested is raised while denied.
            gcLowStock.DataSource = Nothing
            gcMovement.DataSource = Nothing
            seriesIncoming.DataSource = Nothing
            seriesOutgoing.DataSource = Nothing
            seriesIncoming.Visible = False
            seriesOutgoing.Visible = False
            _pageIndex = 1
            _totalPages = 1
            lblPageInfo.Text = "صفحة 1 / 1"
            lblRowsInfo.Text = "إجمالي السجلات: 0"

            ' The caller's message is used when present. Otherwise a default no-permission text is
            ' shown.
            lblError.Text = If(_accessMessage.Length > 0, _accessMessage, "لا تتوفر لديك صلاحية عرض بيانات المخزون. العمليات المسموحة في الأعلى ما زالت متاحة.")
            pnlError.Visible = True
        Else
            workspaceFilterBar.SetDataAccessEnabled(True, Nothing)
            ' Empty also hides the placeholder, so the no-data message is what the user sees after
            ' a first load returns nothing.
            If state = SilaWorkspaceDashboardAccessState.Empty Then
                _firstLoad.Hide()
                lblError.Text = If(_accessMessage.Length > 0, _accessMessage, "لا توجد بيانات ضمن الفترة المحددة.")
                pnlError.Visible = True
            ElseIf state = SilaWorkspaceDashboardAccessState.Error Then
                ' For Error, no default text is supplied. The panel appears only when a message
                ' was given.
                lblError.Text = _accessMessage
                pnlError.Visible = lblError.Text.Length > 0
            Else
                lblError.Text = String.Empty
                pnlError.Visible = False
            End If
        End If
    End Sub

#End Region

#Region " Private helpers "

    Private Sub ApplyTrend(table As DataTable, binding As VelratoWorkspaceChartBindingDefinition, title As String, Optional sectionError As String = Nothing)
        ' Null inputs are replaced with empty objects, so the rest of the method never checks for
        ' Nothing.
        If table Is Nothing Then table = New DataTable()
        If binding Is Nothing Then binding = New VelratoWorkspaceChartBindingDefinition()

        ' On a section error, the stored rows are emptied, so later chart clicks fall back to the
        ' raw argument in ResolveTrendDrilldownValue. The series views are left unchanged.
        If Not String.IsNullOrWhiteSpace(sectionError) Then
            _trendRows = New DataTable()
            _trendBinding = binding
            SilaWorkspaceChartBinder.Clear(chartInventory)
            lblChartTitle.Text = sectionError
            Return
        End If

        _trendRows = table
        _trendBinding = binding
        lblChartTitle.Text = If(String.IsNullOrWhiteSpace(title), "تحليل حركة المخزون", title)

        ' The outgoing series is shown only for the incoming/outgoing daily dimension, and only
        ' when the trend table has an OutgoingMovementCount column.
        Dim showOutgoingSeries = _analysisDimension = SilaInventoryAnalysisDimension.IncomingOutgoingDaily AndAlso table.Columns.Contains("OutgoingMovementCount")
        ' The two daily dimensions use line views, and every other dimension uses side-by-side
        ' bars. New view objects are created on every bind.
        If _analysisDimension = SilaInventoryAnalysisDimension.IncomingOutgoingDaily OrElse _analysisDimension = SilaInventoryAnalysisDimension.MovementCountDaily Then
            seriesIncoming.View = New LineSeriesView()
            seriesOutgoing.View = New LineSeriesView()
        Else
            seriesIncoming.View = New SideBySideBarSeriesView()
            seriesOutgoing.View = New SideBySideBarSeriesView()
        End If

        ' The first series caption depends on the dimension: incoming movements, stock value, or a
        ' generic item count for all other dimensions.
        Dim incomingName = If(_analysisDimension = SilaInventoryAnalysisDimension.IncomingOutgoingDaily, "حركات الوارد",
                             If(_analysisDimension = SilaInventoryAnalysisDimension.StockValueByStore, "قيمة المخزون", "عدد البنود"))
        Dim seriesBindings As New List(Of SilaWorkspaceChartSeriesBinding) From {
            New SilaWorkspaceChartSeriesBinding() With {
                .Series = seriesIncoming,
                .ArgumentMember = binding.ArgumentMember,
                .ValueMember = binding.ValueMember,
                .DisplayName = incomingName
            },
            New SilaWorkspaceChartSeriesBinding() With {
                .Series = seriesOutgoing,
                .ArgumentMember = binding.ArgumentMember,
                .ValueMember = "OutgoingMovementCount",
                .DisplayName = "حركات الصادر",
                .Enabled = showOutgoingSeries
            }
        }
        ' If binding fails, the chart title shows the binder's message, or a generic failure text
        ' when none is given.
        Dim chartError As String = Nothing
        If Not SilaWorkspaceChartBinder.BindSeries(chartInventory, table, binding, seriesBindings, chartError) Then
            lblChartTitle.Text = If(String.IsNullOrWhiteSpace(chartError), "تعذر تحميل الرسم", chartError)
        End If
        ' The theme is reapplied because the series views were just replaced with new objects.
        ' Series colours and chart styling are set again on them.
        ApplyWorkspaceTheme()
    End Sub

    Private Function ValidateDateRange() As Boolean
        ' Full DateTime values are compared here, time included, while CreateContext compares
        ' dates only and swaps a reversed range.
        If CurrentDateRangeSelection.ToDate < CurrentDateRangeSelection.FromDate Then
            ShowError("تاريخ النهاية يجب أن يكون بعد تاريخ البداية.")
            Return False
        End If
        ClearError()
        Return True
    End Function

#End Region

#Region " Filter events "

    Private Sub workspaceFilterBar_DateRangeCommitted(selection As VelratoWorkspaceDateRangeSelection) Handles workspaceFilterBar.DateRangeCommitted
        ' The selection is stored before the Denied check, so the committed range stays current
        ' even while data access is blocked.
        _committedDateRangeSelection = selection
        If _accessState = SilaWorkspaceDashboardAccessState.Denied Then Return
        ' On an invalid range, no reload is raised and the drilldown is kept. On a valid range,
        ' any earlier date error is cleared by ValidateDateRange.
        If Not ValidateDateRange() Then Return
        ClearDrilldown()
        _pageIndex = 1
        RaiseEvent ReloadRequested(True)
    End Sub

    Private Sub workspaceFilterBar_StoreChanged() Handles workspaceFilterBar.StoreChanged
        If _accessState = SilaWorkspaceDashboardAccessState.Denied Then Return
        ClearDrilldown()
        _pageIndex = 1
        RaiseEvent ReloadRequested(True)
    End Sub

    Private Sub workspaceFilterBar_RefreshRequested() Handles workspaceFilterBar.RefreshRequested
        ' Unlike date and store changes, refresh keeps the current page and the drilldown. The
        ' other reload triggers in this class leave the snapshot cache intact.
        If _accessState = SilaWorkspaceDashboardAccessState.Denied Then Return

        ' زر تحديث هو الدخول الصادق الوحيد لتخطي الكاش.
        SilaWorkspaceAnalyticsSnapshotCache.InvalidateAll()
        RaiseEvent ReloadRequested(False)
    End Sub

    Private Sub btnRetry_Click(sender As Object, e As EventArgs) Handles btnRetry.Click
        If _accessState = SilaWorkspaceDashboardAccessState.Denied Then Return

        ' زر إعادة المحاولة مسار إرادي لا يجب أن يعيد رسائل الفشل السابقة من الكاش.
        SilaWorkspaceAnalyticsSnapshotCache.InvalidateAll()
        RaiseEvent ReloadRequested(False)
    End Sub

    Private Sub workspaceFilterBar_SearchChanged() Handles workspaceFilterBar.SearchChanged
        If _accessState = SilaWorkspaceDashboardAccessState.Denied Then Return
        ' Search restarts the movement list at page 1 but keeps the drilldown filter.
        _pageIndex = 1
        RaiseEvent MovementReloadRequested()
    End Sub

#End Region

#Region " Pager events "

    Private Sub btnFirst_Click(sender As Object, e As EventArgs) Handles btnFirst.Click
        ' Each pager button re-checks its bound before raising. This also stops double clicks or
        ' stale button states from requesting pages out of range.
        If _pageIndex > 1 Then RaiseEvent PageRequested(1)
    End Sub

    Private Sub btnPrevious_Click(sender As Object, e As EventArgs) Handles btnPrevious.Click
        If _pageIndex > 1 Then RaiseEvent PageRequested(_pageIndex - 1)
    End Sub

    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
        If _pageIndex < _totalPages Then RaiseEvent PageRequested(_pageIndex + 1)
    End Sub

    Private Sub btnLast_Click(sender As Object, e As EventArgs) Handles btnLast.Click
        If _pageIndex < _totalPages Then RaiseEvent PageRequested(_totalPages)
    End Sub

#End Region

#Region " Movement grid events "

    Private Sub gvMovement_DoubleClick(sender As Object, e As EventArgs) Handles gvMovement.DoubleClick
        If _accessState = SilaWorkspaceDashboardAccessState.Denied Then Return
        ' GetFocusedDataRow returns Nothing when no data row is focused, for example on an empty
        ' grid. In that case no event is raised.
        Dim row = gvMovement.GetFocusedDataRow()
        If row IsNot Nothing Then RaiseEvent MovementRequested(row)
    End Sub

#End Region

#Region " Chart drilldown "

    Private Sub chartInventory_MouseClick(sender As Object, e As MouseEventArgs) Handles chartInventory.MouseClick
        If _accessState = SilaWorkspaceDashboardAccessState.Denied Then Return
        ' Clicks that do not land on a series point, such as the axis or empty plot area, are
        ' ignored.
        Dim hitInfo = chartInventory.CalcHitInfo(e.Location, True)
        If hitInfo Is Nothing OrElse hitInfo.SeriesPoint Is Nothing Then Return

        Dim argument = Convert.ToString(hitInfo.SeriesPoint.Argument, CultureInfo.InvariantCulture)
        ' Any drilldown key other than DocumentDate is applied as is. The value is looked up from
        ' the trend rows, and a binding with no key makes the click do nothing.
        If Not String.Equals(_trendBinding.DrilldownKey, "DocumentDate", StringComparison.OrdinalIgnoreCase) Then
            If Not String.IsNullOrWhiteSpace(_trendBinding.DrilldownKey) Then
                _drilldownKey = _trendBinding.DrilldownKey
                ' The label shows the clicked argument text, while the value sent to the host may
                ' be a different ID taken from the DrilldownValue column.
                _drilldownValue = ResolveTrendDrilldownValue(argument)
                lblActiveDrilldown.Text = "المرشح: " & argument
                lblActiveDrilldown.Visible = True
                btnClearDrilldown.Visible = True
                _pageIndex = 1
                RaiseEvent DrilldownChanged()
            End If
            Return
        End If

        Dim date0 As DateTime
        ' Date arguments are parsed with the current culture first, then the invariant culture. If
        ' both fail, the click is ignored.
        If Not DateTime.TryParse(argument, CultureInfo.CurrentCulture, DateTimeStyles.None, date0) Then
            If Not DateTime.TryParse(argument, CultureInfo.InvariantCulture, DateTimeStyles.None, date0) Then Return
        End If

        _drilldownKey = "DocumentDate"
        ' The value is stored in invariant yyyy-MM-dd form for the request, while the label uses
        ' dd/MM/yyyy for display.
        _drilldownValue = date0.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        lblActiveDrilldown.Text = "حركة يوم " & date0.ToString("dd/MM/yyyy", CultureInfo.CurrentCulture)
        lblActiveDrilldown.Visible = True
        btnClearDrilldown.Visible = True
        _pageIndex = 1
        RaiseEvent DrilldownChanged()
    End Sub

    Private Function ResolveTrendDrilldownValue(argument As String) As String
        ' Without stored rows, a valid argument column, or a DrilldownValue column, the clicked
        ' argument text is used directly as the filter value.
        If _trendRows Is Nothing OrElse String.IsNullOrWhiteSpace(_trendBinding.ArgumentMember) OrElse Not _trendRows.Columns.Contains(_trendBinding.ArgumentMember) OrElse Not _trendRows.Columns.Contains("DrilldownValue") Then
            Return argument
        End If

        For Each trendRow As DataRow In _trendRows.Rows
            ' The first row whose argument text matches, ignoring case, supplies the value. If no
            ' row matches, the raw argument is returned.
            If String.Equals(Convert.ToString(trendRow(_trendBinding.ArgumentMember), CultureInfo.InvariantCulture), argument, StringComparison.CurrentCultureIgnoreCase) Then
                Return Convert.ToString(trendRow("DrilldownValue"), CultureInfo.InvariantCulture)
            End If
        Next
        Return argument
    End Function

#End Region

#Region " Analysis dimension buttons "

    Private Sub SetAnalysisDimension(dimension As SilaInventoryAnalysisDimension, Optional forceReload As Boolean = False)
        ' A repeated click on the current dimension still reloads when forced. Stock value is
        ' refused without amount permission, with no reload and no change.
        Dim changed = _analysisDimension <> dimension
        If Not changed AndAlso Not forceReload Then Return
        If dimension = SilaInventoryAnalysisDimension.StockValueByStore AndAlso Not _canViewAmounts Then Return
        _analysisDimension = dimension
        ' The drilldown is cleared only on a real dimension change, since its key belongs to the
        ' previous chart's arguments.
        If changed Then ClearDrilldown()
        _pageIndex = 1
        ' ReloadRequested is raised with False even though _pageIndex was set to 1 just above.
        RaiseEvent ReloadRequested(False)
    End Sub

    Private Sub btnInventoryDaily_Click(sender As Object, e As EventArgs) Handles btnInventoryDaily.Click
        ' Every dimension button forces a reload, so clicking the active dimension works as a
        ' refresh of that view.
        SetAnalysisDimension(SilaInventoryAnalysisDimension.IncomingOutgoingDaily, True)
    End Sub

    Private Sub btnInventoryMovementCount_Click(sender As Object, e As EventArgs) Handles btnInventoryMovementCount.Click
        SetAnalysisDimension(SilaInventoryAnalysisDimension.MovementCountDaily, True)
    End Sub

    Private Sub btnInventoryStore_Click(sender As Object, e As EventArgs) Handles btnInventoryStore.Click
        SetAnalysisDimension(SilaInventoryAnalysisDimension.ByStore, True)
    End Sub

    Private Sub btnInventoryDocumentType_Click(sender As Object, e As EventArgs) Handles btnInventoryDocumentType.Click
        SetAnalysisDimension(SilaInventoryAnalysisDimension.ByDocumentType, True)
    End Sub

    Private Sub btnInventoryItems_Click(sender As Object, e As EventArgs) Handles btnInventoryItems.Click
        SetAnalysisDimension(SilaInventoryAnalysisDimension.TopMovingItems, True)
    End Sub

    Private Sub btnInventoryStatus_Click(sender As Object, e As EventArgs) Handles btnInventoryStatus.Click
        SetAnalysisDimension(SilaInventoryAnalysisDimension.StockStatus, True)
    End Sub

    Private Sub btnInventoryValue_Click(sender As Object, e As EventArgs) Handles btnInventoryValue.Click
        SetAnalysisDimension(SilaInventoryAnalysisDimension.StockValueByStore, True)
    End Sub

#End Region

#Region " Drilldown reset "

    ''' <summary>
    ''' Internal callers use the default False because they raise ReloadRequested themselves. Notify
    ''' is True only from the clear button, and the event fires only if a filter existed.
    ''' </summary>
    Public Sub ClearDrilldown(Optional notify As Boolean = False)
        Dim hadFilter = _drilldownKey.Length > 0 OrElse _drilldownValue.Length > 0
        _drilldownKey = String.Empty
        _drilldownValue = String.Empty
        lblActiveDrilldown.Text = String.Empty
        lblActiveDrilldown.Visible = False
        btnClearDrilldown.Visible = False
        If notify AndAlso hadFilter Then
            _pageIndex = 1
            RaiseEvent DrilldownChanged()
        End If
    End Sub

    Private Sub btnClearDrilldown_Click(sender As Object, e As EventArgs) Handles btnClearDrilldown.Click
        ClearDrilldown(True)
    End Sub

#End Region

#Region " Disposed "

    Private Sub UcWorkspaceInventoryDashboard_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' This undoes the subscription made in the constructor, so the shared look-and-feel stops
        ' calling into this control.
        RemoveHandler UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
    End Sub

#End Region

End Class
