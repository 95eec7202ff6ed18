''' <summary>What purchase analysis groups by.</summary>
Public Enum VelratoPurchaseAnalysisDimension
    Item
    Category
    Month
    Supplier
    Branch
    Project
    CostCenter
End Enum
