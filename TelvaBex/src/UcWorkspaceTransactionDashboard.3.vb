' Themes and binds a transaction dashboard control that holds metric cards, a trend chart, primary
' and secondary account grids and a filter bar. InitializeDashboard stores the mode and amount
' permission, sets a current-week default range and resets selectors. CreateContext then packs the
' committed range, search, page and drilldown state into a request context. The returned snapshot
' goes to BindAnalytics, which fills the cards by slot keys, the chart and both grids, and falls
' back to the Empty state when nothing arrived. The shared _accessState field gates this: once
' Denied, SetLoading and BindAnalytics leave it alone, and only SetAccessState or ShowError move
' it.
Imports System.ComponentModel

Partial Public Class UcWorkspaceTransactionDashboard
    Inherits DevExpress.XtraEditors.XtraUserControl

    Private Sub ApplyWorkspaceTheme()
        ' Skips the recolour entirely when the control is already disposed or is being disposed.
        If IsDisposed OrElse Disposing Then Return

        ' The palette is read once so every child below uses the same colours; the general and
        ' muted text colours are computed against the window colour, not the surface colour.
        Dim surfaceColor = VelratoWorkspaceThemeHelper.ControlColor
        Dim windowColor = VelratoWorkspaceThemeHelper.WindowColor
        Dim textColor = VelratoWorkspaceThemeHelper.GetTextColor(windowColor)
        Dim mutedColor = VelratoWorkspaceThemeHelper.GetMutedTextColor(windowColor)

        ' The null-conditional call covers the case where the first-load overlay does not exist
        ' yet. Its text contrasts with the surface colour rather than the window colour.
        _firstLoad?.ApplyTheme(surfaceColor, VelratoWorkspaceThemeHelper.GetTextColor(surfaceColor))
        Appearance.BackColor = surfaceColor
        Appearance.Options.UseBackColor = True

        ' The chart, top-accounts and movement panels pass True as the second ApplyPanel flag. The
        ' filter, header, pager and drilldown panels pass False.
        VelratoWorkspaceThemeHelper.ApplyPanel(pnlFilters, True, False)
        VelratoWorkspaceThemeHelper.ApplyPanel(pnlChart, True, True)
        VelratoWorkspaceThemeHelper.ApplyPanel(pnlTopAccounts, True, True)
        VelratoWorkspaceThemeHelper.ApplyPanel(pnlMovement, True, True)
        VelratoWorkspaceThemeHelper.ApplyPanel(pnlMovementHeader, True, False)
        VelratoWorkspaceThemeHelper.ApplyPanel(pnlPager, True, False)
        VelratoWorkspaceThemeHelper.ApplyPanel(pnlDrilldown, True, False)
        ' The error panel tints the window colour toward the warning colour, blending 0.22 in a
        ' dark theme and 0.1 otherwise.
        pnlError.Appearance.BackColor = VelratoWorkspaceThemeHelper.Blend(windowColor, VelratoWorkspaceThemeHelper.WarningColor, If(VelratoWorkspaceThemeHelper.IsDarkTheme, 0.22F, 0.1F))
        pnlError.Appearance.Options.UseBackColor = True

        ' The error text colour is derived from the already tinted error background, so it must be
        ' set after the blend above.
        lblError.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetAccentTextColor(pnlError.Appearance.BackColor, VelratoWorkspaceThemeHelper.WarningColor)
        lblActiveDrilldown.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetAccentTextColor(windowColor, VelratoWorkspaceThemeHelper.PrimaryColor)

        kpiTable.Appearance.Control.BackColor = surfaceColor
        kpiTable.Appearance.Control.Options.UseBackColor = True
        analyticsTable.Appearance.BackColor = surfaceColor
        analyticsTable.Appearance.Options.UseBackColor = True
        pnlAccountAnalysisSelector.BackColor = windowColor
        pnlAccountAnalysisSelector.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(windowColor)
        pagerTable.Appearance.BackColor = windowColor
        pagerTable.Appearance.Options.UseBackColor = True
        flowPager.BackColor = windowColor
        ' Each title's colour is based on the surface of its actual parent, so moving a title to
        ' another panel changes the background its contrast is judged against.
        lblChartTitle.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(VelratoWorkspaceThemeHelper.GetSurfaceColor(lblChartTitle.Parent))
        lblTopAccountsTitle.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(VelratoWorkspaceThemeHelper.GetSurfaceColor(lblTopAccountsTitle.Parent))
        lblSecondaryAccountsTitle.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(VelratoWorkspaceThemeHelper.GetSurfaceColor(lblSecondaryAccountsTitle.Parent))
        lblMovementTitle.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(VelratoWorkspaceThemeHelper.GetSurfaceColor(lblMovementTitle.Parent))
        lblRowsInfo.Appearance.ForeColor = mutedColor
        lblPageInfo.Appearance.ForeColor = textColor

        VelratoWorkspaceThemeHelper.ApplyChart(chartTrend)
        ' Each of the six designer cards re-themes itself through its own ApplyWorkspaceTheme.
        For Each card In New UcSilaWorkspaceMetricCard() {pnlMetric1, pnlMetric2, pnlMetric3, pnlMetric4, pnlMetric5, pnlMetric6}
            card.ApplyWorkspaceTheme()
        Next
        VelratoWorkspaceThemeHelper.ApplyGrid(gvTopAccounts)
        VelratoWorkspaceThemeHelper.ApplyGrid(gvSecondaryAccounts)
        VelratoWorkspaceThemeHelper.ApplyGrid(gvMovement)

        ' The chart has a series only after a successful bind, so an empty chart is skipped here.
        If chartTrend.Series.Count > 0 Then
            VelratoWorkspaceThemeHelper.ApplySeriesColor(chartTrend.Series(0), VelratoWorkspaceThemeHelper.PrimaryColor)
        End If

        ' Passing True also invalidates child controls, so the whole dashboard repaints with the
        ' new colours.
        Invalidate(True)
    End Sub


    <Category("Sila Workspace")>
    <Description("Metric keys for the six Designer cards. Separate slots with semicolons and fallback keys with a pipe.")>
    <DefaultValue("")>
    Public Property MetricSlotKeys As String
        Get
            Return _metricSlotKeys
        End Get
        Set(value As String)
            ' Nothing becomes an empty string and whitespace is trimmed before the slots are
            ' reapplied at once. For example, "net|gross;count" makes card 1 try net and then
            ' gross, while card 2 tries count.
            _metricSlotKeys = If(value, String.Empty).Trim()
            ApplyMetricSlotKeys()
        End Set
    End Property

    ''' <summary>
    ''' Must run before CreateContext and BindAnalytics, because both read the mode and the amount
    ''' permission stored here.
    ''' </summary>
    Public Sub InitializeDashboard(mode As VelratoWorkspaceDashboardMode, canViewAmounts As Boolean)
        _mode = mode
        _canViewAmounts = canViewAmounts

        ' The committed selection is read back from the filter bar after the range is set.
        ' CreateContext then uses this week until ApplyCommittedDateRangeSelection replaces it.
        Dim defaultRange = VelratoWorkspaceDateRangeHelper.CurrentWeek(Nothing)
        workspaceFilterBar.SetDateRange(defaultRange.FromDate, defaultRange.ToDate, defaultRange.PeriodKey)
        _committedDateRangeSelection = workspaceFilterBar.CurrentDateRangeSelection
        workspaceFilterBar.ApplyCapabilities(New SilaWorkspaceDashboardCapabilities With {
            .SupportsDateRange = True,
            .SupportsSearch = True,
            .SupportsPaging = True,
            .SupportsDrilldown = True
        })

        _currentPage = 1
        ' Trend dimension buttons appear only in Sales, Purchases and Receipts modes.
        pnlTrendDimensions.Visible = mode = VelratoWorkspaceDashboardMode.Sales OrElse mode = VelratoWorkspaceDashboardMode.Purchases OrElse mode = VelratoWorkspaceDashboardMode.Receipts
        btnTrendDaily.Checked = True
        btnTrendHourly.Checked = False
        btnTrendWeekday.Checked = False
        btnDimensionBook.Checked = False
        btnDimensionStatus.Checked = False
        btnDimensionPayment.Checked = False
        ' In Receipts mode the payment dimension button gets a different caption.
        btnDimensionPayment.Text = If(mode = VelratoWorkspaceDashboardMode.Receipts, "الحساب المقابل", "وسيلة الدفع")
        btnPrimaryAnalysis.Checked = True
        btnSecondaryAnalysis.Checked = False
        ' The secondary analysis stays hidden until BindAnalytics finds a secondary table. Panel1
        ' shows only the primary grid.
        btnSecondaryAnalysis.Visible = False
        splitAccountAnalysis.PanelVisibility = DevExpress.XtraEditors.SplitPanelVisibility.Panel1
        _invoiceAnalysisDimension = VelratoWorkspaceInvoiceAnalysisDimension.Daily
        ApplyMetricSlotKeys()
        ConfigureMovementColumns()
        _initialized = True
        _hasBoundAnalyticsContent = False
        ' The device setting decides between the preparing overlay and an on-demand message that
        ' waits for a manual refresh.
        If VelratoWorkspacePerformanceOptions.AutoLoadAnalytics Then
            ShowFirstLoadPreparing()
        Else
            ShowFirstLoadOnDemand("التحميل التلقائي متوقف على هذا الجهاز. اضغط تحديث لعرض بيانات آخر 7 أيام.")
        End If
    End Sub


    Public ReadOnly Property StartDate As Date
        Get
            Return CurrentDateRangeSelection.FromDate
        End Get
    End Property

    Public ReadOnly Property EndDate As Date
        Get
            Return CurrentDateRangeSelection.ToDate
        End Get
    End Property

    Public ReadOnly Property CurrentDateRangeSelection As VelratoWorkspaceDateRangeSelection
        Get
            ' Falls back lazily to the filter bar's selection only while nothing is committed.
            ' After that, edits in the filter bar are not seen here until a selection is
            ' committed.
            If _committedDateRangeSelection Is Nothing Then
                _committedDateRangeSelection = workspaceFilterBar.CurrentDateRangeSelection
            End If

            Return _committedDateRangeSelection
        End Get
    End Property

    Public Sub ApplyCommittedDateRangeSelection(selection As VelratoWorkspaceDateRangeSelection)
        ' A Nothing selection is ignored, so the previous committed range stays in force.
        If selection IsNot Nothing Then
            _committedDateRangeSelection = selection
        End If
    End Sub

    Public ReadOnly Property SearchText As String
        Get
            Return workspaceFilterBar.SearchText
        End Get
    End Property

    Public ReadOnly Property CurrentPage As Integer
        Get
            ' Clamps to at least 1, so a stored page of 0 or -3 reports page 1.
            Return Math.Max(1, _currentPage)
        End Get
    End Property

    Public ReadOnly Property PageSize As Integer
        Get
            Return DefaultPageSize
        End Get
    End Property

    Public Function CreateContext(documentType As Integer, Optional pageIndex As Integer = 0, Optional selection As VelratoWorkspaceDateRangeSelection = Nothing) As SilaWorkspaceDashboardContext
        ' An explicit selection wins over the committed one. A pageIndex of 0 or below means the
        ' current page: pageIndex 3 gives 3, while 0 gives CurrentPage.
        Dim appliedSelection = If(selection, CurrentDateRangeSelection)
        Return New SilaWorkspaceDashboardContext With {
            .Mode = _mode,
            .DocumentType = documentType,
            .FromDate = appliedSelection.FromDate,
            .ToDate = appliedSelection.ToDate,
            .PeriodKey = appliedSelection.PeriodKey,
            .DateRangeRequestVersion = appliedSelection.RequestVersion,
            .SearchText = SearchText,
            .PageIndex = If(pageIndex > 0, pageIndex, CurrentPage),
            .PageSize = DefaultPageSize,
            .CanViewAmounts = _canViewAmounts,
            .InvoiceAnalysisDimension = _invoiceAnalysisDimension,
            .DrilldownKey = _drilldownKey,
            .DrilldownValue = _drilldownValue
        }
    End Function

    Public Sub ResetPage()
        _currentPage = 1
        ' Clears the pager display with the same arguments used for the denied state.
        UpdatePagerText(0, 1)
    End Sub

    Public Sub SetLoading(isLoading As Boolean)
        ' Denied is sticky here: the filter bar's spinner is forced off and the state is not
        ' changed.
        If _accessState = SilaWorkspaceDashboardAccessState.Denied Then
            workspaceFilterBar.SetLoading(False)
            Return
        End If

        ' False maps to Allowed rather than the previous state, so finishing a load also clears an
        ' Error state.
        _accessState = If(isLoading, SilaWorkspaceDashboardAccessState.Loading, SilaWorkspaceDashboardAccessState.Allowed)
        workspaceFilterBar.SetLoading(isLoading)
    End Sub

    Public Sub ShowError(message As String)
        _accessState = SilaWorkspaceDashboardAccessState.Error
        ' A blank or whitespace message still sets Error but leaves the panel hidden.
        _firstLoad.Hide()
        lblError.Text = If(message, String.Empty).Trim()
        pnlError.Visible = lblError.Text.Length > 0
    End Sub

    Public Sub ClearError()
        ' Only Error is turned back into Allowed. Denied, Empty and Loading stay as they are even
        ' though the panel is hidden.
        If _accessState = SilaWorkspaceDashboardAccessState.Error Then
            _accessState = SilaWorkspaceDashboardAccessState.Allowed
        End If

        lblError.Text = String.Empty
        pnlError.Visible = False
    End Sub

    Public Sub SetAccessState(state As SilaWorkspaceDashboardAccessState, Optional message As String = Nothing)
        _accessState = state
        _accessMessage = If(message, String.Empty).Trim()
        ' Denied blanks all bound content. The cards remain visible as unavailable placeholders,
        ' so the metric strip still shows while the chart and grids are emptied.
        If state = SilaWorkspaceDashboardAccessState.Denied Then
            _firstLoad.Hide()
            workspaceFilterBar.SetLoading(False)
            workspaceFilterBar.SetDataAccessEnabled(False, _accessMessage)
            For Each card In GetMetricCards()
                card.BindUnavailable(Nothing)
                card.Visible = True
            Next
            For Each item In GetMetricLayoutItems()
                item.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always
            Next
            kpiTable.Visible = True
            ApplyMetricStripLayout()
            SilaWorkspaceChartBinder.Clear(chartTrend)
            gcTopAccounts.DataSource = Nothing
            gcSecondaryAccounts.DataSource = Nothing
            gcMovement.DataSource = Nothing
            splitAccountAnalysis.PanelVisibility = DevExpress.XtraEditors.SplitPanelVisibility.Panel1
            btnPrimaryAnalysis.Checked = True
            btnSecondaryAnalysis.Checked = False
            btnSecondaryAnalysis.Visible = False
            UpdatePagerText(0, 1)
            ' Without a supplied message, the fixed Arabic permission text is shown.
            lblError.Text = If(_accessMessage.Length > 0, _accessMessage,
                "لا تتوفر لديك صلاحية عرض هذه البيانات. العمليات المسموحة في الأعلى ما زالت متاحة.")
            pnlError.Visible = True
            Return
        End If

        ' Every non-denied state re-enables data access on the filter bar, which undoes an earlier
        ' Denied.
        workspaceFilterBar.SetDataAccessEnabled(True, Nothing)
        If state = SilaWorkspaceDashboardAccessState.Empty Then
            _firstLoad.Hide()

            ' Empty always shows the panel, using the supplied message or the default empty-period
            ' text.
            lblError.Text = If(_accessMessage.Length > 0, _accessMessage, "لا توجد بيانات ضمن الفترة المحددة.")
            pnlError.Visible = True
            Return
        End If

        If state = SilaWorkspaceDashboardAccessState.Error Then
            ' Error shows the panel only when a message was supplied.
            lblError.Text = _accessMessage
            pnlError.Visible = lblError.Text.Length > 0
            Return
        End If

        ' Allowed, Loading and any other state clear and hide the error panel.
        lblError.Text = String.Empty
        pnlError.Visible = False
    End Sub

    Public Sub BindAnalytics(snapshot As VelratoWorkspaceDashboardSnapshot, documentCaption As String)
        ' Once access is denied, snapshots are dropped without touching any control.
        If _accessState = SilaWorkspaceDashboardAccessState.Denied Then
            Return
        End If
        ' A null snapshot is replaced with a default one and bound as such.
        If snapshot Is Nothing Then snapshot = New VelratoWorkspaceDashboardSnapshot()
        ' Binding resets the state to Allowed even from Error or Empty. The check at the end may
        ' then move it to Empty.
        _accessState = SilaWorkspaceDashboardAccessState.Allowed
        HideFirstLoadPresentation()
        workspaceFilterBar.SetDataAccessEnabled(True, Nothing)
        workspaceFilterBar.SetLastUpdated(snapshot.LastUpdated)
        ' A null column list becomes empty and null definitions are dropped.
        _movementColumnDefinitions = (If(snapshot.MovementColumns, New List(Of SilaWorkspaceGridColumnDefinition)())).
            Where(Function(definition) definition IsNot Nothing).ToList()
        Dim metricCards = GetMetricCards()
        Dim metricLayoutItems = GetMetricLayoutItems()
        ' Metrics are indexed case-insensitively, skipping null, hidden and blank-key entries.
        ' When keys repeat, for example "Total" and "total", the first one is kept.
        Dim metricsByKey = snapshot.Metrics.
            Where(Function(metric) metric IsNot Nothing AndAlso metric.IsVisible AndAlso Not String.IsNullOrWhiteSpace(metric.Key)).
            GroupBy(Function(metric) metric.Key, StringComparer.OrdinalIgnoreCase).
            ToDictionary(Function(group) group.Key, Function(group) group.First(), StringComparer.OrdinalIgnoreCase)
        Dim slotKeys = GetEffectiveMetricSlotKeys()
        Dim metricsHaveError = Not String.IsNullOrWhiteSpace(snapshot.MetricsErrorMessage)
        For index = 0 To metricCards.Length - 1
            ' Any metrics error makes every card unavailable but still laid out, and the slot keys
            ' are ignored.
            If metricsHaveError Then
                metricCards(index).BindUnavailable(Nothing)
                metricLayoutItems(index).Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always
                Continue For
            End If

            Dim metric As VelratoWorkspaceMetric = Nothing
            ' Cards beyond the slot list get Nothing. Keys in a slot are split on the pipe,
            ' trimmed, emptied ones dropped, and the first key found wins. For example, "net |
            ' gross" with only gross present binds gross.
            If index < slotKeys.Length Then
                For Each key In slotKeys(index).Split("|"c).Select(Function(value) value.Trim()).Where(Function(value) value.Length > 0)
                    If metricsByKey.TryGetValue(key, metric) Then Exit For
                Next
            End If

            metricCards(index).BindMetric(metric, _canViewAmounts)
            ' The layout item follows the card's Visible value after BindMetric, so BindMetric
            ' decides whether each card shows.
            metricLayoutItems(index).Visibility = If(metricCards(index).Visible, DevExpress.XtraLayout.Utils.LayoutVisibility.Always,
                DevExpress.XtraLayout.Utils.LayoutVisibility.Never)
        Next
        ' The whole KPI strip hides when no card is visible.
        kpiTable.Visible = metricCards.Any(Function(card) card.Visible)
        ApplyMetricStripLayout()

        ' When the snapshot has no trend title, one is built from an amount or count prefix plus
        ' the document caption.
        lblChartTitle.Text = If(String.IsNullOrWhiteSpace(snapshot.TrendTitle),
                                If(snapshot.TrendUsesAmount, "اتجاه قيمة ", "اتجاه عدد ") & documentCaption,
                                snapshot.TrendTitle)
        lblTopAccountsTitle.Text = If(String.IsNullOrWhiteSpace(snapshot.PrimaryAnalysisTitle),
                                      BuildTopAccountsTitle(documentCaption),
                                      snapshot.PrimaryAnalysisTitle)
        lblMovementTitle.Text = "سجل حركة " & documentCaption

        ' Stock-document and manufacturing modes rank by MovementCount and show it without amount
        ' permission. Other modes need TotalValue in the table and _canViewAmounts.
        Dim usesMovementCount = _mode = VelratoWorkspaceDashboardMode.StockDocuments OrElse _mode = VelratoWorkspaceDashboardMode.Manufacturing
        colTopValue.FieldName = If(usesMovementCount, "MovementCount", "TotalValue")
        colTopValue.Visible = snapshot.TopAccounts.Columns.Contains(colTopValue.FieldName) AndAlso (_canViewAmounts OrElse usesMovementCount)
        colTopValue.OptionsColumn.ShowInCustomizationForm = colTopValue.Visible
        colMovementSecondaryAmount.OptionsColumn.ShowInCustomizationForm = colMovementSecondaryAmount.Visible

        ' Values already set on the binding win. Otherwise the members come from the snapshot, or
        ' from the fixed defaults TrendArgument, MetricValue and DocumentDate.
        Dim trendBinding = If(CType(snapshot.TrendBinding, SilaWorkspaceChartBindingDefinition), New SilaWorkspaceChartBindingDefinition())
        If String.IsNullOrWhiteSpace(trendBinding.ArgumentMember) Then
            trendBinding.ArgumentMember = If(String.IsNullOrWhiteSpace(snapshot.TrendArgumentMember), "TrendArgument", snapshot.TrendArgumentMember)
        End If
        If String.IsNullOrWhiteSpace(trendBinding.ValueMember) Then trendBinding.ValueMember = "MetricValue"
        If String.IsNullOrWhiteSpace(trendBinding.DrilldownKey) Then
            trendBinding.DrilldownKey = If(String.IsNullOrWhiteSpace(snapshot.TrendDrilldownKey), "DocumentDate", snapshot.TrendDrilldownKey)
        End If
        Dim trendError As String = String.Empty
        ' AndAlso skips Validate when the snapshot already reports a trend error, and the chart is
        ' then cleared.
        Dim trendReady = String.IsNullOrWhiteSpace(snapshot.TrendErrorMessage) AndAlso
            trendBinding.Validate(snapshot.Trend, trendError)
        If trendReady Then
            trendReady = SilaWorkspaceChartBinder.Bind(chartTrend, snapshot.Trend, trendBinding, trendError)
        Else
            SilaWorkspaceChartBinder.Clear(chartTrend)
        End If
        Dim trendSeries As DevExpress.XtraCharts.Series = Nothing
        ' The series name and the remembered argument and drilldown members change only after a
        ' successful bind. A failed bind keeps the previous members.
        If trendReady Then trendSeries = VelratoWorkspaceChartPresentation.SelectSeries(chartTrend, trendBinding)
        If trendSeries IsNot Nothing Then
            If trendReady Then
                trendSeries.Name = trendBinding.ValueCaption
                _trendArgumentMember = trendBinding.ArgumentMember
                _trendDrilldownKey = trendBinding.DrilldownKey
            End If
        End If
        ' Title priority: the snapshot's trend error first, then a prefixed validate or bind
        ' error, otherwise the title chosen above.
        If Not String.IsNullOrWhiteSpace(snapshot.TrendErrorMessage) Then
            lblChartTitle.Text = snapshot.TrendErrorMessage
        ElseIf Not trendReady Then
            lblChartTitle.Text = "تعذر تحميل الرسم: " & trendError
        End If

        ' A primary error empties the grid and replaces its title with the message.
        If String.IsNullOrWhiteSpace(snapshot.PrimaryAnalysisErrorMessage) Then
            gcTopAccounts.DataSource = snapshot.TopAccounts
        Else
            gcTopAccounts.DataSource = Nothing
            lblTopAccountsTitle.Text = snapshot.PrimaryAnalysisErrorMessage
        End If
        Dim secondaryAnalysisTable As DataTable = Nothing
        ' An error yields an empty table, so the selector button stays visible with the error
        ' title. Otherwise Destinations is used if it has columns, then CashAccounts; if neither
        ' has columns the table stays Nothing and the button is hidden.
        If Not String.IsNullOrWhiteSpace(snapshot.SecondaryAnalysisErrorMessage) Then
            secondaryAnalysisTable = New DataTable()
        ElseIf snapshot.Destinations IsNot Nothing AndAlso snapshot.Destinations.Columns.Count > 0 Then
            secondaryAnalysisTable = snapshot.Destinations
        ElseIf snapshot.CashAccounts IsNot Nothing AndAlso snapshot.CashAccounts.Columns.Count > 0 Then
            secondaryAnalysisTable = snapshot.CashAccounts
        End If
        gcSecondaryAccounts.DataSource = secondaryAnalysisTable
        lblSecondaryAccountsTitle.Text = If(String.IsNullOrWhiteSpace(snapshot.SecondaryAnalysisTitle), "الحسابات المقابلة", snapshot.SecondaryAnalysisTitle)
        Dim hasSecondaryAnalysis = secondaryAnalysisTable IsNot Nothing
        If Not String.IsNullOrWhiteSpace(snapshot.SecondaryAnalysisErrorMessage) Then
            lblSecondaryAccountsTitle.Text = snapshot.SecondaryAnalysisErrorMessage
        End If
        ' Buttons get shortened captions while the tooltips keep the full titles.
        btnPrimaryAnalysis.Text = ShortAnalysisCaption(lblTopAccountsTitle.Text, "الحسابات")
        btnSecondaryAnalysis.Text = ShortAnalysisCaption(lblSecondaryAccountsTitle.Text, "وسائل الدفع")
        btnPrimaryAnalysis.ToolTip = lblTopAccountsTitle.Text
        btnSecondaryAnalysis.ToolTip = lblSecondaryAccountsTitle.Text
        btnSecondaryAnalysis.Visible = hasSecondaryAnalysis
        ' If the secondary view disappears while selected, the selection moves back to primary
        ' before the split panel is updated.
        If Not hasSecondaryAnalysis AndAlso btnSecondaryAnalysis.Checked Then btnPrimaryAnalysis.Checked = True
        UpdateAccountAnalysisSelection()
        ' The secondary value column needs both a TotalValue column and permission to view
        ' amounts.
        colSecondaryValue.Visible = hasSecondaryAnalysis AndAlso secondaryAnalysisTable.Columns.Contains("TotalValue") AndAlso _canViewAmounts
        colSecondaryValue.OptionsColumn.ShowInCustomizationForm = colSecondaryValue.Visible

        ' Data counts if any keyed visible metric or any trend, top or secondary row exists.
        Dim hasData = metricsByKey.Count > 0 OrElse snapshot.Trend.Rows.Count > 0 OrElse snapshot.TopAccounts.Rows.Count > 0 OrElse
                       (snapshot.Destinations IsNot Nothing AndAlso snapshot.Destinations.Rows.Count > 0) OrElse
                       (snapshot.CashAccounts IsNot Nothing AndAlso snapshot.CashAccounts.Rows.Count > 0)
        Dim hasSectionError = metricsHaveError OrElse
                               Not String.IsNullOrWhiteSpace(snapshot.TrendErrorMessage) OrElse Not String.IsNullOrWhiteSpace(snapshot.PrimaryAnalysisErrorMessage) OrElse
                               Not String.IsNullOrWhiteSpace(snapshot.SecondaryAnalysisErrorMessage)
        ' The generic Empty state is used only when there is neither data nor a section error, so
        ' a failing section keeps its own message.
        If Not hasData AndAlso Not hasSectionError Then SetAccessState(SilaWorkspaceDashboardAccessState.Empty, Nothing)
    End Sub

    ''' <summary>
    ''' Trims the value and falls back when it is empty, then cuts at the first separator found,
    ''' checking hyphen, en dash and em dash in that order. Index must be above 0, so a leading
    ''' separator is kept; for example "A - B" becomes "A". Known Arabic prefixes are then mapped to
    ''' fixed short captions.
    ''' </summary>
    Private Shared Function ShortAnalysisCaption(value As String, fallback As String) As String
        Dim text = If(value, String.Empty).Trim()
        If text.Length = 0 Then text = fallback

        For Each separator In New String() {" - ", " – ", " — "}
            Dim separatorIndex = text.IndexOf(separator, StringComparison.Ordinal)
            If separatorIndex > 0 Then
                text = text.Substring(0, separatorIndex).Trim()
                Exit For
            End If
        Next

        If text.StartsWith("توزيع التحصيل", StringComparison.Ordinal) Then Return "وسائل التحصيل"
        If text.StartsWith("مصادر الدفع", StringComparison.Ordinal) Then Return "مصادر الدفع"
        If text.StartsWith("أعلى العملاء", StringComparison.Ordinal) Then Return "أعلى العملاء"
        If text.StartsWith("أعلى الموردين", StringComparison.Ordinal) Then Return "أعلى الموردين"
        If text.StartsWith("أعلى الحسابات", StringComparison.Ordinal) Then Return "أعلى الحسابات"
        ' This check matches the phrase anywhere in the text, not only at the start.
        If text.IndexOf("الخزائن والبنوك", StringComparison.Ordinal) >= 0 Then Return "الخزائن والبنوك"
        If text.StartsWith("الحساب المقابل", StringComparison.Ordinal) Then Return "الحساب المقابل"
        If text.StartsWith("الحسابات الدائنة", StringComparison.Ordinal) Then Return "الحسابات الدائنة"
        If text.StartsWith("الحسابات المدينة", StringComparison.Ordinal) Then Return "الحسابات المدينة"
        If text.StartsWith("مصادر التسوية", StringComparison.Ordinal) Then Return "مصادر التسوية"
        If text.StartsWith("وجهات التسوية", StringComparison.Ordinal) Then Return "وجهات التسوية"

        Return text
    End Function

    Private Sub UpdateAccountAnalysisSelection()
        ' The secondary panel shows only when its button is both visible and checked. Every other
        ' combination shows the primary panel.
        Dim showSecondaryAnalysis = btnSecondaryAnalysis.Visible AndAlso btnSecondaryAnalysis.Checked
        splitAccountAnalysis.PanelVisibility = If(showSecondaryAnalysis,
                                                  DevExpress.XtraEditors.SplitPanelVisibility.Panel2,
                                                  DevExpress.XtraEditors.SplitPanelVisibility.Panel1)
    End Sub

End Class
