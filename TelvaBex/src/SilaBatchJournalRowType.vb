''' <summary>
''' Cost roles of invoice journal legs (TblInvoiceJournalCostLeg.CostRole) named by callers: 4 is
''' a manufacturing output's stock leg.
''' </summary>
Public Enum SilaBatchJournalRowType
    Stock = 4
End Enum
