''' <summary>
''' Carries everything one dashboard query needs as settable properties with defaults: mode and date
''' range, search and paging, permission flags, store, sheet and currency filters, the drilldown
''' selection and request counters. CopyForPage is its single method, and it builds a separate
''' instance for another page, so the original context is left unchanged.
''' </summary>
Public NotInheritable Class SilaWorkspaceDashboardContext
    Public Property Mode As VelratoWorkspaceDashboardMode = VelratoWorkspaceDashboardMode.Sales
    Public Property DocumentType As Integer
    ''' <summary>
    ''' Dates without an initializer start at Date.MinValue, and nothing in this class assigns them
    ''' or relates one to the other.
    ''' </summary>
    Public Property FromDate As Date
    Public Property ToDate As Date
    Public Property PeriodKey As String = String.Empty
    Public Property DateRangeRequestVersion As Long

    Public Property SearchText As String = String.Empty
    ''' <summary>
    ''' Pages are 1-based.
    ''' </summary>
    Public Property PageIndex As Integer = 1
    ''' <summary>
    ''' Only CopyForPage clamps this, so assigning 0 or a negative value here is kept as it is until
    ''' a page copy is made.
    ''' </summary>
    Public Property PageSize As Integer = 100
    ''' <summary>
    ''' A new context shows amounts but hides the invoice margin until CanViewInvoiceMargin is set
    ''' to True.
    ''' </summary>
    Public Property CanViewAmounts As Boolean = True
    Public Property CanViewInvoiceMargin As Boolean
    Public Property InvoiceAnalysisDimension As VelratoWorkspaceInvoiceAnalysisDimension = VelratoWorkspaceInvoiceAnalysisDimension.Daily

    ''' <summary>
    ''' With no initializer, this holds its type's default until it is assigned, and CopyForPage
    ''' passes it across by plain assignment.
    ''' </summary>
    Public Property DataScope As SilaWorkspaceDataScope
    Public Property SheetID As Integer
    Public Property StoreID As Integer
    Public Property CurrencyID As Integer
    Public Property ReceiptAccountPerspective As VelratoWorkspaceReceiptAccountPerspective = VelratoWorkspaceReceiptAccountPerspective.Automatic

    Public Property DrilldownKey As String = String.Empty
    Public Property DrilldownValue As String = String.Empty
    Public Property AuthorizationFingerprint As String = String.Empty
    Public Property NavigationVersion As Long
    Public Property AnchorDate As Date
    Public Property PeriodMode As VelratoWorkspacePeriodMode = VelratoWorkspacePeriodMode.Month
    Public Property CanDrillDown As Boolean = True
    Public Property AggressiveDetailReloadEnabled As Boolean
    ''' <summary>
    ''' Both counters are copied unchanged, so a page copy carries the same request version and
    ''' token as its source.
    ''' </summary>
    Public Property RequestVersion As Long
    Public Property RequestToken As Long

    ''' <summary>
    ''' Returns a new context with every property copied and only the page changed. Page index and
    ''' page size are clamped to at least 1. For example, CopyForPage(0) gives page 1, and a
    ''' PageSize of 0 becomes 1. A property added to this class must also be copied here, or paging
    ''' resets it to its default.
    ''' </summary>
    Public Function CopyForPage(pageIndex As Integer) As SilaWorkspaceDashboardContext
        ' The object initializer runs after the parameterless constructor, so each property
        ' default is overwritten, and PageIndex comes from the argument, not from Me.PageIndex.
        Return New SilaWorkspaceDashboardContext() With {
            .Mode = Me.Mode,
            .DocumentType = Me.DocumentType,
            .FromDate = Me.FromDate,
            .ToDate = Me.ToDate,
            .PeriodKey = Me.PeriodKey,
            .DateRangeRequestVersion = Me.DateRangeRequestVersion,
            .SearchText = Me.SearchText,
            .PageIndex = Math.Max(1, pageIndex),
            .PageSize = Math.Max(1, Me.PageSize),
            .CanViewAmounts = Me.CanViewAmounts,
            .CanViewInvoiceMargin = Me.CanViewInvoiceMargin,
            .InvoiceAnalysisDimension = Me.InvoiceAnalysisDimension,
            .DataScope = Me.DataScope,
            .SheetID = Me.SheetID,
            .StoreID = Me.StoreID,
            .CurrencyID = Me.CurrencyID,
            .ReceiptAccountPerspective = Me.ReceiptAccountPerspective,
            .DrilldownKey = Me.DrilldownKey,
            .DrilldownValue = Me.DrilldownValue,
            .AuthorizationFingerprint = Me.AuthorizationFingerprint,
            .NavigationVersion = Me.NavigationVersion,
            .AnchorDate = Me.AnchorDate,
            .PeriodMode = Me.PeriodMode,
            .CanDrillDown = Me.CanDrillDown,
            .AggressiveDetailReloadEnabled = Me.AggressiveDetailReloadEnabled,
            .RequestVersion = Me.RequestVersion,
            .RequestToken = Me.RequestToken
        }
    End Function
End Class
