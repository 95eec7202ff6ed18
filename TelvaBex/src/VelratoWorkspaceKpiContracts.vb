''' <summary>
''' Holds the data contracts for a workspace dashboard. A request context carries the module, date
''' range, filters, paging and drilldown settings. Metric records can carry optional comparison
''' figures. A snapshot groups metrics, trend data and several analysis tables, and a movement page
''' holds a page of rows with paging totals. Strings and collections get non-null defaults at
''' construction, and the only logic is the metric visibility check and the page count.
''' </summary>
Public NotInheritable Class VelratoWorkspaceModuleDashboardContext
    Public Property ModuleKey As String = String.Empty
    Public Property DashboardProviderKey As String = String.Empty
    ''' <summary>
    ''' Evaluated when the instance is created, so with ToDate defaulting to Today a fresh context
    ''' covers month-to-date.
    ''' </summary>
    Public Property FromDate As Date = New Date(Today.Year, Today.Month, 1)
    Public Property ToDate As Date = Today
    Public Property PeriodKey As String = String.Empty
    Public Property DateRangeRequestVersion As Long
    Public Property SearchText As String = String.Empty
    Public Property CanViewAmounts As Boolean = True
    Public Property DataScope As SilaWorkspaceDataScope
    Public Property SheetID As Integer
    Public Property StoreID As Integer
    Public Property CurrencyID As Integer
    ''' <summary>
    ''' Page numbering starts at 1, the same default the movement page uses.
    ''' </summary>
    Public Property PageIndex As Integer = 1
    Public Property PageSize As Integer = 100
    Public Property DrilldownKey As String = String.Empty
    Public Property DrilldownValue As String = String.Empty
    Public Property AnalysisDimensionKey As String = String.Empty
End Class

Public NotInheritable Class VelratoWorkspaceMetric
    Public Property Key As String = String.Empty
    Public Property Caption As String = String.Empty
    Public Property Value As Decimal
    Public Property DisplayValue As String = String.Empty
    Public Property Kind As VelratoWorkspaceMetricKind
    Public Property Scope As String = String.Empty
    Public Property Unit As String = String.Empty
    Public Property Availability As VelratoWorkspaceMetricAvailability = VelratoWorkspaceMetricAvailability.Available
    Public Property Sensitive As Boolean
    Public Property DrilldownKey As String = String.Empty
    Public Property DrilldownValue As String = String.Empty
    Public Property DetailCommandName As String = String.Empty
    Public Property SourceExpression As String = String.Empty
    Public Property Grain As String = String.Empty
    Public Property HasComparison As Boolean
    Public Property PreviousValue As Decimal
    Public Property ChangeValue As Decimal
    Public Property ChangePercent As Decimal
    Public Property ComparisonDisplayValue As String = String.Empty
    ''' <summary>
    ''' Returns the stored Availability unchanged, and IsVisible reads through this property rather
    ''' than Availability directly.
    ''' </summary>
    Public ReadOnly Property EffectiveAvailability As VelratoWorkspaceMetricAvailability
        Get
            Return Availability
        End Get
    End Property
    ''' <summary>
    ''' True only for Available, so every other availability value hides the metric.
    ''' </summary>
    Public ReadOnly Property IsVisible As Boolean
        Get
            Return EffectiveAvailability = VelratoWorkspaceMetricAvailability.Available
        End Get
    End Property
End Class

Partial Public NotInheritable Class VelratoWorkspaceDashboardSnapshot
    ''' <summary>
    ''' Each analysis area has its own error message beside its data, so one section can report a
    ''' failure while the others still carry results.
    ''' </summary>
    Public Property Metrics As New List(Of VelratoWorkspaceMetric)()
    Public Property MetricsErrorMessage As String = String.Empty
    Public Property Trend As New DataTable()
    Public Property TrendErrorMessage As String = String.Empty
    Public Property TopAccounts As New DataTable()
    Public Property PrimaryAnalysisErrorMessage As String = String.Empty
    Public Property Counterparties As New DataTable()
    Public Property CashAccounts As New DataTable()
    Public Property SecondaryAnalysisErrorMessage As String = String.Empty
    Public Property Sources As New DataTable()
    Public Property Destinations As New DataTable()
    Public Property DormantAccounts As New DataTable()
    Public Property PrimaryAnalysisTitle As String = String.Empty
    Public Property SecondaryAnalysisTitle As String = String.Empty
    Public Property TrendTitle As String = String.Empty
    ''' <summary>
    ''' Names the Trend column used as the chart argument unless it is overridden.
    ''' </summary>
    Public Property TrendArgumentMember As String = "TrendArgument"
    Public Property TrendDrilldownKey As String = String.Empty
    Public Property TrendBinding As New VelratoWorkspaceChartBindingDefinition()
    Public Property Alerts As New DataTable()
    Public Property MovementColumns As New List(Of SilaWorkspaceGridColumnDefinition)()
    Public Property Capabilities As New SilaWorkspaceDashboardCapabilities()
    Public Property TrendUsesAmount As Boolean = True
    ''' <summary>
    ''' Stamped with the local time when the snapshot is constructed, not when its tables are
    ''' filled.
    ''' </summary>
    Public Property LastUpdated As Date = Date.Now
End Class

Public NotInheritable Class VelratoWorkspaceMovementPage
    Public Property Rows As New DataTable()
    Public Property Columns As New List(Of SilaWorkspaceGridColumnDefinition)()
    Public Property TotalRows As Integer
    Public Property PageIndex As Integer = 1
    Public Property PageSize As Integer = 100
    Public ReadOnly Property TotalPages As Integer
        Get
            ' An empty or negative row count still reports one page.
            If TotalRows <= 0 Then
                Return 1
            End If
            ' Rounds up and treats a PageSize below 1 as 1. For example, 250 rows at size 100
            ' gives 2.5, which rounds up to 3 pages, while 250 rows with PageSize 0 gives 250
            ' pages.
            Return Math.Max(1, CInt(Math.Ceiling(CDbl(TotalRows) / CDbl(Math.Max(1, PageSize)))))
        End Get
    End Property
End Class
