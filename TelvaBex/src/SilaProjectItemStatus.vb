''' <summary>How much of a project item's budget is used, by quarter steps; stored in the variance grid as a number.</summary>
Public Enum SilaProjectItemStatus
    Normal = 0
    Quarter = 1
    Half = 2
    ThreeQuarters = 3
    Over = 4
End Enum
