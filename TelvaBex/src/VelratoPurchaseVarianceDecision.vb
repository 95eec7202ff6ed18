''' <summary>
''' What to do with a purchase invoice that differs from its order: approve outright, ask for a
''' reason, accept the variance with the reason recorded, or deny it and hold the invoice.
''' </summary>
Public Enum VelratoPurchaseVarianceDecision
    Approve
    ReasonRequired
    Accept
    Deny
End Enum
