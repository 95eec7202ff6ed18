''' <summary>
''' Stock document types as SilaWorkspaceDocumentCommandResolver numbers them: Sales is the issue
''' voucher (BarFatoraSarf) and Rof3 the receipt voucher (BarFatoraEstelam).
''' </summary>
Public Enum BillKind
    Sales = 15
    Rof3 = 16
End Enum
