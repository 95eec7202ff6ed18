''' <summary>Which side of a receipt the dashboard reads the account from; Automatic lets the document type decide.</summary>
Public Enum VelratoWorkspaceReceiptAccountPerspective
    Automatic
    DebitCounterparty
    CreditCounterparty
    CreditSourceDebitDestination
End Enum
