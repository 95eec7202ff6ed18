''' <summary>
''' What a book bills an order from; saved as TblSheet.BillingPolicy 1..3 (NULL reads as 1) and
''' mapped back by number.
''' </summary>
Public Enum VelratoOrderBillingPolicy
    FromFulfilled = 1
    FromOrdered = 2
    Both = 3
End Enum
