''' <summary>Which workspace the order workflow dashboard serves.</summary>
Public Enum SilaOrderWorkflowDashboardMode
    Sales
    Purchases
    Inventory
End Enum
