''' <summary>Result of a state command on an order.</summary>
Public Enum SilaOrderCommandOutcome
    Done
    NoChange
    WorkflowOff
    NotFound
    NotAnOrder
    PermissionDenied
    InvalidState
    NeedsLargeApproval
End Enum
