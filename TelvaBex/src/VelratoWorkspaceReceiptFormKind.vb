''' <summary>Which receipt screen a receipt book opens.</summary>
Public Enum VelratoWorkspaceReceiptFormKind
    StandardReceipt
    ForeignCurrencyReceipt
End Enum
