''' <summary>Which orders production tracking lists: open (state 0 or 1), closed (2 or 3) or both.</summary>
Public Enum VelratoOrderProductionStateFilter
    Open
    Closed
    Both
End Enum
