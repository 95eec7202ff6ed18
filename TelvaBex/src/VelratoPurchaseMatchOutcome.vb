''' <summary>Outcome of matching a purchase invoice against its orders.</summary>
Public Enum VelratoPurchaseMatchOutcome
    Evaluated
    Recorded
    WorkflowOff
    NotPurchaseInvoice
    NoOrderLinks
    PermissionDenied
End Enum
