''' <summary>What a purchase line differs from its order in.</summary>
Public Enum VelratoPurchaseVarianceKind
    Quantity
    Price
End Enum
