' Drives the transaction dashboard's movement grid, metric cards, trend chart and top-account
' grids, and turns user clicks into events for the hosting code to act on. Data comes in through
' BindMovement, which clamps paging, picks the amount field for the current mode and applies
' backend column definitions. Clicks on cards, chart points and account rows all go through
' ApplyDrilldown, which stores a key and value, resets paging and raises DrilldownChanged. Date,
' refresh, search and pager actions raise ReloadRequested, MovementReloadRequested or
' PageRequested instead of loading data here. Nearly every entry point returns early when access
' is Denied.
Imports DevExpress.Utils
Imports DevExpress.XtraCharts
Imports DevExpress.XtraEditors

Partial Public Class UcWorkspaceTransactionDashboard
    Inherits DevExpress.XtraEditors.XtraUserControl

    ''' <summary>
    ''' A null page is replaced by an empty one so the rest runs unchanged. Column definitions are
    ''' replaced only when the page carries at least one; otherwise the previous definitions stay in
    ''' force.
    ''' </summary>
    Public Sub BindMovement(page As VelratoWorkspaceMovementPage, documentCaption As String)
        If _accessState = SilaWorkspaceDashboardAccessState.Denied Then
            Return
        End If
        If page Is Nothing Then
            page = New VelratoWorkspaceMovementPage()
        End If

        HideFirstLoadPresentation()
        If page.Columns IsNot Nothing AndAlso page.Columns.Count > 0 Then
            _movementColumnDefinitions = page.Columns.Where(Function(item) item IsNot Nothing).ToList()
        End If

        ' TotalPages of 0 gives Math.Min(pageIndex, 0) = 0, then Math.Max(1, 0) = 1, so the
        ' current page is never below 1. PageIndex 7 with TotalPages 5 gives 5.
        _currentPage = Math.Max(1, Math.Min(page.PageIndex, page.TotalPages))
        _totalPages = Math.Max(1, page.TotalPages)
        lblMovementTitle.Text = "سجل حركة " & documentCaption

        gcMovement.DataSource = page.Rows
        ' Stock document and manufacturing pages count lines instead of money, so their amount
        ' column is shown even without amount permission.
        Dim showLineCount = _mode = VelratoWorkspaceDashboardMode.StockDocuments OrElse _mode = VelratoWorkspaceDashboardMode.Manufacturing
        ' FieldName must be set before ApplyMovementColumnDefinitions, which matches definitions
        ' to grid columns by FieldName.
        colMovementAmount.FieldName = If(showLineCount, "LineCount", "Amount")
        ' A column is shown only if the returned DataTable actually contains its field, so a page
        ' lacking the field does not show an empty column.
        Dim primaryAmountAvailable = page.Rows IsNot Nothing AndAlso page.Rows.Columns.Contains(colMovementAmount.FieldName)
        Dim secondaryAmountAvailable = page.Rows IsNot Nothing AndAlso page.Rows.Columns.Contains("SecondaryAmount")
        colMovementAmount.Visible = primaryAmountAvailable AndAlso (_canViewAmounts OrElse showLineCount)
        colMovementSecondaryAmount.Visible = secondaryAmountAvailable AndAlso _canViewAmounts AndAlso _mode <> VelratoWorkspaceDashboardMode.Receipts AndAlso _mode <> VelratoWorkspaceDashboardMode.StockDocuments
        colMovementAmount.OptionsColumn.ShowInCustomizationForm = colMovementAmount.Visible
        colMovementSecondaryAmount.OptionsColumn.ShowInCustomizationForm = colMovementSecondaryAmount.Visible
        ' Runs last so definition-driven captions, order and visibility apply to the columns
        ' configured above.
        ApplyMovementColumnDefinitions(page.Rows)
        UpdatePagerText(page.TotalRows, _totalPages)
    End Sub

    ''' <summary>
    ''' Without any definitions, every movement column is hidden and locked out of the customization
    ''' form, so the grid shows nothing rather than unvetted fields.
    ''' </summary>
    Private Sub ApplyMovementColumnDefinitions(rows As DataTable)
        If _movementColumnDefinitions Is Nothing OrElse _movementColumnDefinitions.Count = 0 Then
            For Each column As DevExpress.XtraGrid.Columns.GridColumn In gvMovement.Columns
                column.Visible = False
                column.OptionsColumn.ShowInCustomizationForm = False
                column.OptionsColumn.AllowShowHide = False
            Next
            Return
        End If

        For Each column As DevExpress.XtraGrid.Columns.GridColumn In gvMovement.Columns
            ' Technical fields are hidden by policy before any definition is consulted, so a
            ' definition cannot make them visible.
            If SilaWorkspaceUiPolicy.IsTechnicalFieldName(column.FieldName) Then
                SilaWorkspaceUiPolicy.HideTechnicalColumn(column)
                Continue For
            End If

            ' Matching ignores case, and the first definition with a given field name wins if
            ' there are duplicates.
            Dim definition = _movementColumnDefinitions.FirstOrDefault(Function(item) String.Equals(item.FieldName, column.FieldName, StringComparison.OrdinalIgnoreCase))
            If definition Is Nothing Then
                column.Visible = False
                column.OptionsColumn.ShowInCustomizationForm = False
                column.OptionsColumn.AllowShowHide = False
                Continue For
            End If

            Dim backendColumnExists = rows IsNot Nothing AndAlso rows.Columns.Contains(definition.FieldName)
            column.Caption = If(Not String.IsNullOrWhiteSpace(definition.Caption), definition.Caption, column.Caption)
            ' Visible requires three things: the field exists in the returned rows, the definition
            ' marks it visible, and it is either not sensitive or the user may view amounts.
            column.Visible = backendColumnExists AndAlso definition.IsVisible AndAlso (Not definition.Sensitive OrElse _canViewAmounts)
            If column.Visible Then column.VisibleIndex = definition.DisplayOrder
            column.OptionsColumn.ShowInCustomizationForm = column.Visible
            ' Users may hide or re-show a column from the customization form only when it is
            ' visible and they would be allowed to see it if sensitive.
            column.OptionsColumn.AllowShowHide = column.Visible AndAlso (_canViewAmounts OrElse Not definition.Sensitive)

            If backendColumnExists AndAlso Not String.IsNullOrWhiteSpace(definition.FormatString) Then
                column.DisplayFormat.FormatString = definition.FormatString
                ' Date columns get DateTime formatting; any other column type is treated as
                ' Numeric.
                column.DisplayFormat.FormatType = If(rows.Columns(definition.FieldName).DataType Is GetType(Date), FormatType.DateTime, FormatType.Numeric)
            End If
        Next
    End Sub

    ''' <summary>
    ''' notify defaults to False so callers that raise their own event, such as
    ''' SelectInvoiceAnalysisDimension, do not trigger a second reload.
    ''' </summary>
    Public Sub ClearDrilldown(Optional notify As Boolean = False)
        _drilldownKey = String.Empty
        _drilldownValue = String.Empty
        lblActiveDrilldown.Text = String.Empty
        pnlDrilldown.Visible = False
        ResetPage()
        If notify Then RaiseEvent DrilldownChanged()
    End Sub

    ''' <summary>
    ''' A blank key is ignored. Otherwise the event is always raised, even when the same drilldown
    ''' is reapplied.
    ''' </summary>
    Private Sub ApplyDrilldown(key As String, value As String, caption As String)
        If String.IsNullOrWhiteSpace(key) Then Return
        _drilldownKey = key.Trim()
        ' A null value or caption becomes empty rather than throwing on Trim.
        _drilldownValue = If(value, String.Empty).Trim()
        lblActiveDrilldown.Text = "مرشح: " & If(caption, String.Empty).Trim()
        pnlDrilldown.Visible = True
        ResetPage()
        RaiseEvent DrilldownChanged()
    End Sub

    Private Function GetMetricCards() As UcSilaWorkspaceMetricCard()
        ' Six cards in fixed slot order; ApplyMetricSlotKeys assigns slot key i to card i.
        Return New UcSilaWorkspaceMetricCard() {pnlMetric1, pnlMetric2, pnlMetric3, pnlMetric4, pnlMetric5, pnlMetric6}
    End Function

    Private Function GetMetricLayoutItems() As DevExpress.XtraLayout.LayoutControlItem()
        ' Same order as GetMetricCards, so index i pairs a card with its layout item.
        Return New DevExpress.XtraLayout.LayoutControlItem() {layoutMetric1, layoutMetric2, layoutMetric3, layoutMetric4, layoutMetric5, layoutMetric6}
    End Function

    Private Function GetEffectiveMetricSlotKeys() As String()
        ' _metricSlotKeys is split on semicolons and trimmed. It wins if any entry is non-empty,
        ' empty entries included, so "A;;B" gives slots "A", "" and "B".
        Dim configuredKeys = If(_metricSlotKeys, String.Empty).Split(";"c).Select(Function(key) key.Trim()).ToArray()
        If configuredKeys.Any(Function(key) key.Length > 0) Then Return configuredKeys

        Select Case _mode
            Case VelratoWorkspaceDashboardMode.Receipts
                Return "ApprovedValue;ApprovedCount;ApprovedAverage;AccountCount;WaitingValue;WaitingCount".Split(";"c)
            Case VelratoWorkspaceDashboardMode.Journals
                Return "PostedDebit;PostedCredit;PostedCount;WaitingCount;UnbalancedCount;MissingNoteCount".Split(";"c)
            Case VelratoWorkspaceDashboardMode.StockDocuments
                Return "DocumentCount;LineCount;ItemCount;StoreCount;ApprovedCount;WaitingCount".Split(";"c)
            Case VelratoWorkspaceDashboardMode.Manufacturing
                Return "PendingWorkOrders;InProgressWorkOrders;CompletedWorkOrders;OverdueWorkOrders;ProductionDocuments;MaterialMovementDocuments".Split(";"c)
            Case VelratoWorkspaceDashboardMode.Sales
                ' Segments containing a pipe stay a single slot key and are handed to the card
                ' unchanged. Every default list here yields exactly six keys.
                Return "ApprovedValue;ApprovedCount;ApprovedAverage;InvoiceMargin|ApprovedOutstanding;PartyCount|WaitingValue;WaitingCount".Split(";"c)
            Case Else
                Return "ApprovedValue;ApprovedCount;ApprovedAverage;ApprovedOutstanding|PartyCount;WaitingValue;WaitingCount".Split(";"c)
        End Select
    End Function

    Private Sub ApplyMetricSlotKeys()
        ' Guards calls made before the designer has created the cards.
        If pnlMetric1 Is Nothing Then Return

        Dim cards = GetMetricCards()
        Dim slotKeys = GetEffectiveMetricSlotKeys()
        For index = 0 To cards.Length - 1
            ' With fewer keys than cards, the remaining cards get an empty key. Extra keys are
            ' ignored.
            cards(index).MetricKey = If(index < slotKeys.Length, slotKeys(index), String.Empty)
        Next
    End Sub

    ''' <summary>
    ''' Sets per-mode captions and field names for the movement and top-value columns. BindMovement
    ''' later re-derives the amount field name and visibility from the same mode rules.
    ''' </summary>
    Private Sub ConfigureMovementColumns()
        Select Case _mode
            Case VelratoWorkspaceDashboardMode.Sales
                ConfigureInvoiceMovementColumns("العميل", "الصافي", "المتبقي")
            Case VelratoWorkspaceDashboardMode.Purchases
                ConfigureInvoiceMovementColumns("المورد", "الصافي", "المتبقي")
            Case VelratoWorkspaceDashboardMode.StockDocuments
                ConfigureInvoiceMovementColumns("الحساب المرتبط", "القيمة", String.Empty)
                ' Stock documents show line and movement counts instead of values, matching the
                ' LineCount choice in BindMovement.
                colMovementAmount.FieldName = "LineCount"
                colTopValue.FieldName = "MovementCount"
                colMovementAmount.Caption = "بنود الحركة"
                colTopValue.Caption = "مرات الحركة"
            Case VelratoWorkspaceDashboardMode.Inventory, VelratoWorkspaceDashboardMode.Manufacturing
                ConfigureInvoiceMovementColumns("الحساب المرتبط", "القيمة", "المتبقي")
                If _mode = VelratoWorkspaceDashboardMode.Manufacturing Then
                    colMovementAmount.FieldName = "LineCount"
                    colTopValue.FieldName = "MovementCount"
                    colMovementAmount.Caption = "بنود الحركة"
                    colTopValue.Caption = "مرات الحركة"
                End If
            Case VelratoWorkspaceDashboardMode.Journals
                colMovementPrimaryAccount.Caption = "الحساب المدين"
                colMovementSecondaryAccount.Caption = "الحساب الدائن"
                ' Journal and default modes show the secondary (credit) account column at position
                ' 4, while invoice-style modes hide it in ConfigureInvoiceMovementColumns.
                colMovementSecondaryAccount.Visible = True
                colMovementSecondaryAccount.VisibleIndex = 4
                colMovementAmount.Caption = "إجمالي المدين"
                colMovementSecondaryAmount.Caption = "إجمالي الدائن"
            Case Else
                colMovementPrimaryAccount.Caption = "الحساب المدين"
                colMovementSecondaryAccount.Caption = "الحساب الدائن"
                colMovementSecondaryAccount.Visible = True
                colMovementSecondaryAccount.VisibleIndex = 4
                colMovementAmount.Caption = "القيمة"
                colMovementSecondaryAmount.Caption = "الخصم"
        End Select
        ' An empty caption yields the bare mode title with no " - " suffix.
        lblTopAccountsTitle.Text = BuildTopAccountsTitle(String.Empty)
        colMovementAmount.Visible = _canViewAmounts OrElse _mode = VelratoWorkspaceDashboardMode.StockDocuments OrElse _mode = VelratoWorkspaceDashboardMode.Manufacturing
        ' The secondary amount is hidden for receipts, stock documents and manufacturing
        ' regardless of permission.
        colMovementSecondaryAmount.Visible = _canViewAmounts AndAlso _mode <> VelratoWorkspaceDashboardMode.Receipts AndAlso _mode <> VelratoWorkspaceDashboardMode.StockDocuments AndAlso _mode <> VelratoWorkspaceDashboardMode.Manufacturing
    End Sub

    ''' <summary>
    ''' Shared by invoice-like modes; it hides the secondary account column and sets the three
    ''' captions passed in.
    ''' </summary>
    Private Sub ConfigureInvoiceMovementColumns(accountCaption As String, amountCaption As String, secondaryAmountCaption As String)
        colMovementPrimaryAccount.Caption = accountCaption
        colMovementSecondaryAccount.Visible = False
        colMovementAmount.Caption = amountCaption
        colMovementSecondaryAmount.Caption = secondaryAmountCaption
    End Sub

    Private Function BuildTopAccountsTitle(documentCaption As String) As String
        Dim title As String
        Select Case _mode
            Case VelratoWorkspaceDashboardMode.Sales
                title = "أعلى العملاء"
            Case VelratoWorkspaceDashboardMode.Purchases
                title = "أعلى الموردين"
            Case VelratoWorkspaceDashboardMode.Manufacturing, VelratoWorkspaceDashboardMode.StockDocuments
                title = "أكثر الأصناف حركة"
            Case VelratoWorkspaceDashboardMode.Inventory
                title = "أعلى الحسابات المرتبطة"
            Case VelratoWorkspaceDashboardMode.Journals
                title = "أكثر الحسابات حركة"
            Case Else
                title = "أعلى الحسابات"
        End Select
        Dim suffix = If(documentCaption, String.Empty).Trim()
        ' The document caption is appended after " - " only when it is non-blank after trimming.
        Return If(suffix.Length > 0, title & " - " & suffix, title)
    End Function

    Private Sub UpdatePagerText(totalRows As Integer, totalPages As Integer)
        ' Numbers use N0 in the current culture. For example, page 1 of 1 shows both counts and
        ' disables all four pager buttons below.
        lblPageInfo.Text = "صفحة " & _currentPage.ToString("N0", Globalization.CultureInfo.CurrentCulture) & " / " & totalPages.ToString("N0", Globalization.CultureInfo.CurrentCulture)
        lblRowsInfo.Text = "إجمالي السجلات: " & totalRows.ToString("N0", Globalization.CultureInfo.CurrentCulture)
        btnFirst.Enabled = _currentPage > 1
        btnPrevious.Enabled = _currentPage > 1
        btnNext.Enabled = _currentPage < totalPages
        btnLast.Enabled = _currentPage < totalPages
    End Sub

    ''' <summary>
    ''' Does nothing until initialization or when access is denied. An inverted date range shows a
    ''' message and raises no reload.
    ''' </summary>
    Private Sub RaiseReload(resetPage As Boolean)
        If Not _initialized OrElse _accessState = SilaWorkspaceDashboardAccessState.Denied Then Return
        If EndDate < StartDate Then
            DevExpress.XtraEditors.XtraMessageBox.Show("تاريخ النهاية يجب أن يكون بعد تاريخ البداية.", "الفترة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ClearError()
        ' The page is reset before the event, so listeners reload from the first page.
        If resetPage Then Me.ResetPage()
        RaiseEvent ReloadRequested(resetPage)
    End Sub

    Private Sub SetRange(fromDate As Date, rangeKey As String)
        ' The range always ends today. The filter bar's resulting selection is stored as
        ' committed, the same as when the user commits a range directly.
        workspaceFilterBar.SetDateRange(fromDate.Date, Today, rangeKey)
        _committedDateRangeSelection = workspaceFilterBar.CurrentDateRangeSelection
        RaiseReload(True)
    End Sub

    Private Sub workspaceFilterBar_DateRangeCommitted(selection As VelratoWorkspaceDateRangeSelection) Handles workspaceFilterBar.DateRangeCommitted
        _committedDateRangeSelection = selection
        RaiseReload(True)
    End Sub

    Private Sub workspaceFilterBar_RefreshRequested() Handles workspaceFilterBar.RefreshRequested
        ' Cached analytics snapshots are dropped first so the reload fetches fresh data. The
        ' current page is kept.
        SilaWorkspaceAnalyticsSnapshotCache.InvalidateAll()
        RaiseReload(False)
    End Sub

    Private Sub btnErrorRetry_Click(sender As Object, e As EventArgs) Handles btnErrorRetry.Click
        SilaWorkspaceAnalyticsSnapshotCache.InvalidateAll()
        RaiseReload(False)
    End Sub

    ''' <summary>
    ''' A search change reloads only the movement list through MovementReloadRequested, and skips
    ''' the date-range check done in RaiseReload.
    ''' </summary>
    Private Sub workspaceFilterBar_SearchChanged() Handles workspaceFilterBar.SearchChanged
        If Not _initialized OrElse _accessState = SilaWorkspaceDashboardAccessState.Denied Then Return
        ClearError()
        ResetPage()
        RaiseEvent MovementReloadRequested()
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
    ''' The target is clamped to 1.._totalPages. For example, with 5 pages, Next on page 5 asks for
    ''' 6, clamps to 5, equals the current page and raises nothing.
    ''' </summary>
    Private Sub RequestPage(pageIndex As Integer)
        If _accessState = SilaWorkspaceDashboardAccessState.Denied Then Return
        Dim nextPage = Math.Max(1, Math.Min(pageIndex, _totalPages))
        If nextPage = _currentPage Then Return
        ' _currentPage is updated before the event, so the pager state already reflects the
        ' requested page while the host loads it.
        _currentPage = nextPage
        RaiseEvent PageRequested(nextPage)
    End Sub

    Private Sub gvMovement_DoubleClick(sender As Object, e As EventArgs) Handles gvMovement.DoubleClick
        If _accessState = SilaWorkspaceDashboardAccessState.Denied Then Return
        ' A double-click that does not land on a data row, such as on a group row or with nothing
        ' focused, raises nothing.
        Dim row = gvMovement.GetFocusedDataRow()
        If row Is Nothing Then Return
        RaiseEvent MovementRequested(row)
    End Sub

    Private Sub MetricCard_Invoked(metric As VelratoWorkspaceMetric) Handles pnlMetric1.MetricInvoked, pnlMetric2.MetricInvoked, pnlMetric3.MetricInvoked, pnlMetric4.MetricInvoked, pnlMetric5.MetricInvoked, pnlMetric6.MetricInvoked
        ' Only metrics that carry a drilldown key act as filters; other card clicks are ignored.
        If _accessState = SilaWorkspaceDashboardAccessState.Denied OrElse metric Is Nothing OrElse String.IsNullOrWhiteSpace(metric.DrilldownKey) Then Return
        ApplyDrilldown(metric.DrilldownKey, metric.DrilldownValue, metric.Caption)
    End Sub

    Private Sub chartTrend_MouseClick(sender As Object, e As MouseEventArgs) Handles chartTrend.MouseClick
        If _accessState = SilaWorkspaceDashboardAccessState.Denied Then Return
        ' Clicks that do not hit a series point are ignored.
        Dim hitInfo = chartTrend.CalcHitInfo(e.Location, True)
        Dim point = hitInfo?.SeriesPoint
        If point Is Nothing Then Return

        Dim argument = Convert.ToString(point.Argument, Globalization.CultureInfo.CurrentCulture)
        Dim value = ResolveTrendDrilldownValue(argument)
        If String.IsNullOrWhiteSpace(value) Then Return

        ' Every trend point filters on the same _trendDrilldownKey, and the label shown in the
        ' drilldown caption is the point's argument text.
        ApplyDrilldown(_trendDrilldownKey, value, argument)
    End Sub

    ''' <summary>
    ''' Resolves a chart argument to a filter value in three steps. First it uses the DrilldownValue
    ''' from the first source row whose argument text matches, ignoring case. Next, if the text
    ''' parses as a date in the current or invariant culture, it returns the date as yyyy-MM-dd.
    ''' Otherwise it returns the argument text unchanged.
    ''' </summary>
    Private Function ResolveTrendDrilldownValue(argument As String) As String
        Dim sourceTable = TryCast(chartTrend.DataSource, DataTable)
        If sourceTable IsNot Nothing AndAlso
           sourceTable.Columns.Contains(_trendArgumentMember) AndAlso
           sourceTable.Columns.Contains("DrilldownValue") Then
            For Each row As DataRow In sourceTable.Rows
                If String.Equals(Convert.ToString(row(_trendArgumentMember), Globalization.CultureInfo.CurrentCulture), argument, StringComparison.CurrentCultureIgnoreCase) Then
                    Return Convert.ToString(row("DrilldownValue"), Globalization.CultureInfo.InvariantCulture)
                End If
            Next
        End If

        Dim parsedDate As Date
        If Date.TryParse(argument, Globalization.CultureInfo.CurrentCulture, Globalization.DateTimeStyles.None, parsedDate) OrElse
           Date.TryParse(argument, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, parsedDate) Then
            Return parsedDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        End If

        Return argument
    End Function

    Private Sub btnTrendDaily_Click(sender As Object, e As EventArgs) Handles btnTrendDaily.Click
        SelectInvoiceAnalysisDimension(VelratoWorkspaceInvoiceAnalysisDimension.Daily, True)
    End Sub

    Private Sub btnTrendHourly_Click(sender As Object, e As EventArgs) Handles btnTrendHourly.Click
        SelectInvoiceAnalysisDimension(VelratoWorkspaceInvoiceAnalysisDimension.Hourly, True)
    End Sub

    Private Sub btnTrendWeekday_Click(sender As Object, e As EventArgs) Handles btnTrendWeekday.Click
        SelectInvoiceAnalysisDimension(VelratoWorkspaceInvoiceAnalysisDimension.Weekday, True)
    End Sub

    Private Sub btnDimensionBook_Click(sender As Object, e As EventArgs) Handles btnDimensionBook.Click
        SelectInvoiceAnalysisDimension(VelratoWorkspaceInvoiceAnalysisDimension.Book, True)
    End Sub

    Private Sub btnDimensionStatus_Click(sender As Object, e As EventArgs) Handles btnDimensionStatus.Click
        SelectInvoiceAnalysisDimension(VelratoWorkspaceInvoiceAnalysisDimension.Status, True)
    End Sub

    Private Sub btnDimensionPayment_Click(sender As Object, e As EventArgs) Handles btnDimensionPayment.Click
        ' In receipts mode this button analyses by primary account instead of payment method.
        Dim paymentDimension = If(_mode = VelratoWorkspaceDashboardMode.Receipts,
                                  VelratoWorkspaceInvoiceAnalysisDimension.PrimaryAccount,
                                  VelratoWorkspaceInvoiceAnalysisDimension.PaymentMethod)
        SelectInvoiceAnalysisDimension(paymentDimension, True)
    End Sub

    Private Sub btnPrimaryAnalysis_CheckedChanged(sender As Object, e As EventArgs) Handles btnPrimaryAnalysis.CheckedChanged
        ' Acts only when the button becomes checked, so the unchecking side of a toggle does not
        ' run the update again.
        If btnPrimaryAnalysis.Checked Then UpdateAccountAnalysisSelection()
    End Sub

    Private Sub btnSecondaryAnalysis_CheckedChanged(sender As Object, e As EventArgs) Handles btnSecondaryAnalysis.CheckedChanged
        If btnSecondaryAnalysis.Checked Then UpdateAccountAnalysisSelection()
    End Sub

    ''' <summary>
    ''' The dimension is stored even before initialization or when access is denied, so a later load
    ''' uses it. A drilldown is cleared only when the dimension actually changes, since it belonged
    ''' to the old dimension.
    ''' </summary>
    Private Sub SelectInvoiceAnalysisDimension(dimension As VelratoWorkspaceInvoiceAnalysisDimension, Optional forceReload As Boolean = False)
        Dim changed = _invoiceAnalysisDimension <> dimension
        _invoiceAnalysisDimension = dimension
        If changed Then ClearDrilldown(False)
        If Not _initialized OrElse _accessState = SilaWorkspaceDashboardAccessState.Denied Then Return
        ' The buttons always pass forceReload, so clicking the already active dimension still
        ' triggers a reload.
        If changed OrElse forceReload Then RaiseEvent AnalysisDimensionChanged()
    End Sub

    Private Sub gvTopAccounts_DoubleClick(sender As Object, e As EventArgs) Handles gvTopAccounts.DoubleClick
        ApplyAccountRowDrilldown(gvTopAccounts.GetFocusedDataRow())
    End Sub

    Private Sub gvSecondaryAccounts_DoubleClick(sender As Object, e As EventArgs) Handles gvSecondaryAccounts.DoubleClick
        ApplyAccountRowDrilldown(gvSecondaryAccounts.GetFocusedDataRow())
    End Sub

    ''' <summary>
    ''' Needs both DrilldownKey and DrilldownValue columns in the row's table. The caption falls
    ''' back to the value when no AccountName column exists.
    ''' </summary>
    Private Sub ApplyAccountRowDrilldown(row As DataRow)
        If _accessState = SilaWorkspaceDashboardAccessState.Denied OrElse
           row Is Nothing OrElse
           row.Table Is Nothing OrElse
           Not row.Table.Columns.Contains("DrilldownKey") OrElse
           Not row.Table.Columns.Contains("DrilldownValue") Then Return
        Dim key = Convert.ToString(row("DrilldownKey"), Globalization.CultureInfo.InvariantCulture)
        Dim value = Convert.ToString(row("DrilldownValue"), Globalization.CultureInfo.InvariantCulture)
        Dim caption = If(row.Table.Columns.Contains("AccountName"), Convert.ToString(row("AccountName"), Globalization.CultureInfo.CurrentCulture), value)
        ApplyDrilldown(key, value, caption)
    End Sub

    Private Sub btnClearDrilldown_Click(sender As Object, e As EventArgs) Handles btnClearDrilldown.Click
        ClearDrilldown(True)
    End Sub

    ''' <summary>
    ''' Only the status column is styled. Pending or hold text is checked first, so a status that
    ''' also mentions approval is still shown in the pending colour.
    ''' </summary>
    Private Sub gvMovement_RowCellStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles gvMovement.RowCellStyle
        If e.Column IsNot colMovementStatus Then Return
        Dim statusText = Convert.ToString(gvMovement.GetRowCellValue(e.RowHandle, colMovementStatus))
        If statusText.IndexOf("معلق", StringComparison.CurrentCultureIgnoreCase) >= 0 OrElse
           statusText.IndexOf("حجز", StringComparison.CurrentCultureIgnoreCase) >= 0 Then
            e.Appearance.ForeColor = Color.FromArgb(198, 112, 0)
            e.Appearance.FontStyleDelta = FontStyle.Bold
        ElseIf statusText.IndexOf("معتمد", StringComparison.CurrentCultureIgnoreCase) >= 0 Then
            e.Appearance.ForeColor = Color.FromArgb(18, 142, 116)
            e.Appearance.FontStyleDelta = FontStyle.Bold
        End If
    End Sub

    Private Sub UcWorkspaceTransactionDashboard_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' The default look-and-feel is static, so without unsubscribing it would keep this
        ' disposed control reachable and keep calling its handler.
        RemoveHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
    End Sub

    ''' <summary>
    ''' Event signatures for the events raised above. ReloadRequested carries whether the page was
    ''' reset to 1, and PageRequested carries the already clamped page number.
    ''' </summary>
    Public Delegate Sub AnalysisDimensionChangedEventHandler()
    Public Delegate Sub DrilldownChangedEventHandler()
    Public Delegate Sub MovementReloadRequestedEventHandler()
    Public Delegate Sub MovementRequestedEventHandler(row As DataRow)
    Public Delegate Sub PageRequestedEventHandler(pageIndex As Integer)
    Public Delegate Sub ReloadRequestedEventHandler(resetPage As Boolean)
End Class
