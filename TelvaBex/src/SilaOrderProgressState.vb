''' <summary>How far an order's lines are fulfilled or billed, stored as FulfilState/BillState (2 is complete).</summary>
Public Enum SilaOrderProgressState
    None = 0
    [Partial] = 1
    Complete = 2
End Enum
