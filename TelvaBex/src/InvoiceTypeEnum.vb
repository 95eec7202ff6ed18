''' <summary>
''' Invoice form types by name, where callers name one (14 is the manufacturing note).
''' </summary>
Public Enum InvoiceTypeEnum
    Tasnee = 14
End Enum
