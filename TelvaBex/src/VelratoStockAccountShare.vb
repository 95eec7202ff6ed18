''' <summary>
''' Mutable holder pairing tree and store IDs with base and currency amounts.
''' </summary>
Friend NotInheritable Class VelratoStockAccountShare
    Public TreeID As Long
    Public StoreID As Long
    Public BaseAmount As Decimal
    Public CurrAmount As Decimal
End Class
