''' <summary>
''' Carries filter criteria as settable properties; new instances default to the Open state, product
''' lines only and an empty sheet condition.
''' </summary>
Public NotInheritable Class SilaOrderProductionTrackingFilter
    ''' <summary>
    ''' Nullable, so either date bound can be left as Nothing, unlike the Long IDs, which start at
    ''' zero.
    ''' </summary>
    Public Property FromDate As Date?
    Public Property ToDate As Date?
    Public Property TreeID As Long
    Public Property SheetID As Long
    Public Property BranchID As Long
    Public Property ItemID As Long
    Public Property State As VelratoOrderProductionStateFilter = VelratoOrderProductionStateFilter.Open
    Public Property ProductLinesOnly As Boolean = True
    Public Property UserNo As Long
    Public Property SheetCondition As String = String.Empty
End Class
