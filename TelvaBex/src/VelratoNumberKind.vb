''' <summary>
''' Kinds of number a company sets decimal places for. VelratoNumberFormat maps them to 0..5 in this
''' order and casts each setting index back to a kind.
''' </summary>
Public Enum VelratoNumberKind
    Quantity = 0
    Amount = 1
    Cost = 2
    Price = 3
    Rate = 4
    Percent = 5
End Enum
