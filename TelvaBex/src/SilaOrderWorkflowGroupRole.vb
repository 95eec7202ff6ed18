''' <summary>
''' Role a user group plays in the order workflow; None and Management get every workflow grant.
''' </summary>
Public Enum SilaOrderWorkflowGroupRole
    None
    Sales
    Purchases
    Storekeeper
    Accountant
    Management
End Enum
