''' <summary>
''' Last sale and last purchase records, each a nullable unit price with a date.
''' </summary>
Public NotInheritable Class SilaSnapLastSale
    Public UnitPrice As Decimal?
    Public DocumentDate As Date
End Class

Public NotInheritable Class SilaSnapLastPurchase
    Public UnitPrice As Decimal?
    Public DocumentDate As Date
End Class
