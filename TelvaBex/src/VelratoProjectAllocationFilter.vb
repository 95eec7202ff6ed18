''' <summary>
''' Settings holder: optional date bounds, two numeric selectors, a project filter defaulting to -1
''' and a 3000-row cap.
''' </summary>
Public NotInheritable Class VelratoProjectAllocationFilter
    Public Property DateFrom As Date?
    Public Property DateTo As Date?
    Public Property Kind As Integer
    Public Property TreeCostID As Long
    Public Property ProjectFilter As Long = -1
    Public Property MaxRows As Integer = 3000
End Class
