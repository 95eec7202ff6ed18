''' <summary>
''' Pairs an account and cost center with an amount and a loss flag.
''' </summary>
Public Class SilaReceiptCurrencySettlement

    Public Property AccountId As Long
    Public Property CostCenterId As Long
    Public Property Amount As Decimal
    Public Property Loss As Boolean

End Class
