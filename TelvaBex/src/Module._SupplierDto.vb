''' <summary>
''' Holds settable purchase-analysis criteria: a dimension defaulting to Supplier, optional dates
''' left Nothing unless set, Long IDs starting at zero, an empty condition string, and returns
''' included by default.
''' </summary>
Public NotInheritable Class VelratoPurchaseAnalysisFilter
    Public Property Dimension As VelratoPurchaseAnalysisDimension = VelratoPurchaseAnalysisDimension.Supplier
    Public Property FromDate As Date?
    Public Property ToDate As Date?
    Public Property SupplierTreeID As Long
    Public Property ItemID As Long
    Public Property CategoryID As Long
    Public Property BranchID As Long
    Public Property ProjectID As Long
    Public Property UserNo As Long
    Public Property SheetCondition As String = String.Empty
    Public Property IncludeReturns As Boolean = True
End Class
