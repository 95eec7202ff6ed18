' Builds the workspace dashboard's data: period arithmetic for navigation, a guarded navigation
' state, view preferences, and the SQL that fills sales, purchase, stock-document and
' manufacturing sections. The period service turns an anchor date and a period mode into an
' inclusive day range and a title. The navigation transaction holds one current state and at most
' one pending state. The request guard issues tokens so that results from a superseded load can be
' dropped. The data service chains SQL filter fragments that each begin with " AND", runs the
' sections at the same time, and builds one snapshot from their tables; each section gets its own
' parameter list, and every parameter name a fragment uses must also come from QueryParameters.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Threading

''' <summary>
''' The data service sends StockDocuments and Manufacturing down the operational path and every
''' other mode down the invoice path. Only Purchases and Sales change captions and titles there.
''' </summary>
Public Enum VelratoWorkspaceDashboardMode
    None
    Sales
    Purchases
    StockDocuments
    Manufacturing
    Receipts
    Journals
    Inventory
End Enum

''' <summary>
''' Day and Week cover a fixed number of days. Month and Year follow the calendar, so their length
''' depends on the anchor date.
''' </summary>
Public Enum VelratoWorkspacePeriodMode
    Day
    Week
    Month
    Year
End Enum

Public Enum VelratoWorkspaceNavigationCommand
    First
    Previous
    [Next]
    Last
End Enum

''' <summary>
''' Selects how BuildInvoiceTrendQuery groups the trend. PaymentMethod and SecondaryAccount share
''' one query, caption, title and drilldown key, so they differ only by name.
''' </summary>
Public Enum VelratoWorkspaceInvoiceAnalysisDimension
    Daily
    Hourly
    Weekday
    Book
    Status
    PaymentMethod
    SecondaryAccount
    PrimaryAccount
End Enum

Public Enum VelratoWorkspaceMetricKind
    Amount
    Count
    Percentage
    Ratio
    Rate
    Quantity
    Currency
End Enum

''' <summary>
''' VelratoWorkspaceChartBindingDefinition.IsVisible accepts only Available. Each alias below has
''' the same numeric value as NoPermission or NoData, so an equality test against one of those two
''' also matches its aliases.
''' </summary>
Public Enum VelratoWorkspaceMetricAvailability
    Available
    NotMapped
    RuntimeError
    NoPermission
    NoData
    ' Names the callers use for a value the user may not see; they stand for NoPermission.
    PermissionDenied = NoPermission
    Restricted = NoPermission
    NotAuthorized = NoPermission
    RequiresPermission = NoPermission
    RestrictedByPermissions = NoPermission
    AmountsRestricted = NoPermission
    AmountsHidden = NoPermission
    Hidden = NoPermission
    ' Names the callers use for a value that could not be had; they stand for NoData.
    MissingData = NoData
    Unobtainable = NoData
End Enum

Public Enum VelratoWorkspaceModuleChartKind
    Area
    Line
    Bar
    StackedBar
    Pie
    Doughnut
    Scatter
    Radar
    Funnel
    Pyramid
    Gauge
    Treemap
    Heatmap
    Gantt
End Enum

Partial Public NotInheritable Class VelratoWorkspaceAuthorizationService
    ''' <summary>
    ''' Delegates to SilaPermissionEvaluator. The returned fingerprint identifies the current
    ''' permission scope, so callers can use it to tell one scope's cached results from another's.
    ''' </summary>
    Public Shared ReadOnly Property CurrentScopeFingerprint() As String
        Get
            Return SilaPermissionEvaluator.ScopeFingerprint()
        End Get
    End Property

    ''' <summary>
    ''' A userId of 0 is passed through unchanged, and the evaluator decides what a zero id means.
    ''' </summary>
    Public Shared Function IsSystemAdministratorContext(Optional userId As Long = 0) As Boolean
        Return SilaPermissionEvaluator.CurrentIsSystemAdministrator(userId)
    End Function

    Public Shared Function CanCurrentUserStartResource(resourceKey As String) As Boolean
        Return SilaPermissionEvaluator.HasCurrentResourceAccess(resourceKey)
    End Function
End Class

''' <summary>
''' Stores one view preference per dashboard mode under a fixed module name, keyed by the mode's
''' enum name. Renaming an enum member therefore orphans the preferences saved under the old name.
''' </summary>
Public NotInheritable Class VelratoWorkspaceViewPreferenceService
    Private Const ModuleName As String = "WorkspaceHub"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns the stored preference unchanged when one exists. defaultGridPresentation is used
    ''' only when nothing is stored, so a saved preference keeps its own grid presentation.
    ''' </summary>
    Public Shared Function Load(mode As VelratoWorkspaceDashboardMode,
                                defaultGridPresentation As VelratoWorkspaceGridPresentation) As VelratoWorkspaceViewPreference
        Dim preference = VelratoUserInterfacePreferenceStore.Load(ModuleName, 0, mode.ToString(), False)
        If preference Is Nothing Then
            Return New VelratoWorkspaceViewPreference() With {
                .GridPresentation = defaultGridPresentation
            }
        End If

        Return preference
    End Function

    Public Shared Sub Save(mode As VelratoWorkspaceDashboardMode,
                           preference As VelratoWorkspaceViewPreference)
        VelratoUserInterfacePreferenceStore.Save(ModuleName, 0, mode.ToString(), False, preference)
    End Sub

    ''' <summary>
    ''' Clears the stored entry, so the next Load for this mode returns a fresh preference built
    ''' from the caller's default.
    ''' </summary>
    Public Shared Sub Reset(mode As VelratoWorkspaceDashboardMode)
        VelratoUserInterfacePreferenceStore.Clear(ModuleName, 0, mode.ToString(), False)
    End Sub
End Class

''' <summary>
''' Lets asynchronous page loads detect that they are stale. Take a token before starting a load and
''' call IsCurrent before applying its result; any later IssueToken or Invalidate makes older tokens
''' fail the check.
''' </summary>
Public NotInheritable Class VelratoWorkspacePageRequestGuard
    ''' <summary>
    ''' Read and written only through Interlocked, so the 64-bit counter stays atomic even where
    ''' plain Long access is not.
    ''' </summary>
    Private _version As Long

    Public Function IssueToken() As Long
        ' Each call returns a new, higher value, and every token issued before it stops being
        ' current.
        Return Interlocked.Increment(_version)
    End Function

    Public Function IsCurrent(token As Long) As Boolean
        ' True only when no token was issued and no Invalidate ran after this token was taken.
        Return token = Interlocked.Read(_version)
    End Function

    Public Sub Invalidate()
        ' Bumps the version without handing out a token, so every outstanding load is treated as
        ' stale and nobody holds the new value.
        Interlocked.Increment(_version)
    End Sub
End Class

Partial Public Class VelratoWorkspaceDateRange
    ''' <summary>
    ''' GetDateRange sets StartDate to the first day and EndDate to the last day inside the period,
    ''' with no time of day, so EndDate is inclusive.
    ''' </summary>
    Public Property StartDate() As Date
    Public Property EndDate() As Date
End Class

''' <summary>
''' YearNumber and MonthNumber come from the Date value itself, while WeekNumber follows the current
''' culture's calendar, week rule and first day of week.
''' </summary>
Public Class VelratoWorkspaceYearWeekMonth
    Public Property YearNumber() As Integer
    Public Property WeekNumber() As Integer
    Public Property MonthNumber() As Integer
End Class

Public NotInheritable Class VelratoWorkspacePeriodService
    ''' <summary>
    ''' Month names in titles always come from the Arabic culture, whatever the current UI culture
    ''' is. The numbers in titles are formatted with the invariant culture.
    ''' </summary>
    Private Shared ReadOnly Arabic As CultureInfo = CultureInfo.GetCultureInfo("ar")
    ''' <summary>
    ''' Once the boundary cache reaches this many entries, GetPeriodStart clears all of it before
    ''' storing a new start.
    ''' </summary>
    Private Const CacheLimit As Integer = 512
    ''' <summary>
    ''' Keys combine period mode, the ISO date and the calendar type name, compared ordinally.
    ''' Values are period start dates.
    ''' </summary>
    Private Shared ReadOnly BoundaryCache As New ConcurrentDictionary(Of String, Date)(StringComparer.Ordinal)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Shifts the anchor by whole periods; a negative direction moves back. Month and year shifts
    ''' use AddMonths and AddYears, which clamp to the last valid day: day 31 moved one month into a
    ''' 30-day month lands on day 30. The time of day is dropped first.
    ''' </summary>
    Public Shared Function ShiftAnchor(anchorDate As Date,
                                       periodMode As VelratoWorkspacePeriodMode,
                                       direction As Integer) As Date
        Dim normalized = anchorDate.Date
        Select Case periodMode
            Case VelratoWorkspacePeriodMode.Day
                Return normalized.AddDays(direction)
            Case VelratoWorkspacePeriodMode.Week
                Return normalized.AddDays(7 * direction)
            Case VelratoWorkspacePeriodMode.Month
                Return normalized.AddMonths(direction)
            Case Else
                Return normalized.AddYears(direction)
        End Select
    End Function

    ''' <summary>
    ''' Tests whether anchorDate lies inside the period that contains today, or the supplied date.
    ''' In Week mode with a Sunday week start and today a Wednesday, the range runs from the Sunday
    ''' three days back to the following Saturday, so an anchor on that Monday gives True.
    ''' </summary>
    Public Shared Function ContainsAnchor(anchorDate As Date,
                                          periodMode As VelratoWorkspacePeriodMode,
                                          Optional today As Date? = Nothing) As Boolean
        Dim currentDate = If(today.HasValue, today.Value.Date, Date.Today)
        Return anchorDate.Date >= GetPeriodStart(currentDate, periodMode) AndAlso
               anchorDate.Date <= GetPeriodEnd(GetPeriodStart(currentDate, periodMode), periodMode)
    End Function

    ''' <summary>
    ''' The week number depends on CultureInfo.CurrentCulture, so the same date can get different
    ''' week numbers under different cultures.
    ''' </summary>
    Public Shared Function GetYearWeekMonth(anchorDate As Date) As VelratoWorkspaceYearWeekMonth
        Dim normalized = anchorDate.Date
        Dim calendar = CultureInfo.CurrentCulture.Calendar
        Dim week = calendar.GetWeekOfYear(normalized,
                                          CultureInfo.CurrentCulture.DateTimeFormat.CalendarWeekRule,
                                          CultureInfo.CurrentCulture.DateTimeFormat.FirstDayOfWeek)
        Return New VelratoWorkspaceYearWeekMonth() With {
            .YearNumber = normalized.Year,
            .WeekNumber = week,
            .MonthNumber = normalized.Month
        }
    End Function

    ''' <summary>
    ''' Builds the period caption from the Arabic prefix plus the year, the Arabic month name and
    ''' year, the year and week number, or the date as dd-MM-yyyy. Day mode and any unlisted mode
    ''' take the Else branch.
    ''' </summary>
    Public Shared Function GetPeriodTitle(anchorDate As Date,
                                          periodMode As VelratoWorkspacePeriodMode) As String
        Dim normalized = anchorDate.Date
        Dim parts = GetYearWeekMonth(normalized)

        Select Case periodMode
            Case VelratoWorkspacePeriodMode.Year
                Return "الفترة " & parts.YearNumber.ToString(CultureInfo.InvariantCulture)
            Case VelratoWorkspacePeriodMode.Month
                Return "الفترة " & Arabic.DateTimeFormat.GetMonthName(parts.MonthNumber) & " " &
                       parts.YearNumber.ToString(CultureInfo.InvariantCulture)
            Case VelratoWorkspacePeriodMode.Week
                Return "الفترة " & parts.YearNumber.ToString(CultureInfo.InvariantCulture) & " - " &
                       parts.WeekNumber.ToString(CultureInfo.InvariantCulture)
            Case Else
                Return "الفترة " & normalized.ToString("dd-MM-yyyy", CultureInfo.InvariantCulture)
        End Select
    End Function

    ''' <summary>
    ''' Computes the start first and derives the end from it, so the end always belongs to the same
    ''' period as the start.
    ''' </summary>
    Public Shared Function GetDateRange(anchorDate As Date,
                                        periodMode As VelratoWorkspacePeriodMode) As VelratoWorkspaceDateRange
        Dim start = GetPeriodStart(anchorDate, periodMode)
        Return New VelratoWorkspaceDateRange() With {
            .StartDate = start,
            .EndDate = GetPeriodEnd(start, periodMode)
        }
    End Function

    ''' <summary>
    ''' Month and Year go back one day from the next period's start: a start on day 1 of a 30-day
    ''' month gives day 30. Day and Week add their fixed span minus one, so a week starting on day 1
    ''' ends on day 7.
    ''' </summary>
    Private Shared Function GetPeriodEnd(start As Date, periodMode As VelratoWorkspacePeriodMode) As Date
        Select Case periodMode
            Case VelratoWorkspacePeriodMode.Month
                Return start.AddMonths(1).AddDays(-1)
            Case VelratoWorkspacePeriodMode.Year
                Return start.AddYears(1).AddDays(-1)
            Case Else
                Return start.AddDays(GetDaySpan(periodMode) - 1)
        End Select
    End Function

    ''' <summary>
    ''' Day and Week return fixed spans of 1 and 7 days. Month and Year measure the month or year
    ''' that contains today, for example 29 for a 29-day month.
    ''' </summary>
    Private Shared Function GetDaySpan(periodMode As VelratoWorkspacePeriodMode) As Integer
        Dim start As Date
        Dim endDate As Date
        Dim parts As VelratoWorkspaceYearWeekMonth

        Select Case periodMode
            Case VelratoWorkspacePeriodMode.Day
                Return 1
            Case VelratoWorkspacePeriodMode.Week
                Return 7
            Case VelratoWorkspacePeriodMode.Month
                parts = GetYearWeekMonth(Date.Today)
                start = New Date(parts.YearNumber, parts.MonthNumber, 1)
                endDate = start.AddMonths(1)
                Return CInt((endDate - start).TotalDays)
            Case Else
                parts = GetYearWeekMonth(Date.Today)
                start = New Date(parts.YearNumber, 1, 1)
                endDate = start.AddYears(1)
                Return CInt((endDate - start).TotalDays)
        End Select
    End Function

    ''' <summary>
    ''' Finds the first day of the period that contains anchorDate, using the cached value when
    ''' there is one. The result has no time of day.
    ''' </summary>
    Private Shared Function GetPeriodStart(anchorDate As Date,
                                           periodMode As VelratoWorkspacePeriodMode) As Date
        Dim normalized = anchorDate.Date
        Dim key = periodMode.ToString() & "|" &
                  normalized.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & "|" &
                  CultureInfo.CurrentCulture.Calendar.GetType().Name
        Dim value As Date
        ' A cached value is used only while the cache holds no more than CacheLimit entries;
        ' otherwise the start is recomputed and stored again.
        If BoundaryCache.TryGetValue(key, value) AndAlso BoundaryCache.Count <= CacheLimit Then
            Return value
        End If

        Dim start As Date
        Dim parts = GetYearWeekMonth(normalized)
        Select Case periodMode
            Case VelratoWorkspacePeriodMode.Day
                start = normalized
            Case VelratoWorkspacePeriodMode.Week
                Dim firstDay = CultureInfo.CurrentCulture.DateTimeFormat.FirstDayOfWeek
                Dim current = normalized.DayOfWeek
                ' Moves back to the culture's first day of the week. With FirstDayOfWeek Sunday
                ' (0) and a Wednesday anchor (3), (3 - 0 + 7) Mod 7 = 3, so the start is 3 days
                ' earlier. With a Monday start (1) and a Sunday anchor (0), (0 - 1 + 7) Mod 7 = 6.
                start = normalized.AddDays(-((CInt(current) - CInt(firstDay) + 7) Mod 7))
            Case VelratoWorkspacePeriodMode.Month
                start = New Date(parts.YearNumber, parts.MonthNumber, 1)
            Case Else
                start = New Date(parts.YearNumber, 1, 1)
        End Select

        ' Clearing everything at the limit keeps memory bounded without tracking which entries are
        ' old. After a clear, the cache fills up again from scratch.
        If BoundaryCache.Count >= CacheLimit Then
            BoundaryCache.Clear()
        End If
        BoundaryCache(key) = start
        Return start
    End Function
End Class

''' <summary>
''' Holds an anchor date and a period mode. The anchor is stored without time, both from the
''' constructor and from later assignments.
''' </summary>
Public Class VelratoWorkspaceNavigationState
    Public Sub New(anchorDate As Date, periodMode As VelratoWorkspacePeriodMode)
        Me.AnchorDate = anchorDate.Date
        Me.PeriodMode = periodMode
    End Sub

    Private _anchorDate As Date
    Public Property AnchorDate() As Date
        Get
            Return _anchorDate
        End Get
        Set(value As Date)
            ' Dropping the time keeps equality tests in VelratoWorkspaceNavigationTransaction at
            ' day precision, so two anchors on the same day always compare equal.
            _anchorDate = value.Date
        End Set
    End Property

    Public Property PeriodMode() As VelratoWorkspacePeriodMode
End Class

''' <summary>
''' Coordinates a move from the current navigation state to a requested one. TryBegin records at
''' most one pending state; CompletePending applies it and CancelPending discards it. The current
''' state is one object that is changed in place.
''' </summary>
Public NotInheritable Class VelratoWorkspaceNavigationTransaction
    Private ReadOnly _sync As New Object()
    ''' <summary>
    ''' The reference never changes: Commit and CompletePending overwrite its fields. Anyone holding
    ''' the object returned by Current therefore sees each applied change.
    ''' </summary>
    Private ReadOnly _current As VelratoWorkspaceNavigationState
    Private _hasPending As Boolean
    Private _pending As VelratoWorkspaceNavigationState

    Public Sub New(current As VelratoWorkspaceNavigationState)
        ' With no starting state, navigation begins at today in Month mode.
        _current = If(current, New VelratoWorkspaceNavigationState(Date.Today, VelratoWorkspacePeriodMode.Month))
    End Sub

    Public Function Current() As VelratoWorkspaceNavigationState
        Return _current
    End Function

    ''' <summary>
    ''' Returns False and sets effective to the current state when state is Nothing. When a pending
    ''' state exists, effective becomes that pending state and the result reports whether it equals
    ''' the current state. Otherwise it returns False if state equals the current state, or records
    ''' state as pending and returns True.
    ''' </summary>
    Public Function TryBegin(state As VelratoWorkspaceNavigationState,
                             <Out> ByRef effective As VelratoWorkspaceNavigationState) As Boolean
        If state Is Nothing Then
            effective = _current
            Return False
        End If

        SyncLock _sync
            ' While a transition is pending, a new request is not recorded. The caller receives
            ' the pending state, so only one transition is in flight at a time.
            If _hasPending Then
                effective = _pending
                Return (_pending.AnchorDate = _current.AnchorDate AndAlso _pending.PeriodMode = _current.PeriodMode)
            End If

            effective = state
            ' Equality is checked on the day-precision anchor and the mode. Asking for the state
            ' already shown returns False and leaves nothing pending.
            If state.AnchorDate = _current.AnchorDate AndAlso state.PeriodMode = _current.PeriodMode Then
                Return False
            End If

            ' The caller's object itself is stored as the pending state, not a copy, so later
            ' changes to it by the caller are also seen here.
            _pending = state
            _hasPending = True
        End SyncLock
        Return True
    End Function

    ''' <summary>
    ''' Copies the given state's fields straight into the current state without taking the lock, and
    ''' leaves any pending state as it is. A Nothing state is ignored.
    ''' </summary>
    Public Sub Commit(state As VelratoWorkspaceNavigationState)
        If state Is Nothing Then
            Return
        End If
        _current.AnchorDate = state.AnchorDate
        _current.PeriodMode = state.PeriodMode
    End Sub

    ''' <summary>
    ''' Applies the pending state to the current object and clears the pending slot under the same
    ''' lock, so a TryBegin that runs at the same time sees either the old pair or the new one. With
    ''' nothing pending it does nothing.
    ''' </summary>
    Public Sub CompletePending()
        SyncLock _sync
            If Not _hasPending OrElse _pending Is Nothing Then
                Return
            End If
            _current.AnchorDate = _pending.AnchorDate
            _current.PeriodMode = _pending.PeriodMode
            _hasPending = False
            _pending = Nothing
        End SyncLock
    End Sub

    ''' <summary>
    ''' Drops any pending state and leaves the current state as it is. After this call, the next
    ''' TryBegin can record a new request.
    ''' </summary>
    Public Sub CancelPending()
        SyncLock _sync
            _hasPending = False
            _pending = Nothing
        End SyncLock
    End Sub
End Class

''' <summary>
''' Describes how a chart binds to its rows: member names, captions and label formats. The defaults
''' give a bar chart with plain {A} and {V} labels.
''' </summary>
Public Class VelratoWorkspaceChartBindingDefinition
    Public Property ArgumentMember() As String = String.Empty
    Public Property ValueMember() As String = String.Empty
    Public Property ChartKind() As VelratoWorkspaceModuleChartKind = VelratoWorkspaceModuleChartKind.Bar
    Public Property DrilldownKey() As String = String.Empty
    Public Property ArgumentCaption() As String = String.Empty
    Public Property ValueCaption() As String = String.Empty
    Public Property ArgumentFormatString() As String = "{A}"
    Public Property ValueFormatString() As String = "{V}"
    Public Property Availability() As VelratoWorkspaceMetricAvailability = VelratoWorkspaceMetricAvailability.Available

    ''' <summary>
    ''' A chart is shown only when its availability is Available and both member names are
    ''' non-blank. A binding left at its defaults, with empty members, is hidden.
    ''' </summary>
    Public ReadOnly Property IsVisible() As Boolean
        Get
            Return Availability = VelratoWorkspaceMetricAvailability.Available AndAlso
                   Not String.IsNullOrWhiteSpace(ArgumentMember) AndAlso
                   Not String.IsNullOrWhiteSpace(ValueMember)
        End Get
    End Property
End Class

Partial Public Class VelratoWorkspaceDashboardSnapshot
    ''' <summary>
    ''' New snapshots start in Sales mode. The loaders in VelratoSalesWorkspaceDataService create
    ''' snapshots without setting Mode.
    ''' </summary>
    Public Property Mode() As VelratoWorkspaceDashboardMode = VelratoWorkspaceDashboardMode.Sales
    Public Property EnableDetailedInvoiceAnalytics() As Boolean = True

    ''' <summary>
    ''' Checks four section messages. LoadAnalyticsAsync never stores the previous-period or margin
    ''' errors in a message, so a failure in either leaves this property False.
    ''' </summary>
    Public ReadOnly Property HasFailedSection() As Boolean
        Get
            Return Not String.IsNullOrWhiteSpace(MetricsErrorMessage) OrElse
                   Not String.IsNullOrWhiteSpace(TrendErrorMessage) OrElse
                   Not String.IsNullOrWhiteSpace(PrimaryAnalysisErrorMessage) OrElse
                   Not String.IsNullOrWhiteSpace(SecondaryAnalysisErrorMessage)
        End Get
    End Property

End Class

''' <summary>
''' Builds and runs the SQL behind the workspace dashboard. It chains filter fragments for dates,
''' document type, permissions, branch, search and drilldown, then maps the result tables into
''' metrics, trend bindings and grid columns. Every query text is put together from fixed fragments
''' and numbers formatted with the invariant culture, while user text reaches SQL only through
''' parameters.
''' </summary>
Public NotInheritable Class VelratoSalesWorkspaceDataService
    ''' <summary>
    ''' Together with InvoiceApprovedPredicate below, ISNULL makes the approved and waiting
    ''' predicates exact complements, so every invoice row matches exactly one of them.
    ''' </summary>
    Private Const InvoiceApprovedPredicate As String = "ISNULL(f.DocumentWait,0)<>1 AND ISNULL(f.FatoraType,0)<>2"
    Private Const InvoiceWaitingPredicate As String = "(ISNULL(f.DocumentWait,0)=1 OR ISNULL(f.FatoraType,0)=2)"
    ''' <summary>
    ''' Document type numbers passed by LoadAllowedSalesSheetsAsync. Only the numbers themselves
    ''' matter here.
    ''' </summary>
    Private Shared ReadOnly SalesDocumentTypes() As Integer = {1, 3, 5, 17}

    Private Sub New()
    End Sub

    Public Shared Function CanCurrentUserViewAmounts() As Boolean
        Return VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts()
    End Function

    ''' <summary>
    ''' Stock-document and manufacturing modes take the operational path for metrics, analytics and
    ''' movement pages, with line counts instead of amounts.
    ''' </summary>
    Private Shared Function IsOperationalMode(mode As VelratoWorkspaceDashboardMode) As Boolean
        Return mode = VelratoWorkspaceDashboardMode.StockDocuments OrElse
               mode = VelratoWorkspaceDashboardMode.Manufacturing
    End Function

    ''' <summary>
    ''' Only document types 1 to 4 get the outstanding-amount metric and a visible remaining-amount
    ''' column. Other types show the party count instead.
    ''' </summary>
    Private Shared Function SupportsOutstanding(context As SilaWorkspaceDashboardContext) As Boolean
        Return context IsNot Nothing AndAlso
               context.DocumentType >= 1 AndAlso
               context.DocumentType <= 4
    End Function

    ''' <summary>
    ''' A missing context, or a document type of zero or less, makes every loader return an empty
    ''' snapshot or page without running SQL.
    ''' </summary>
    Private Shared Function IsSupportedType(context As SilaWorkspaceDashboardContext) As Boolean
        Return context IsNot Nothing AndAlso
               context.DocumentType > 0
    End Function

    ''' <summary>
    ''' Returns one row of approved and waiting totals for the filtered invoices. When amounts are
    ''' hidden, each amount column becomes a typed NULL: the column names stay the same, ReadDecimal
    ''' turns the NULL into 0, and AddMetric marks the metric NoPermission.
    ''' </summary>
    Private Shared Function BuildInvoiceMetricsQuery(
        context As SilaWorkspaceDashboardContext,
        commonFilter As String) As String
        Dim approvedPredicate As String = InvoiceApprovedPredicate
        Dim waitingPredicate As String = InvoiceWaitingPredicate
        Dim approvedValueExpression As String = If(context.CanViewAmounts,
            "CAST(ISNULL(SUM(CASE WHEN " & approvedPredicate & " THEN ISNULL(f.FatoraAlsafy,0) ELSE 0 END),0) AS decimal(38,3))",
            "CAST(NULL AS decimal(38,3))")
        ' Divides the approved net sum by the approved count and returns 0 when the count is zero,
        ' so an empty period does not divide by zero. Approved nets of 100, 200 and 300 give 600 /
        ' 3 = 200.
        Dim approvedAverageExpression As String = If(context.CanViewAmounts,
            "CAST(CASE WHEN SUM(CASE WHEN " & approvedPredicate & " THEN 1 ELSE 0 END)=0 THEN 0 ELSE SUM(CASE WHEN " & approvedPredicate & " THEN ISNULL(f.FatoraAlsafy,0) ELSE 0 END)/SUM(CASE WHEN " & approvedPredicate & " THEN 1 ELSE 0 END) END AS decimal(38,3))",
            "CAST(NULL AS decimal(38,3))")
        Dim approvedOutstandingExpression As String = If(context.CanViewAmounts,
            "CAST(ISNULL(SUM(CASE WHEN " & approvedPredicate & " THEN ISNULL(f.FatoraAlbaqy,0) ELSE 0 END),0) AS decimal(38,3))",
            "CAST(NULL AS decimal(38,3))")
        Dim waitingValueExpression As String = If(context.CanViewAmounts,
            "CAST(ISNULL(SUM(CASE WHEN " & waitingPredicate & " THEN ISNULL(f.FatoraAlsafy,0) ELSE 0 END),0) AS decimal(38,3))",
            "CAST(NULL AS decimal(38,3))")

        ' PartyCount passes TreeID through NULLIF, so account 0 becomes NULL and COUNT DISTINCT
        ' ignores it. Only documents linked to a real account are counted, and each account once.
        Return "SELECT " &
               approvedValueExpression & " AS ApprovedValue, " &
               "SUM(CASE WHEN " & approvedPredicate & " THEN 1 ELSE 0 END) AS ApprovedCount, " &
               approvedAverageExpression & " AS ApprovedAverage, " &
               approvedOutstandingExpression & " AS ApprovedOutstanding, " &
               waitingValueExpression & " AS WaitingValue, " &
               "SUM(CASE WHEN " & waitingPredicate & " THEN 1 ELSE 0 END) AS WaitingCount, " &
               "COUNT(DISTINCT CASE WHEN " & approvedPredicate & " THEN NULLIF(f.TreeID,0) END) AS PartyCount " &
            "FROM TblFatora f JOIN TblSheet s ON s.SheetID=f.DocumentType WHERE" & commonFilter
    End Function

    ''' <summary>
    ''' Metric keys must stay the same: ApplyPeriodComparison looks up ApprovedValue and
    ''' ApprovedCount by key. Amount metrics are marked available only when context.CanViewAmounts
    ''' is set, while counts are always available.
    ''' </summary>
    Private Shared Sub AddInvoiceMetrics(
        snapshot As VelratoWorkspaceDashboardSnapshot,
        context As SilaWorkspaceDashboardContext,
        row As DataRow)
        AddMetric(snapshot, "ApprovedValue", "قيمة المستندات المعتمدة", ReadDecimal(row, "ApprovedValue"),
                  VelratoWorkspaceMetricKind.Amount, context.CanViewAmounts,
                  "Status", "Approved",
                  "SUM(TblFatora.FatoraAlsafy) WHERE DocumentWait<>1 AND FatoraType<>2",
                  "Invoice")
        AddMetric(snapshot, "ApprovedCount", "المستندات المعتمدة", ReadDecimal(row, "ApprovedCount"),
                  VelratoWorkspaceMetricKind.Count, True,
                  "Status", "Approved",
                  "COUNT(TblFatora.FatoraID) WHERE DocumentWait<>1 AND FatoraType<>2",
                  "Invoice")
        AddMetric(snapshot, "ApprovedAverage", "متوسط المستند المعتمد", ReadDecimal(row, "ApprovedAverage"),
                  VelratoWorkspaceMetricKind.Amount, context.CanViewAmounts,
                  "Status", "Approved",
                  "SUM(FatoraAlsafy)/COUNT(FatoraID) for approved documents",
                  "Invoice")
        ' The fourth card is either the outstanding total, for types 1 to 4, or the number of
        ' distinct parties, so the card count stays the same for both kinds of document.
        If SupportsOutstanding(context) Then
            AddMetric(snapshot, "ApprovedOutstanding", "المتبقي على المعتمد", ReadDecimal(row, "ApprovedOutstanding"),
                      VelratoWorkspaceMetricKind.Amount, context.CanViewAmounts,
                      "Status", "Approved",
                      "SUM(TblFatora.FatoraAlbaqy) for approved documents",
                      "Invoice")
        Else
            ' The caption names suppliers in Purchases mode and customers in every other mode. Its
            ' drilldown key and value are empty because one distinct count cannot be filtered back
            ' to a single status.
            AddMetric(snapshot, "PartyCount", If(context.Mode = VelratoWorkspaceDashboardMode.Purchases, "الموردون المتعامل معهم", "العملاء المتعامل معهم"),
                      ReadDecimal(row, "PartyCount"), VelratoWorkspaceMetricKind.Count, True,
                      "", "",
                      "COUNT(DISTINCT TblFatora.TreeID) for approved documents",
                      "DistinctAccount")
        End If

        AddMetric(snapshot, "WaitingValue", "قيمة المعلق / الحجز", ReadDecimal(row, "WaitingValue"),
                  VelratoWorkspaceMetricKind.Amount, context.CanViewAmounts,
                  "Status", "Waiting",
                  "SUM(TblFatora.FatoraAlsafy) WHERE DocumentWait=1 OR FatoraType=2",
                  "Invoice")
        AddMetric(snapshot, "WaitingCount", "المعلق / الحجز", ReadDecimal(row, "WaitingCount"),
                  VelratoWorkspaceMetricKind.Count, True,
                  "Status", "Waiting",
                  "COUNT(TblFatora.FatoraID) WHERE DocumentWait=1 OR FatoraType=2",
                  "Invoice")
    End Sub

    ''' <summary>
    ''' The Headers CTE holds the filtered documents. Lines joins on both FatoraID and DocumentType
    ''' and skips hidden rows; ItemName prefers the line's own name and falls back to the item
    ''' table. Line, item and store counts come from scalar subqueries wrapped in ISNULL, and the
    ''' approved and waiting sums over zero headers come back NULL, which ReadDecimal turns into 0.
    ''' </summary>
    Private Shared Function BuildOperationalMetricsQuery(commonFilter As String) As String
        Return ";WITH Headers AS (" &
               " SELECT f.FatoraID,f.DocumentType,f.DocumentDate,f.DocumentWait,f.FatoraType" &
               " FROM TblFatora f JOIN TblSheet s ON s.SheetID=f.DocumentType WHERE" & commonFilter & "), " &
               "Lines AS (SELECT h.FatoraID,h.DocumentType,h.ItemID,h.StoreID,ISNULL(NULLIF(h.ItemName,N''),i.ItemName) AS ItemName" &
               " FROM TblFatoraHaraka h JOIN Headers x ON x.FatoraID=h.FatoraID AND x.DocumentType=h.DocumentType" &
               " LEFT JOIN TblItem i ON i.ItemID=h.ItemID WHERE ISNULL(h.HideRow,0)<>1) " &
               "SELECT COUNT(1) AS DocumentCount," &
               " ISNULL((SELECT COUNT(1) FROM Lines),0) AS LineCount," &
               " ISNULL((SELECT COUNT(DISTINCT NULLIF(ItemID,0)) FROM Lines),0) AS ItemCount," &
               " ISNULL((SELECT COUNT(DISTINCT NULLIF(StoreID,0)) FROM Lines),0) AS StoreCount," &
               " SUM(CASE WHEN ISNULL(DocumentWait,0)<>1 AND ISNULL(FatoraType,0)<>2 THEN 1 ELSE 0 END) AS ApprovedCount," &
               " SUM(CASE WHEN ISNULL(DocumentWait,0)=1 OR ISNULL(FatoraType,0)=2 THEN 1 ELSE 0 END) AS WaitingCount" &
               " FROM Headers"
    End Function

    ''' <summary>
    ''' Every operational metric is a count and is always available. Only the approved and waiting
    ''' cards carry a Status drilldown.
    ''' </summary>
    Private Shared Sub AddOperationalMetrics(snapshot As VelratoWorkspaceDashboardSnapshot, row As DataRow)
        AddMetric(snapshot, "DocumentCount", "عدد المستندات", ReadDecimal(row, "DocumentCount"), VelratoWorkspaceMetricKind.Count, True,
                  sourceExpression:="COUNT(TblFatora.FatoraID)", grain:="StockDocument")
        AddMetric(snapshot, "LineCount", "بنود الحركة", ReadDecimal(row, "LineCount"), VelratoWorkspaceMetricKind.Count, True,
                  sourceExpression:="COUNT(TblFatoraHaraka rows where HideRow<>1)", grain:="StockDocumentLine")
        AddMetric(snapshot, "ItemCount", "الأصناف المتحركة", ReadDecimal(row, "ItemCount"), VelratoWorkspaceMetricKind.Count, True,
                  sourceExpression:="COUNT(DISTINCT TblFatoraHaraka.ItemID)", grain:="Item")
        AddMetric(snapshot, "StoreCount", "المخازن المتأثرة", ReadDecimal(row, "StoreCount"), VelratoWorkspaceMetricKind.Count, True,
                  sourceExpression:="COUNT(DISTINCT TblFatoraHaraka.StoreID)", grain:="Store")
        AddMetric(snapshot, "ApprovedCount", "المعتمد", ReadDecimal(row, "ApprovedCount"), VelratoWorkspaceMetricKind.Count, True,
                  "Status", "Approved",
                  "COUNT(TblFatora.FatoraID) WHERE DocumentWait<>1 AND FatoraType<>2", "StockDocument")
        AddMetric(snapshot, "WaitingCount", "المعلق / الحجز", ReadDecimal(row, "WaitingCount"), VelratoWorkspaceMetricKind.Count, True,
                  "Status", "Waiting",
                  "COUNT(TblFatora.FatoraID) WHERE DocumentWait=1 OR FatoraType=2", "StockDocument")
    End Sub

    ''' <summary>
    ''' Returns an empty string for unsupported contexts and for Manufacturing. ReadWorkspaceMetrics
    ''' checks the same conditions, so a caller that pairs the two never reads a row for a query
    ''' that was not built.
    ''' </summary>
    Friend Shared Function BuildWorkspaceMetricsQuery(context As SilaWorkspaceDashboardContext) As String
        If Not IsSupportedType(context) OrElse context.Mode = VelratoWorkspaceDashboardMode.Manufacturing Then
            Return String.Empty
        End If

        Dim commonFilter As String = BuildCommonFilter(
            context, "f", "s", "@WorkspaceFromDate", "@WorkspaceToDateExclusive")
        If IsOperationalMode(context.Mode) Then
            Return BuildOperationalMetricsQuery(commonFilter)
        End If

        Return BuildInvoiceMetricsQuery(context, commonFilter)
    End Function

    ''' <summary>
    ''' Mirrors BuildWorkspaceMetricsQuery. The row must come from the query that method built for
    ''' the same context, because the metric readers look for its column names.
    ''' </summary>
    Friend Shared Function ReadWorkspaceMetrics(
        context As SilaWorkspaceDashboardContext,
        row As DataRow) As List(Of VelratoWorkspaceMetric)
        Dim snapshot As New VelratoWorkspaceDashboardSnapshot()
        If Not IsSupportedType(context) OrElse context.Mode = VelratoWorkspaceDashboardMode.Manufacturing Then
            Return snapshot.Metrics
        End If

        If IsOperationalMode(context.Mode) Then
            AddOperationalMetrics(snapshot, row)
        Else
            AddInvoiceMetrics(snapshot, context, row)
        End If
        Return snapshot.Metrics
    End Function

    ''' <summary>
    ''' Returns the same parameter set the dashboard's own queries use, so an outside query built
    ''' with BuildWorkspaceMetricsQuery finds every parameter it names.
    ''' </summary>
    Friend Shared Function WorkspaceMetricParameters(context As SilaWorkspaceDashboardContext) As IEnumerable(Of SqlParameter)
        Return QueryParameters(context)
    End Function

    ''' <summary>
    ''' Starts with a space and no AND, because callers append it straight after "WHERE". Deleted
    ''' documents and deleted books are excluded, and the per-user access filter is placed between
    ''' the date filter and the document type condition.
    ''' </summary>
    Friend Shared Function BuildScopedDocumentFilter(
        invoiceAlias As String,
        sheetAlias As String,
        dateFilter As String,
        documentTypeCondition As String) As String
        Return " ISNULL(" & invoiceAlias & ".Del,0)<>1" & dateFilter &
               BuildInvoiceAccessFilter(invoiceAlias) &
               " AND ISNULL(" & sheetAlias & ".Del,0)<>1 AND " & documentTypeCondition
    End Function

    ''' <summary>
    ''' Book, PaymentMethod, SecondaryAccount and PrimaryAccount hand off to their own builders. The
    ''' rest share one SELECT shape with TrendArgument, MetricValue, DocumentCount, DrilldownValue
    ''' and SortOrder, whose DrilldownValue is what BuildDrilldownFilter later parses.
    ''' </summary>
    Private Shared Function BuildInvoiceTrendQuery(
        context As SilaWorkspaceDashboardContext, commonFilter As String,
        approvedPredicate As String, trendValue As String) As String
        If context.InvoiceAnalysisDimension = VelratoWorkspaceInvoiceAnalysisDimension.Book Then
            Return BuildInvoiceBookTrendQuery(context, commonFilter, approvedPredicate, trendValue)
        End If

        If context.InvoiceAnalysisDimension = VelratoWorkspaceInvoiceAnalysisDimension.PaymentMethod OrElse
           context.InvoiceAnalysisDimension = VelratoWorkspaceInvoiceAnalysisDimension.SecondaryAccount Then
            Return BuildInvoicePaymentTrendQuery(context, commonFilter, approvedPredicate)
        End If

        If context.InvoiceAnalysisDimension = VelratoWorkspaceInvoiceAnalysisDimension.PrimaryAccount Then
            Return BuildInvoiceAccountTrendQuery(context, commonFilter, approvedPredicate, trendValue)
        End If

        Dim argumentExpression As String
        Dim argumentCaptionExpression As String
        Dim groupExpression As String
        Dim orderExpression As String
        Dim predicate = approvedPredicate

        Select Case context.InvoiceAnalysisDimension
            ' A SaveTime that TRY_CONVERT cannot read becomes midnight, so such documents land in
            ' hour 0 instead of being dropped.
            Case VelratoWorkspaceInvoiceAnalysisDimension.Hourly
                Dim hourExpression =
                    "DATEPART(HOUR,ISNULL(TRY_CONVERT(time(0),f.SaveTime)," &
                    "CONVERT(time(0),'00:00:00')))"
                ' Zero-pads the hour into a label: hour 9 gives '0' + '9', its right two
                ' characters '09', and then '09:00'. The drilldown value stays the plain hour
                ' number, which InvoiceHour parses as an integer.
                argumentExpression = "RIGHT(N'0'+CONVERT(nvarchar(2)," & hourExpression & "),2)+N':00'"
                argumentCaptionExpression = "CONVERT(nvarchar(2)," & hourExpression & ")"
                groupExpression = hourExpression
                orderExpression = hourExpression
            Case VelratoWorkspaceInvoiceAnalysisDimension.Weekday
                ' Days since a fixed reference date, taken modulo 7. The +7 and second %7 keep the
                ' result between 0 and 6 even when DATEDIFF is negative: -1 % 7 = -1, -1 + 7 = 6,
                ' 6 % 7 = 6. The InvoiceWeekday drilldown filter uses the same expression, so its
                ' numbers match these groups.
                Dim weekdayExpression =
                    "(((DATEDIFF(day,'19000101',CAST(f.DocumentDate AS date))%7)+7)%7)"
                argumentExpression =
                    "CASE " & weekdayExpression & " " &
                    "WHEN 0 THEN N'الاثنين' WHEN 1 THEN N'الثلاثاء' " &
                    "WHEN 2 THEN N'الأربعاء' WHEN 3 THEN N'الخميس' " &
                    "WHEN 4 THEN N'الجمعة' WHEN 5 THEN N'السبت' ELSE N'الأحد' END"
                argumentCaptionExpression = "CONVERT(nvarchar(2)," & weekdayExpression & ")"
                groupExpression = weekdayExpression
                orderExpression = weekdayExpression
            ' The approved predicate is cleared below so that waiting documents also appear.
            ' Grouping by both CASE expressions yields two rows at most, and the English caption
            ' becomes the Approved or Waiting value that the Status drilldown understands.
            Case VelratoWorkspaceInvoiceAnalysisDimension.Status
                argumentExpression =
                    "CASE WHEN " & approvedPredicate & " THEN N'معتمد' ELSE N'معلق / حجز' END"
                argumentCaptionExpression =
                    "CASE WHEN " & approvedPredicate & " THEN N'Approved' ELSE N'Waiting' END"
                groupExpression = argumentExpression & "," & argumentCaptionExpression
                ' MIN over a grouped CASE gives 1 for the approved group and 2 for the waiting
                ' group, which puts approved first.
                orderExpression =
                    "MIN(CASE WHEN " & approvedPredicate & " THEN 1 ELSE 2 END)"
                predicate = String.Empty
            ' Daily is the default. Style 23 formats the date as yyyy-mm-dd, which the
            ' DocumentDate drilldown later reads back with Date.TryParse and the invariant
            ' culture.
            Case Else
                argumentExpression = "CONVERT(nvarchar(10),CAST(f.DocumentDate AS date),23)"
                argumentCaptionExpression = argumentExpression
                groupExpression = "CAST(f.DocumentDate AS date)"
                orderExpression = groupExpression
        End Select

        ' MetricValue is wrapped in ISNULL and cast to decimal(38,3), so the chart always gets a
        ' numeric column. The approved predicate is added only when it is not blank, which leaves
        ' Status mode unfiltered.
        Return "SELECT " & argumentExpression & " AS TrendArgument, " &
               "CAST(ISNULL(" & trendValue & ",0) AS decimal(38,3)) AS MetricValue, " &
               "COUNT(1) AS DocumentCount, " &
               argumentCaptionExpression & " AS DrilldownValue, " &
               orderExpression & " AS SortOrder FROM TblFatora f JOIN TblSheet s ON s.SheetID=f.DocumentType WHERE" &
               commonFilter &
               If(String.IsNullOrWhiteSpace(predicate), String.Empty, " AND " & predicate) &
               " GROUP BY " & groupExpression &
               " ORDER BY " & orderExpression
    End Function

    ''' <summary>
    ''' Groups by book. DrilldownValue is the SheetID, which the SheetID drilldown turns into a
    ''' DocumentType filter, and books with a blank name get the Arabic placeholder label.
    ''' </summary>
    Private Shared Function BuildInvoiceBookTrendQuery(
        context As SilaWorkspaceDashboardContext, commonFilter As String,
        approvedPredicate As String, trendValue As String) As String
        Return "SELECT ISNULL(NULLIF(s.SheetName,N''),N'غير محدد') AS TrendArgument, " &
               "CAST(ISNULL(" & trendValue & ",0) AS decimal(38,3)) AS MetricValue, " &
               "COUNT(1) AS DocumentCount," &
               "CONVERT(nvarchar(30),s.SheetID) AS DrilldownValue, " &
               "s.SheetID AS SortOrder FROM TblFatora f JOIN TblSheet s ON s.SheetID=f.DocumentType WHERE" & commonFilter &
               " AND " & approvedPredicate &
               " GROUP BY s.SheetID,s.SheetName ORDER BY s.SheetID"
    End Function

    ''' <summary>
    ''' Gives the trend's X-axis caption for each dimension. With no context it falls back to the
    ''' document-date caption.
    ''' </summary>
    Private Shared Function InvoiceTrendArgumentCaption(context As SilaWorkspaceDashboardContext) As String
        If context Is Nothing Then
            Return "تاريخ المستند"
        End If

        Select Case context.InvoiceAnalysisDimension
            Case VelratoWorkspaceInvoiceAnalysisDimension.Hourly
                Return "ساعة إصدار المستند"
            Case VelratoWorkspaceInvoiceAnalysisDimension.Weekday
                Return "يوم الأسبوع"
            Case VelratoWorkspaceInvoiceAnalysisDimension.Book
                Return "دفتر المستند"
            Case VelratoWorkspaceInvoiceAnalysisDimension.Status
                Return "حالة المستند"
            Case VelratoWorkspaceInvoiceAnalysisDimension.PaymentMethod,
                 VelratoWorkspaceInvoiceAnalysisDimension.SecondaryAccount
                Return "وسيلة الدفع"
            Case VelratoWorkspaceInvoiceAnalysisDimension.PrimaryAccount
                Return If(context.Mode = VelratoWorkspaceDashboardMode.Purchases, "المورد", "العميل")
            Case Else
                Return "تاريخ المستند"
        End Select
    End Function

    ''' <summary>
    ''' Time-based dimensions, Daily and Hourly, draw as an area chart; every category dimension
    ''' draws as a bar chart.
    ''' </summary>
    Private Shared Function InvoiceTrendChartKind(
        dimension As VelratoWorkspaceInvoiceAnalysisDimension) As VelratoWorkspaceModuleChartKind
        Select Case dimension
            Case VelratoWorkspaceInvoiceAnalysisDimension.Daily,
                 VelratoWorkspaceInvoiceAnalysisDimension.Hourly
                Return VelratoWorkspaceModuleChartKind.Area
            Case Else
                Return VelratoWorkspaceModuleChartKind.Bar
        End Select
    End Function

    ''' <summary>
    ''' Without permission to view amounts, the trend counts documents, so the caption names a count
    ''' instead of a value.
    ''' </summary>
    Private Shared Function InvoiceTrendValueCaption(context As SilaWorkspaceDashboardContext) As String
        If context Is Nothing OrElse Not context.CanViewAmounts Then
            Return "عدد المستندات"
        End If

        Select Case context.Mode
            Case VelratoWorkspaceDashboardMode.Sales
                Return "قيمة المبيعات"
            Case VelratoWorkspaceDashboardMode.Purchases
                Return "قيمة المشتريات"
            Case Else
                Return "قيمة المستندات"
        End Select
    End Function

    ''' <summary>
    ''' Cash and card payments are stacked with UNION ALL, so a document paid both ways adds one row
    ''' to each account. DocumentCount here counts payment rows, not documents. When amounts are
    ''' hidden, MetricValue is that row count.
    ''' </summary>
    Private Shared Function BuildInvoicePaymentTrendQuery(
        context As SilaWorkspaceDashboardContext, commonFilter As String,
        approvedPredicate As String) As String
        Dim valueExpression As String = If(context.CanViewAmounts,
            "CAST(ISNULL(SUM(PaidValue),0) AS decimal(38,3))",
            "CAST(COUNT(1) AS decimal(38,3))")
        ' A row is kept only when both its account and its paid amount are non-zero, so unpaid
        ' documents never appear. An account without a name falls back to its payment method
        ' label.
        Return ";WITH PaymentRows AS (" &
               " SELECT f.TreeID_Khazena AS AccountID,N'خزينة' AS PaymentMethodType," &
               " CAST(ISNULL(f.FatoraAlmadfo,0) AS decimal(38,3)) AS PaidValue" &
               " FROM TblFatora f JOIN TblSheet s ON s.SheetID=f.DocumentType WHERE" & commonFilter &
               " AND " & approvedPredicate &
               " AND ISNULL(f.TreeID_Khazena,0)<>0 AND ISNULL(f.FatoraAlmadfo,0)<>0" &
               " UNION ALL SELECT f.TreeID_Card AS AccountID,N'بطاقة / مصرف' AS PaymentMethodType," &
               " CAST(ISNULL(f.FatoraAlmadfoCard,0) AS decimal(38,3)) AS PaidValue" &
               " FROM TblFatora f JOIN TblSheet s ON s.SheetID=f.DocumentType WHERE" & commonFilter &
               " AND " & approvedPredicate &
               " AND ISNULL(f.TreeID_Card,0)<>0 AND ISNULL(f.FatoraAlmadfoCard,0)<>0)" &
               " SELECT ISNULL(NULLIF(t.TreeName,N''),p.PaymentMethodType) AS TrendArgument, " &
               valueExpression & " AS MetricValue, COUNT(1) AS DocumentCount," &
               "CONVERT(nvarchar(30),p.AccountID) AS DrilldownValue, " &
               "MIN(p.AccountID) AS SortOrder" &
               " FROM PaymentRows p LEFT JOIN TblTree t ON t.TreeID=p.AccountID" &
               " GROUP BY p.AccountID,t.TreeName,p.PaymentMethodType" &
               " ORDER BY MetricValue DESC,TrendArgument"
    End Function

    ''' <summary>
    ''' Groups approved documents by party account and sorts by value, largest first, then by name.
    ''' Documents with no linked account group under TreeID zero and get the Arabic no-account
    ''' label.
    ''' </summary>
    Private Shared Function BuildInvoiceAccountTrendQuery(
        context As SilaWorkspaceDashboardContext, commonFilter As String,
        approvedPredicate As String, trendValue As String) As String
        Return "SELECT ISNULL(NULLIF(t.TreeName,N''),N'بدون حساب') AS TrendArgument, " &
               "CAST(ISNULL(" & trendValue & ",0) AS decimal(38,3)) AS MetricValue, " &
               "COUNT(1) AS DocumentCount," &
               "CONVERT(nvarchar(30),f.TreeID) AS DrilldownValue, " &
               "MIN(f.TreeID) AS SortOrder FROM TblFatora f JOIN TblSheet s ON s.SheetID=f.DocumentType" &
               " LEFT JOIN TblTree t ON t.TreeID=f.TreeID WHERE" & commonFilter &
               " AND " & approvedPredicate &
               " GROUP BY f.TreeID,t.TreeName ORDER BY MetricValue DESC,TrendArgument"
    End Function

    ''' <summary>
    ''' Returns the top 10 payment accounts. When amounts are hidden, the TotalValue column is left
    ''' out, so the sort switches to DocumentCount; sorting on the missing column would fail.
    ''' </summary>
    Private Shared Function BuildPaymentMethodsQuery(
        context As SilaWorkspaceDashboardContext, commonFilter As String,
        approvedPredicate As String) As String
        Dim valueExpression As String =
            If(context.CanViewAmounts, ",CAST(ISNULL(SUM(p.PaidValue),0) AS decimal(38,3)) AS TotalValue",
               String.Empty)
        Dim orderExpression As String =
            If(context.CanViewAmounts, "TotalValue", "DocumentCount")
        Return ";WITH PaymentRows AS (" &
            " SELECT f.FatoraID,f.TreeID_Khazena AS AccountID,N'خزينة' AS PaymentMethodType," &
            " CAST(ISNULL(f.FatoraAlmadfo,0) AS decimal(38,3)) AS PaidValue" &
            " FROM TblFatora f JOIN TblSheet s ON s.SheetID=f.DocumentType WHERE" & commonFilter &
            " AND " & approvedPredicate &
            " AND ISNULL(f.TreeID_Khazena,0)<>0 AND ISNULL(f.FatoraAlmadfo,0)<>0" &
            " UNION ALL SELECT f.FatoraID,f.TreeID_Card AS AccountID,N'بطاقة / مصرف' AS PaymentMethodType," &
            " CAST(ISNULL(f.FatoraAlmadfoCard,0) AS decimal(38,3)) AS PaidValue" &
            " FROM TblFatora f JOIN TblSheet s ON s.SheetID=f.DocumentType WHERE" & commonFilter &
            " AND " & approvedPredicate &
            " AND ISNULL(f.TreeID_Card,0)<>0 AND ISNULL(f.FatoraAlmadfoCard,0)<>0)" &
            " SELECT TOP(10) p.AccountID, ISNULL(NULLIF(t.TreeName,N''),p.PaymentMethodType) AS AccountName," &
            " p.PaymentMethodType,COUNT(1) AS DocumentCount" & valueExpression & "," &
            "N'PaymentAccountID' AS DrilldownKey," &
            "CONVERT(nvarchar(30),p.AccountID) AS DrilldownValue" &
            " FROM PaymentRows p LEFT JOIN TblTree t ON t.TreeID=p.AccountID" &
            " GROUP BY p.AccountID,t.TreeName,p.PaymentMethodType" &
            " ORDER BY " & orderExpression & " DESC,AccountName"
    End Function

    ''' <summary>
    ''' Each key here must match a branch in BuildDrilldownFilter and QueryParameters. An unmatched
    ''' key adds no filter when the user drills down.
    ''' </summary>
    Private Shared Function InvoiceTrendDrilldownKey(
        dimension As VelratoWorkspaceInvoiceAnalysisDimension) As String
        Select Case dimension
            Case VelratoWorkspaceInvoiceAnalysisDimension.Hourly
                Return "InvoiceHour"
            Case VelratoWorkspaceInvoiceAnalysisDimension.Weekday
                Return "InvoiceWeekday"
            Case VelratoWorkspaceInvoiceAnalysisDimension.Book
                Return "SheetID"
            Case VelratoWorkspaceInvoiceAnalysisDimension.Status
                Return "Status"
            Case VelratoWorkspaceInvoiceAnalysisDimension.PaymentMethod,
                 VelratoWorkspaceInvoiceAnalysisDimension.SecondaryAccount
                Return "PaymentAccountID"
            Case VelratoWorkspaceInvoiceAnalysisDimension.PrimaryAccount
                Return "PartyAccountID"
            Case Else
                Return "DocumentDate"
        End Select
    End Function

    ''' <summary>
    ''' PrimaryAccount leaves out the value-or-count word and titles the chart as the top accounts
    ''' for the mode.
    ''' </summary>
    Private Shared Function InvoiceTrendTitle(context As SilaWorkspaceDashboardContext) As String
        Dim modeText = If(context.Mode = VelratoWorkspaceDashboardMode.Purchases,
                          "المشتريات", "المبيعات")
        Dim valueText = If(context.CanViewAmounts, "قيمة ", "عدد ")
        Select Case context.InvoiceAnalysisDimension
            Case VelratoWorkspaceInvoiceAnalysisDimension.Hourly
                Return "اتجاه " & valueText & modeText & " حسب الساعة"
            Case VelratoWorkspaceInvoiceAnalysisDimension.Weekday
                Return "اتجاه " & valueText & modeText & " حسب أيام الأسبوع"
            Case VelratoWorkspaceInvoiceAnalysisDimension.Book
                Return "توزيع " & valueText & modeText & " حسب الدفتر"
            Case VelratoWorkspaceInvoiceAnalysisDimension.Status
                Return "توزيع " & valueText & modeText & " حسب الحالة"
            Case VelratoWorkspaceInvoiceAnalysisDimension.PaymentMethod,
                 VelratoWorkspaceInvoiceAnalysisDimension.SecondaryAccount
                Return "توزيع " & valueText & modeText & " حسب وسيلة الدفع"
            Case VelratoWorkspaceInvoiceAnalysisDimension.PrimaryAccount
                Return "أعلى حسابات " & modeText
            Case Else
                Return "اتجاه " & valueText & modeText & " يوميًا"
        End Select
    End Function

    ''' <summary>
    ''' Date bounds are half-open, from the start value up to but not including the end value, and
    ''' the document type is taken from the context. Callers pass other aliases and parameter names
    ''' to build the same filter for the previous period.
    ''' </summary>
    Private Shared Function BuildCommonFilter(
        context As SilaWorkspaceDashboardContext,
        invoiceAlias As String,
        sheetAlias As String,
        Optional fromParameter As String = "@WorkspaceFromDate",
        Optional toParameter As String = "@WorkspaceToDateExclusive") As String
        Return BuildScopedDocumentFilter(
            invoiceAlias,
            sheetAlias,
            BuildDateFilter(invoiceAlias & ".DocumentDate", fromParameter, toParameter),
            sheetAlias & ".DocumentType=" &
            context.DocumentType.ToString(CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' Blank or whitespace-only search text adds no clause. The clause refers to aliases f, s and
    ''' t, so the query must join TblTree as t, as both movement queries do.
    ''' </summary>
    Private Shared Function BuildMovementSearchFilter(searchText As String) As String
        If String.IsNullOrWhiteSpace(searchText) Then
            Return String.Empty
        End If

        ' The search text reaches SQL only through @WorkspaceSearch, which QueryParameters always
        ' supplies, trimmed. Wildcards on both sides make this a contains-match on document
        ' number, book name or account name.
        Return " AND (ISNULL(f.DocumentNo,N'') LIKE N'%' + @WorkspaceSearch + N'%' " &
               "OR ISNULL(s.SheetName,N'') LIKE N'%' + @WorkspaceSearch + N'%' " &
               "OR ISNULL(t.TreeName,N'') LIKE N'%' + @WorkspaceSearch + N'%')"
    End Function

    ''' <summary>
    ''' Turns the drilldown key and value into one extra filter. A number or date is used only when
    ''' it parses, and QueryParameters adds the matching parameter under the same test, so a filter
    ''' never names a parameter that is missing.
    ''' </summary>
    Private Shared Function BuildDrilldownFilter(
        context As SilaWorkspaceDashboardContext,
        invoiceAlias As String) As String
        If context Is Nothing OrElse String.IsNullOrWhiteSpace(context.DrilldownKey) Then
            Return String.Empty
        End If

        ' The Status values are turned into literal predicates, with no parameter. Any other
        ' Status value falls through the remaining checks and ends with no filter.
        If String.Equals(context.DrilldownKey, "Status", StringComparison.OrdinalIgnoreCase) Then
            If String.Equals(context.DrilldownValue, "Approved", StringComparison.OrdinalIgnoreCase) Then
                Return " AND ISNULL(" & invoiceAlias & ".DocumentWait,0)<>1 " &
                       "AND ISNULL(" & invoiceAlias & ".FatoraType,0)<>2"
            End If
            If String.Equals(context.DrilldownValue, "Waiting", StringComparison.OrdinalIgnoreCase) Then
                Return " AND (ISNULL(" & invoiceAlias & ".DocumentWait,0)=1 OR " &
                       "ISNULL(" & invoiceAlias & ".FatoraType,0)=2)"
            End If
        End If

        ' dateValue is used only to test that the value parses. The one-day bounds come from the
        ' @WorkspaceDrilldownFrom and @WorkspaceDrilldownTo parameters that QueryParameters builds
        ' from the same parse.
        Dim dateValue As Date
        Dim drilldownNumber As Integer
        Dim drilldownId As Long
        If String.Equals(context.DrilldownKey, "DocumentDate", StringComparison.OrdinalIgnoreCase) AndAlso
           Date.TryParse(context.DrilldownValue, CultureInfo.InvariantCulture,
                         DateTimeStyles.None, dateValue) Then
            Return BuildDateFilter(
                invoiceAlias & ".DocumentDate",
                "@WorkspaceDrilldownFrom",
                "@WorkspaceDrilldownTo")
        End If

        ' Uses the same midnight fallback as the hourly trend, so a document counted in hour 0 is
        ' found again when drilling into that bar.
        If String.Equals(context.DrilldownKey, "InvoiceHour", StringComparison.OrdinalIgnoreCase) AndAlso
           Integer.TryParse(context.DrilldownValue, NumberStyles.Integer,
                            CultureInfo.InvariantCulture, drilldownNumber) Then
            Return " AND DATEPART(HOUR,ISNULL(TRY_CONVERT(time(0)," & invoiceAlias &
                   ".SaveTime),CONVERT(time(0),'00:00:00')))=@WorkspaceDrilldownNumber"
        End If

        If String.Equals(context.DrilldownKey, "InvoiceWeekday", StringComparison.OrdinalIgnoreCase) AndAlso
           Integer.TryParse(context.DrilldownValue, NumberStyles.Integer,
                            CultureInfo.InvariantCulture, drilldownNumber) Then
            Return " AND (((DATEDIFF(day,'19000101',CAST(" & invoiceAlias &
                   ".DocumentDate AS date))%7)+7)%7)=@WorkspaceDrilldownNumber"
        End If

        ' The book drilldown filters on TblFatora.DocumentType, which holds the SheetID, as in the
        ' book trend's join.
        If String.Equals(context.DrilldownKey, "SheetID", StringComparison.OrdinalIgnoreCase) AndAlso
           Long.TryParse(context.DrilldownValue, NumberStyles.Integer,
                         CultureInfo.InvariantCulture, drilldownId) Then
            Return " AND " & invoiceAlias & ".DocumentType=@WorkspaceDrilldownID"
        End If

        If String.Equals(context.DrilldownKey, "PartyAccountID", StringComparison.OrdinalIgnoreCase) AndAlso
           Long.TryParse(context.DrilldownValue, NumberStyles.Integer,
                         CultureInfo.InvariantCulture, drilldownId) Then
            Return " AND " & invoiceAlias & ".TreeID=@WorkspaceDrilldownID"
        End If

        If String.Equals(context.DrilldownKey, "PaymentAccountID", StringComparison.OrdinalIgnoreCase) AndAlso
           Long.TryParse(context.DrilldownValue, NumberStyles.Integer,
                         CultureInfo.InvariantCulture, drilldownId) Then
            ' Matches either the cash account or the card account, since the payment trend lists
            ' both kinds of account together.
            Return " AND (" & invoiceAlias & ".TreeID_Khazena=@WorkspaceDrilldownID OR " &
                   invoiceAlias & ".TreeID_Card=@WorkspaceDrilldownID)"
        End If

        Return String.Empty
    End Function

    ''' <summary>
    ''' Column keys must match the aliases in the movement SQL. RecordID, SheetID and
    ''' BaseDocumentType take negative positions and False in the slot the other columns fill with
    ''' True. Operational modes get LineCount; invoice modes get Amount and SecondaryAmount, marked
    ''' NoPermission when amounts are hidden.
    ''' </summary>
    Private Shared Function BuildMovementColumns(
        context As SilaWorkspaceDashboardContext,
        Optional showProject As Boolean = False) As List(Of SilaWorkspaceGridColumnDefinition)
        Dim operational = context IsNot Nothing AndAlso IsOperationalMode(context.Mode)
        Dim sourceAccountCaption As String = "الحساب المرتبط"
        ' Sales names the account column as the customer and Purchases as the supplier. Any other
        ' mode, or no context, keeps the generic linked-account caption.
        If context IsNot Nothing AndAlso context.Mode = VelratoWorkspaceDashboardMode.Sales Then
            sourceAccountCaption = "العميل"
        End If
        If context IsNot Nothing AndAlso context.Mode = VelratoWorkspaceDashboardMode.Purchases Then
            sourceAccountCaption = "المورد"
        End If
        Dim amountAvailability = If(context IsNot Nothing AndAlso context.CanViewAmounts,
                                    VelratoWorkspaceMetricAvailability.Available,
                                    VelratoWorkspaceMetricAvailability.NoPermission)
        Dim columns As New List(Of SilaWorkspaceGridColumnDefinition) From {
            SilaWorkspaceGridColumnDefinition.Define("RecordID", "المعرف", "TblFatora.FatoraID", -3, False,
                False, VelratoWorkspaceMetricAvailability.Available, "", "", False),
            SilaWorkspaceGridColumnDefinition.Define("SheetID", "معرف الدفتر", "TblFatora.DocumentType", -2, False,
                False, VelratoWorkspaceMetricAvailability.Available, "", "", False),
            SilaWorkspaceGridColumnDefinition.Define("BaseDocumentType", "نوع المستند", "TblSheet.DocumentType", -1, False,
                False, VelratoWorkspaceMetricAvailability.Available, "", "", False),
            SilaWorkspaceGridColumnDefinition.Define("DocumentNo", "الرقم", "TblFatora.DocumentNo", 0, True,
                False, VelratoWorkspaceMetricAvailability.Available, "", "", False),
            SilaWorkspaceGridColumnDefinition.Define("DocumentDate", "التاريخ", "TblFatora.DocumentDate", 1, True,
                False, VelratoWorkspaceMetricAvailability.Available, "dd/MM/yyyy", "", False),
            SilaWorkspaceGridColumnDefinition.Define("SheetName", "الدفتر", "TblSheet.SheetName", 2, True,
                False, VelratoWorkspaceMetricAvailability.Available, "", "", False),
            SilaWorkspaceGridColumnDefinition.Define("PrimaryAccountName", sourceAccountCaption, "TblTree.TreeName via TblFatora.TreeID", 3, True,
                False, VelratoWorkspaceMetricAvailability.Available, "", "", False),
            SilaWorkspaceGridColumnDefinition.Define("SecondaryAccountName", "الحساب المقابل", "Not applicable to invoice headers", 4, False,
                False, VelratoWorkspaceMetricAvailability.Available, "", "", False),
            SilaWorkspaceGridColumnDefinition.Define("DocumentStatus", "الحالة", "TblFatora.DocumentWait and TblFatora.FatoraType", 7, True,
                False, VelratoWorkspaceMetricAvailability.Available, "", "", False)
        }
        If operational Then
            columns.Add(SilaWorkspaceGridColumnDefinition.Define(
                "LineCount", "بنود الحركة",
                "COUNT(TblFatoraHaraka rows where HideRow<>1)",
                5, True, False, VelratoWorkspaceMetricAvailability.Available, "", "Count", False))
        Else
            columns.Add(SilaWorkspaceGridColumnDefinition.Define("Amount", "الصافي", "TblFatora.FatoraAlsafy", 5, True, True, amountAvailability, "N2", "SystemCurrency", False))
            ' The remaining-amount column follows SupportsOutstanding, as the metric cards do, so
            ' types outside 1 to 4 pass False in that slot.
            columns.Add(SilaWorkspaceGridColumnDefinition.Define("SecondaryAmount", "المتبقي", "TblFatora.FatoraAlbaqy", 6, SupportsOutstanding(context), True, amountAvailability, "N2", "SystemCurrency", False))
        End If
        ' Add the project column only when the movement query also selected ProjectName; both
        ' follow the same project-enabled flag.
        If showProject Then
            columns.Add(SilaWorkspaceGridColumnDefinition.Define("ProjectName", "المشروع", "TblProject.ProjectName via TblFatora.ProjectID", 8, True, False, VelratoWorkspaceMetricAvailability.Available, "", "", False))
        End If

        Return columns
    End Function

    ''' <summary>
    ''' Unit and Sensitive follow the kind: Amount gives SystemCurrency and sensitive, and any other
    ''' kind gives Count. The value is stored even when available is False, where it is 0 because
    ''' ReadDecimal turned the NULL into 0. Null source and grain strings become empty strings.
    ''' </summary>
    Private Shared Sub AddMetric(
        snapshot As VelratoWorkspaceDashboardSnapshot,
        key As String,
        caption As String,
        value As Decimal,
        kind As VelratoWorkspaceMetricKind,
        available As Boolean,
        Optional drilldownKey As String = "",
        Optional drilldownValue As String = "",
        Optional sourceExpression As String = "",
        Optional grain As String = "")
        snapshot.Metrics.Add(New VelratoWorkspaceMetric() With {
            .Key = key,
            .Caption = caption,
            .Value = value,
            .Kind = kind,
            .Scope = "CurrentPeriod",
            .Unit = If(kind = VelratoWorkspaceMetricKind.Amount, "SystemCurrency", "Count"),
            .Sensitive = (kind = VelratoWorkspaceMetricKind.Amount),
            .Availability = If(available, VelratoWorkspaceMetricAvailability.Available, VelratoWorkspaceMetricAvailability.NoPermission),
            .DrilldownKey = drilldownKey,
            .DrilldownValue = drilldownValue,
            .SourceExpression = If(sourceExpression, String.Empty),
            .Grain = If(grain, String.Empty)
        })
    End Sub

    ''' <summary>
    ''' Finds the metric by key, ignoring case, and records the previous value, the difference and
    ''' the percentage change. Missing or non-visible metrics are skipped, so hidden amounts never
    ''' get comparison figures.
    ''' </summary>
    Private Shared Sub ApplyPeriodComparison(
        snapshot As VelratoWorkspaceDashboardSnapshot,
        metricKey As String,
        previousValue As Decimal)
        If snapshot Is Nothing OrElse String.IsNullOrWhiteSpace(metricKey) Then
            Return
        End If

        Dim metric = snapshot.Metrics.FirstOrDefault(
            Function(candidate)
                Return candidate IsNot Nothing AndAlso
                       String.Equals(candidate.Key, metricKey, StringComparison.OrdinalIgnoreCase)
            End Function)
        If metric Is Nothing OrElse Not metric.IsVisible Then
            Return
        End If

        metric.HasComparison = True
        metric.PreviousValue = previousValue
        metric.ChangeValue = metric.Value - previousValue
        ' A zero previous value gives 0 percent, with no division by zero, even though the current
        ' value may not be zero.
        If previousValue = 0D Then
            metric.ChangePercent = 0D
        Else
            ' Dividing by the absolute previous value keeps the sign of the change. From 120 to
            ' 150 the change is 30, or 25 percent; from -40 to -10 the change is 30, or 75
            ' percent, still shown as a rise.
            metric.ChangePercent = metric.ChangeValue / Math.Abs(previousValue) * 100D
        End If
    End Sub

    ''' <summary>
    ''' Lets related queries elsewhere apply the same per-user document access rules as the
    ''' dashboard queries.
    ''' </summary>
    Friend Shared Function RelatedInvoiceAccessFilter(aliasName As String) As String
        Return BuildInvoiceAccessFilter(aliasName)
    End Function

    ''' <summary>
    ''' Builds a chain of " AND" clauses for the alias, or for bare columns when the alias is blank.
    ''' It limits the rows to the user's group books, to the user's own documents unless all six
    ''' listed resources have All scope, to the user's cost centre, and to the branch scope.
    ''' </summary>
    Private Shared Function BuildInvoiceAccessFilter(aliasName As String) As String
        Dim alias_ = (If(aliasName, String.Empty)).Trim()
        If alias_.Length > 0 Then alias_ &= "."
        Dim text As New Text.StringBuilder()
        Dim userId As Long = CLng(OBJ.ToDec(User))

        ' A user id of 0 skips the group-book restriction entirely.
        If userId <> 0 Then
            text.Append(" AND ").Append(alias_).Append("DocumentType IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo IN (")
            text.Append(VelratoWorkspaceAuthorizationService.RoleGroupNumbersSql(userId)).Append("))")
        End If

        If Not SilaPermissionEvaluator.AllResourcesHaveScope(
            SilaPermissionDataScope.All,
            New String() {"sales.invoice", "sales.return", "sales.order",
            "purchases.invoice", "purchases.return", "purchases.order"}) Then
            ' Where data scope is not All, only documents the user saved are kept, plus every
            ' document with FatoraType 2 whoever saved it.
            text.Append(" AND (").Append(alias_).Append("SaveUser=").Append(userId.ToString(CultureInfo.InvariantCulture))
            text.Append(" OR ISNULL(").Append(alias_).Append("FatoraType,0)=2)")
        End If

        ' Only a positive cost-centre id narrows the rows. Zero or less means no cost-centre
        ' filter.
        Dim costCentreId = SilaBranchSession.UserCostCentreFilter()
        If costCentreId > 0 Then
            text.Append(" AND ISNULL(").Append(alias_).Append("TreeCostID,0)=").Append(costCentreId.ToString(CultureInfo.InvariantCulture))
        End If

        ' The branch condition is always appended, and VelratoBranchScope decides its text. It is
        ' placed last so every earlier clause is already in place.
        text.Append(VelratoBranchScope.DocumentCondition(alias_ & "BranchID"))
        Return text.ToString()
    End Function

    ''' <summary>
    ''' Access rules for work orders. The saved-by restriction needs a non-zero user and no All
    ''' scope on both work-order resources; the cost-centre and branch rules match the invoice
    ''' filter, and there is an extra default-store rule.
    ''' </summary>
    Private Shared Function BuildWorkOrderAccessFilter(aliasName As String) As String
        Dim alias_ = (If(aliasName, String.Empty)).Trim()
        If alias_.Length > 0 Then alias_ &= "."
        Dim text As New Text.StringBuilder()
        Dim userId As Long = CLng(OBJ.ToDec(User))
        If userId <> 0 AndAlso
           Not SilaPermissionEvaluator.AllResourcesHaveScope(
               SilaPermissionDataScope.All,
               New String() {"workorders.order",
               "workorders.production"}) Then
            text.Append(" AND ISNULL(").Append(alias_).Append("SaveUser,0)=").Append(userId.ToString(CultureInfo.InvariantCulture))
        End If
        Dim costCentreId = SilaBranchSession.UserCostCentreFilter()
        If costCentreId > 0 Then
            text.Append(" AND ISNULL(").Append(alias_).Append("TreeCostID,0)=").Append(costCentreId.ToString(CultureInfo.InvariantCulture))
        End If
        ' Rows are limited to the user's default store only when the user has one and is not
        ' allowed to change stores. A missing ChangeStore column reads as 1, which means no store
        ' limit.
        Dim defaultStoreId = CLng(ReadUserSecurityValue("StoreID", 0D))
        If defaultStoreId > 0 AndAlso ReadUserSecurityValue("ChangeStore", 1D) = 0D Then
            text.Append(" AND ISNULL(").Append(alias_).Append("StoreID,0)=").Append(defaultStoreId.ToString(CultureInfo.InvariantCulture))
        End If
        text.Append(VelratoBranchScope.DocumentCondition(alias_ & "BranchID"))
        Return text.ToString()
    End Function

    ''' <summary>
    ''' An empty user id means no book restriction. Otherwise the expression must fall in the books
    ''' granted to the user's role groups.
    ''' </summary>
    Private Shared Function BuildSheetPermissionFilter(sheetExpression As String) As String
        If OBJ.ToDec(User) = 0 Then Return String.Empty
        Dim userId As Long = CLng(OBJ.ToDec(User))
        Return " AND " & sheetExpression &
               " IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo IN (" &
               VelratoWorkspaceAuthorizationService.RoleGroupNumbersSql(userId) & "))"
    End Function

    ''' <summary>
    ''' Half-open range: an end bound of the day after the last day includes every time on that last
    ''' day.
    ''' </summary>
    Private Shared Function BuildDateFilter(columnExpression As String,
                                            fromParameter As String,
                                            toParameter As String) As String
        Return " AND " & columnExpression & ">=" & fromParameter &
               " AND " & columnExpression & "<" & toParameter
    End Function

    ''' <summary>
    ''' fromDate and toDate come only from the context, and the previous window is built to be the
    ''' same length. The search and drilldown parameters are added here so that every filter
    ''' fragment finds the names it uses.
    ''' </summary>
    Private Shared Function QueryParameters(context As SilaWorkspaceDashboardContext) As IEnumerable(Of SqlParameter)
        ' Period dates are inclusive in the UI and exclusive in the query, so the
        ' end bound is moved to the start of the day after ToDate.
        Dim fromDate As Date = context.FromDate.Date
        Dim toExclusive As Date = context.ToDate.Date.AddDays(1)
        ' If ToDate is before FromDate, the range is forced to one day starting at FromDate, so
        ' the span is never zero or negative.
        If toExclusive <= fromDate Then toExclusive = fromDate.AddDays(1)
        ' The previous window ends where the current one starts and has the same length: a
        ' seven-day range starting on day D gives a previous window from D-7 up to D.
        Dim periodSpan = toExclusive - fromDate
        Dim previousToExclusive = fromDate
        Dim previousFrom = previousToExclusive.Subtract(periodSpan)

        ' @WorkspaceSearch is always present, even when blank, because the search clause is added
        ' only for non-blank text while the parameter list stays the same.
        Dim parameters As New List(Of SqlParameter) From {
            New SqlParameter("@WorkspaceFromDate", SqlDbType.DateTime) With {.Value = fromDate},
            New SqlParameter("@WorkspaceToDateExclusive", SqlDbType.DateTime) With {.Value = toExclusive},
            New SqlParameter("@WorkspacePreviousFromDate", SqlDbType.DateTime) With {.Value = previousFrom},
            New SqlParameter("@WorkspacePreviousToDateExclusive", SqlDbType.DateTime) With {.Value = previousToExclusive},
            New SqlParameter("@WorkspaceSearch", SqlDbType.NVarChar, 4000) With {
                .Value = (If(context.SearchText, String.Empty)).Trim()
            }
        }
        ' Makes the one-day window for a DocumentDate drilldown, using the same parse as
        ' BuildDrilldownFilter. A value that fails to parse adds neither the filter nor these
        ' parameters.
        Dim drilldownDate As Date
        If String.Equals(context.DrilldownKey, "DocumentDate", StringComparison.OrdinalIgnoreCase) AndAlso
           Date.TryParse(context.DrilldownValue, CultureInfo.InvariantCulture,
                         DateTimeStyles.None, drilldownDate) Then
            parameters.Add(New SqlParameter("@WorkspaceDrilldownFrom", SqlDbType.DateTime) With {
                .Value = drilldownDate.Date
            })
            parameters.Add(New SqlParameter("@WorkspaceDrilldownTo", SqlDbType.DateTime) With {
                .Value = drilldownDate.Date.AddDays(1)
            })
        End If
        ' Hour and weekday drilldowns share one integer parameter, and only one drilldown key is
        ' active at a time.
        If String.Equals(context.DrilldownKey, "InvoiceHour", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(context.DrilldownKey, "InvoiceWeekday", StringComparison.OrdinalIgnoreCase) Then
            Dim intValue As Integer
            If Integer.TryParse(context.DrilldownValue, NumberStyles.Integer,
                                CultureInfo.InvariantCulture, intValue) Then
                parameters.Add(New SqlParameter("@WorkspaceDrilldownNumber", SqlDbType.Int) With {
                    .Value = intValue
                })
            End If
        End If
        ' Book, party and payment drilldowns share one BigInt parameter, parsed as a Long just as
        ' in BuildDrilldownFilter.
        If String.Equals(context.DrilldownKey, "SheetID", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(context.DrilldownKey, "PartyAccountID", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(context.DrilldownKey, "PaymentAccountID", StringComparison.OrdinalIgnoreCase) Then
            Dim longValue As Long
            If Long.TryParse(context.DrilldownValue, NumberStyles.Integer,
                             CultureInfo.InvariantCulture, longValue) Then
                parameters.Add(New SqlParameter("@WorkspaceDrilldownID", SqlDbType.BigInt) With {
                    .Value = longValue
                })
            End If
        End If

        Return parameters
    End Function

    ''' <summary>
    ''' Reads a numeric setting from the user's row. A missing row, table or column, a DBNull value,
    ''' or any exception returns the caller's default.
    ''' </summary>
    Private Shared Function ReadUserSecurityValue(columnName As String, defaultValue As Decimal) As Decimal
        Try
            If UserDr Is Nothing OrElse UserDr.Table Is Nothing OrElse
               Not UserDr.Table.Columns.Contains(columnName) Then
                Return defaultValue
            End If
            If IsDBNull(UserDr(columnName)) Then
                Return defaultValue
            End If
            Return CDec(OBJ.ToDec(UserDr(columnName)))
        Catch
            Return defaultValue
        End Try
    End Function

    ''' <summary>
    ''' A missing row, a row without a table, an absent column or DBNull all give 0. This lets
    ''' failed or empty sections and typed NULL amounts turn into zero values.
    ''' </summary>
    Private Shared Function ReadDecimal(row As DataRow, columnName As String) As Decimal
        If row Is Nothing OrElse row.Table Is Nothing OrElse
           Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then
            Return 0D
        End If

        Return Convert.ToDecimal(row(columnName), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Returns an empty table for a missing DataSet or an index out of range, so callers can read
    ''' Rows.Count without checking for Nothing.
    ''' </summary>
    Private Shared Function GetTable(dataSet As DataSet,
                                     index As Integer) As DataTable
        If dataSet Is Nothing OrElse index < 0 OrElse index >= dataSet.Tables.Count Then
            Return New DataTable()
        End If

        Return dataSet.Tables(index)
    End Function

    Public Shared Async Function LoadAllowedSalesSheetsAsync(
        Optional cancellationToken As CancellationToken = Nothing) As Task(Of DataTable)
        Return Await LoadAllowedSheetsAsync(SalesDocumentTypes, cancellationToken)
    End Function

    ''' <summary>
    ''' Returns the books the user may choose for the given document types. Non-positive types and
    ''' duplicates are dropped; if none remain, an empty table is returned without running a query.
    ''' </summary>
    Public Shared Async Function LoadAllowedSheetsAsync(
        documentTypes As IEnumerable(Of Integer),
        Optional cancellationToken As CancellationToken = Nothing) As Task(Of DataTable)
        Dim types = If(documentTypes, Enumerable.Empty(Of Integer)()).
            Where(Function(value) value > 0).Distinct().ToArray()
        If types.Length = 0 Then Return New DataTable()
        ' The type list is built from integers formatted with the invariant culture, so it is safe
        ' to place straight into the IN clause.
        Dim typeList = String.Join(",", types.Select(
            Function(value) value.ToString(CultureInfo.InvariantCulture)).ToArray())
        Dim branchCondition = VelratoBranchScope.BookCondition("s.BranchID")
        ' A branch order key of "0" means no branch ordering, and the ORDER BY then starts with
        ' the display order of the document types.
        Dim branchOrder = VelratoBranchScope.BookOrderKey("s.BranchID")
        Dim sql = "SELECT s.SheetID, s.SheetName, s.DocumentType, " &
                  "COALESCE(NULLIF(dt.DocumentTypeName,N''),s.SheetName) AS DocumentTypeName " &
                  "FROM TblSheet s LEFT JOIN TblDocumentType dt ON dt.DocumentType=s.DocumentType " &
                  "WHERE ISNULL(s.Del,0)<>1 AND s.DocumentType IN (" & typeList & ")" &
                  BuildSheetPermissionFilter("s.SheetID") &
                      branchCondition &
                  " ORDER BY " &
                      If(branchOrder <> "0", branchOrder & ",", "") &
                      SilaDocumentTypeNames.DisplayOrderSql("s.DocumentType") & ",s.SheetID"
        ' The cache key includes the scope identity, type list, current branch, permission
        ' invalidation stamp and branch condition. A change in any of them makes a new key, so one
        ' user's or branch's book list is never served to another.
        Return Await VelratoReadOnlyDataLoader.GetCachedDataTableAsync(
            "VelratoWorkspace.InvoiceSheets." & VelratoWorkspaceAuthorizationService.CurrentScopeIdentity() & "." & typeList &
            "|b" & TelvaBexModule.CurrentBranchID.ToString(CultureInfo.InvariantCulture) &
            "|p" & SilaPermissionEvaluator.InvalidationStamp.ToString(CultureInfo.InvariantCulture) & "|" & branchCondition,
            sql, 30, cancellationToken)
    End Function

    ''' <summary>
    ''' Runs six invoice sections at the same time and builds one snapshot. Operational modes are
    ''' sent elsewhere, and unsupported contexts get an empty snapshot.
    ''' </summary>
    Public Shared Async Function LoadAnalyticsAsync(
        context As SilaWorkspaceDashboardContext,
        Optional cancellationToken As CancellationToken = Nothing) As Task(Of VelratoWorkspaceDashboardSnapshot)
        Dim snapshot As New VelratoWorkspaceDashboardSnapshot()
        If Not IsSupportedType(context) Then Return snapshot
        If IsOperationalMode(context.Mode) Then
            Return Await LoadOperationalAnalyticsAsync(context, cancellationToken)
        End If

        Dim commonFilter As String = BuildCommonFilter(context, "f", "s")
        Dim approvedPredicate As String = InvoiceApprovedPredicate
        ' With amounts the trend sums approved net values; without them it counts documents, and
        ' the captions and value format below change to match.
        Dim trendValue As String = If(context.CanViewAmounts,
                                      "SUM(ISNULL(f.FatoraAlsafy,0))",
                                      "COUNT(1)")
        ' The margin needs Sales mode, permission to view amounts and permission to view the
        ' invoice margin.
        Dim includeMargin = context.Mode = VelratoWorkspaceDashboardMode.Sales AndAlso
                            context.CanViewAmounts AndAlso
                            context.CanViewInvoiceMargin

        ' When the margin is not needed, this query returns no rows but still takes the sixth slot
        ' in Task.WhenAll, so the result indexes below stay fixed.
        Dim invoiceMarginQuery = "SELECT CAST(NULL AS decimal(38,3)) AS InvoiceMargin WHERE 1=0"
        If includeMargin Then
            ' The apply fragments come from VelratoInvoiceProfitCalculationService and name
            ' aliases invoiceCommission and invoiceProfit. The margin expression reads TotalMargin
            ' from the invoiceProfit alias, so all three names must stay in step.
            Dim marginApplies =
                VelratoInvoiceProfitCalculationService.BuildCommissionApply("f", "invoiceCommission") &
                VelratoInvoiceProfitCalculationService.BuildInvoiceMarginApply(
                    "f", "invoiceProfit", "invoiceCommission")
            invoiceMarginQuery =
                "SELECT CAST(ISNULL(SUM(CASE WHEN " & approvedPredicate &
                " THEN ISNULL(invoiceProfit.TotalMargin,0) ELSE 0 END),0) AS decimal(38,3)) AS InvoiceMargin " &
                "FROM TblFatora f JOIN TblSheet s ON s.SheetID=f.DocumentType" &
                marginApplies & " WHERE" & commonFilter
        End If

        ' Separate aliases keep this query's access filter on previousInvoice. It reads the
        ' previous window's parameters, which QueryParameters always supplies.
        Dim previousFilter = BuildCommonFilter(
            context, "previousInvoice", "previousSheet",
            "@WorkspacePreviousFromDate", "@WorkspacePreviousToDateExclusive")
        Dim previousComparisonValueExpression =
            If(context.CanViewAmounts,
               "CAST(ISNULL(SUM(ISNULL(previousInvoice.FatoraAlsafy,0)),0) AS decimal(38,3))",
               "CAST(NULL AS decimal(38,3))")
        ' Only approved documents count in the previous period, as in ApprovedValue and
        ' ApprovedCount, so the comparison matches like with like.
        Dim previousComparisonQuery =
            "SELECT " & previousComparisonValueExpression & " AS PreviousApprovedValue, " &
            "COUNT(1) AS PreviousApprovedCount " &
            "FROM TblFatora previousInvoice JOIN TblSheet previousSheet " &
            "ON previousSheet.SheetID=previousInvoice.DocumentType WHERE" & previousFilter &
            " AND ISNULL(previousInvoice.DocumentWait,0)<>1 AND ISNULL(previousInvoice.FatoraType,0)<>2"

        Dim invoiceMetricsQuery = BuildInvoiceMetricsQuery(context, commonFilter)
        Dim trendQuery = BuildInvoiceTrendQuery(context, commonFilter, approvedPredicate, trendValue)

        Dim accountAmountExpression = If(context.CanViewAmounts,
                                         ",CAST(ISNULL(SUM(ISNULL(f.FatoraAlsafy,0)),0) AS decimal(38,3)) AS TotalValue",
                                         String.Empty)
        ' The top 10 party accounts by value, or by count when amounts are hidden. The sort column
        ' changes because TotalValue is left out without amount permission.
        Dim accountQuery = "SELECT TOP(10) f.TreeID,ISNULL(NULLIF(t.TreeName,N''),N'بدون حساب') AS AccountName, " &
                           "COUNT(1) AS DocumentCount" & accountAmountExpression & "," &
                           "N'PartyAccountID' AS DrilldownKey," &
                           "CONVERT(nvarchar(30),f.TreeID) AS DrilldownValue " &
                           "FROM TblFatora f JOIN TblSheet s ON s.SheetID=f.DocumentType " &
                           "LEFT JOIN TblTree t ON t.TreeID=f.TreeID WHERE" & commonFilter &
                           " AND " & approvedPredicate &
                           " GROUP BY f.TreeID,t.TreeName ORDER BY " &
                           If(context.CanViewAmounts, "TotalValue", "DocumentCount") & " DESC,AccountName"

        Dim paymentMethodsQuery = BuildPaymentMethodsQuery(context, commonFilter, approvedPredicate)

        ' Each section gets a new parameter list from QueryParameters, so the six concurrent loads
        ' share no SqlParameter objects. The order here fixes the indexes 0 to 5 read below.
        Dim loads = Await Task.WhenAll(
            SilaWorkspaceSectionDataLoader.LoadAsync(
                "Invoices.Metrics", invoiceMetricsQuery, QueryParameters(context),
                "تعذر تحميل مؤشرات الفواتير.", cancellationToken),
            SilaWorkspaceSectionDataLoader.LoadAsync(
                "Invoices.PreviousPeriod", previousComparisonQuery, QueryParameters(context),
                "تعذر تحميل مقارنة الفترة السابقة.", cancellationToken),
            SilaWorkspaceSectionDataLoader.LoadAsync(
                "Invoices.Trend", trendQuery, QueryParameters(context),
                "تعذر تحميل الرسم البياني للفواتير.", cancellationToken),
            SilaWorkspaceSectionDataLoader.LoadAsync(
                "Invoices.PrimaryAnalysis", accountQuery, QueryParameters(context),
                "تعذر تحميل تحليل العملاء أو الموردين.", cancellationToken),
            SilaWorkspaceSectionDataLoader.LoadAsync(
                "Invoices.PaymentMethods", paymentMethodsQuery, QueryParameters(context),
                "تعذر تحميل تحليل وسائل الدفع.", cancellationToken),
            SilaWorkspaceSectionDataLoader.LoadAsync(
                "Invoices.Margin", invoiceMarginQuery, QueryParameters(context),
                "تعذر تحميل هامش الفواتير.", cancellationToken))
        ' Stops after all sections finish if cancellation was requested, so a cancelled load never
        ' returns a partly filled snapshot.
        cancellationToken.ThrowIfCancellationRequested()
        Dim metricResult = loads(0)
        Dim previousResult = loads(1)
        Dim trendResult = loads(2)
        Dim accountsResult = loads(3)
        Dim cashResult = loads(4)
        Dim marginResult = loads(5)
        ' Only four sections record an error message. The previous-period and margin failures are
        ' handled by leaving out their figures.
        snapshot.MetricsErrorMessage = metricResult.ErrorMessage
        snapshot.TrendErrorMessage = trendResult.ErrorMessage
        snapshot.PrimaryAnalysisErrorMessage = accountsResult.ErrorMessage
        snapshot.SecondaryAnalysisErrorMessage = cashResult.ErrorMessage
        Dim metricTable = metricResult.Rows
        ' An empty or failed metrics section gives a Nothing row. AddInvoiceMetrics still adds
        ' every card, and ReadDecimal fills them with zero values.
        Dim metricRow = If(metricTable.Rows.Count = 0, Nothing, metricTable.Rows(0))
        Dim previousTable = previousResult.Rows
        Dim previousRow = If(previousTable.Rows.Count = 0, Nothing, previousTable.Rows(0))
        Dim marginTable = marginResult.Rows
        Dim marginRow = If(marginTable.Rows.Count = 0, Nothing, marginTable.Rows(0))
        AddInvoiceMetrics(snapshot, context, metricRow)
        ' Comparisons are applied only after AddInvoiceMetrics has created the metrics they look
        ' up by key.
        If previousResult.Succeeded AndAlso previousRow IsNot Nothing Then
            ApplyPeriodComparison(
                snapshot, "ApprovedValue",
                ReadDecimal(previousRow, "PreviousApprovedValue"))
            ApplyPeriodComparison(
                snapshot, "ApprovedCount",
                ReadDecimal(previousRow, "PreviousApprovedCount"))
        End If
        ' The margin card is marked available, because includeMargin has already checked the
        ' amount and margin permissions.
        If includeMargin AndAlso marginResult.Succeeded Then
            AddMetric(snapshot, "InvoiceMargin", "هامش الفواتير",
                      ReadDecimal(marginRow, "InvoiceMargin"),
                      VelratoWorkspaceMetricKind.Amount, True,
                      "Status", "Approved",
                      "VelratoInvoiceProfitCalculationService: converted line sales - line cost - invoice allocations - invoice discount",
                      "Invoice")
        End If
        snapshot.Trend = trendResult.Rows
        snapshot.TopAccounts = accountsResult.Rows
        snapshot.CashAccounts = cashResult.Rows
        snapshot.SecondaryAnalysisTitle = "أعلى وسائل الدفع"
        snapshot.TrendUsesAmount = context.CanViewAmounts
        snapshot.TrendArgumentMember = "TrendArgument"
        snapshot.TrendDrilldownKey = InvoiceTrendDrilldownKey(context.InvoiceAnalysisDimension)
        snapshot.TrendTitle = InvoiceTrendTitle(context)
        ' Binds the chart to the trend query's TrendArgument and MetricValue columns. The
        ' drilldown key tells the UI which BuildDrilldownFilter branch a clicked bar's
        ' DrilldownValue goes to.
        snapshot.TrendBinding = New VelratoWorkspaceChartBindingDefinition() With {
            .ArgumentMember = "TrendArgument",
            .ValueMember = "MetricValue",
            .ChartKind = InvoiceTrendChartKind(context.InvoiceAnalysisDimension),
            .DrilldownKey = snapshot.TrendDrilldownKey,
            .ArgumentCaption = InvoiceTrendArgumentCaption(context),
            .ValueCaption = InvoiceTrendValueCaption(context),
            .ArgumentFormatString = "{A}",
            .ValueFormatString = If(context.CanViewAmounts, "{V:N2}", "{V:N0}"),
            .Availability = VelratoWorkspaceMetricAvailability.Available
        }
        ' Analytics always build columns without the project column; only the movement page checks
        ' the project setting.
        snapshot.MovementColumns = BuildMovementColumns(context, False)

        Return snapshot
    End Function

    ''' <summary>
    ''' Returns one page of documents, newest first. PageIndex and PageSize are at least 1, and a
    ''' missing context defaults to page 1 of 100 rows.
    ''' </summary>
    Public Shared Async Function LoadMovementPageAsync(
        context As SilaWorkspaceDashboardContext,
        Optional cancellationToken As CancellationToken = Nothing) As Task(Of VelratoWorkspaceMovementPage)
        Dim page As New VelratoWorkspaceMovementPage() With {
            .PageIndex = Math.Max(1, If(context Is Nothing, 1, context.PageIndex)),
            .PageSize = Math.Max(1, If(context Is Nothing, 100, context.PageSize))
        }
        ' An unsupported context returns the page with only its index and size set, without
        ' running a query.
        If Not IsSupportedType(context) Then Return page
        If IsOperationalMode(context.Mode) Then Return Await LoadOperationalMovementPageAsync(context, cancellationToken)
        ' Search and drilldown narrow both the count and the data query, so TotalRows always
        ' describes the same rows that are paged.
        Dim commonFilter = BuildCommonFilter(context, "f", "s") &
                           BuildMovementSearchFilter(context.SearchText) &
                           BuildDrilldownFilter(context, "f")
        ' When amounts are hidden, the amount columns are left out of both the inner and outer
        ' SELECT. BuildMovementColumns marks them NoPermission, so no amount value leaves the
        ' database.
        Dim amountSelect = If(context.CanViewAmounts,
                              ",CAST(ISNULL(f.FatoraAlsafy,0) AS decimal(38,3)) AS Amount" &
                              ",CAST(ISNULL(f.FatoraAlbaqy,0) AS decimal(38,3)) AS SecondaryAmount",
                              String.Empty)
        Dim amountRow = If(context.CanViewAmounts, ",Amount,SecondaryAmount", String.Empty)
        ' Page 3 with 100 rows gives rows 201 to 300. The product is Integer arithmetic, so an
        ' index and size whose product passes Integer.MaxValue raise an OverflowException.
        Dim firstRow As Integer = (page.PageIndex - 1) * page.PageSize + 1
        Dim lastRow As Integer = firstRow + page.PageSize - 1
        Dim projectEnabled = Await VelratoProjectSettings.IsEnabledCachedAsync(cancellationToken)
        Dim projectSelect = If(projectEnabled,
                               " ISNULL((SELECT pr.ProjectName FROM TblProject pr WHERE pr.ProjectID=f.ProjectID),N'') AS ProjectName,", String.Empty)
        Dim projectColumn = If(projectEnabled, ",ProjectName", String.Empty)
        ' The count query joins TblTree as t even though it counts documents only, because the
        ' search clause in commonFilter refers to alias t.
        Dim countSql = "SELECT COUNT(1) AS TotalRows FROM TblFatora f JOIN TblSheet s ON s.SheetID=f.DocumentType LEFT JOIN TblTree t ON t.TreeID=f.TreeID WHERE" & commonFilter
        ' ROW_NUMBER orders by date, then by FatoraID, both descending, so documents on the same
        ' date keep a fixed order between pages.
        Dim dataSql = ";WITH WorkspaceMovement AS (" &
            " SELECT f.FatoraID AS RecordID,f.DocumentType AS SheetID,s.DocumentType AS BaseDocumentType," &
            " f.DocumentNo,f.DocumentDate,s.SheetName, ISNULL(t.TreeName,N'') AS PrimaryAccountName,N'' AS SecondaryAccountName" &
            amountSelect & "," & projectSelect &
            " CASE WHEN ISNULL(f.FatoraType,0)=2 THEN N'حجز' WHEN ISNULL(f.DocumentWait,0)=1 THEN N'معلق'" &
            " ELSE N'معتمد' END AS DocumentStatus," &
            " ROW_NUMBER() OVER(ORDER BY f.DocumentDate DESC,f.FatoraID DESC) AS RowNo" &
            " FROM TblFatora f JOIN TblSheet s ON s.SheetID=f.DocumentType LEFT JOIN TblTree t ON t.TreeID=f.TreeID WHERE" & commonFilter & ") " &
            "SELECT RecordID,SheetID,BaseDocumentType,DocumentNo,DocumentDate,SheetName, PrimaryAccountName,SecondaryAccountName" &
            amountRow & projectColumn & ",DocumentStatus FROM WorkspaceMovement " &
            "WHERE RowNo BETWEEN " & firstRow.ToString(CultureInfo.InvariantCulture) &
            " AND " & lastRow.ToString(CultureInfo.InvariantCulture) & " ORDER BY RowNo"
        ' Count and data run in one call. Table 0 holds the count and table 1 the page rows, and
        ' GetTable returns an empty table if either is missing.
        Dim dataSet = Await VelratoReadOnlyDataLoader.ExecuteDataSetAsync(
            New String() {countSql, dataSql}, QueryParameters(context), 45, cancellationToken)

        page.TotalRows = Convert.ToInt32(ReadDecimal(
            If(GetTable(dataSet, 0).Rows.Count = 0, Nothing, GetTable(dataSet, 0).Rows(0)),
            "TotalRows"))
        page.Rows = GetTable(dataSet, 1)
        page.Columns = BuildMovementColumns(context, projectEnabled)
        Return page
    End Function

    ''' <summary>
    ''' Same paging as the invoice page. LineCount replaces the amount columns, so the column list
    ''' from BuildMovementColumns matches this SELECT.
    ''' </summary>
    Private Shared Async Function LoadOperationalMovementPageAsync(
        context As SilaWorkspaceDashboardContext,
        cancellationToken As CancellationToken) As Task(Of VelratoWorkspaceMovementPage)
        Dim page As New VelratoWorkspaceMovementPage() With {
            .PageIndex = Math.Max(1, context.PageIndex),
            .PageSize = Math.Max(1, context.PageSize)
        }
        Dim commonFilter As String = BuildCommonFilter(context, "f", "s") &
                                     BuildMovementSearchFilter(context.SearchText) &
                                     BuildDrilldownFilter(context, "f")
        Dim firstRow As Integer = (page.PageIndex - 1) * page.PageSize + 1
        Dim lastRow As Integer = firstRow + page.PageSize - 1
        Dim fromClause = " FROM TblFatora f JOIN TblSheet s ON s.SheetID=f.DocumentType " &
                         "LEFT JOIN TblTree t ON t.TreeID=f.TreeID WHERE" & commonFilter
        Dim projectEnabled = Await VelratoProjectSettings.IsEnabledCachedAsync(cancellationToken)
        Dim projectSelect = If(projectEnabled, " ISNULL((SELECT pr.ProjectName FROM TblProject pr WHERE pr.ProjectID=f.ProjectID),N'') AS ProjectName,",
                               String.Empty)
        Dim projectColumn = If(projectEnabled, ",ProjectName", String.Empty)
        Dim countSql = "SELECT COUNT(1) AS TotalRows" & fromClause
        ' LineCount counts each document's visible lines, matching both FatoraID and DocumentType,
        ' and is cast to decimal to fit the numeric column.
        Dim dataSql = ";WITH WorkspaceMovement AS (" &
                      " SELECT f.FatoraID AS RecordID,f.DocumentType AS SheetID,s.DocumentType AS BaseDocumentType," &
                      " f.DocumentNo,f.DocumentDate,s.SheetName,ISNULL(t.TreeName,N'') AS PrimaryAccountName,N'' AS SecondaryAccountName," &
                      " CAST(ISNULL((SELECT COUNT(1) FROM TblFatoraHaraka h WHERE h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType AND ISNULL(h.HideRow,0)<>1),0) AS decimal(38,3)) AS LineCount," &
                      projectSelect &
                      " CASE WHEN ISNULL(f.FatoraType,0)=2 THEN N'حجز' WHEN ISNULL(f.DocumentWait,0)=1 THEN N'معلق'" &
                      " ELSE N'معتمد' END AS DocumentStatus," &
                      " ROW_NUMBER() OVER(ORDER BY f.DocumentDate DESC,f.FatoraID DESC) AS RowNo" &
                      fromClause & ") " &
                      "SELECT RecordID,SheetID,BaseDocumentType,DocumentNo,DocumentDate,SheetName,PrimaryAccountName," &
                      " SecondaryAccountName,LineCount" &
                      projectColumn & ",DocumentStatus FROM WorkspaceMovement " &
                      "WHERE RowNo BETWEEN " & firstRow.ToString(CultureInfo.InvariantCulture) &
                      " AND " & lastRow.ToString(CultureInfo.InvariantCulture) &
                      " ORDER BY RowNo"

        Dim dataSet = Await VelratoReadOnlyDataLoader.ExecuteDataSetAsync(
            New String() {countSql, dataSql}, QueryParameters(context), 45, cancellationToken)

        page.TotalRows = Convert.ToInt32(ReadDecimal(
            If(GetTable(dataSet, 0).Rows.Count = 0, Nothing, GetTable(dataSet, 0).Rows(0)),
            "TotalRows"))
        page.Rows = GetTable(dataSet, 1)
        page.Columns = BuildMovementColumns(context, projectEnabled)
        Return page
    End Function

    ''' <summary>
    ''' Outside the manufacturing branch, this loads stock-document metrics, a daily count trend and
    ''' the ten busiest items, all filtered by the context's document type.
    ''' </summary>
    Private Shared Async Function LoadOperationalAnalyticsAsync(
        context As SilaWorkspaceDashboardContext,
        cancellationToken As CancellationToken) As Task(Of VelratoWorkspaceDashboardSnapshot)
        ' Manufacturing uses the work-order analysis only when TblGarmetraAmal.GarmetraAmalState exists.
        ' Otherwise it falls through to the stock-document analysis filtered by the same document
        ' type.
        If context.Mode = VelratoWorkspaceDashboardMode.Manufacturing AndAlso
           SilaRuntimeSchemaInspector.HasDatabaseColumn("TblGarmetraAmal", "GarmetraAmalState") Then
            Return Await LoadManufacturingAnalyticsAsync(context, cancellationToken)
        End If

        Dim commonFilter As String = BuildCommonFilter(context, "f", "s")
        Dim metricsQuery = BuildOperationalMetricsQuery(commonFilter)
        ' The trend counts documents per day. Its style 23 date label also serves as the
        ' DocumentDate drilldown value.
        Dim trendQuery = "SELECT CONVERT(nvarchar(10),CAST(f.DocumentDate AS date),23) AS TrendArgument," &
                         "COUNT(1) AS MetricValue,COUNT(1) AS DocumentCount " &
                         "FROM TblFatora f JOIN TblSheet s ON s.SheetID=f.DocumentType WHERE" & commonFilter &
                         " GROUP BY CAST(f.DocumentDate AS date) ORDER BY CAST(f.DocumentDate AS date)"
        ' Groups visible lines by item. DocumentCount is the number of distinct documents and
        ' MovementCount the number of lines, and rows are sorted by DocumentCount.
        Dim itemsQuery = "SELECT TOP(10) ISNULL(NULLIF(h.ItemName,N''),ISNULL(NULLIF(i.ItemName,N''),N'بدون صنف')) AS AccountName, " &
                         "COUNT(DISTINCT f.FatoraID) AS DocumentCount, COUNT(1) AS MovementCount " &
                         "FROM TblFatora f JOIN TblSheet s ON s.SheetID=f.DocumentType " &
                         "JOIN TblFatoraHaraka h ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType " &
                         "LEFT JOIN TblItem i ON i.ItemID=h.ItemID WHERE" & commonFilter &
                         " AND ISNULL(h.HideRow,0)<>1 GROUP BY h.ItemID,h.ItemName,i.ItemName " &
                         "ORDER BY DocumentCount DESC,AccountName"

        ' The three sections run at the same time, each with its own parameter list. Indexes 0 to
        ' 2 below follow this order.
        Dim loads = Await Task.WhenAll(
            SilaWorkspaceSectionDataLoader.LoadAsync(
                "StockDocuments.Metrics", metricsQuery, QueryParameters(context),
                "تعذر تحميل مؤشرات المستندات المخزنية.", cancellationToken),
            SilaWorkspaceSectionDataLoader.LoadAsync(
                "StockDocuments.Trend", trendQuery, QueryParameters(context),
                "تعذر تحميل الرسم البياني للمستندات المخزنية.", cancellationToken),
            SilaWorkspaceSectionDataLoader.LoadAsync(
                "StockDocuments.TopItems", itemsQuery, QueryParameters(context),
                "تعذر تحميل تحليل الأصناف الأكثر حركة.", cancellationToken))
        Dim metricResult = loads(0)
        Dim trendResult = loads(1)
        Dim itemsResult = loads(2)
        Dim metricTable = metricResult.Rows
        Dim metricRow = If(metricTable.Rows.Count = 0, Nothing, metricTable.Rows(0))
        Dim snapshot As New VelratoWorkspaceDashboardSnapshot() With {
            .Trend = trendResult.Rows,
            .TopAccounts = itemsResult.Rows,
            .TrendUsesAmount = False,
            .MetricsErrorMessage = metricResult.ErrorMessage,
            .TrendErrorMessage = trendResult.ErrorMessage,
            .PrimaryAnalysisErrorMessage = itemsResult.ErrorMessage
        }
        snapshot.TrendArgumentMember = "TrendArgument"
        snapshot.TrendDrilldownKey = "DocumentDate"
        snapshot.TrendBinding = New VelratoWorkspaceChartBindingDefinition() With {
            .ArgumentMember = snapshot.TrendArgumentMember,
            .ValueMember = "MetricValue",
            .DrilldownKey = snapshot.TrendDrilldownKey,
            .ArgumentCaption = "التاريخ",
            .ValueCaption = "عدد المستندات",
            .ArgumentFormatString = "{A}",
            .ValueFormatString = "{V:N0}",
            .Availability = VelratoWorkspaceMetricAvailability.Available
        }
        ' Operational metrics are counts, so the snapshot gets no period comparison or amount
        ' cards.
        AddOperationalMetrics(snapshot, metricRow)
        snapshot.MovementColumns = BuildMovementColumns(context, False)

        Return snapshot
    End Function

    ''' <summary>
    ''' Work-order counts come from TblGarmetraAmal, document counts from manufacturing books, and
    ''' the trend and top items from the context's document type.
    ''' </summary>
    Private Shared Async Function LoadManufacturingAnalyticsAsync(
        context As SilaWorkspaceDashboardContext,
        cancellationToken As CancellationToken) As Task(Of VelratoWorkspaceDashboardSnapshot)
        Dim commonFilter As String = BuildCommonFilter(context, "f", "s")
        ' Work orders are limited to rows whose DocumentType is NULL or the fixed value here, to
        ' the period, and to the work-order access rules.
        Dim workOrderFilterRows = " ISNULL(a.Del,0)<>1 AND ISNULL(a.DocumentType,7777)=7777" &
                                  BuildDateFilter("a.DocumentDate", "@WorkspaceFromDate", "@WorkspaceToDateExclusive") &
                                  BuildWorkOrderAccessFilter("a")
        ' Manufacturing documents use the invoice access filter on alias mf and fixed sheet
        ' document types, not the context's document type.
        Dim manufacturingDocumentFilter = " ISNULL(mf.Del,0)<>1" &
                                         BuildDateFilter("mf.DocumentDate", "@WorkspaceFromDate", "@WorkspaceToDateExclusive") &
                                         BuildInvoiceAccessFilter("mf") &
                                         " AND ISNULL(ms.Del,0)<>1 AND ms.DocumentType IN (14,15,16)"
        ' Each count is a scalar subquery over one CTE, so the result is always one row, even when
        ' there are no work orders or documents.
        Dim metricsQuery = ";WITH WorkOrders AS (" &
                           " SELECT ISNULL(a.GarmetraAmalState,0) AS WorkOrderState,a.GarmetraAmalDateFinish" &
                           " FROM TblGarmetraAmal a WHERE" & workOrderFilterRows & ")," &
                           " ManufacturingDocuments AS (" &
                           " SELECT ms.DocumentType,mf.DocumentWait,mf.FatoraType" &
                           " FROM TblFatora mf JOIN TblSheet ms ON ms.SheetID=mf.DocumentType" &
                           " WHERE" & manufacturingDocumentFilter & ")" &
                           " SELECT (SELECT COUNT(1) FROM WorkOrders WHERE WorkOrderState=0) AS PendingWorkOrders," &
                           " (SELECT COUNT(1) FROM WorkOrders WHERE WorkOrderState=1) AS InProgressWorkOrders," &
                           " (SELECT COUNT(1) FROM WorkOrders WHERE WorkOrderState=2) AS CompletedWorkOrders," &
                           " (SELECT COUNT(1) FROM WorkOrders WHERE WorkOrderState IN (0,1)" &
                           " AND GarmetraAmalDateFinish IS NOT NULL AND GarmetraAmalDateFinish<GETDATE()) AS OverdueWorkOrders," &
                           " (SELECT COUNT(1) FROM ManufacturingDocuments WHERE DocumentType=14" &
                           " AND ISNULL(DocumentWait,0)<>1 AND ISNULL(FatoraType,0)<>2) AS ProductionDocuments," &
                           " (SELECT COUNT(1) FROM ManufacturingDocuments WHERE DocumentType IN (15,16)" &
                           " AND ISNULL(DocumentWait,0)<>1 AND ISNULL(FatoraType,0)<>2) AS MaterialMovementDocuments"
        ' Same daily count trend as the stock-document path, so the DocumentDate drilldown works
        ' in the same way.
        Dim trendQuery = "SELECT CONVERT(nvarchar(10),CAST(f.DocumentDate AS date),23) AS TrendArgument," &
                         "COUNT(1) AS MetricValue,COUNT(1) AS DocumentCount " &
                         "FROM TblFatora f JOIN TblSheet s ON s.SheetID=f.DocumentType WHERE" & commonFilter &
                         " GROUP BY CAST(f.DocumentDate AS date) ORDER BY CAST(f.DocumentDate AS date)"
        Dim itemsQuery = "SELECT TOP(10) ISNULL(NULLIF(h.ItemName,N''),ISNULL(NULLIF(i.ItemName,N''),N'بدون صنف')) AS AccountName, " &
                         "COUNT(DISTINCT f.FatoraID) AS DocumentCount,COUNT(1) AS MovementCount " &
                         "FROM TblFatora f JOIN TblSheet s ON s.SheetID=f.DocumentType " &
                         "JOIN TblFatoraHaraka h ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType " &
                         "LEFT JOIN TblItem i ON i.ItemID=h.ItemID WHERE" & commonFilter &
                         " AND ISNULL(h.HideRow,0)<>1 GROUP BY h.ItemID,h.ItemName,i.ItemName " &
                         "ORDER BY DocumentCount DESC,AccountName"

        ' Indexes 0 to 2 below follow the order of these three sections.
        Dim loads = Await Task.WhenAll(
            SilaWorkspaceSectionDataLoader.LoadAsync(
                "Manufacturing.Metrics", metricsQuery, QueryParameters(context),
                "تعذر تحميل مؤشرات التصنيع وأوامر العمل.", cancellationToken),
            SilaWorkspaceSectionDataLoader.LoadAsync(
                "Manufacturing.Trend", trendQuery, QueryParameters(context),
                "تعذر تحميل الرسم البياني للتصنيع.", cancellationToken),
            SilaWorkspaceSectionDataLoader.LoadAsync(
                "Manufacturing.TopItems", itemsQuery, QueryParameters(context),
                "تعذر تحميل تحليل أصناف التصنيع الأكثر حركة.", cancellationToken))
        Dim metricResult = loads(0)
        Dim trendResult = loads(1)
        Dim itemsResult = loads(2)
        Dim metricTable = metricResult.Rows
        Dim metricRow = If(metricTable.Rows.Count = 0, Nothing, metricTable.Rows(0))
        Dim snapshot As New VelratoWorkspaceDashboardSnapshot() With {
            .Trend = trendResult.Rows,
            .TopAccounts = itemsResult.Rows,
            .TrendUsesAmount = False,
            .MetricsErrorMessage = metricResult.ErrorMessage,
            .TrendErrorMessage = trendResult.ErrorMessage,
            .PrimaryAnalysisErrorMessage = itemsResult.ErrorMessage
        }
        snapshot.TrendArgumentMember = "TrendArgument"
        snapshot.TrendDrilldownKey = "DocumentDate"
        snapshot.TrendBinding = New VelratoWorkspaceChartBindingDefinition() With {
            .ArgumentMember = snapshot.TrendArgumentMember,
            .ValueMember = "MetricValue",
            .DrilldownKey = snapshot.TrendDrilldownKey,
            .ArgumentCaption = "التاريخ",
            .ValueCaption = "عدد مستندات التصنيع",
            .ArgumentFormatString = "{A}",
            .ValueFormatString = "{V:N0}",
            .Availability = VelratoWorkspaceMetricAvailability.Available
        }
        AddMetric(snapshot, "PendingWorkOrders", "أوامر العمل المعلقة",
                  ReadDecimal(metricRow, "PendingWorkOrders"), VelratoWorkspaceMetricKind.Count, True,
                  sourceExpression:="COUNT(TblGarmetraAmal) WHERE GarmetraAmalState=0", grain:="WorkOrder")
        AddMetric(snapshot, "InProgressWorkOrders", "تحت الإنجاز",
                  ReadDecimal(metricRow, "InProgressWorkOrders"), VelratoWorkspaceMetricKind.Count, True,
                  sourceExpression:="COUNT(TblGarmetraAmal) WHERE GarmetraAmalState=1", grain:="WorkOrder")
        AddMetric(snapshot, "CompletedWorkOrders", "أوامر العمل المنجزة",
                  ReadDecimal(metricRow, "CompletedWorkOrders"), VelratoWorkspaceMetricKind.Count, True,
                  sourceExpression:="COUNT(TblGarmetraAmal) WHERE GarmetraAmalState=2", grain:="WorkOrder")
        ' Overdue work orders are those still in state 0 or 1 whose finish date is before the
        ' database server's current time, GETDATE, not the client's clock.
        AddMetric(snapshot, "OverdueWorkOrders", "أوامر العمل المتأخرة",
                  ReadDecimal(metricRow, "OverdueWorkOrders"), VelratoWorkspaceMetricKind.Count, True,
                  sourceExpression:="COUNT(TblGarmetraAmal) WHERE state IN (0,1) AND finish date elapsed", grain:="WorkOrder")
        AddMetric(snapshot, "ProductionDocuments", "مستندات الإنتاج المعتمدة",
                  ReadDecimal(metricRow, "ProductionDocuments"), VelratoWorkspaceMetricKind.Count, True,
                  sourceExpression:="COUNT(TblFatora) WHERE TblSheet.DocumentType=14 AND approved", grain:="ManufacturingDocument")
        AddMetric(snapshot, "MaterialMovementDocuments", "حركات المواد المعتمدة",
                  ReadDecimal(metricRow, "MaterialMovementDocuments"), VelratoWorkspaceMetricKind.Count, True,
                  sourceExpression:="COUNT(TblFatora) WHERE TblSheet.DocumentType IN (15,16) AND approved", grain:="MaterialMovementDocument")
        ' The grid uses the operational column set because IsOperationalMode includes
        ' Manufacturing.
        snapshot.MovementColumns = BuildMovementColumns(context, False)

        Return snapshot
    End Function
End Class
