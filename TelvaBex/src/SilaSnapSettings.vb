''' <summary>
''' Company-wide switches. Pricing uses BaseCurrencyId as the currency fixed at rate 1 and
''' AllowTaqreep to apply Taqreep after markup.
''' </summary>
Public NotInheritable Class SilaSnapSettings
    Public BaseCurrencyId As Integer
    Public AllowTaqreep As Boolean
    Public AllowRepeatItem As Boolean
    Public SkipStockCheck As Boolean
    Public CompanySkipStockCheck As Boolean
    Public EnterTreeCost As Boolean
    Public EnterOrderLink As Boolean
    Public SystemType As Integer
    Public GroupPaperType As Integer
    Public HideBalance As Boolean
    Public HideInvoiceQr As Boolean
    Public ShowAlbaad As Boolean
    Public BarcodeEntry As Boolean
    Public Restaurant As Boolean
    Public GroupTickets As Boolean
    ''' <summary>
    ''' Six nullable slots, indexes 0 through 5.
    ''' </summary>
    Public NumberDigits(5) As Integer?
    Public ScopeViewExists As Boolean
End Class
