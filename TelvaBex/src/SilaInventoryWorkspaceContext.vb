''' <summary>
''' Holds the date range, search text, paging, store, analysis dimension, drilldown and
''' amount-visibility settings for one inventory workspace query. CopyForPage yields a new context
''' for another page.
''' </summary>
Public NotInheritable Class SilaInventoryWorkspaceContext
    Public Property FromDate As Date
    Public Property ToDate As Date
    Public Property PeriodKey As String = String.Empty
    Public Property DateRangeRequestVersion As Long
    Public Property SearchText As String = String.Empty
    ''' <summary>
    ''' Pages are numbered from 1, the same lower bound CopyForPage enforces.
    ''' </summary>
    Public Property PageIndex As Integer = 1
    Public Property PageSize As Integer = 100
    Public Property CanViewAmounts As Boolean = True
    Public Property DataScope As SilaWorkspaceDataScope
    Public Property StoreID As Integer
    Public Property AnalysisDimension As SilaInventoryAnalysisDimension = SilaInventoryAnalysisDimension.IncomingOutgoingDaily
    Public Property DrilldownKey As String = String.Empty
    Public Property DrilldownValue As String = String.Empty
    Public Property ActiveDocumentType As Integer

    ''' <summary>
    ''' Copies every property onto a new context except the page index, which takes the target. Page
    ''' index and size are clamped to at least 1, so targetPageIndex 0 with PageSize 0 gives page 1
    ''' of size 1.
    ''' </summary>
    Public Function CopyForPage(ByVal targetPageIndex As Integer) As SilaInventoryWorkspaceContext
        Return New SilaInventoryWorkspaceContext With {
            .FromDate = FromDate,
            .ToDate = ToDate,
            .PeriodKey = PeriodKey,
            .DateRangeRequestVersion = DateRangeRequestVersion,
            .SearchText = SearchText,
            .PageIndex = Math.Max(1, targetPageIndex),
            .PageSize = Math.Max(1, PageSize),
            .CanViewAmounts = CanViewAmounts,
            .DataScope = DataScope,
            .StoreID = StoreID,
            .AnalysisDimension = AnalysisDimension,
            .DrilldownKey = DrilldownKey,
            .DrilldownValue = DrilldownValue,
            .ActiveDocumentType = ActiveDocumentType
        }
    End Function
End Class
