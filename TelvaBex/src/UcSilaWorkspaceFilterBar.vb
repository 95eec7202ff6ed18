' A date-range and filter bar control that turns user input into events for a host dashboard.
' Quick-period buttons and the Apply button both go through CommitDateRange, which stamps each
' committed range with a rising version number and raises DateRangeCommitted. The lookups raise
' SheetChanged, StoreChanged and CurrencyChanged, and search text raises SearchChanged after a
' timer delay. A nesting counter suppresses these events while the code itself writes to the
' editors. That keeps binding and programmatic date setting from looking like user actions.
Imports System.Globalization

Public Class UcSilaWorkspaceFilterBar

    ' -------------------------------------------------------------------------
    '  🔹 Events
    ' -------------------------------------------------------------------------
    Public Event ApplyRequested()
    Public Event RefreshRequested()
    Public Event SearchChanged()
    Public Event DateRangeChanged()              ' Backward compatibility.
    Public Event PeriodRequested(ByVal periodKey As String) ' Backward compatibility.
    Public Event DateRangeCommitted(ByVal selection As VelratoWorkspaceDateRangeSelection)
    Public Event SheetChanged()
    Public Event StoreChanged()
    Public Event CurrencyChanged()

    ''' <summary>
    ''' Nesting depth of BeginSuppressEvents calls. Events are suppressed while it is above zero, so
    ''' each Begin must be paired with an End, which the Try/Finally blocks below ensure.
    ''' </summary>
    Private _suppressEventDepth As Integer
    Private _periodSelectionEnabled As Boolean = True
    Private _dataQueryEnabled As Boolean = True
    Private _dataAccessReason As String = String.Empty
    Private _activePeriodKey As String = String.Empty
    Private _dateRangeRequestVersion As Long
    Private _lastCommittedSelection As VelratoWorkspaceDateRangeSelection

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        EnsureDateRange()
    End Sub

    Private ReadOnly Property EventsSuppressed() As Boolean
        Get
            Return _suppressEventDepth > 0
        End Get
    End Property

    Private Sub BeginSuppressEvents()
        _suppressEventDepth += 1
    End Sub

    Private Sub EndSuppressEvents()
        ' Clamped at zero so an unmatched End cannot push the depth negative. A negative depth
        ' would make later Begin calls fail to suppress.
        _suppressEventDepth = Math.Max(0, _suppressEventDepth - 1)
    End Sub

    Private Sub UcSilaWorkspaceFilterBar_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        EnsureDateRange()
    End Sub

    Public Property FromDate() As Date
        Get
            ' Fills an empty editor with the default week before reading, so the getter does not
            ' return the empty-date result of ReadDateEditValue on a fresh control.
            EnsureDateRange()
            Return ReadDateEditValue(deFrom.EditValue)
        End Get
        Set(value As Date)
            ' Only the date part is stored, so a value such as 14:30 on the 5th is saved as
            ' midnight on the 5th.
            deFrom.EditValue = value.Date
        End Set
    End Property

    Public Property ToDate() As Date
        Get
            EnsureDateRange()
            Return ReadDateEditValue(deTo.EditValue)
        End Get
        Set(value As Date)
            deTo.EditValue = value.Date
        End Set
    End Property

    Private Shared Function ReadDateEditValue(ByVal value As Object) As Date
        ' Returning Nothing as a Date gives Date's default value. SetLastUpdated treats that same
        ' value as "no date".
        If value Is Nothing OrElse value Is DBNull.Value Then Return Nothing
        Return Convert.ToDateTime(value, CultureInfo.CurrentCulture).Date
    End Function

    Public Property SearchText() As String
        Get
            Return If(searchTextEdit.Text, String.Empty).Trim()
        End Get
        Set(value As String)
            searchTextEdit.Text = If(value, String.Empty)
        End Set
    End Property

    Public ReadOnly Property SelectedSheetID() As Integer
        Get
            Return CInt(OBJ.ToDec(lookupSheet.EditValue, Nothing))
        End Get
    End Property

    Public ReadOnly Property SelectedStoreID() As Integer
        Get
            Return CInt(OBJ.ToDec(lookupStore.EditValue, Nothing))
        End Get
    End Property

    Public ReadOnly Property SelectedCurrencyID() As Integer
        Get
            Return CInt(OBJ.ToDec(lookupCurrency.EditValue, Nothing))
        End Get
    End Property

    Public ReadOnly Property CurrentDateRangeSelection() As VelratoWorkspaceDateRangeSelection
        Get
            EnsureDateRange()
            ' Built from the raw editor values and the current version without bumping it. Unlike
            ' a committed selection, ToDate is not clamped here and may be earlier than FromDate.
            Return New VelratoWorkspaceDateRangeSelection(FromDate, ToDate, _activePeriodKey, _dateRangeRequestVersion)
        End Get
    End Property

    Public ReadOnly Property LastCommittedDateRangeSelection() As VelratoWorkspaceDateRangeSelection
        Get
            Return _lastCommittedSelection
        End Get
    End Property

    Public Property PeriodSelectionEnabled() As Boolean
        Get
            Return _periodSelectionEnabled
        End Get
        Set(value As Boolean)
            SetPeriodSelectionEnabled(value)
        End Set
    End Property

    Public Property DataQueryEnabled() As Boolean
        Get
            Return _dataQueryEnabled
        End Get
        Set(value As Boolean)
            SetDataQueryEnabled(value)
        End Set
    End Property

    ''' <summary>
    ''' Writes both editors and the period key without raising anything. Because CommitDateRange
    ''' also returns early while events are suppressed, this call can never commit a range by
    ''' itself.
    ''' </summary>
    Public Sub SetDateRange(ByVal requestedFromDate As Date, ByVal requestedToDate As Date, Optional ByVal activePeriod As String = "")
        ' Stopping the range timer first discards any pending tick from an earlier user edit.
        rangeDelay.Stop()
        BeginSuppressEvents()
        Try
            FromDate = requestedFromDate
            ToDate = requestedToDate
            SetActivePeriod(activePeriod)
        Finally
            EndSuppressEvents()
        End Try
    End Sub

    Public Sub EnsureDateRange()
        ' Nothing to do when both editors already hold a value. This method runs from the
        ' constructor, from Load and from each date getter, so it must stay cheap and idempotent.
        If deFrom.EditValue IsNot Nothing AndAlso deTo.EditValue IsNot Nothing Then Return

        Dim defaultRange = VelratoWorkspaceDateRangeHelper.CurrentWeek(Nothing)
        BeginSuppressEvents()
        Try
            If deFrom.EditValue Is Nothing Then
                FromDate = defaultRange.FromDate
            End If
            If deTo.EditValue Is Nothing Then
                ToDate = defaultRange.ToDate
            End If
            ' The default period key is applied even when only one editor was empty and the other
            ' kept a value that the user chose.
            SetActivePeriod(defaultRange.PeriodKey)
        Finally
            EndSuppressEvents()
        End Try
    End Sub

    Public Sub SetActivePeriod(ByVal periodKey As String)
        ' The key is trimmed and compared case-insensitively, so " week " checks btnWeek. Any
        ' other key, including an empty one, leaves all three buttons unchecked.
        _activePeriodKey = If(periodKey, String.Empty).Trim()
        ' Suppressed so that changing the Checked state of the buttons cannot feed back into the
        ' filter events.
        BeginSuppressEvents()
        Try
            btnToday.Checked = String.Equals(_activePeriodKey, "Today", StringComparison.OrdinalIgnoreCase)
            btnWeek.Checked = String.Equals(_activePeriodKey, "Week", StringComparison.OrdinalIgnoreCase)
            btnMonth.Checked = String.Equals(_activePeriodKey, "Month", StringComparison.OrdinalIgnoreCase)
        Finally
            EndSuppressEvents()
        End Try
    End Sub

    Private Sub CommitDateRange(ByVal requestedFromDate As Date, ByVal requestedToDate As Date, ByVal periodKey As String)
        ' A suppressed or query-disabled commit is dropped entirely: the version is not bumped and
        ' the last committed selection is kept.
        If EventsSuppressed OrElse Not _dataQueryEnabled Then Return
        rangeDelay.Stop()
        _activePeriodKey = If(periodKey, String.Empty).Trim()
        ' Each commit gets a new version, so a listener can match results to requests and ignore
        ' replies to older ones.
        _dateRangeRequestVersion += 1

        Dim normalizedFromDate As Date = requestedFromDate.Date
        Dim normalizedToDate As Date = requestedToDate.Date
        ' An inverted range collapses to a single day. For example, From on the 10th and To on the
        ' 5th commits the 10th to the 10th. The editors themselves are not changed to match.
        If normalizedToDate < normalizedFromDate Then
            normalizedToDate = normalizedFromDate
        End If
        _lastCommittedSelection = New VelratoWorkspaceDateRangeSelection(normalizedFromDate, normalizedToDate, _activePeriodKey, _dateRangeRequestVersion)
        RaiseEvent DateRangeCommitted(_lastCommittedSelection)
    End Sub

    Public Sub CommitQuickPeriod(ByVal periodKey As String)
        ' Blocked while period selection is disabled, and ignored when called during suppression,
        ' for example from a handler that runs inside SetDateRange.
        If EventsSuppressed OrElse Not _periodSelectionEnabled Then Return

        ' The helper turns the key into concrete dates and a normalized key. Those values, not the
        ' raw argument, are what is stored and committed.
        Dim normalizedRange = VelratoWorkspaceDateRangeHelper.Resolve(periodKey, Nothing)
        ' The editors are updated under suppression first, so Date_EditValueChanged does not clear
        ' the period key. The commit then runs after suppression has ended.
        SetDateRange(normalizedRange.FromDate, normalizedRange.ToDate, normalizedRange.PeriodKey)
        deFrom.Update()
        deTo.Update()
        ' Repaints the editors and layout before listeners start handling the commit, so the new
        ' dates are visible right away.
        layoutFilters.Update()
        ' This can still do nothing when data queries are disabled. In that case the editors show
        ' the period, but no DateRangeCommitted is raised.
        CommitDateRange(normalizedRange.FromDate, normalizedRange.ToDate, normalizedRange.PeriodKey)
    End Sub

    Private Sub ApplyQuickPeriod(ByVal periodKey As String)
        CommitQuickPeriod(periodKey)
    End Sub

    Public Sub SetLastUpdated(ByVal value As Date)
        ' The default Date value clears the label. Any other value shows a fixed prefix and the
        ' time as hours and minutes in the current culture.
        lblLastUpdated.Text = If(value = Nothing, String.Empty, "آخر تحديث " & value.ToString("HH:mm", CultureInfo.CurrentCulture))
    End Sub

    Public Sub BindSheets(ByVal dataSource As DataTable, ByVal displayMember As String, ByVal valueMember As String, Optional ByVal selectedValue As Object = Nothing)
        BindLookup(lookupSheet, dataSource, displayMember, valueMember, selectedValue)
    End Sub

    Public Sub BindStores(ByVal dataSource As DataTable, ByVal displayMember As String, ByVal valueMember As String, Optional ByVal selectedValue As Object = Nothing)
        BindLookup(lookupStore, dataSource, displayMember, valueMember, selectedValue)
    End Sub

    Public Sub BindCurrencies(ByVal dataSource As DataTable, ByVal displayMember As String, ByVal valueMember As String, Optional ByVal selectedValue As Object = Nothing)
        BindLookup(lookupCurrency, dataSource, displayMember, valueMember, selectedValue)
    End Sub

    Private Sub BindLookup(ByVal editor As DevExpress.XtraEditors.LookUpEdit, ByVal dataSource As DataTable, ByVal displayMember As String, ByVal valueMember As String, ByVal selectedValue As Object)
        ' Suppressed so that replacing the data source and setting EditValue does not raise the
        ' Sheet, Store or Currency change events.
        BeginSuppressEvents()
        Try
            editor.Properties.Columns.Clear()
            ' Only the display member is shown, as one column with no caption, header or footer.
            ' The value member is used only as EditValue.
            Dim displayColumn = New DevExpress.XtraEditors.Controls.LookUpColumnInfo(displayMember) With {
                .Caption = String.Empty
            }
            editor.Properties.Columns.Add(displayColumn)
            editor.Properties.ShowHeader = False
            editor.Properties.ShowFooter = False
            editor.Properties.NullText = String.Empty
            editor.Properties.DataSource = dataSource
            editor.Properties.DisplayMember = displayMember
            editor.Properties.ValueMember = valueMember
            editor.EditValue = selectedValue
        Finally
            EndSuppressEvents()
        End Try
    End Sub

    Public Sub ApplyCapabilities(ByVal capabilities As SilaWorkspaceDashboardCapabilities)
        ' Nothing is replaced with a default capabilities object, so a null argument shows
        ' whatever those defaults allow.
        If capabilities Is Nothing Then
            capabilities = New SilaWorkspaceDashboardCapabilities()
        End If

        ' The three quick-period buttons and both date editors are shown or hidden together under
        ' one flag.
        Dim rangeVisibility As DevExpress.XtraLayout.Utils.LayoutVisibility = If(capabilities.SupportsDateRange, DevExpress.XtraLayout.Utils.LayoutVisibility.Always, DevExpress.XtraLayout.Utils.LayoutVisibility.Never)
        layoutToday.Visibility = rangeVisibility
        layoutWeek.Visibility = rangeVisibility
        layoutMonth.Visibility = rangeVisibility
        layoutFrom.Visibility = rangeVisibility
        layoutTo.Visibility = rangeVisibility

        layoutSheet.Visibility = ToLayoutVisibility(capabilities.SupportsSheetFilter)
        layoutStore.Visibility = ToLayoutVisibility(capabilities.SupportsStoreFilter)
        layoutCurrency.Visibility = ToLayoutVisibility(capabilities.SupportsCurrencyFilter)
        layoutSearch.Visibility = ToLayoutVisibility(capabilities.SupportsSearch)
        ' Apply is shown when at least one filter is supported. Refresh visibility is not changed
        ' here.
        layoutApply.Visibility = ToLayoutVisibility(capabilities.SupportsDateRange OrElse _
                                                    capabilities.SupportsSheetFilter OrElse _
                                                    capabilities.SupportsStoreFilter OrElse _
                                                    capabilities.SupportsCurrencyFilter OrElse _
                                                    capabilities.SupportsSearch)
    End Sub

    Public Sub SetLoading(ByVal isLoading As Boolean)
        layoutLoading.Visibility = ToLayoutVisibility(isLoading)
        ' The last-update label is shown only when not loading and SetLastUpdated has put text in
        ' it.
        layoutLastUpdated.Visibility = ToLayoutVisibility(Not isLoading AndAlso lblLastUpdated.Text.Length > 0)
        ' Re-applies the query-enabled state to both buttons, overriding any other change made to
        ' their Enabled state.
        btnApply.Enabled = _dataQueryEnabled
        btnRefresh.Enabled = _dataQueryEnabled
    End Sub

    Public Sub SetPeriodSelectionEnabled(ByVal enabled As Boolean, Optional ByVal reason As String = Nothing)
        _periodSelectionEnabled = enabled
        Dim tooltip As String = If(reason, String.Empty).Trim()
        btnToday.Enabled = enabled
        btnWeek.Enabled = enabled
        btnMonth.Enabled = enabled
        deFrom.Enabled = enabled
        deTo.Enabled = enabled
        ' These five tooltips are also written by SetDataQueryEnabled, so whichever of the two
        ' setters runs last decides the text shown.
        btnToday.ToolTip = tooltip
        btnWeek.ToolTip = tooltip
        btnMonth.ToolTip = tooltip
        deFrom.ToolTip = tooltip
        deTo.ToolTip = tooltip
    End Sub

    Public Sub SetDataQueryEnabled(ByVal enabled As Boolean, Optional ByVal reason As String = Nothing)
        _dataQueryEnabled = enabled
        _dataAccessReason = If(reason, String.Empty).Trim()
        ' Only the lookups, search box and buttons are disabled here. The date editors and period
        ' buttons stay under SetPeriodSelectionEnabled, and only their tooltips change.
        lookupSheet.Enabled = enabled
        lookupStore.Enabled = enabled
        lookupCurrency.Enabled = enabled
        searchTextEdit.Enabled = enabled
        btnApply.Enabled = enabled
        btnRefresh.Enabled = enabled
        btnToday.ToolTip = _dataAccessReason
        btnWeek.ToolTip = _dataAccessReason
        btnMonth.ToolTip = _dataAccessReason
        deFrom.ToolTip = _dataAccessReason
        deTo.ToolTip = _dataAccessReason
        lookupSheet.ToolTip = _dataAccessReason
        lookupStore.ToolTip = _dataAccessReason
        lookupCurrency.ToolTip = _dataAccessReason
        searchTextEdit.ToolTip = _dataAccessReason
        btnApply.ToolTip = _dataAccessReason
        btnRefresh.ToolTip = _dataAccessReason
    End Sub

    Public Sub SetDataAccessEnabled(ByVal enabled As Boolean, Optional ByVal reason As String = Nothing)
        SetDataQueryEnabled(enabled, reason)
    End Sub

    Private Shared Function ToLayoutVisibility(ByVal visible As Boolean) As DevExpress.XtraLayout.Utils.LayoutVisibility
        Return If(visible, DevExpress.XtraLayout.Utils.LayoutVisibility.Always, DevExpress.XtraLayout.Utils.LayoutVisibility.Never)
    End Function

    Private Sub btnApply_Click(sender As Object, e As EventArgs) Handles btnApply.Click
        If Not _dataQueryEnabled Then Return
        rangeDelay.Stop()
        ' A manual Apply counts as a custom range, so the quick-period key is cleared and
        ' committed as empty.
        SetActivePeriod(String.Empty)
        Dim appliedFrom As Date = FromDate
        Dim appliedTo As Date = ToDate
        CommitDateRange(appliedFrom, appliedTo, String.Empty)
    End Sub

    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        If Not _dataQueryEnabled Then Return
        RaiseEvent RefreshRequested()
    End Sub

    Private Sub btnToday_Click(sender As Object, e As EventArgs) Handles btnToday.Click
        ApplyQuickPeriod("Today")
    End Sub

    Private Sub btnWeek_Click(sender As Object, e As EventArgs) Handles btnWeek.Click
        ApplyQuickPeriod("Week")
    End Sub

    Private Sub btnMonth_Click(sender As Object, e As EventArgs) Handles btnMonth.Click
        ApplyQuickPeriod("Month")
    End Sub

    ''' <summary>
    ''' A user edit of either date only clears the quick-period highlight. Nothing is committed
    ''' until Apply or a quick-period button is used.
    ''' </summary>
    Private Sub Date_EditValueChanged(sender As Object, e As EventArgs) Handles deFrom.EditValueChanged, deTo.EditValueChanged
        If EventsSuppressed Then Return
        If _periodSelectionEnabled Then
            SetActivePeriod(String.Empty)
            rangeDelay.Stop()
        End If
    End Sub

    ''' <summary>
    ''' The tick only stops the timer. Every path that uses rangeDelay in this control just stops
    ''' it.
    ''' </summary>
    Private Sub rangeDelay_Tick(sender As Object, e As EventArgs) Handles rangeDelay.Tick
        rangeDelay.Stop()
    End Sub

    Private Sub searchTextEdit_EditValueChanged(sender As Object, e As EventArgs) Handles searchTextEdit.EditValueChanged
        If EventsSuppressed OrElse Not _dataQueryEnabled Then Return
        ' Restarting the timer on each change debounces typing, so SearchChanged fires once, one
        ' interval after the last keystroke.
        searchDelay.Stop()
        searchDelay.Start()
    End Sub

    Private Sub searchDelay_Tick(sender As Object, e As EventArgs) Handles searchDelay.Tick
        searchDelay.Stop()
        RaiseEvent SearchChanged()
    End Sub

    Private Sub lookupSheet_EditValueChanged(sender As Object, e As EventArgs) Handles lookupSheet.EditValueChanged
        If EventsSuppressed Then Return
        ' Raised only for user changes. Changes made through BindSheets are suppressed.
        RaiseEvent SheetChanged()
    End Sub

    Private Sub lookupStore_EditValueChanged(sender As Object, e As EventArgs) Handles lookupStore.EditValueChanged
        If EventsSuppressed Then Return
        RaiseEvent StoreChanged()
    End Sub

    Private Sub lookupCurrency_EditValueChanged(sender As Object, e As EventArgs) Handles lookupCurrency.EditValueChanged
        If EventsSuppressed Then Return
        RaiseEvent CurrencyChanged()
    End Sub

End Class
